' Compares PST quantities against book stock for each item, location, batch and parameter
' combination, and shows the result in a list view. PST quantities are the voucher type 36 rows in
' itemparameterdetails within a date range; book stock is taken as of a separate stock date. The
' method first checks a reload guard, then builds columns from the filters and inventory settings
' and writes the header labels. It then runs one SQL query through QueryExecutor and walks the
' recordset, filling a row array whose index order must match the column order. Column totals
' build up in the caller's Throw_Total_Footer array, and the shared reportAbort and tmpentercnt
' flags link it to the rest of the form.
Imports ADODB
Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 bound the PST date range, 2 is the book-stock
    ''' date, 4 is a master1 column used as the item name, 5 and 6 switch the location and group
    ''' columns, 7 keeps zero-difference rows, 8 to 10 set the location scope, and 11 picks the
    ''' units shown. ReportReload and Throw_Total_Footer are changed for the caller as well as the
    ''' controls.
    ''' </summary>
    Public Sub LoadPSTSummaryWithStock_ParameterBatchWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Header dates go through _CYCommonDateFormat when the company date type equals this
        ' constant, and through a plain dd-MM-yyyy format otherwise.
        Const FinYearTypeCY As String = CompanyDateTypeAD
        ' Row counter for the progress bar; it starts at 1 so the first record already shows a
        ' nonzero share.
        Dim ReportRowIndex As Long
        ' With the refresh box ticked and a load already done, the method only resets the shared
        ' flags, hides the progress bar and returns, leaving the current list untouched. Otherwise
        ' ReportReload is set so the next such call takes this short path.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint the hidden progress bar before the early return.
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "PST Summary With Stock Parameter Batch Wise"
        ' Rows and columns are cleared before the new layout, so stale rows never sit under a
        ' changed column set.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()

        Dim tMainStock As Boolean = False
        Dim tAltStock As Boolean = False
        Dim tSubstock As Boolean = False
        ' Filter 11 decides which book/difference column pairs appear. "All" always shows main and
        ' adds alternate and sub only when InventorySettings enables those units. A value not
        ' listed leaves all three False, so only the PST and unit columns follow the parameters.
        If ReportFilters.Item(11) = "All" Then
            tMainStock = True
            If InventorySettings.AltUnit = True Then tAltStock = True
            If InventorySettings.SubUnit = True Then tSubstock = True
        ElseIf ReportFilters.Item(11) = "Main" Then
            tMainStock = True
        ElseIf ReportFilters.Item(11) = "Alternate" Then
            tAltStock = True
            tMainStock = False
        ElseIf ReportFilters.Item(11) = "Sub" Then
            tSubstock = True
            tMainStock = False
        End If


        ' Columns are added in the exact order the loop later fills Throw_Header_Tot: item,
        ' optional group, optional location, batch, parameter captions, PST stock, unit, then each
        ' enabled book/difference pair. Adding or moving a column here needs the same change in
        ' the row-building code.
        MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Center)

        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Group", 150, HorizontalAlignment.Center)
        End If
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Batch No", 100, HorizontalAlignment.Left)
        ' Parameter columns follow NumberofParameter from 1 to 5; any other value adds none, and
        ' the loop then writes no parameter cells, so both sides stay aligned.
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
        MastList.Columns.Add("PST Stock", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If tMainStock = True Then
            MastList.Columns.Add("Book Stock (Main)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Difference (Main)", 100, HorizontalAlignment.Right)
        End If
        If tAltStock = True Then
            MastList.Columns.Add("Book Stock (Alt)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Difference (Alt)", 100, HorizontalAlignment.Right)
        End If
        If tSubstock = True Then
            MastList.Columns.Add("Book Stock (Sub)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Difference (Sub)", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True


        ' Called only after every column exists, with the report's key name.
        Call AddWordFonts("PSTSummaryWithStock", MastList)

        ' Row buffer of 26 slots. At most 17 are written: item, group, location, batch, five
        ' parameters, PST, unit and three stock pairs, which puts the highest index at 16.
        Dim Throw_Header_Tot(25) As String

        If Comp_CompanyDateType = FinYearTypeCY Then
            ' CDate throws if filter 0 or 1 does not hold a valid date, and the error happens
            ' before any query runs.
            Lbl_Header2.Text = "Date From : " & _CYCommonDateFormat(CDate(ReportFilters.Item(0))) & " To : " & _CYCommonDateFormat(CDate(ReportFilters.Item(1)))
        Else
            Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If

        If Comp_CompanyDateType = FinYearTypeCY Then
            ' The stock date in filter 2 is also the inclusive cutoff for every book-stock and
            ' price subquery below.
            Lbl_Header3.Text = "Stock Date : " & _CYCommonDateFormat(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header3.Text = "Stock Date : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        ' The location header mirrors filter 8; an unknown value leaves the label's previous text
        ' in place.
        If ReportFilters.Item(8) = "ONE" Then
            Lbl_Header5.Text = "Location : " & ReportFilters.Item(10)
        ElseIf ReportFilters.Item(8) = "ALL" Then
            Lbl_Header5.Text = "All Location"
        ElseIf ReportFilters.Item(8) = "GROUP" Then
            Lbl_Header5.Text = "Location Category : " & ReportFilters.Item(9)
        ElseIf ReportFilters.Item(8) = "SELECTED" Then
            Lbl_Header5.Text = "Selected Location"
        End If

        Dim RecItem As Recordset
        Dim Strsql As String
        Dim Throw_NoofColumns As Integer
        ' MainStk, AltStk and SubStk hold PST sums, mMStk, mAStk and mSStk hold book stock, and
        ' the tNoOf...Dif values hold PST minus book for each unit.
        Dim MainStk As Double
        Dim AltStk As Double
        Dim SubStk As Double
        Dim mMStk As Double
        Dim mAStk As Double
        Dim mSStk As Double
        Dim tNoOfMainDif As Double
        Dim tNoOfAltDif As Double
        Dim tNoOfSubDif As Double
        Dim tIgnoreRecord As Boolean


        ReportRowIndex = 1
        RecItem = New Recordset


        ' The inner query groups PST rows by item, location (mastercode1), the five parameters and
        ' batch, and sums main, alt and sub quantities. Filter 4 is spliced in as a master1 column
        ' name, so it must name a real column or the query fails.
        Strsql = " select * from (select itemcode,(select " & ReportFilters.Item(4) & " from master1 where code=itemparameterdetails.itemcode) as Iname"
        Strsql = Strsql & ",(select parentgrp from master1 where code=itemparameterdetails.itemcode) as grpcode"
        Strsql = Strsql & ",(select m1.name from master1 as m1 where m1.code in (select parentgrp from master1 where code=itemparameterdetails.itemcode)) as grp"
        Strsql = Strsql & ",mastercode1,(select name from master1 where code=itemparameterdetails.mastercode1) as MCname"
        Strsql = Strsql & ",para1,para2,para3,para4,para5,batchno"
        Strsql = Strsql & ",sum(mainqty) as PSTMStk,sum(altqty) as PSTAStk,sum(subqty) as PSTSStk"
        Strsql = Strsql & ",(select v1 from master1 where code=itemparameterdetails.itemcode) as MUnitcode"
        Strsql = Strsql & ",(select m1.name from master1 as m1 where m1.code in (select v1 from master1 where code=itemparameterdetails.itemcode)) as MUnit"
        ' Book stock for each unit is the sum of two correlated subqueries over the same item,
        ' location, parameters and batch up to the stock date. One covers vchtypes 2, 3, 9 and 10
        ' and excludes AdjRecType 25 and 8; the other covers vchtypes 11, 4, 8, 5, 6, 7, 40, 41
        ' and 0 with no AdjRecType filter. A NULL key column never matches under SQL equality, so
        ' that sum comes back NULL and the loop counts it as 0.
        Strsql = Strsql & ",(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & " ) as Mstockqty"
        Strsql = Strsql & ",(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (11,4,8,5,6,7,40,41,0)"
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & " ) as Mstockqty1 "
        ' The alternate unit code and name come from the item's v4 column, and its subqueries
        ' repeat the main-unit pattern over altqty.
        Strsql = Strsql & ",(select v4 from master1 where code=itemparameterdetails.itemcode) as Aunitcode"
        Strsql = Strsql & ",(select m1.name from master1 as m1 where m1.code in (select v4 from master1 where code=itemparameterdetails.itemcode)) as AUnit"
        Strsql = Strsql & ",(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & "  ) as Astockqty"
        Strsql = Strsql & ",(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (11,4,8,5,6,7,40,41,0) "
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & " ) as Astockqty1 "

        ' The sub unit uses the item's v8 column and subqty in the same way.
        Strsql = Strsql & ",(select v8 from master1 where code=itemparameterdetails.itemcode) as SUnitcode"
        Strsql = Strsql & ",(select m1.name from master1 as m1 where m1.code in (select v8 from master1 where code=itemparameterdetails.itemcode)) as SUnit"
        Strsql = Strsql & ",(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8)"
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & "  ) as Sstockqty"
        Strsql = Strsql & ",(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (11,4,8,5,6,7,40,41,0) "
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & "  ) as Sstockqty1 "

        ' Sale prices 1 to 3 and MRP come from the latest row by vchdate among vchtypes 0, 2, 4, 6
        ' and 8 on or before the stock date. When several rows share that date, ORDER BY does not
        ' fix which one TOP 1 returns.
        Strsql = Strsql & ",(select top 1 saleprice1 from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (0,2,4,6,8) "
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & " order by vchdate desc) as Sp1 "
        Strsql = Strsql & ",(select top 1 saleprice2 from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (0,2,4,6,8) "
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & "  order by vchdate desc) as Sp2 "
        Strsql = Strsql & ",(select top 1 saleprice3 from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (0,2,4,6,8) "
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & " order by vchdate desc) as Sp3 "
        Strsql = Strsql & ",(select top 1 MRP from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.batchno=itemparameterdetails.batchno and t2.vchtype in (0,2,4,6,8) "
        Strsql = Strsql & " " & " and t2.vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(2)), 0, False) & " "
        Strsql = Strsql & "  order by vchdate desc) as mrp "

        ' PST rows are limited to the inclusive range between filters 0 and 1, and items to
        ' mastertype 6 masters with the shown b5 to b8 values.
        Strsql = Strsql & " from itemparameterdetails where vchtype=36   "
        Strsql = Strsql & " and vchdate >=   " & GetStringforDB(CDate(ReportFilters.Item(0)), 0, False) & "    and vchdate <=   " & GetStringforDB(CDate(ReportFilters.Item(1)), 0, False) & "  "
        Strsql = Strsql & " and itemcode in (select code from master1 where b5=0 and b6<>0 and b7=0 and b8=0 and mastertype=6)"
        ' ONE turns the name in filter 10 into a code through MasterData.MasterName2Code. GROUP
        ' expands the category in filter 9 through GetSubledgerstr, with -1 appended inside the IN
        ' list. SELECTED uses the shared TempSelectedMC list, and ALL adds no condition.
        If ReportFilters.Item(8) = "ONE" Then
            Strsql = Strsql & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " "
        ElseIf ReportFilters.Item(8) = "ALL" Then
            Strsql = Strsql
        ElseIf ReportFilters.Item(8) = "GROUP" Then
            Strsql = Strsql & " and mastercode1 in (" & GetSubledgerstr(ReportFilters.Item(9)) & "-1)"
        ElseIf ReportFilters.Item(8) = "SELECTED" Then
            Strsql = Strsql & " and mastercode1 in (" & TempSelectedMC & ")"
        End If

        ' The grpcode filter applies to the grouped result and keeps only items whose parent is a
        ' mastertype 5 master with b7<>0 and V21=1.
        Strsql = Strsql & " group by itemcode,mastercode1,para1,para2,para3,para4,para5,batchno ) as v where   grpcode in (select code from master1 where b7<>0 and V21=1 and mastertype=5)"
        ' The progress calculation below needs RecordCount from the returned recordset.
        RecItem = QueryExecutor.RunSqlQueryReturn(Strsql, 1)

        ' The loop ends at EOF, or at the next record after another handler sets reportAbort.
        Do While RecItem.EOF = False
            If reportAbort = True Then Exit Do
            ' The 1-based counter makes record 1 of 40 give 2.5, which becomes 2 when stored in
            ' the Integer Value. The last record gives exactly 100.
            PrgressBar.Value = ReportRowIndex / RecItem.RecordCount * 100
            ReportRowIndex = ReportRowIndex + 1

            ' Slots 0 to 19 are blanked on every pass, so a cell skipped for a NULL field never
            ' shows the previous record's value.
            Throw_Header_Tot(0) = ""
            Throw_Header_Tot(1) = ""
            Throw_Header_Tot(2) = ""
            Throw_Header_Tot(3) = ""
            Throw_Header_Tot(4) = ""
            Throw_Header_Tot(5) = ""
            Throw_Header_Tot(6) = ""
            Throw_Header_Tot(7) = ""
            Throw_Header_Tot(8) = ""
            Throw_Header_Tot(9) = ""
            Throw_Header_Tot(10) = ""
            Throw_Header_Tot(11) = ""
            Throw_Header_Tot(12) = ""
            Throw_Header_Tot(13) = ""
            Throw_Header_Tot(14) = ""
            Throw_Header_Tot(15) = ""
            Throw_Header_Tot(16) = ""
            Throw_Header_Tot(17) = ""
            Throw_Header_Tot(18) = ""
            Throw_Header_Tot(19) = ""
            Throw_NoofColumns = 0
            ' Accumulators reset for each record; a NULL field below leaves its value at 0.
            MainStk = 0 : AltStk = 0 : SubStk = 0 : mMStk = 0 : mAStk = 0 : mSStk = 0 : tNoOfMainDif = 0 : tNoOfAltDif = 0 : tNoOfSubDif = 0
            If IsDBNull(RecItem.Fields("PSTMStk").Value) = False Then
                MainStk = RecItem.Fields("PSTMStk").Value
            End If
            If IsDBNull(RecItem.Fields("PSTAStk").Value) = False Then
                AltStk = RecItem.Fields("PSTAStk").Value
            End If
            If IsDBNull(RecItem.Fields("PSTSStk").Value) = False Then
                SubStk = RecItem.Fields("PSTSStk").Value
            End If


            ' Each unit's book stock is its two subquery sums added together: for example,
            ' Mstockqty 50 and Mstockqty1 -20 give mMStk 30.
            If IsDBNull(RecItem.Fields("Mstockqty").Value) = False Then
                mMStk = mMStk + RecItem.Fields("Mstockqty").Value
            End If
            If IsDBNull(RecItem.Fields("Mstockqty1").Value) = False Then
                mMStk = mMStk + RecItem.Fields("Mstockqty1").Value
            End If

            If IsDBNull(RecItem.Fields("Astockqty").Value) = False Then
                mAStk = mAStk + RecItem.Fields("Astockqty").Value
            End If
            If IsDBNull(RecItem.Fields("Astockqty1").Value) = False Then
                mAStk = mAStk + RecItem.Fields("Astockqty1").Value
            End If

            If IsDBNull(RecItem.Fields("Sstockqty").Value) = False Then
                mSStk = mSStk + RecItem.Fields("Sstockqty").Value
            End If
            If IsDBNull((RecItem.Fields("Sstockqty1").Value)) = False Then
                mSStk = mSStk + RecItem.Fields("Sstockqty1").Value
            End If

            ' Difference is PST minus book: PST main 28 against book 30 gives tNoOfMainDif -2.
            tNoOfMainDif = MainStk - mMStk
            tNoOfAltDif = AltStk - mAStk
            tNoOfSubDif = SubStk - mSStk


            ' When tIgnoreRecord is True the record is added to the list. With filter 7 "Y" every
            ' record is added; otherwise only records whose main difference is not 0 after
            ' roundamt at 2 places. The main difference decides this even when filter 11 hides the
            ' main columns.
            tIgnoreRecord = False
            If ReportFilters.Item(7) = "Y" Then
                tIgnoreRecord = True
            Else
                If roundamt(tNoOfMainDif, 2) = 0 Then

                Else
                    tIgnoreRecord = True
                End If
            End If
            ' Throw_NoofColumns walks the same order as the columns. An optional cell is written
            ' only when its column exists, but the index still advances when the value is NULL, so
            ' later cells stay under the right headers.
            If tIgnoreRecord = True Then
                If IsDBNull(RecItem.Fields("Iname").Value) = False Then
                    Throw_Header_Tot(Throw_NoofColumns) = RecItem.Fields("Iname").Value
                End If
                Throw_NoofColumns = Throw_NoofColumns + 1
                If ReportFilters.Item(6) = "Y" Then
                    If IsDBNull(RecItem.Fields("grp").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = RecItem.Fields("grp").Value
                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1
                End If
                If ReportFilters.Item(5) = "Y" Then
                    If IsDBNull(RecItem.Fields("MCname").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = RecItem.Fields("MCname").Value
                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1
                End If

                ' Raw batch and parameter codes are kept apart from the displayed names, because
                ' the Tag carries codes and not names.
                Dim tPara1 As String = ""
                Dim tPara2 As String = ""
                Dim tPara3 As String = ""
                Dim tPara4 As String = ""
                Dim tPara5 As String = ""
                Dim tBatchno As String = ""
                ' The batch column always exists, so the index advances here whether or not
                ' batchno is NULL.
                If IsDBNull(RecItem.Fields("batchno").Value) = False Then
                    Throw_Header_Tot(Throw_NoofColumns) = RecItem.Fields("batchno").Value
                    tBatchno = RecItem.Fields("batchno").Value

                End If
                Throw_NoofColumns = Throw_NoofColumns + 1
                ' Parameter cells show the name from MasterData.MasterParameterCode2Name, while
                ' tParaN keeps the raw code. Only the first NumberofParameter parameters are read;
                ' the rest stay "".
                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para1").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        tPara1 = RecItem.Fields("para1").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then

                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para1").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        tPara1 = RecItem.Fields("para1").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para2").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para2").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para2").Value) = False Then
                        tPara2 = RecItem.Fields("para2").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then

                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para1").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        tPara1 = RecItem.Fields("para1").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para2").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para2").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para2").Value) = False Then
                        tPara2 = RecItem.Fields("para2").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para3").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para3").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para3").Value) = False Then
                        tPara3 = RecItem.Fields("para3").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then

                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para1").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        tPara1 = RecItem.Fields("para1").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para2").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para2").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para2").Value) = False Then
                        tPara2 = RecItem.Fields("para2").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para3").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para3").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para3").Value) = False Then
                        tPara3 = RecItem.Fields("para3").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para4").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para4").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para4").Value) = False Then
                        tPara4 = RecItem.Fields("para4").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then

                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para1").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para1").Value) = False Then
                        tPara1 = RecItem.Fields("para1").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para2").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para2").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para2").Value) = False Then
                        tPara2 = RecItem.Fields("para2").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para3").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para3").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para3").Value) = False Then
                        tPara3 = RecItem.Fields("para3").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para4").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para4").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para4").Value) = False Then
                        tPara4 = RecItem.Fields("para4").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    If IsDBNull(RecItem.Fields("para5").Value) = False Then
                        Throw_Header_Tot(Throw_NoofColumns) = MasterData.MasterParameterCode2Name(RecItem.Fields("para5").Value)
                    End If
                    If IsDBNull(RecItem.Fields("para5").Value) = False Then
                        tPara5 = RecItem.Fields("para5").Value

                    End If
                    Throw_NoofColumns = Throw_NoofColumns + 1

                End If

                ' The PST main quantity goes into its cell rounded to 2 places. The footer for the
                ' same index is rounded to CurrencyDecimalPlace after the addition.
                Throw_Header_Tot(Throw_NoofColumns) = roundamt(MainStk, 2)
                ' Throw_Total_Footer keeps its values across rows and across calls. A blank or
                ' Nothing slot is seeded with 0 so CDbl never sees an empty string, and the
                ' caller's array must reach the highest index used. For example, a footer of
                ' "10.5" plus MainStk 2.25 becomes 12.75.
                If Len(Trim(Throw_Total_Footer(Throw_NoofColumns))) = 0 Then
                    Throw_Total_Footer(Throw_NoofColumns) = 0
                End If
                Throw_Total_Footer(Throw_NoofColumns) = roundamt(CDbl(Throw_Total_Footer(Throw_NoofColumns)) + MainStk, DefaultInfoSettings.CurrencyDecimalPlace)
                Throw_NoofColumns = Throw_NoofColumns + 1
                ' The unit cell shows only the main unit name and has no footer total.
                If IsDBNull(RecItem.Fields("MUnit").Value) = False Then
                    Throw_Header_Tot(Throw_NoofColumns) = RecItem.Fields("MUnit").Value
                End If
                Throw_NoofColumns = Throw_NoofColumns + 1

                ' Each enabled pair writes book stock, then the difference, and adds each into the
                ' footer slot of its own column. A disabled pair writes nothing and uses no index.
                If tMainStock = True Then
                    Throw_Header_Tot(Throw_NoofColumns) = roundamt(mMStk, 2)
                    If Len(Trim(Throw_Total_Footer(Throw_NoofColumns))) = 0 Then
                        Throw_Total_Footer(Throw_NoofColumns) = 0
                    End If
                    Throw_Total_Footer(Throw_NoofColumns) = roundamt(CDbl(Throw_Total_Footer(Throw_NoofColumns)) + mMStk, DefaultInfoSettings.CurrencyDecimalPlace)
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    Throw_Header_Tot(Throw_NoofColumns) = roundamt(tNoOfMainDif, 2)
                    If Len(Trim(Throw_Total_Footer(Throw_NoofColumns))) = 0 Then
                        Throw_Total_Footer(Throw_NoofColumns) = 0
                    End If
                    Throw_Total_Footer(Throw_NoofColumns) = roundamt(CDbl(Throw_Total_Footer(Throw_NoofColumns)) + tNoOfMainDif, DefaultInfoSettings.CurrencyDecimalPlace)
                    Throw_NoofColumns = Throw_NoofColumns + 1

                End If

                ' The alternate pair follows the main pair's pattern with mAStk and tNoOfAltDif.
                If tAltStock = True Then
                    Throw_Header_Tot(Throw_NoofColumns) = roundamt(mAStk, 2)
                    If Len(Trim(Throw_Total_Footer(Throw_NoofColumns))) = 0 Then
                        Throw_Total_Footer(Throw_NoofColumns) = 0
                    End If
                    Throw_Total_Footer(Throw_NoofColumns) = roundamt(CDbl(Throw_Total_Footer(Throw_NoofColumns)) + mAStk, DefaultInfoSettings.CurrencyDecimalPlace)
                    Throw_NoofColumns = Throw_NoofColumns + 1

                    Throw_Header_Tot(Throw_NoofColumns) = roundamt(tNoOfAltDif, 2)
                    If Len(Trim(Throw_Total_Footer(Throw_NoofColumns))) = 0 Then
                        Throw_Total_Footer(Throw_NoofColumns) = 0
                    End If
                    Throw_Total_Footer(Throw_NoofColumns) = roundamt(CDbl(Throw_Total_Footer(Throw_NoofColumns)) + tNoOfAltDif, DefaultInfoSettings.CurrencyDecimalPlace)
                    Throw_NoofColumns = Throw_NoofColumns + 1
                End If

                ' The sub pair follows the same pattern with mSStk and tNoOfSubDif.
                If tSubstock = True Then
                    Throw_Header_Tot(Throw_NoofColumns) = roundamt(mSStk, 2)
                    If Len(Trim(Throw_Total_Footer(Throw_NoofColumns))) = 0 Then
                        Throw_Total_Footer(Throw_NoofColumns) = 0
                    End If
                    Throw_Total_Footer(Throw_NoofColumns) = roundamt(CDbl(Throw_Total_Footer(Throw_NoofColumns)) + mSStk, DefaultInfoSettings.CurrencyDecimalPlace)
                    Throw_NoofColumns = Throw_NoofColumns + 1
                    Throw_Header_Tot(Throw_NoofColumns) = roundamt(tNoOfSubDif, 2)
                    If Len(Trim(Throw_Total_Footer(Throw_NoofColumns))) = 0 Then
                        Throw_Total_Footer(Throw_NoofColumns) = 0
                    End If
                    Throw_Total_Footer(Throw_NoofColumns) = roundamt(CDbl(Throw_Total_Footer(Throw_NoofColumns)) + tNoOfSubDif, DefaultInfoSettings.CurrencyDecimalPlace)
                    Throw_NoofColumns = Throw_NoofColumns + 1
                End If

                ' The item is built from the whole buffer, so slot 0 becomes the item text and
                ' every other slot a subitem.
                Dim itm As New ListViewItem(Throw_Header_Tot)


                ' A row whose main difference rounds to 0 gets a bare ";" Tag. Only rows with a
                ' difference carry the detailed record.
                If roundamt(tNoOfMainDif, 2) = 0 Then
                    itm.Tag = ";"
                Else
                    Dim tItemcode As Double
                    Dim tgrpcode As Double
                    Dim tMasterc1 As Double
                    Dim tMainQty As Double
                    Dim tMUnitcode As Double
                    Dim tAltQty As Double
                    Dim tAUnitcode As Double
                    Dim tSubQty As Double
                    Dim tSUnitcode As Double
                    Dim tSpRate1 As Double = 0
                    Dim tSpRate2 As Double = 0
                    Dim tSPrate3 As Double = 0
                    Dim tMrp As Double = 0

                    ' Item, group, location and the three unit codes are read without NULL checks,
                    ' so these fields must hold values for any row that reaches here.
                    tItemcode = RecItem.Fields("itemcode").Value
                    tgrpcode = RecItem.Fields("grpcode").Value
                    tMasterc1 = RecItem.Fields("mastercode1").Value
                    ' The Tag quantities are the rounded differences for all three units, whether
                    ' or not the alternate and sub columns are shown.
                    tMainQty = roundamt(tNoOfMainDif, 2)
                    tMUnitcode = RecItem.Fields("MUnitcode").Value
                    tAltQty = roundamt(tNoOfAltDif, 2)
                    tAUnitcode = RecItem.Fields("Aunitcode").Value
                    tSubQty = roundamt(tNoOfSubDif, 2)
                    tSUnitcode = RecItem.Fields("SUnitcode").Value
                    ' A price with no matching row on or before the stock date stays 0.
                    If IsDBNull(RecItem.Fields("Sp1").Value) = False Then
                        tSpRate1 = RecItem.Fields("Sp1").Value
                    End If
                    If IsDBNull(RecItem.Fields("Sp2").Value) = False Then
                        tSpRate2 = RecItem.Fields("Sp2").Value
                    End If
                    If IsDBNull(RecItem.Fields("Sp3").Value) = False Then
                        tSPrate3 = RecItem.Fields("Sp3").Value
                    End If
                    If IsDBNull(RecItem.Fields("mrp").Value) = False Then
                        tMrp = RecItem.Fields("mrp").Value
                    End If


                    ' Tag fields are positional when split on ";": 0 is ParameterItemWise, 1 item,
                    ' 2 group, 3 location, 4 to 9 the quantity and unit-code pairs for main, alt
                    ' and sub, 10 MRP, and 11 to 13 sale prices 1 to 3. Reordering them changes
                    ' what each index holds.
                    itm.Tag = "ParameterItemWise" & ";" & tItemcode & ";" & tgrpcode & ";" & tMasterc1 & ";" & tMainQty & ";" & tMUnitcode & ";" & tAltQty & ";" & tAUnitcode & ";" & tSubQty & ";" & tSUnitcode & ";" & tMrp & ";" & tSpRate1 & ";" & tSpRate2 & ";" & tSPrate3 & ";"
                    ' Fields continue with 14 batch, 15 to 19 parameter codes, 20 empty, 21 and 22
                    ' Comp_BooksFrom, and 23 empty, then a trailing ";". Doubles become text
                    ' through the current culture, so the decimal separator follows its settings.
                    itm.Tag = itm.Tag & tBatchno & ";" & tPara1 & ";" & tPara2 & ";" & tPara3 & ";" & tPara4 & ";" & tPara5 & ";" & "" & ";" & Comp_BooksFrom & ";" & Comp_BooksFrom & ";" & "" & ";"


                End If
                MastList.Items.Add(itm)
            End If

            ' Every record is stepped past here, including those the difference filter left out.
            RecItem.MoveNext()


        Loop
        ' Normal completion and abort both end here, closing the recordset and leaving the same
        ' flag state as the early return at the top.
        RecItem.Close()
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
