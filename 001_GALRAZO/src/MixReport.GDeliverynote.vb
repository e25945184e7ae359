' Builds a columnar delivery-note report in a ListView. Each row covers one voucher, one item and
' one first-parameter value, with one quantity column per third-parameter value and a running
' footer total per column. The single method reads the filter choices by position from
' ReportFilters and picks the item-group parameter configuration. It then creates the fixed and
' parameter columns and walks type 11 vouchers in the date range, then their items and their
' distinct para1 values, running one sum query per cell. Column order and the order in which
' Values is filled must stay in step, footer totals accumulate by column index in the caller's
' Throw_Total_Footer array, and AppGlobals flags carry abort and completion state between calls.
Partial Public Class MixReport

    ''' <summary>
    ''' Acts as a toggle: when the refresh box is checked and ReportReload is already True, a call
    ''' only stops the report; otherwise it sets ReportReload and rebuilds everything. ReportFilters
    ''' is read by position: 0 is the item scope, 1 the item group name, 2 the item or category
    ''' name, 3 the MC scope, 4 the MC group name, 5 the MC name, and 6 and 7 the from and to dates.
    ''' Throw_Total_Footer is indexed by the same positions as the row cells, so it needs an entry
    ''' for every column written.
    ''' </summary>
    Sub GDeliverynote(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
    ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
    ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
    ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ItemParameterConfig As ConfigurationInfo.udtInvParameterSetting
        Dim ItemGrpSrv As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim RecordCounter As Long

        Const ColoumnWidth As Integer = 100
        Dim SQLQuery As String
        Dim ItemGroupCode As Long
        Dim ItemGroupMasterMaster As MasterConfig.udtMasterItemGrp
        Dim Qry As String
        Dim mastrs As ADODB.Recordset
        Dim tmpcode As Long
        Dim TotalColoumns As Long
        Dim Values() As String
        Dim Lst As ListViewItem
        Dim SubQueryOne As String
        Dim SubQueryTwo As String
        Dim SubQueryThree As String
        Dim Qty As Double
        Dim ParentQty As Double
        Dim tsrs As ADODB.Recordset
        Dim tmpcode1 As Integer
        Dim ParentItemGuid As String
        Dim instrs As Object
        Dim rtrs As ADODB.Recordset
        Dim inrs As ADODB.Recordset
        Dim linkwo As ADODB.Recordset
        Dim Qrs As ADODB.Recordset
        Dim MainItemCode As Object
        Dim Item As ADODB.Recordset
        Dim para2Qty As ADODB.Recordset
        Dim ParaRecordset As ADODB.Recordset
        Dim CheckItemCode As String
        Dim CheckItemParameter1 As String
        Dim MiscParameter As String


        ' Setting reportAbort makes the voucher loop below exit at its next check, and DoEvents
        ' lets the hidden progress bar repaint at once.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Delivery Note Columner"
            ' Columns are cleared before rebuilding so that column indexes start at 0 again,
            ' matching the positions the rows fill in Values.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            SetHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, _
            Throw_Total_Footer)

            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                MiscParameter = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                MiscParameter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' ItemGroupCode selects which parameter configuration is loaded. For a single item it
            ' is that item's parent group, for a group filter it is the group itself, and for
            ' every other scope it is -1. The same code later feeds the predefined para3 lookup
            ' and MasterParaName2Code.
            ItemGroupCode = -1

            If ReportFilters(0) = "ONE" Then

                ItemGroupCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))

            ElseIf ReportFilters(0) = "GROUP" Then

                ItemGroupCode = MasterData.MasterName2Code(ReportFilters(1), 5, 0)

            End If

            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then

                ItemGroupCode = -1

            End If

            ItemGroupMasterMaster = ItemGrpSrv.LoadItemGrpMaster(ItemGroupCode)

            ' When the loaded group's ParameterConfigType is 0, the code falls back to -1, so
            ' LoadConfigParameter returns the configuration kept under -1 instead of the group's.
            If ItemGroupMasterMaster.ParameterConfigType = 0 Then

                ItemGroupCode = -1

            End If

            ItemParameterConfig = Configuration.LoadConfigParameter(ItemGroupCode)

            ' The five fixed columns come first. Each row later fills cells 0 to 4 in this order:
            ' date, party, W/O number, item name and the parent item name, followed by para1,
            ' para2, the quantities and the total.
            MastList.Columns.Add("Date", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("W/O No", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("style", ColoumnWidth, HorizontalAlignment.Left)
            MastList.Columns.Add("Process", ColoumnWidth, HorizontalAlignment.Left)

            mastrs = New ADODB.Recordset
            TotalColoumns = 0
            MiscParameter = ""
            ' SrNo decides the parameter layout: each branch adds caption columns, then one
            ' right-aligned quantity column per distinct value, and counts those in TotalColoumns.
            ' Only the SrNo 3 layout has matching cell filling in the row loop below; for the
            ' other values no quantities are summed.
            If ItemParameterConfig.SrNo = 1 Then

                MiscParameter = ""

                Qry = "select distinct para1 from itemparameterdetails"


                mastrs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                While Not mastrs.EOF


                    MastList.Columns.Add(ItemParameterConfig.ParaCaption1 & "(" & MasterData.MasterParameterCode2Name(mastrs.Fields("para1").Value) & ")", ColoumnWidth, HorizontalAlignment.Right)


                    TotalColoumns = TotalColoumns + 1

                    mastrs.MoveNext()
                End While

            ElseIf ItemParameterConfig.SrNo = 2 Then

                MiscParameter = ",para2"

                MastList.Columns.Add(ItemParameterConfig.ParaCaption2, ColoumnWidth, HorizontalAlignment.Left)

                Qry = "select distinct para1 from itemparameterdetails  order by para1"

                mastrs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                While Not mastrs.EOF

                    MastList.Columns.Add(ItemParameterConfig.ParaCaption1 & "(" & MasterData.MasterParameterCode2Name(mastrs.Fields("para1").Value) & ")", ColoumnWidth, HorizontalAlignment.Right)


                    TotalColoumns = TotalColoumns + 1

                    mastrs.MoveNext()
                End While

            ElseIf ItemParameterConfig.SrNo = 3 Then

                MiscParameter = ",para2,para3"

                ' For SrNo 3, the captions of parameters 1 and 2 sit over the para1 and para2
                ' names written into each row, and each para3 value becomes its own quantity
                ' column.
                MastList.Columns.Add(ItemParameterConfig.ParaCaption1, ColoumnWidth, HorizontalAlignment.Left)
                MastList.Columns.Add(ItemParameterConfig.ParaCaption2, ColoumnWidth, HorizontalAlignment.Left)

                ' With Predefine1 = 1, the para3 names come from this group's predefined list in
                ' alias order; otherwise every distinct para3 stored in itemparameterdetails is
                ' used. The row loop repeats this exact query, so its cells follow the same order
                ' as these headers.
                If ItemParameterConfig.Predefine1 = 1 Then
                    Qry = "select name as para3 from predefineparameter where ItemGrpCode =" & ItemGroupCode & " and parametersrno=3 order by alias"
                Else
                    Qry = "select distinct para3 as para3 from itemparameterdetails order by para3 "
                End If


                mastrs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                While Not mastrs.EOF
                    ' A value whose parameter name resolves to empty text gets no column. Both row
                    ' loops skip the same values, which keeps the quantity cells aligned with
                    ' their headers.
                    If Len(MasterData.MasterParameterCode2Name(mastrs.Fields("para3").Value)) = 0 Then
                        mastrs.MoveNext()
                        Continue While
                    End If
                    TotalColoumns = TotalColoumns + 1
                    MastList.Columns.Add(ItemParameterConfig.ParaCaption3 & "(" & mastrs.Fields("para3").Value & ")", ColoumnWidth, HorizontalAlignment.Right)
                    mastrs.MoveNext()
                End While

            ElseIf ItemParameterConfig.SrNo = 4 Then

                MiscParameter = ",para2,para3,para4"


                MastList.Columns.Add(ItemParameterConfig.ParaCaption2, ColoumnWidth, HorizontalAlignment.Left)
                MastList.Columns.Add(ItemParameterConfig.ParaCaption3, ColoumnWidth, HorizontalAlignment.Left)
                MastList.Columns.Add(ItemParameterConfig.ParaCaption4, ColoumnWidth, HorizontalAlignment.Left)

                Qry = "select distinct para1 from itemparameterdetails order by para1"

                mastrs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                While Not mastrs.EOF

                    MastList.Columns.Add(ItemParameterConfig.ParaCaption1 & "(" & MasterData.MasterParameterCode2Name(mastrs.Fields("para1").Value) & ")", ColoumnWidth, HorizontalAlignment.Right)


                    TotalColoumns = TotalColoumns + 1

                    mastrs.MoveNext()
                End While

            ElseIf ItemParameterConfig.SrNo = 5 Then

                MiscParameter = ",para2,para3,para4,para5"

                MastList.Columns.Add(ItemParameterConfig.ParaCaption2, ColoumnWidth, HorizontalAlignment.Left)
                MastList.Columns.Add(ItemParameterConfig.ParaCaption3, ColoumnWidth, HorizontalAlignment.Left)
                MastList.Columns.Add(ItemParameterConfig.ParaCaption4, ColoumnWidth, HorizontalAlignment.Left)
                MastList.Columns.Add(ItemParameterConfig.ParaCaption5, ColoumnWidth, HorizontalAlignment.Left)

                Qry = "select distinct para1 from itemparameterdetails order by para1"

                mastrs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                While Not mastrs.EOF

                    MastList.Columns.Add(ItemParameterConfig.ParaCaption1 & "(" & MasterData.MasterParameterCode2Name(mastrs.Fields("para1").Value) & ")", ColoumnWidth, HorizontalAlignment.Right)


                    TotalColoumns = TotalColoumns + 1

                    mastrs.MoveNext()
                End While

            End If

            ' Total Qty. is the last column, and each row writes its summed quantity right after
            ' its last para3 cell.
            MastList.Columns.Add("Total Qty.", ColoumnWidth, HorizontalAlignment.Right)


            ' The extra 10 slots cover the fixed columns, the caption columns and the total beyond
            ' the counted parameter columns. For example, with SrNo 3 and four para3 values,
            ' TotalColoumns becomes 14, so Values holds 15 slots for 12 columns.
            TotalColoumns = TotalColoumns + 10
            ReDim Values(TotalColoumns)

            ' The header shows only the from date in ReportFilters(6), in either the English date
            ' text or dd-MM-yyyy form, depending on the company date type.
            If AppGlobals.Comp_CompanyDateType = EnglishDateText Then
                Lbl_Header2.Text = "Report Date As On : " & GetEnglishDate(ReportFilters.Item(6))
            Else
                Lbl_Header2.Text = "Report Date As On : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If

            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            End If

            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
            End If

            If ReportFilters(3) <> "ALL" Then
                CheckItemParameter1 = ",mastercode1"
                CheckItemCode = " and ip.mastercode1=itemparameterdetails.mastercode1"
            Else
                CheckItemParameter1 = ""
                CheckItemCode = ""
            End If


            para2Qty = New ADODB.Recordset
            inrs = New ADODB.Recordset

            ' SubQueryOne selects the tran1 vouchers whose codes occur among type 11 entries in
            ' ItemParameterDetails dated between the two filter dates. The item and MC conditions
            ' are added inside the same subquery, and the closing parenthesis and ordering are
            ' appended after them.
            SubQueryOne = "select * from tran1 where vchcode in (select distinct vchcode from ItemParameterDetails where vchtype in (11) " _
            & "  and dated >= " & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & GetSQLDate(CDate(ReportFilters(7)), 0, False) & "  "

            If ReportFilters(0) = "ALL" Then
                SubQueryOne = SubQueryOne & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                SubQueryOne = SubQueryOne & " and  itemcode in (select code from master1 where parentgrp in (" & GetMasterCodeCollection(CStr(ReportFilters(1))) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                SubQueryOne = SubQueryOne & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' SELECTED uses the item code list held in AppGlobals.TempSelectedItem. CATEGORY
                ' maps the name in ReportFilters(2) to a category code through master type 121 and
                ' keeps items linked to it in mastercategory.
                SubQueryOne = SubQueryOne & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SubQueryOne = SubQueryOne & " and itemcode in(select mastercode from mastercategory where catecode in (" _
                & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
            End If

            ' The MC filter is built twice: into SubQueryOne against mastercode1, and into
            ' SubQueryThree against McCode for the later Vchitemref queries. With ALL,
            ' SubQueryThree stays empty, and the later branches test that empty string to leave
            ' the MC condition out.
            If ReportFilters(3) = "ALL" Then
                SubQueryOne = SubQueryOne & ""
                SubQueryThree = ""
            ElseIf ReportFilters(3) = "GROUP" Then
                SubQueryOne = SubQueryOne _
                & " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCCollection(ReportFilters(4)) & "-1))"

                SubQueryThree = " and McCode in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCCollection(ReportFilters(4)) & "-1))"

            ElseIf ReportFilters(3) = "ONE" Then
                SubQueryOne = SubQueryOne & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ""

                SubQueryThree = " and McCode = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                SubQueryOne = SubQueryOne & " and  mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
                SubQueryThree = "and  McCode in (" & AppGlobals.TempSelectedMC & ")"
            End If
            SubQueryOne = SubQueryOne & " ) order by vchno,dated"
            tmpcode1 = 0

            Qrs = New ADODB.Recordset
            Item = New ADODB.Recordset
            linkwo = New ADODB.Recordset
            rtrs = New ADODB.Recordset
            tsrs = New ADODB.Recordset
            ParaRecordset = New ADODB.Recordset


            ' Qrs drives the outer loop, with one pass per voucher ordered by vchno and then by
            ' date.
            Qrs = QueryExecutor.RunSqlQueryReturn(SubQueryOne, 1)

            tmpcode = -1

            Qty = 0
            RecordCounter = 1
            ParentQty = 0
            Dim blnPartyFieldAdded As Boolean
            blnPartyFieldAdded = False

            While Not Qrs.EOF
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' RecordCounter starts at 1, so with 4 vouchers the bar shows 25, 50, 75 and 100
                ' as each voucher begins.
                PrgressBar.Value = (RecordCounter / Qrs.RecordCount) * 100
                RecordCounter = RecordCounter + 1

                ' The voucher's items are the master1 rows whose codes appear in
                ' ItemParameterDetails for it, in name order. Each item can yield several report
                ' rows.
                SubQueryTwo = "select * from master1 where code in (select distinct itemcode from ItemParameterDetails where vchcode  = " _
                & Qrs.Fields("vchcode").Value & ") order by name  "

                Item = QueryExecutor.RunSqlQueryReturn(SubQueryTwo, 1)

                While Not Item.EOF
                    ' Values is reused across rows, so it is blanked up to the column count before
                    ' each item. With 12 columns, indexes 0 to 12 are cleared, which fits within
                    ' the 15 slots of the earlier example.
                    For i As Integer = 0 To MastList.Columns.Count()
                        Values(i) = ""
                    Next i


                    blnPartyFieldAdded = False
                    tmpcode1 = 0

                    ' Each distinct para1 of this voucher and item in Vchitemref becomes one
                    ' candidate row.
                    instrs = "select distinct para1 from Vchitemref where vchcode  = " & Qrs.Fields("vchcode").Value & " and itemcode = " & Item.Fields("code").Value & " "

                    rtrs = QueryExecutor.RunSqlQueryReturn(instrs, 1)

                    While Not rtrs.EOF
                        ParentItemGuid = ""
                        Dim Pajy As Long
                        Pajy = 0
                        ' The voucher's last Vchitemref line by itemsrno supplies Pajy and
                        ' ParentItemGuid (its v4 field). Pajy stays 0 when the voucher has no
                        ' lines, and rows are added only when Pajy is not 0.
                        SubQueryTwo = "select Top 1 * from Vchitemref where vchcode = " & Qrs.Fields("vchcode").Value & "   order by  itemsrno desc "


                        inrs = QueryExecutor.RunSqlQueryReturn(SubQueryTwo, 1)

                        If inrs.RecordCount <> 0 Then
                            Pajy = Trim(inrs.Fields("vchcode").Value)
                            ParentItemGuid = inrs.Fields("v4").Value
                        Else

                        End If

                        Qty = 0
                        ParentQty = 0
                        MainItemCode = 0

                        ' This first pass sums signed quantities over all shown para3 values only
                        ' to decide whether the row is kept, so a para1 whose lines net to 0, such
                        ' as +5 and -5, is skipped. For any SrNo other than 3, ParentQty stays 0
                        ' here and no row is added.
                        If ItemParameterConfig.SrNo = 1 Then
                            'No Parameter

                        ElseIf ItemParameterConfig.SrNo = 3 Then

                            If ItemParameterConfig.Predefine1 = 1 Then
                                Qry = "select name as para3 from predefineparameter where ItemGrpCode =" & ItemGroupCode & " and parametersrno=3 order by alias"
                            Else
                                Qry = "select distinct para3 as para3 from itemparameterdetails order by para3 "
                            End If

                            mastrs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                            While Not mastrs.EOF
                                Qty = 0

                                If Len(MasterData.MasterParameterCode2Name(mastrs.Fields("para3").Value)) = 0 Then
                                    mastrs.MoveNext()
                                    Continue While
                                End If


                                If Len(SubQueryThree) = 0 Then

                                    ' Only lines with V6 = 2 are counted, matched on item, para3
                                    ' and para1. The para3 name is turned back into its stored
                                    ' code through MasterParaName2Code with the fixed prefix, and
                                    ' single quotes are doubled so text values fit inside the SQL
                                    ' literals.
                                    SQLQuery = "select sum(mainqty) a1 from Vchitemref where  vchcode  = " _
                                    & Qrs.Fields("vchcode").Value & " and V6 = 2 and itemcode = " & Item.Fields("code").Value _
                                    & " and para3 = '" & Replace("@#@#@#" & MasterData.MasterParaName2Code(mastrs.Fields("para3").Value, 3, 0, ItemGroupCode), "'", "''") _
                                    & "' and Para1 = '" & Replace(rtrs.Fields("para1").Value & "", "'", "''") _
                                    & "'  and vchcode  = " & Qrs.Fields("vchcode").Value & " and itemcode = " & Item.Fields("code").Value _
                                    & " and para3 = '" & Replace("@#@#@#" & MasterData.MasterParaName2Code(mastrs.Fields("para3").Value, 3, 0, ItemGroupCode), "'", "''") _
                                    & "' and Para1 = '" & Replace(rtrs.Fields("para1").Value & "", "'", "''") & "'   "
                                Else

                                    SQLQuery = "select sum(mainqty) a1 from Vchitemref where  vchcode = " _
                                    & Qrs.Fields("vchcode").Value & " and V6 = 2 and itemcode = " & Item.Fields("code").Value _
                                    & " and para3 = '" & Replace("@#@#@#" & MasterData.MasterParaName2Code(mastrs.Fields("para3").Value, 3, 0, ItemGroupCode), "'", "''") _
                                    & "' and Para1 = '" & Replace(rtrs.Fields("para1").Value & "", "'", "''") & "'  and vchcode  = " & Qrs.Fields("vchcode").Value _
                                    & " and itemcode = " & Item.Fields("code").Value _
                                    & " and para3 = '" & Replace("@#@#@#" & MasterData.MasterParaName2Code(mastrs.Fields("para3").Value, 3, 0, ItemGroupCode), "'", "''") _
                                    & "' and Para1 = '" & Replace(rtrs.Fields("para1").Value & "", "'", "''") & "'    " & SubQueryThree & "  "
                                End If

                                para2Qty = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)

                                ' SUM yields NULL when no line matches, and in that case Qty keeps
                                ' its 0.
                                If IsDBNull(para2Qty.Fields("a1").Value) = False Then
                                    Qty = para2Qty.Fields("a1").Value
                                End If

                                ParentQty = ParentQty + Qty

                                mastrs.MoveNext()
                            End While
                        End If

                        If ParentQty = 0 Then
                            rtrs.MoveNext()
                            Continue While
                        Else


                            ' Cells are written with tmpcode1 as a cursor that moves forward after
                            ' each cell, so the order of these assignments must follow the column
                            ' order built above.
                            If Pajy <> 0 Then
                                If AppGlobals.Comp_CompanyDateType = EnglishDateText Then
                                    Values(tmpcode1) = GetEnglishDate(CDate(Qrs.Fields("dated").Value))
                                Else
                                    Values(tmpcode1) = Format((Qrs.Fields("dated").Value), "dd-MM-yyyy")

                                End If


                                tmpcode1 = tmpcode1 + 1

                                ' The party cell shows the master name of V1 from the tran1
                                ' voucher.
                                Values(tmpcode1) = MasterData.MasterCode2Name(Qrs.Fields("V1").Value)
                                tmpcode1 = tmpcode1 + 1

                                ' The W/O No cell takes refno from the voucher line with itemsrno
                                ' 1, then from the line with srno 1, and is otherwise blank. Each
                                ' branch moves the cursor exactly once, so later cells keep their
                                ' positions.
                                instrs = "select Top 1 * from Vchitemref where vchcode = " & Pajy & " and  Itemsrno = 1 order by  itemsrno desc"
                                linkwo = QueryExecutor.RunSqlQueryReturn(instrs, 1)

                                If linkwo.RecordCount <> 0 Then
                                    Values(tmpcode1) = Trim(linkwo.Fields("refno").Value)
                                    tmpcode1 = tmpcode1 + 1

                                Else
                                    SubQueryTwo = "select Top 1 * from Vchitemref where vchcode = " & Pajy & " and  srno = 1 order by  itemsrno desc"

                                    inrs = QueryExecutor.RunSqlQueryReturn(SubQueryTwo, 1)

                                    If inrs.RecordCount <> 0 Then
                                        Values(tmpcode1) = Trim(inrs.Fields("refno").Value)
                                        tmpcode1 = tmpcode1 + 1
                                    Else
                                        Values(tmpcode1) = ""
                                        tmpcode1 = tmpcode1 + 1
                                    End If
                                End If

                                Values(tmpcode1) = Item.Fields("Name").Value
                                tmpcode1 = tmpcode1 + 1

                                ' The Process cell shows the master name of the v4 value of the
                                ' voucher's last line, and is blank when that value is empty.
                                If Len(ParentItemGuid) > 0 Then
                                    Values(tmpcode1) = MasterData.MasterCode2Name(ParentItemGuid)
                                Else
                                    Values(tmpcode1) = ""
                                End If
                                tmpcode1 = tmpcode1 + 1


                                Values(tmpcode1) = MasterData.MasterParameterCode2Name(rtrs.Fields("para1").Value)
                                tmpcode1 = tmpcode1 + 1

                                ' Only the first distinct para2 found for this voucher, item and
                                ' para1 is shown. With an MC filter, SubQueryThree is reused with
                                ' McCode renamed to mastercode1, the column name in
                                ' itemparameterdetails.
                                If Len(SubQueryThree) = 0 Then

                                    instrs = "select distinct para2 from itemparameterdetails where vchcode  = " _
                                    & Qrs.Fields("vchcode").Value & " and itemcode = " & Item.Fields("code").Value _
                                    & " and Para1 = '" & Replace(rtrs.Fields("para1").Value & "", "'", "''") & "' "
                                Else
                                    instrs = "select distinct para2 from itemparameterdetails where vchcode  = " _
                                    & Qrs.Fields("vchcode").Value & " and itemcode = " & Item.Fields("code").Value _
                                    & " and Para1 = '" & Replace(rtrs.Fields("para1").Value & "", "'", "''") & "' " & Replace(SubQueryThree, "McCode", "mastercode1") & " "
                                End If

                                ParaRecordset = QueryExecutor.RunSqlQueryReturn(instrs, 1)

                                If ParaRecordset.RecordCount <> 0 Then
                                    Values(tmpcode1) = MasterData.MasterParameterCode2Name(ParaRecordset.Fields("para2").Value)
                                    tmpcode1 = tmpcode1 + 1
                                Else
                                    Values(tmpcode1) = ""
                                    tmpcode1 = tmpcode1 + 1
                                End If

                                Qty = 0
                                ParentQty = 0

                                ' The second pass writes one cell per para3 column, this time as
                                ' absolute values, so a stored -3 shows and totals as 3. The row
                                ' total is rebuilt from these absolute values, not from the signed
                                ' first-pass sum.
                                If ItemParameterConfig.SrNo = 1 Then
                                    'No Parameter

                                ElseIf ItemParameterConfig.SrNo = 3 Then

                                    If ItemParameterConfig.Predefine1 = 1 Then
                                        Qry = "select name as para3 from predefineparameter where ItemGrpCode =" & ItemGroupCode & " and parametersrno=3 order by alias"
                                    Else
                                        Qry = "select distinct para3 as para3 from itemparameterdetails order by para3 "
                                    End If

                                    mastrs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                                    While Not mastrs.EOF
                                        Qty = 0

                                        If Len(MasterData.MasterParameterCode2Name(mastrs.Fields("para3").Value)) = 0 Then
                                            mastrs.MoveNext()
                                            Continue While
                                        End If


                                        If Len(SubQueryThree) = 0 Then

                                            SQLQuery = "select sum(mainqty) a1 from Vchitemref where vchcode  = " _
                                            & Qrs.Fields("vchcode").Value & " and itemcode = " & Item.Fields("code").Value _
                                            & " and  V6 = 2 and para3 = '" & Replace("@#@#@#" & MasterData.MasterParaName2Code(mastrs.Fields("para3").Value, 3, 0, ItemGroupCode), "'", "''") _
                                            & "' and Para1 = '" & Replace(rtrs.Fields("para1").Value & "", "'", "''") & "'  "

                                        Else
                                            SQLQuery = "select sum(mainqty) a1 from Vchitemref where  vchcode  = " _
                                            & Qrs.Fields("vchcode").Value & " and itemcode = " & Item.Fields("code").Value _
                                            & " and  V6 = 2 and para3 = '" & Replace("@#@#@#" & MasterData.MasterParaName2Code(mastrs.Fields("para3").Value, 3, 0, ItemGroupCode), "'", "''") _
                                            & "' and Para1 = '" & Replace(rtrs.Fields("para1").Value & "", "'", "''") & "' " & SubQueryThree & "  "
                                        End If

                                        para2Qty = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)

                                        If IsDBNull(para2Qty.Fields("a1").Value) = False Then Qty = para2Qty.Fields("a1").Value
                                        If Qty < 0 Then Qty = Qty * -1
                                        Values(tmpcode1) = Qty

                                        ' Footer totals are held as text per column index, and a
                                        ' blank entry counts as 0 before adding. For example,
                                        ' blank plus 4 gives 4, then adding 2.5 gives 6.5, each
                                        ' result passed through GetNumeric with 2.
                                        If Len(Trim(Throw_Total_Footer(tmpcode1))) = 0 Then Throw_Total_Footer(tmpcode1) = 0
                                        Throw_Total_Footer(tmpcode1) = GetNumeric(CDbl(Throw_Total_Footer(tmpcode1)) + Qty, 2)

                                        ParentQty = ParentQty + Qty

                                        tmpcode1 = tmpcode1 + 1

                                        mastrs.MoveNext()
                                    End While
                                End If
                                ' The row total goes into the cell after the last para3 column,
                                ' under Total Qty., and is added to that column's footer in the
                                ' same way.
                                Values(tmpcode1) = ParentQty


                                If Len(Trim(Throw_Total_Footer(tmpcode1))) = 0 Then Throw_Total_Footer(tmpcode1) = 0
                                Throw_Total_Footer(tmpcode1) = GetNumeric((CDbl(Throw_Total_Footer(tmpcode1))) + ParentQty, 2)

                                ParentQty = 0
                                ' Resetting the cursor to 0 makes the next row start again at the
                                ' Date column.
                                tmpcode1 = 0

                                Lst = New ListViewItem(Values)

                                ' Tag packs the voucher code, voucher type and series code,
                                ' separated by semicolons and ending with one.
                                Lst.Tag = Qrs.Fields("Vchcode").Value & ";" & Qrs.Fields("vchtype").Value & ";" & Qrs.Fields("SeriesCode").Value & ";"

                                MastList.Items.Add(Lst)
                            End If
                        End If
                        ' Kept rows advance rtrs here, while skipped rows advance it before
                        ' Continue While, so each para1 is visited once.
                        rtrs.MoveNext()
                    End While
                    Item.MoveNext()
                End While


                Qrs.MoveNext()


            End While
        End If
        ' These flags are set on both paths, so after a full build, an abort or an early loop exit
        ' the progress bar is hidden and reportAbort is left True.
        AppGlobals.tmpentercnt = True

        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
