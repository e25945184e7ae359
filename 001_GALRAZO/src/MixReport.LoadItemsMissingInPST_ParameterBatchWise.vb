' Builds a list-view report of every combination of item, mastercode1 location, five parameter
' codes and batch number that has a non-zero main book stock up to a stock date but has no vchtype
' 36 entry in itemparameterdetails within a chosen date range. The one method first sets up the
' list's columns and header labels from the report filters and the inventory settings. It then
' runs a single SQL query through QueryExecutor and walks the recordset, adding one row per
' combination while it moves the progress bar. Each row's Tag carries a semicolon-joined record of
' codes, stock figures, latest prices, batch and parameter codes. The shared AppGlobals flags
' reportAbort and tmpentercnt are set at the end of the call on both of its paths.
Partial Public Class MixReport
#Region "List Items Missing In PST - Parameter Batch Wise"
    ''' <summary>
    ''' ReportFilters is read by position. Items 0 and 1 give the date range searched for vchtype 36
    ''' rows, and item 2 gives the stock date. Item 4 names the master1 column used as the item
    ''' name, items 5 and 6 switch the Location and Group columns on with "Y", and item 7 chooses
    ''' which stock units are shown. ReportReload is ByRef, so the flag this call sets is seen by
    ''' the caller on its next call.
    ''' </summary>
    Sub LoadItemsMissingInPST_ParameterBatchWise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Const CompType_Accounts As String = CompanyDateTypeAD
        Dim InvParameter As GALRAZO.MasterService = AppGlobals.MasterData
        Dim prgcnt As Long
        ' If the refresh box is checked and a previous call has already set ReportReload, this
        ' call builds nothing. It only raises the abort flag, hides the progress bar and pumps
        ' pending window messages.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
        ' Setting this makes the next call with the refresh box checked take the stop path above
        ' instead of rebuilding the report.
        ReportReload = True
        LableHading.Text = "Item Missing In PST - Parameter Batch Wise"
        MastList.Items.Clear() : MastList.Refresh()
        MastList.Columns.Clear()
        ' Main stock is shown by default. "All" keeps main and adds alternate and sub only when
        ' the inventory settings enable those units. "Alternate" or "Sub" shows that one unit
        ' alone, and any other filter value leaves main only.
        Dim ShowMainStock As Boolean = True
        Dim ShowAltStock As Boolean = False
        Dim ShowSubStock As Boolean = False

        If ReportFilters.Item(7) = "All" Then
            If InventorySettings.AltUnit = True Then ShowAltStock = True
            If InventorySettings.SubUnit = True Then ShowSubStock = True
        ElseIf ReportFilters.Item(7) = "Main" Then
            ShowMainStock = True
        ElseIf ReportFilters.Item(7) = "Alternate" Then
            ShowAltStock = True : ShowMainStock = False
        ElseIf ReportFilters.Item(7) = "Sub" Then
            ShowSubStock = True : ShowMainStock = False
        End If


        ' The column order built here (Item, optional Group, optional Location, Batch, parameters,
        ' stock columns, Unit) must match the order in which the row loop fills arrColWidth, or
        ' the cells land under the wrong headers.
        MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Center)
        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Group", 150, HorizontalAlignment.Center)
        End If
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Batch", 100, HorizontalAlignment.Left)
        ' Only a parameter count from 1 to 5 adds caption columns. Any other count adds none, and
        ' the row loop then adds no parameter cells either, so headers and cells stay aligned.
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
        If ShowMainStock = True Then MastList.Columns.Add("Book Stock (Main)", 100, HorizontalAlignment.Right)
        If ShowAltStock = True Then MastList.Columns.Add("Book Stock (Alt)", 100, HorizontalAlignment.Right)
        If ShowSubStock = True Then MastList.Columns.Add("Book Stock (Sub)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        MastList.View = System.Windows.Forms.View.Details : MastList.GridLines = True : MastList.FullRowSelect = True : MastList.MultiSelect = True
        'Column Sorting
        ColumnSorter("ItemsMissingInPST", MastList)
        ' Although named for widths, this array holds the cell texts of one row. Its largest use
        ' is 13 cells (item, group, location, batch, five parameters, three stock columns and
        ' unit), which fits within its 21 slots.
        Dim arrColWidth(20) As String
        ' Companies whose date type equals CompanyDateTypeAD get their dates through
        ' ConvertDateToDisplayDate. All other companies get the filter dates formatted as
        ' dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CompType_Accounts Then : Lbl_Header2.Text = "Date From : " & ConvertDateToDisplayDate(ReportFilters.Item(0)) & " To : " & ConvertDateToDisplayDate(ReportFilters.Item(1)) : Else : Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") : End If
        If AppGlobals.Comp_CompanyDateType = CompType_Accounts Then : Lbl_Header4.Text = "Stock Date As On : " & ConvertDateToDisplayDate(ReportFilters.Item(2)) : Else : Lbl_Header4.Text = "Stock Date As On : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") : End If
        ' Starting at 1 means the first record already shows progress. For example, the first of 4
        ' records sets the bar to 25.
        prgcnt = 1
        Dim tmpITM As ListViewItem : Dim tmpQRY As String
        Dim MRS1 As New ADODB.Recordset
        ' The inner query groups itemparameterdetails rows by item, location, para1 to para5 and
        ' batch, so each group is one combination. Correlated subqueries then fetch its names,
        ' units, stock sums and latest prices, and the outer select filters on the group code.
        tmpQRY = "select * from (" & _
                "select  "
        tmpQRY = tmpQRY & " tb2.itemcode" & _
                ",(select " & ReportFilters.Item(4) & " from master1 where code=tb2.itemcode) as Iname"
        ' The group code is pulled into the inner select so that the outer WHERE can filter on it
        ' by name.
        tmpQRY = tmpQRY & " ,(select parentgrp from master1 where code=tb2.itemcode) as grpcode"
        tmpQRY = tmpQRY & " ,(select m1.name from master1 as m1 where m1.code in (select parentgrp from master1 where code=tb2.itemcode)) as grp"
        ' Every stock subquery matches all eight grouping columns of the outer row, so each sum
        ' covers exactly one combination.
        tmpQRY = tmpQRY & " ,tb2.mastercode1,(select name from master1 where code=tb2.mastercode1) as MCname" & _
                " ,tb2.para1,tb2.para2,tb2.para3,tb2.para4,tb2.para5,tb2.batchno" & _
                " ,(select v1 from master1 where code=tb2.itemcode) as MUnitcode" & _
                " ,(select m1.name from master1 as m1 where m1.code in (select v1 from master1 where code=tb2.itemcode)) as MUnit" & _
                " ,(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
        ' Every stock sum and price lookup is bounded by the stock date from filter item 2,
        ' converted by funcGetStartDate. The vchtype 36 search uses filter items 0 and 1 instead.
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "   ) as Mstockqty"
        ' This second sum covers a different vchtype set with no AdjRecType exclusion. The loop
        ' adds it to the first sum, so both are needed for the balance.
        tmpQRY = tmpQRY & " ,(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (11,4,8,5,6,7,40,41,0)"
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "   ) as Mstockqty1"
        ' The alternate unit comes from master1 column v4 and is summed from altqty, using the
        ' same two vchtype sets as the main quantity.
        tmpQRY = tmpQRY & " ,(select v4 from master1 where code=tb2.itemcode) as Aunitcode" & _
                " ,(select m1.name from master1 as m1 where m1.code in (select v4 from master1 where code=tb2.itemcode)) as AUnit" & _
                " ,(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "  ) as Astockqty "
        tmpQRY = tmpQRY & " ,(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (11,4,8,5,6,7,40,41,0) "
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "  ) as Astockqty1 "
        ' The sub unit comes from master1 column v8 and is summed from subqty in the same way.
        tmpQRY = tmpQRY & " ,(select v8 from master1 where code=tb2.itemcode) as SUnitcode" & _
                " ,(select m1.name from master1 as m1 where m1.code in (select v8 from master1 where code=tb2.itemcode)) as SUnit" & _
                " ,(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "  ) as Sstockqty "
        tmpQRY = tmpQRY & " ,(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (11,4,8,5,6,7,40,41,0) "
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "  ) as Sstockqty1 "

        ' Each price column takes the single newest row (TOP 1 ordered by vchdate descending)
        ' among the listed vchtypes on or before the stock date. It yields NULL when no such row
        ' exists, and the loop then keeps 0.
        tmpQRY = tmpQRY & " ,(select top 1 saleprice1 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (0,2,4,6,8) "
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "  order by vchdate desc) as Sp1  "
        tmpQRY = tmpQRY & " ,(select top 1 saleprice2 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (0,2,4,6,8) "
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "  order by vchdate desc) as Sp2  "
        tmpQRY = tmpQRY & " ,(select top 1 saleprice3 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (0,2,4,6,8) "
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "   order by vchdate desc) as Sp3  "
        tmpQRY = tmpQRY & " ,(select top 1 MRP from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.batchno=tb2.batchno and t2.vchtype in (0,2,4,6,8) "
        tmpQRY = tmpQRY & "  and t2.vchdate <=   " & funcGetStartDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        tmpQRY = tmpQRY & "   order by vchdate desc) as mrp  "

        ' This left join finds, for the same combination, any vchtype 36 row dated within the
        ' filter range. Those conditions sit in the ON clause, so combinations without such a row
        ' still come through, with tb3 columns set to NULL.
        tmpQRY = tmpQRY & " from itemparameterdetails as tb2 left join itemparameterdetails as tb3 on tb2.itemcode=tb3.itemcode" & _
            " and tb2.mastercode1=tb3.mastercode1 and tb2.para1=tb3.para1 and tb2.para2=tb3.para2 and tb2.para3=tb3.para3 and tb2.para4=tb3.para4 and tb2.para5=tb3.para5 and tb2.batchno=tb3.batchno "
        tmpQRY = tmpQRY & " and  tb3.vchtype=36 "
        tmpQRY = tmpQRY & " and tb3.vchdate>=" & funcGetStartDate(CDate(ReportFilters.Item(0)), 0, False) & " and tb3.vchdate <=" & funcGetStartDate(CDate(ReportFilters.Item(1)), 0, False) & ""
        ' Keeping only rows where tb3.itemcode is null turns the join into a "not present" test.
        ' Excluding vchtype 36 from tb2 stops those rows from forming groups of their own.
        tmpQRY = tmpQRY & " where(tb2.vchtype <> 36 And tb3.itemcode Is null) "
        ' Only items whose master1 row has mastertype 6 and these exact b5 to b8 flag values are
        ' considered.
        tmpQRY = tmpQRY & " and tb2.itemcode in (select code from master1 where b5=0 and b6<>0 and b7=0 and b8=0 and mastertype=6)"
        tmpQRY = tmpQRY & " group by tb2.itemcode,tb2.mastercode1,tb2.para1,tb2.para2,tb2.para3,tb2.para4,tb2.para5,tb2.batchno) as v "
        ' The outer filter keeps combinations whose group has mastertype 5, b7 non-zero and V21
        ' equal to 1. Sorting by Iname gives the display order of the rows.
        tmpQRY = tmpQRY & " where grpcode in (select code from master1 where b7<>0 and V21=1 and mastertype=5) order by Iname"
        MRS1 = QueryExecutor.RunSqlQueryReturn(tmpQRY, 1)
        Do While Not MRS1.EOF
            ' Once reportAbort is true, reading stops. Rows already added stay in the list, and
            ' the recordset is still closed below.
            If AppGlobals.reportAbort = True Then Exit Do
            ' For example, the 10th of 40 records sets the bar to 25. The counter advances before
            ' the zero-stock check, so skipped records still count toward progress.
            PrgressBar.Value = (prgcnt / MRS1.RecordCount) * 100 : prgcnt = prgcnt + 1
            ' The cells are cleared on every record so that an optional or null field cannot show
            ' text left over from the previous row.
            arrColWidth(0) = ""
            arrColWidth(1) = ""
            arrColWidth(2) = ""
            arrColWidth(3) = ""
            arrColWidth(4) = ""
            arrColWidth(5) = ""
            arrColWidth(6) = ""
            arrColWidth(7) = ""
            arrColWidth(8) = ""
            arrColWidth(9) = ""
            arrColWidth(10) = ""
            arrColWidth(11) = ""
            arrColWidth(12) = ""
            arrColWidth(13) = ""
            arrColWidth(14) = ""
            arrColWidth(15) = ""
            arrColWidth(16) = ""
            arrColWidth(17) = ""
            arrColWidth(18) = ""
            arrColWidth(19) = ""
            Dim j As Integer = 0

            ' Each balance adds both subquery sums, treating NULL as 0, and then flips the sign.
            ' For example, Mstockqty of -30 and Mstockqty1 of 10 give -20, which is shown as 20.
            Dim CMst As Double = 0
            Dim CAst As Double = 0
            Dim CSst As Double = 0
            If Not IsDBNull(MRS1.Fields("Mstockqty").Value) Then CMst = CMst + MRS1.Fields("Mstockqty").Value
            If Not IsDBNull(MRS1.Fields("Mstockqty1").Value) Then CMst = CMst + MRS1.Fields("Mstockqty1").Value
            If Not IsDBNull(MRS1.Fields("Astockqty").Value) Then CAst = CAst + MRS1.Fields("Astockqty").Value
            If Not IsDBNull(MRS1.Fields("Astockqty1").Value) Then CAst = CAst + MRS1.Fields("Astockqty1").Value
            If Not IsDBNull(MRS1.Fields("Sstockqty").Value) Then CSst = CSst + MRS1.Fields("Sstockqty").Value
            If Not IsDBNull(MRS1.Fields("Sstockqty1").Value) Then CSst = CSst + MRS1.Fields("Sstockqty1").Value
            CMst = CMst * -1
            CAst = CAst * -1
            CSst = CSst * -1

            ' A combination whose main balance is zero gets no row at all, even if its alternate
            ' or sub balance is non-zero. The jump goes straight to MoveNext.
            If CMst = 0 Then GoTo nexrec
            ' j is the next cell index. It advances even when a field is NULL, leaving that cell
            ' blank so the later cells stay under their headers.
            If Not IsDBNull(MRS1.Fields("Iname").Value) Then arrColWidth(j) = MRS1.Fields("Iname").Value
            j = j + 1
            If ReportFilters.Item(6) = "Y" Then
                If Not IsDBNull(MRS1.Fields("grp").Value) Then arrColWidth(j) = MRS1.Fields("grp").Value
                j = j + 1
            End If
            If ReportFilters.Item(5) = "Y" Then
                If Not IsDBNull(MRS1.Fields("MCname").Value) Then arrColWidth(j) = MRS1.Fields("MCname").Value
                j = j + 1
            End If

            ' The raw parameter codes and batch number are kept apart from the displayed names
            ' because the row Tag needs the codes.
            Dim para1Code As String = ""
            Dim para2Code As String = ""
            Dim para3Code As String = ""
            Dim para4Code As String = ""
            Dim para5Code As String = ""
            Dim BatchNameEx As String = ""
            If Not IsDBNull(MRS1.Fields("batchno").Value) Then arrColWidth(j) = MRS1.Fields("batchno").Value
            If Not IsDBNull(MRS1.Fields("batchno").Value) Then BatchNameEx = MRS1.Fields("batchno").Value
            j = j + 1
            ' The displayed cells show names that InvParameter.MasterParameterCode2Name looks up
            ' from the codes. Only as many parameters as the settings define are read, in the same
            ' order as the header columns.
            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                If Not IsDBNull(MRS1.Fields("para1").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para1").Value)
                If Not IsDBNull(MRS1.Fields("para1").Value) Then para1Code = MRS1.Fields("para1").Value
                j = j + 1
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                If Not IsDBNull(MRS1.Fields("para1").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para1").Value)
                If Not IsDBNull(MRS1.Fields("para1").Value) Then para1Code = MRS1.Fields("para1").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para2").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para2").Value)
                If Not IsDBNull(MRS1.Fields("para2").Value) Then para2Code = MRS1.Fields("para2").Value
                j = j + 1
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                If Not IsDBNull(MRS1.Fields("para1").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para1").Value)
                If Not IsDBNull(MRS1.Fields("para1").Value) Then para1Code = MRS1.Fields("para1").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para2").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para2").Value)
                If Not IsDBNull(MRS1.Fields("para2").Value) Then para2Code = MRS1.Fields("para2").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para3").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para3").Value)
                If Not IsDBNull(MRS1.Fields("para3").Value) Then para3Code = MRS1.Fields("para3").Value
                j = j + 1
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                If Not IsDBNull(MRS1.Fields("para1").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para1").Value)
                If Not IsDBNull(MRS1.Fields("para1").Value) Then para1Code = MRS1.Fields("para1").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para2").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para2").Value)
                If Not IsDBNull(MRS1.Fields("para2").Value) Then para2Code = MRS1.Fields("para2").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para3").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para3").Value)
                If Not IsDBNull(MRS1.Fields("para3").Value) Then para3Code = MRS1.Fields("para3").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para4").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para4").Value)
                If Not IsDBNull(MRS1.Fields("para4").Value) Then para4Code = MRS1.Fields("para4").Value
                j = j + 1
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                If Not IsDBNull(MRS1.Fields("para1").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para1").Value)
                If Not IsDBNull(MRS1.Fields("para1").Value) Then para1Code = MRS1.Fields("para1").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para2").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para2").Value)
                If Not IsDBNull(MRS1.Fields("para2").Value) Then para2Code = MRS1.Fields("para2").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para3").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para3").Value)
                If Not IsDBNull(MRS1.Fields("para3").Value) Then para3Code = MRS1.Fields("para3").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para4").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para4").Value)
                If Not IsDBNull(MRS1.Fields("para4").Value) Then para4Code = MRS1.Fields("para4").Value
                j = j + 1
                If Not IsDBNull(MRS1.Fields("para5").Value) Then arrColWidth(j) = InvParameter.MasterParameterCode2Name(MRS1.Fields("para5").Value)
                If Not IsDBNull(MRS1.Fields("para5").Value) Then para5Code = MRS1.Fields("para5").Value
                j = j + 1
            End If

            ' The stock cells are formatted by FormatQty with 2 and are written only for the units
            ' whose columns were added above.
            If ShowMainStock = True Then arrColWidth(j) = FormatQty(CMst, 2) : j = j + 1
            If ShowAltStock = True Then arrColWidth(j) = FormatQty(CAst, 2) : j = j + 1
            If ShowSubStock = True Then arrColWidth(j) = FormatQty(CSst, 2) : j = j + 1
            ' Only the main unit's name is shown, even when the alternate or sub stock columns are
            ' displayed.
            If Not IsDBNull(MRS1.Fields("MUnit").Value) Then arrColWidth(j) = MRS1.Fields("MUnit").Value
            j = j + 1
            ' The first array element becomes the row text, and the remaining elements become its
            ' subitems.
            tmpITM = New ListViewItem(arrColWidth)
            ' These codes are read without a DBNull check and converted to Double for the Tag.
            Dim CGiCode As Double = MRS1.Fields("itemcode").Value
            Dim CGrpCode As Double = MRS1.Fields("grpcode").Value
            Dim CGmCatCode As Double = MRS1.Fields("mastercode1").Value
            Dim CGmPritem As Double = CMst

            Dim CGmAUnit As Double = MRS1.Fields("MUnitcode").Value
            Dim CGaPritem As Double = CAst
            Dim CGaUnit As Double = MRS1.Fields("Aunitcode").Value
            Dim CGsPritem As Double = CSst
            Dim CGsUnit As Double = MRS1.Fields("SUnitcode").Value


            Dim SRate1 As Double = 0
            Dim SRate2 As Double = 0
            Dim SRate3 As Double = 0
            Dim SMRP As Double = 0
            If Not IsDBNull(MRS1.Fields("Sp1").Value) Then SRate1 = MRS1.Fields("Sp1").Value
            If Not IsDBNull(MRS1.Fields("Sp2").Value) Then SRate2 = MRS1.Fields("Sp2").Value
            If Not IsDBNull(MRS1.Fields("Sp3").Value) Then SRate3 = MRS1.Fields("Sp3").Value
            If Not IsDBNull(MRS1.Fields("mrp").Value) Then SMRP = MRS1.Fields("mrp").Value
            Dim GBatchName As String = BatchNameEx
            Dim GiPara1 As String = para1Code
            Dim GiPara2 As String = para2Code
            Dim GiPara3 As String = para3Code
            Dim GiPara4 As String = para4Code
            Dim GiPara5 As String = para5Code
            ' The net-rate fields stay empty, and both dates are the books-from date, because this
            ' report has no such filters to pass on.
            Dim NetRateType As String = ""
            Dim NetRateTypeName As String = ""
            Dim FromDate As Date = AppGlobals.Comp_BooksFrom
            Dim tmpdate As Date = AppGlobals.Comp_BooksFrom
            ' The Tag begins with the marker "ParameterItemWise", followed by 13 values: the item,
            ' group and location codes, then each unit's balance with its unit code, then MRP and
            ' three sale prices. Every value ends with a semicolon, so readers depend on these
            ' positions.
            tmpITM.Tag = "ParameterItemWise" & ";" & CGiCode & ";" & CGrpCode & ";" & CGmCatCode & ";" & CGmPritem & ";" & CGmAUnit & ";" & CGaPritem & ";" & CGaUnit & ";" & CGsPritem & ";" & CGsUnit & ";" & SMRP & ";" & SRate1 & ";" & SRate2 & ";" & SRate3 & ";"
            ' Ten more fields follow: the batch, para1 to para5 codes, the net-rate type, the two
            ' dates and the net-rate type name.
            tmpITM.Tag = tmpITM.Tag & GBatchName & ";" & GiPara1 & ";" & GiPara2 & ";" & GiPara3 & ";" & GiPara4 & ";" & GiPara5 & ";" & NetRateType & ";" & FromDate & ";" & tmpdate & ";" & NetRateTypeName & ";"
            MastList.Items.Add(tmpITM)
nexrec:
            MRS1.MoveNext()
        Loop
        ' The recordset is closed once the loop ends, whether it reached EOF or stopped on
        ' reportAbort.
        MRS1.Close()
        End If
        ' This runs on both paths. After a full build it also leaves reportAbort true and hides
        ' the progress bar.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub
#End Region
End Class
