' Builds the Job Work Out report into a ListView from the filter values the caller passes in, then
' leaves the shared report flags set and the progress bar hidden. When ReportFilters(9) is "N" it
' reads voucher lines from tran2 into fixed columns. Otherwise, if parameter details are enabled
' in the inventory settings, it picks one or more parameterconfig rows and, for each of them, adds
' parameter columns and reads itemparameterdetails. Both paths print a voucher's date, number,
' type and party only on its first line, sum quantity and amount into Throw_Total_Footer by column
' index, and advance the progress bar per row. A call made while RefreshReport is checked and
' ReportReload is already True does not rebuild the list, and rows are read only while
' AppGlobals.reportAbort is False.
Imports System.Data.SQLite
Imports ADODB

Partial Public Class MixReport2

    ''' <summary>
    ''' Fills MastList and the header labels from ReportFilters. The slots read are 0 for the scope
    ''' (ONE, ALL, GROUP, SELECTED or CATEGORY), 1 for the group name, 2 for the item or category
    ''' name, 3 for the series name, 4 and 5 for the date bounds, 7 "Y" for Price and Amount, 8 "Y"
    ''' for a wider voucher filter, and 9 "N" for the tran2 layout. Throw_Total_Footer is indexed by
    ''' column and never resized here, so it must already have a slot for the last totalled column.
    ''' </summary>
    Public Sub loadJobworkout(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Shared settings and services are held in locals. RS_InvParameterDet decides whether the
        ' parameter layout runs at all and, for ALL or SELECTED, how many parameter columns it
        ' shows.
        Dim RS_InvParameterDet As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = InventorySettings
        Dim I_ExecuteQuery As GALRAZO.ExecuteQuery = QueryExecutor
        Dim I_MasterConfig As GALRAZO.MasterConfig = MasterSettings
        Dim I_MasterService As GALRAZO.MasterService = MasterData
        ' i is the 1-based row counter used for the progress percentage; it restarts at 1 for
        ' every recordset read.
        Dim i As Integer

        Dim strSQLQuery As String
        Dim j As Object
        Dim Item As System.Windows.Forms.ListViewItem
        ' itemData holds one row's cell texts. It is resized to Columns.Count plus one slot once
        ' the columns exist, because ReDim takes the upper bound: nine columns give slots 0 to 9.
        Dim itemData(0) As String
        ' itemindex walks across itemData while a row is built, and the same index selects the
        ' matching Throw_Total_Footer slot.
        Dim itemindex As Integer
        Dim RsTemp As ADODB.Recordset
        ' vchcode holds the previous row's voucher code. It starts at -1 so that a first row with
        ' any other code prints its voucher header cells.
        Dim vchcode As Long
        Dim ParaGrouip As String
        ' udtMasterItemGrp holds the item group settings whose ParameterConfigType chooses between
        ' the common and the group's own parameter configuration.
        Dim udtMasterItemGrp As MasterConfig.udtMasterItemGrp
        ' With RefreshReport checked, a call that finds ReportReload already True only sets the
        ' shared flags and hides the progress bar; the list, labels and totals are left as they
        ' are.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded here sends the next call with RefreshReport checked
            ' into the branch above.
            ReportReload = True

            '====== LableHading text ========
            LableHading.Text = "Job Work Out"
            '=============================================================================================
            '================== Add Column Name and Saving Filter Value ==================================
            MastList.Items.Clear()
            ' Columns are cleared together with the items because each layout below adds its own
            ' columns, and cell and total indexes are counted from column 0.
            MastList.Columns.Clear()
            MastList.Refresh()
            ' LblToMasterSet receives the header labels, the footer labels and the totals array
            ' before any column is built. The tran2 layout calls it again once its query text is
            ' ready, and the parameter layout calls it once per configuration row.
            Call LblToMasterSet(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' A slot 9 value of "N" chooses the tran2 layout, which has seven fixed columns, or
            ' nine when slot 7 is "Y". Any other value goes to the parameter layout.
            If ReportFilters(9) = "N" Then ' With Item details
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                MastList.Columns.Add("Type", 80, HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
                ' Price and Amount columns exist only when slot 7 is "Y". The row code below fills
                ' Amount and its total only under the same test.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' ExcelRowSetup gets the report key and the list once the columns for this layout
                ' are final.
                Call ExcelRowSetup("jobworkout", MastList)
                '**************************************************
                ReDim itemData(MastList.Columns.Count)
                itemindex = 0
                ' Reads one row per tran2 line, with v145 aliased as v1 and shown as quantity, and
                ' v151 shown as amount. Subqueries fetch the item name, the party name through the
                ' voucher's tran1 v1, and the unit name through v4.
                strSQLQuery = "select dated,vchcode,vchtype,vchno,mastercode1,v145 as v1,v151,srno,seriescode,"
                strSQLQuery = strSQLQuery & "(select Name from master1 where code=tran2.mastercode1) as Iname,(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName,"
                strSQLQuery = strSQLQuery & "(select name from master1 as m where m.code=tran2.v4) as unit from tran2"
                ' Only voucher types 11, 4, 13 and 39 are read. The text ends with "and", so one
                ' of the two voucher conditions below has to follow, and each branch appends one.
                strSQLQuery = strSQLQuery & " where vchtype in(11,4,13,39) and "
                ' With slot 8 set to "Y", the tran1 condition also accepts matissrectype 9
                ' alongside 11 for type 11 or 0. Otherwise only matissrectype 11 with type 11 or 0
                ' is taken. Both cases also take matissrectype 12 with type 11.
                If ReportFilters(8) = "Y" Then
                    strSQLQuery = strSQLQuery & " vchcode in(select vchcode from tran1 as t where ((t.matissrectype in(11,9) and t.type=11) or (t.matissrectype in(11,9) and t.type=0) or (t.matissrectype in(12) and t.type in(11))))  "
                Else
                    strSQLQuery = strSQLQuery & " vchcode in(select vchcode from tran1 as t where (t.matissrectype in(11) and t.type in(11,0)) or (t.matissrectype in(12) and t.type in(11)))  "
                End If
                ' The scope in slot 0 narrows mastercode1. ONE keeps the named item, GROUP keeps
                ' items whose parentgrp is the named group, SELECTED keeps the codes in
                ' SelectedMaster(1), and CATEGORY keeps the items listed in mastercategory for the
                ' named category. ALL, or any other value, adds no condition.
                If ReportFilters(0) = "ONE" Then
                    strSQLQuery = strSQLQuery & " and mastercode1 in (" & I_MasterService.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                ElseIf ReportFilters(0) = "ALL" Then
                    strSQLQuery = strSQLQuery & " "
                ElseIf ReportFilters(0) = "GROUP" Then
                    strSQLQuery = strSQLQuery & " and mastercode1 in (select code from master1 as m where m.parentgrp=" & I_MasterService.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' SelectedMaster(1) is placed between the brackets as it stands, so it must
                    ' already be a comma-separated list of codes such as 12,15,40.
                    strSQLQuery = strSQLQuery & " and mastercode1 in (" & SelectedMaster(1) & ")"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    strSQLQuery = strSQLQuery & " and mastercode1 in (select mastercode from mastercategory where catecode=" & I_MasterService.MasterName2Code(ReportFilters(2), 121, 0) & " )"
                End If
                ' The literal "--All Series--" skips the series condition; any other text is
                ' turned into a series code and matched exactly.
                If ReportFilters(3) = "--All Series--" Then
                    strSQLQuery = strSQLQuery & ""
                Else
                    strSQLQuery = strSQLQuery & " and seriescode = " & I_MasterService.MasterSeriesName2Code(ReportFilters(3), 11) & " "
                End If
                ' Both date bounds are inclusive. They are read from slots 4 and 5 through CDate,
                ' so those slots must hold text that CDate can parse.
                strSQLQuery = strSQLQuery & " and dated >= " & SqlDateFunc(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & SqlDateFunc(CDate(ReportFilters(5)), 0, False) & "  "
                ' Grouping on every selected column without aggregates leaves one row per distinct
                ' line, and srno keeps separate lines apart. The ordering by date, voucher number
                ' and srno matters because the header blanking below compares each row only with
                ' the row before it.
                strSQLQuery = strSQLQuery & " group by dated,vchcode,vchtype,vchno,mastercode1,v145,v151,srno,seriescode,v4 order by dated,vchno,srno"
                '*****************************************************************
                Call LblToMasterSet(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                ' The first header label shows the scope and the name taken from the same slot the
                ' query used.
                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "Item Name   : All"
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Item Name   : Selected"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
                End If
                ' The series label shows slot 3 as given, including "--All Series--".
                Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
                ' Header dates follow the company calendar: StrDateFunc for the Nepali setting,
                ' otherwise day-month-year with a two-digit day and month.
                If AppGlobals.Comp_CompanyDateType = CalenderType_Nepali Then
                    Lbl_Header5.Text = "From : " & StrDateFunc(ReportFilters(4)) & " To : " & StrDateFunc(ReportFilters(5))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
                End If
                '*******************************************************************************
                vchcode = -1
                RsTemp = New ADODB.Recordset
                ' The query runs with 1, and the returned recordset is read forward until EOF. It
                ' stays open after the loop and is closed at ReportDone.
                RsTemp = I_ExecuteQuery.RunSqlQueryReturn(strSQLQuery, 1)
                i = 1
                Do While Not RsTemp.EOF
                    ' reportAbort is tested before each row. ReportDone leaves it True, so the
                    ' caller has to clear it before a new run or this loop ends before the first
                    ' row.
                    If AppGlobals.reportAbort = True Then
                        Exit Do
                    End If
                    ' Percent done comes from the row counter over the record count. With 8
                    ' records, row 1 gives 12.5, which is stored as 12, and row 8 gives 100.
                    PrgressBar.Value = (i / RsTemp.RecordCount) * 100
                    i = i + 1
                    ' Every cell is blanked first, so a cell this row leaves unset keeps no text
                    ' from the previous row.
                    For j = 0 To MastList.Columns.Count - 1
                        itemData(j) = ""
                    Next
                    ' Only a row whose vchcode differs from the previous row's gets the date,
                    ' number, type and party. Further rows of the same voucher keep those four
                    ' cells blank.
                    If vchcode <> RsTemp.Fields("vchcode").Value Then
                        If AppGlobals.Comp_CompanyDateType = CalenderType_Nepali Then
                            itemData(0) = StrDateFunc(RsTemp.Fields("dated").Value)
                        Else
                            itemData(0) = Format(RsTemp.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        itemData(1) = Trim(RsTemp.Fields("vchno").Value)
                        ' The numeric voucher type is shown as its short name from the master
                        ' service.
                        itemData(2) = I_MasterService.Vchtype2ShortName(CLng(RsTemp.Fields("vchtype").Value))
                        ' A null party name leaves the cell blank.
                        If Not IsDBNull(RsTemp.Fields("AccountName").Value) Then itemData(3) = RsTemp.Fields("AccountName").Value
                        itemindex = 4
                        ' The item name always goes in cell 4; quantity, unit, price and amount
                        ' follow from cell 5 on.
                        itemData(itemindex) = RsTemp.Fields("Iname").Value
                        itemindex = itemindex + 1
                        ' A negative quantity is shown and totalled as its positive value, and the
                        ' price is the amount divided by that positive quantity. For example, v1 =
                        ' -4 with v151 = 100 gives a quantity of 4 and 25 in the cell after Unit.
                        If RsTemp.Fields("v1").Value < 0 Then
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v1").Value * -1, 2)
                            ' An empty total slot is seeded with 0 so that CDbl can read it. Slot
                            ' 5 goes from empty to 0 and then to 4, and becomes 6.5 after a
                            ' further line of 2.5.
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(RsTemp.Fields("v1").Value * -1), 2)
                            itemindex = itemindex + 1
                            ' A null unit name leaves the Unit cell blank, but the index still
                            ' moves on so the price lands in its own cell.
                            If Not IsDBNull(RsTemp.Fields("unit").Value) Then itemData(itemindex) = RsTemp.Fields("unit").Value
                            itemindex = itemindex + 1
                            ' The price cell is computed but never totalled, so its footer slot is
                            ' left as LblToMasterSet left it.
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v151").Value / (RsTemp.Fields("v1").Value * -1), 2)
                            itemindex = itemindex + 1
                        Else
                            ' A zero or positive quantity is shown and totalled unchanged, and the
                            ' price is the amount over it.
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(RsTemp.Fields("v1").Value), 2)
                            itemindex = itemindex + 1
                            If Not IsDBNull(RsTemp.Fields("unit").Value) Then itemData(itemindex) = RsTemp.Fields("unit").Value
                            itemindex = itemindex + 1
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v151").Value / RsTemp.Fields("v1").Value, 2)
                            itemindex = itemindex + 1
                        End If
                        ' Amount and its running total are added only when the Price and Amount
                        ' columns exist. With Qty at 5, Unit at 6 and Price at 7, Amount lands in
                        ' slot 8.
                        If ReportFilters(7) = "Y" Then
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v151").Value, 2)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(RsTemp.Fields("v151").Value), 2)
                            itemindex = itemindex + 1
                        End If
                    Else
                        ' A further line of the same voucher: the four header cells stay blank,
                        ' while the item, quantity, unit, price and amount are filled and totalled
                        ' exactly as on the voucher's first line.
                        itemData(0) = ""
                        itemData(1) = ""
                        itemData(2) = ""
                        itemData(3) = ""
                        itemindex = 4
                        '*********************************************************
                        itemData(itemindex) = RsTemp.Fields("Iname").Value
                        itemindex = itemindex + 1
                        ' Same sign rule as the first line: the quantity is made positive before
                        ' it is shown, totalled and used as the price divisor.
                        If RsTemp.Fields("v1").Value < 0 Then
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(RsTemp.Fields("v1").Value * -1), 2)
                            itemindex = itemindex + 1
                            If Not IsDBNull(RsTemp.Fields("unit").Value) Then itemData(itemindex) = RsTemp.Fields("unit").Value
                            itemindex = itemindex + 1
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v151").Value / (RsTemp.Fields("v1").Value * -1), 2)
                            itemindex = itemindex + 1
                        Else
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(RsTemp.Fields("v1").Value), 2)
                            itemindex = itemindex + 1
                            If Not IsDBNull(RsTemp.Fields("unit").Value) Then itemData(itemindex) = RsTemp.Fields("unit").Value
                            itemindex = itemindex + 1
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v151").Value / RsTemp.Fields("v1").Value, 2)
                            itemindex = itemindex + 1
                        End If
                        ' Amount for a further line is totalled into the same slot as on the first
                        ' line, so the footer sums every line of every voucher.
                        If ReportFilters(7) = "Y" Then
                            itemData(itemindex) = Fix_g(RsTemp.Fields("v151").Value, 2)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(RsTemp.Fields("v151").Value), 2)
                            itemindex = itemindex + 1
                        End If
                    End If
                    ' Stored after the row is built, so the next row is compared against this
                    ' voucher.
                    vchcode = CLng(RsTemp.Fields("vchcode").Value)
                    ' ListViewItem takes the texts in order: slot 0 becomes the item text and the
                    ' rest become subitems.
                    Item = New ListViewItem(itemData)
                    ' The tag packs the voucher code, series code and voucher type, each followed
                    ' by a semicolon. Voucher 125 of series 3 and type 11 gives 125;3;11;.
                    Item.Tag = RsTemp.Fields("Vchcode").Value & ";" & RsTemp.Fields("seriescode").Value & ";" & RsTemp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item)
                    RsTemp.MoveNext()
                Loop
            Else ' default
                ' Parameter layout. The header labels are set first, so they are filled even when
                ' parameter details turn out to be disabled and the list is left without columns
                ' or rows.
                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "Item Name   : All"
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Item Name   : Selected"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
                End If
                Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
                If AppGlobals.Comp_CompanyDateType = CalenderType_Nepali Then
                    Lbl_Header5.Text = "From : " & StrDateFunc(ReportFilters(4)) & " To : " & StrDateFunc(ReportFilters(5))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
                End If

                ' The item group's settings are loaded for ONE, GROUP and CATEGORY. ALL and
                ' SELECTED skip this step because they use the common configuration row.
                If RS_InvParameterDet.ParameterDetails Then
                    If ReportFilters(0) = "ONE" Then
                        ' For ONE, the item's code is turned into its parent group code before the
                        ' group settings are loaded.
                        udtMasterItemGrp = I_MasterConfig.LoadItemGrpMaster(I_MasterService.MasterCode2ParGrpCode(I_MasterService.MasterName2Code(ReportFilters(2), 6, 0)))
                    ElseIf ReportFilters(0) = "GROUP" Then
                        ' For GROUP, the named group's code is loaded directly.
                        udtMasterItemGrp = I_MasterConfig.LoadItemGrpMaster(I_MasterService.MasterName2Code(ReportFilters(1), 5, 0))
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        ' A category has no group of its own: the group of its items is loaded, one
                        ' keeping its own configuration before one using the common one.
                        RsTemp = AccountingVoucherUDT.RunParamQuery("select m.parentgrp from master1 as m, master1 as g where g.code=m.parentgrp and m.code in (select mastercode from mastercategory where catecode = ?) order by g.v21 desc", New Object() {I_MasterService.MasterName2Code(ReportFilters(2), 121, 0)})
                        ' Only the first group returned is used. If the category has no items, no
                        ' group is loaded here.
                        If Not RsTemp.EOF Then udtMasterItemGrp = I_MasterConfig.LoadItemGrpMaster(RsTemp.Fields("parentgrp").Value)
                        ' Closed before RsTemp is reused for the configuration query.
                        RsTemp.Close()
                    End If
                    ' itemgrpcode -1 selects the common parameter configuration. A group whose
                    ' ParameterConfigType is not 0 uses its own configuration row instead.
                    If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
                        ParaGrouip = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
                    ElseIf ReportFilters(0) = "GROUP" Then
                        If udtMasterItemGrp.ParameterConfigType = 0 Then
                            ParaGrouip = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            ' GROUP with its own configuration looks up parameterconfig by the
                            ' group's code.
                            ParaGrouip = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & I_MasterService.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                        End If
                    ElseIf ReportFilters(0) = "ONE" Then
                        If udtMasterItemGrp.ParameterConfigType = 0 Then
                            ParaGrouip = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            ' ONE with its own configuration matches the item's parent group
                            ' through a subquery.
                            ParaGrouip = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & I_MasterService.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                        End If
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        If udtMasterItemGrp.ParameterConfigType = 0 Then
                            ParaGrouip = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            ' CATEGORY with its own configuration matches every parent group of
                            ' the category's items, so several configuration rows can come back.
                            ParaGrouip = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code in (select mastercode from mastercategory where catecode = " & I_MasterService.MasterName2Code(ReportFilters(2), 121, 0) & "))"
                        End If
                    End If
                    RsTemp = New ADODB.Recordset
                    ' Opens the configuration rows. RsTemp stays on the current row while the item
                    ' query for that row is read, because the cell code reads its
                    ' numberofparameter.
                    RsTemp = I_ExecuteQuery.RunSqlQueryReturn(ParaGrouip, 1)
                    ' Each configuration row returned appends a full set of columns and runs the
                    ' item query once more, adding its rows to the same list.
                    Do While Not RsTemp.EOF
                        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                        MastList.Columns.Add("Type", 80, HorizontalAlignment.Center)
                        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
                        ' ALL and SELECTED take the parameter count from the inventory settings
                        ' and the labels from the configuration row. The other scopes take both
                        ' from the row. Headers read as P1(label), and a count outside 1 to 5 adds
                        ' no parameter columns.
                        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
                            If RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 1 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 2 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & RsTemp.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 3 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & RsTemp.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & RsTemp.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 4 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & RsTemp.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & RsTemp.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P4(" & RsTemp.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 5 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & RsTemp.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & RsTemp.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P4(" & RsTemp.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P5(" & RsTemp.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            End If
                        Else
                            ' The row's numberofparameter decides how many of p1 to p5 become
                            ' columns, from P1 up.
                            If RsTemp.Fields("numberofparameter").Value = 1 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf RsTemp.Fields("numberofparameter").Value = 2 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & RsTemp.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf RsTemp.Fields("numberofparameter").Value = 3 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & RsTemp.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & RsTemp.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf RsTemp.Fields("numberofparameter").Value = 4 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & RsTemp.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & RsTemp.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P4(" & RsTemp.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf RsTemp.Fields("numberofparameter").Value = 5 Then
                                MastList.Columns.Add("P1(" & RsTemp.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & RsTemp.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & RsTemp.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P4(" & RsTemp.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P5(" & RsTemp.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            End If
                        End If
                        ' Quantity and unit follow the parameter columns, so their index is 5 plus
                        ' the parameter count. With 2 parameters, Qty is 7, Unit is 8, the price
                        ' cell is 9 and Amount is 10.
                        MastList.Columns.Add("Qty. ", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
                        If ReportFilters(7) = "Y" Then
                            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                        End If
                        MastList.View = View.Details
                        MastList.GridLines = True
                        MastList.FullRowSelect = True
                        ' Called once per configuration row, each time with the columns as they
                        ' stand after that row's additions.
                        Call ExcelRowSetup("jobworkout", MastList)
                        '**************************************************
                        ReDim itemData(MastList.Columns.Count)
                        itemindex = 0
                        ' Reads itemparameterdetails, with mainqty as v1 and v5 as v151. It also
                        ' fetches the voucher's series from tran1, the five stored parameter
                        ' codes, the item and party names, and the unit name reached through the
                        ' item's own v1 in master1.
                        strSQLQuery = " select dated,vchcode,vchtype,vchno,itemcode,(select seriescode from tran1 as t where t.vchcode=itemparameterdetails.vchcode) as series,mainqty as v1,v5 as v151,itemsrno,para1 as p1,para2 as p2,para3 as p3,para4 as p4,para5 as p5,(select Name from master1 where code=itemparameterdetails.itemcode) as Iname,(select Name from master1 where code=itemparameterdetails.mastercode2)  as AccountName,"
                        strSQLQuery = strSQLQuery & " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6)) as unit from itemparameterdetails where vchtype in(11,4,13,39) and "
                        ' Same voucher condition as the tran2 layout, with slot 8 widening it in
                        ' the same way.
                        If ReportFilters(8) = "Y" Then
                            strSQLQuery = strSQLQuery & " vchcode in(select vchcode from tran1 as t where ((t.matissrectype in(11,9) and t.type=11) or (t.matissrectype in(11,9) and t.type=0) or (t.matissrectype in(12) and t.type in(11))))  "
                        Else
                            strSQLQuery = strSQLQuery & " vchcode in(select vchcode from tran1 as t where (t.matissrectype in(11) and t.type in(11,0)) or (t.matissrectype in(12) and t.type in(11)))  "
                        End If
                        ' Scope filters apply to itemcode here and use the same name lookups as
                        ' the tran2 layout.
                        If ReportFilters(0) = "ONE" Then
                            strSQLQuery = strSQLQuery & " and itemcode in (" & I_MasterService.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                        ElseIf ReportFilters(0) = "ALL" Then
                            strSQLQuery = strSQLQuery & " "
                        ElseIf ReportFilters(0) = "GROUP" Then
                            strSQLQuery = strSQLQuery & " and itemcode in (select code from master1 as m where m.parentgrp=" & I_MasterService.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                        ElseIf ReportFilters(0) = "SELECTED" Then
                            strSQLQuery = strSQLQuery & " and itemcode in (" & SelectedMaster(1) & ")"
                        ElseIf ReportFilters(0) = "CATEGORY" Then
                            strSQLQuery = strSQLQuery & " and itemcode in (select mastercode from mastercategory where catecode=" & I_MasterService.MasterName2Code(ReportFilters(2), 121, 0) & " )"
                        End If
                        If ReportFilters(3) = "--All Series--" Then
                            strSQLQuery = strSQLQuery & ""
                        Else
                            ' The series condition compares the seriescode column in the outer
                            ' query, while the row tag below uses the series fetched from tran1.
                            strSQLQuery = strSQLQuery & " and seriescode = " & I_MasterService.MasterSeriesName2Code(ReportFilters(3), 11) & " "
                        End If
                        ' Inclusive date bounds, as in the tran2 layout.
                        strSQLQuery = strSQLQuery & " and dated >= " & SqlDateFunc(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & SqlDateFunc(CDate(ReportFilters(5)), 0, False) & "  "
                        ' The grouping includes the parameter codes, so lines that differ only in
                        ' parameters stay separate rows. They are ordered by date, voucher number
                        ' and itemsrno.
                        strSQLQuery = strSQLQuery & "  group by dated,vchcode,vchtype,vchno,itemcode,mainqty,v5,itemsrno,mastercode2,para1,para2,para3,para4,para5 order by dated,vchno,itemsrno"
                        '*****************************************************************
                        Call LblToMasterSet(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                        ' Reset for each configuration row, so the first row of each pass prints
                        ' its voucher header.
                        vchcode = -1
                        ' A new Rs1 per configuration row leaves RsTemp positioned on the row
                        ' whose parameter count the cells must match.
                        Dim Rs1 As New ADODB.Recordset
                        Rs1 = I_ExecuteQuery.RunSqlQueryReturn(strSQLQuery, 1)
                        i = 1
                        Do While Not Rs1.EOF
                            If AppGlobals.reportAbort = True Then
                                ' Rs1 is closed here because ReportDone closes only RsTemp. The
                                ' jump leaves both loops at once.
                                Rs1.Close()
                                GoTo ReportDone
                            End If
                            ' Progress restarts for each configuration row and runs from the first
                            ' row to 100 over that pass's record count.
                            PrgressBar.Value = (i / Rs1.RecordCount) * 100
                            i = i + 1
                            For j = 0 To MastList.Columns.Count - 1
                                itemData(j) = ""
                            Next
                            ' Header cells are printed only when the voucher changes from the
                            ' previous row of this pass.
                            If vchcode <> Rs1.Fields("vchcode").Value Then
                                If AppGlobals.Comp_CompanyDateType = CalenderType_Nepali Then
                                    itemData(0) = StrDateFunc(Rs1.Fields("dated").Value)
                                Else
                                    itemData(0) = Format(Rs1.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                itemData(1) = Trim(Rs1.Fields("vchno").Value)
                                itemData(2) = I_MasterService.Vchtype2ShortName(CLng(Rs1.Fields("vchtype").Value))
                                ' A null party name leaves the cell blank.
                                If Not IsDBNull(Rs1.Fields("AccountName").Value) Then itemData(3) = Rs1.Fields("AccountName").Value
                                itemindex = 4
                                itemData(itemindex) = Rs1.Fields("Iname").Value
                                itemindex = itemindex + 1
                                '==================== -------------------------------================================
                                If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
                                    If RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 1 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 2 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 3 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 4 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p4").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 5 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p4").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p5").Value)
                                        itemindex = itemindex + 1
                                    End If
                                Else
                                    ' For the other scopes the count comes from the current
                                    ' configuration row in RsTemp, which the outer loop has not
                                    ' yet advanced.
                                    If RsTemp.Fields("numberofparameter").Value = 1 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RsTemp.Fields("numberofparameter").Value = 2 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RsTemp.Fields("numberofparameter").Value = 3 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RsTemp.Fields("numberofparameter").Value = 4 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p4").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RsTemp.Fields("numberofparameter").Value = 5 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p4").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p5").Value)
                                        itemindex = itemindex + 1
                                    End If
                                End If
                                '==================== -------------------------------================================
                                If Rs1.Fields("v1").Value < 0 Then
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v1").Value * -1, 2)
                                    ' The totals slot moves with the parameter count, so
                                    ' Throw_Total_Footer must reach index 5 plus the count plus 3
                                    ' when Amount is shown.
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(Rs1.Fields("v1").Value * -1), 2)
                                    itemindex = itemindex + 1
                                    ' A null unit name leaves the cell blank; the index still
                                    ' advances.
                                    If Not IsDBNull(Rs1.Fields("unit").Value) Then itemData(itemindex) = Rs1.Fields("unit").Value
                                    itemindex = itemindex + 1
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v151").Value / (Rs1.Fields("v1").Value * -1), 2)
                                    itemindex = itemindex + 1
                                Else
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(Rs1.Fields("v1").Value), 2)
                                    itemindex = itemindex + 1
                                    If Not IsDBNull(Rs1.Fields("unit").Value) Then itemData(itemindex) = Rs1.Fields("unit").Value
                                    itemindex = itemindex + 1
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v151").Value / Rs1.Fields("v1").Value, 2)
                                    itemindex = itemindex + 1
                                End If
                                ' Amount and its total appear only when the Price and Amount
                                ' columns exist.
                                If ReportFilters(7) = "Y" Then
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v151").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(Rs1.Fields("v151").Value), 2)
                                    itemindex = itemindex + 1
                                End If
                            Else
                                ' A further line of the same voucher: the header cells stay blank,
                                ' while item, parameter and figure cells are filled and totalled
                                ' as on the first line.
                                itemData(0) = ""
                                itemData(1) = ""
                                itemData(2) = ""
                                itemData(3) = ""
                                itemindex = 4
                                '*********************************************************
                                itemData(itemindex) = Rs1.Fields("Iname").Value
                                itemindex = itemindex + 1
                                '==================== -------------------------------================================
                                If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
                                    If RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 1 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 2 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 3 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 4 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p4").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RS_InvParameterDet.udtInvParameterDet.NumberofParameter = 5 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p4").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p5").Value)
                                        itemindex = itemindex + 1
                                    End If
                                Else
                                    ' Same per-row count as the first line, read from the current
                                    ' configuration row.
                                    If RsTemp.Fields("numberofparameter").Value = 1 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RsTemp.Fields("numberofparameter").Value = 2 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RsTemp.Fields("numberofparameter").Value = 3 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RsTemp.Fields("numberofparameter").Value = 4 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p4").Value)
                                        itemindex = itemindex + 1
                                    ElseIf RsTemp.Fields("numberofparameter").Value = 5 Then
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p1").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p2").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p3").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p4").Value)
                                        itemindex = itemindex + 1
                                        itemData(itemindex) = I_MasterService.MasterParameterCode2Name(Rs1.Fields("p5").Value)
                                        itemindex = itemindex + 1
                                    End If
                                End If
                                '==================== -------------------------------================================
                                If Rs1.Fields("v1").Value < 0 Then
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(Rs1.Fields("v1").Value * -1), 2)
                                    itemindex = itemindex + 1
                                    If Not IsDBNull(Rs1.Fields("unit").Value) Then itemData(itemindex) = Rs1.Fields("unit").Value
                                    itemindex = itemindex + 1
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v151").Value / (Rs1.Fields("v1").Value * -1), 2)
                                    itemindex = itemindex + 1
                                Else
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(Rs1.Fields("v1").Value), 2)
                                    itemindex = itemindex + 1
                                    If Not IsDBNull(Rs1.Fields("unit").Value) Then itemData(itemindex) = Rs1.Fields("unit").Value
                                    itemindex = itemindex + 1
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v151").Value / Rs1.Fields("v1").Value, 2)
                                    itemindex = itemindex + 1
                                End If
                                ' Amount is totalled into the same slot for every line of every
                                ' voucher in this pass.
                                If ReportFilters(7) = "Y" Then
                                    itemData(itemindex) = Fix_g(Rs1.Fields("v151").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = Fix_g(CDbl(Throw_Total_Footer(itemindex)) + CDbl(Rs1.Fields("v151").Value), 2)
                                    itemindex = itemindex + 1
                                End If
                            End If
                            ' Stored after the row is built, so the next row is compared against
                            ' this voucher.
                            vchcode = CLng(Rs1.Fields("vchcode").Value)
                            Item = New ListViewItem(itemData)
                            ' The tag uses the series fetched from tran1, in the form voucher
                            ' code;series;voucher type;.
                            Item.Tag = Rs1.Fields("Vchcode").Value & ";" & Rs1.Fields("series").Value & ";" & Rs1.Fields("vchtype").Value & ";"
                            MastList.Items.Add(Item)
                            Rs1.MoveNext()
                        Loop
                        ' Rs1 is closed before the loop moves to the next configuration row.
                        Rs1.Close()
                        ' Advancing RsTemp starts the next pass, which adds its own columns and
                        ' rows.
                        RsTemp.MoveNext()
                    Loop
                End If
            End If
        End If
' Reached after either layout, after the no-rebuild branch, and by the abort jump.
ReportDone:
        ' RsTemp is closed only if it is still open. The CATEGORY lookup closes its own recordset,
        ' and the no-rebuild branch never opens one.
        If RsTemp IsNot Nothing AndAlso RsTemp.State = ADODB.ObjectStateEnum.adStateOpen Then RsTemp.Close()
        ' Both shared flags are left True on every exit and the progress bar is hidden. DoEvents
        ' lets the form process pending messages before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
