' Builds the Clear Open JobCard report in a ListView. On a loading call it lays out the columns
' and maps the chosen voucher/mode filter to a record type and a voucher type. It then reads
' method-2 VchItemRef rows in the date range and adds one row per change of tracking ID (T4), with
' a cleared quantity summed by a second query for each row. A call made while RefreshReport is
' checked and ReportReload is already True loads nothing and only raises the stop flags. Both
' paths end by leaving ReportState.tmpentercnt and ReportState.reportAbort True and hiding the
' progress bar.
Imports ADODB
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters(0) holds the report type as "Voucher_Mode" text, and ReportFilters(1) and
    ''' ReportFilters(2) hold the from and to dates. ReportReload is ByRef, so the caller sees it
    ''' turn True once a load starts, and it decides which branch the next call takes.
    ''' </summary>
    Sub LoadClearOpenJobCard(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcnt_cur As Long
        Dim FillLView As ListViewItem
        Dim FieldCount As Integer
        ' With refresh checked and a load already done, this call acts as a stop request instead
        ' of reloading.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            ReportState.tmpentercnt = True
            ' Raises the flag that the row loop tests before each new tracking ID.
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar is repainted at once.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with RefreshReport checked takes the
            ' stop branch above.
            ReportReload = True
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            LableHading.Text = "Clear Open JobCard (" & ReportFilters(0) & ")"
            ' Items and columns are cleared before the columns are re-added, otherwise repeated
            ' loads would stack duplicate headers.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call ReportHdrResize(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The progress counter starts at 1, so the first emitted row shows 1 out of
            ' RecordCount.
            tmpcnt_cur = 1
            ' Both bounds are shown as two-digit day, month and year, joined by " From " and " To
            ' ".
            Lbl_Header2.Text = " From " & Format(ReportFilters(1), "dd-MM-yy") & " To " & Format(ReportFilters(2), "dd-MM-yy")
            ' These five fixed columns must keep this order, because the row loop fills aryItems
            ' slots 0 to 4 in the same sequence.
            MastList.Columns.Add("Ref No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Tracking ID", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Process", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 100, HorizontalAlignment.Center)
            ' The number of parameter columns follows NumberofParameter. A value outside 1 to 5
            ' adds none, and the row code below uses the same test, so headers and cells stay
            ' aligned.
            If (InventorySettings.udtInvParameterDet.NumberofParameter = 1) Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Center)
            ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 2) Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Center)
            ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 3) Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Center)
            ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 4) Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 100, HorizontalAlignment.Center)
            ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 5) Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 100, HorizontalAlignment.Center)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption5, 100, HorizontalAlignment.Center)
            End If
            ' Clear Qty. and Open Job Card No always come after the parameter columns, so their
            ' slots shift with the parameter count.
            MastList.Columns.Add("Clear Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Open Job Card No", 100, HorizontalAlignment.Center)
            Dim mastItems As String = ""
            ' Declared with upper bound 15, so it has 16 slots. At most 12 are filled: five fixed
            ' values, up to five parameters, the quantity and the job card number.
            Dim aryItems(15) As String
            Dim LastItmVal As String = ""
            Dim mrs As New ADODB.Recordset
            Dim mrs1 As New ADODB.Recordset
            Dim iCode As String = ""
            Dim VchType As Integer
            Dim RecType As Integer
            ' Dummyvar keeps the trimmed T4 of the last row added to the list, and the loop uses
            ' it to skip repeats.
            Dim Dummyvar As String = ""
            Dim DummyvarName As String = ""
            Dim DummyJobCardNo As String = ""
            ' RecType picks which rows the main query returns, and VchType picks the Method=1
            ' source references in the cleared-quantity query. If no branch matches, both keep
            ' their default of 0 and the queries filter on 0.
            If (ReportFilters(0) = "Sales Quotation_Fixed Mode") Then
                iCode = 26
                VchType = 26
                RecType = 1
            ElseIf (ReportFilters(0) = "Sales Quotation_Open Mode") Then
                iCode = 26
                VchType = 26
                RecType = 2
            ElseIf (ReportFilters(0) = "Sales Order_Fixed Mode") Then
                iCode = 12
                VchType = 12
                RecType = 3
            ElseIf (ReportFilters(0) = "Sales Order_Job Order") Then
                iCode = 12
                VchType = 12
                RecType = 4
            ElseIf (ReportFilters(0) = "Sales Order_Open Mode") Then
                iCode = 12
                VchType = 12
                RecType = 5
            ElseIf (ReportFilters(0) = "Delivery Note_RGP - Returnable Goods") Then
                iCode = 11
                VchType = 11
                RecType = 6
            ElseIf (ReportFilters(0) = "Delivery Note_Sales Challan") Then
                iCode = 11
                VchType = 11
                RecType = 8
            ElseIf (ReportFilters(0) = "Delivery Note_Purchase Return Challan") Then
                iCode = 11
                VchType = 11
                RecType = 10
            ElseIf (ReportFilters(0) = "Delivery Note_Issued for Job Work") Then
                iCode = 11
                VchType = 11
                RecType = 801
            ElseIf (ReportFilters(0) = "Purchase Quotation_Fixed Mode") Then
                iCode = 27
                VchType = 27
                RecType = 16
            ElseIf (ReportFilters(0) = "Purchase Quotation_Open Mode") Then
                iCode = 27
                VchType = 27
                RecType = 17
            ElseIf (ReportFilters(0) = "Purchase Order_Fixed Mode") Then
                VchType = 13
                VchType = 27
                RecType = 18
            ElseIf (ReportFilters(0) = "Purchase Order_Job Order") Then
                iCode = 13
                VchType = 27
                RecType = 20
            ElseIf (ReportFilters(0) = "Purchase Order_Open Mode") Then
                iCode = 13
                VchType = 27
                RecType = 21
            ElseIf (ReportFilters(0) = "Material Receipt Note_RGP - Returnable Goods") Then
                iCode = 4
                VchType = 4
                RecType = 23
            ElseIf (ReportFilters(0) = "Material Receipt Note_Purchase Challan") Then
                iCode = 4
                VchType = 4
                RecType = 25
            ElseIf (ReportFilters(0) = "Material Receipt Note_Sales Return Challan") Then
                iCode = 4
                VchType = 4
                RecType = 27
            ElseIf (ReportFilters(0) = "Material Receipt Note_Received for Job Work") Then
                iCode = 4
                VchType = 4
                RecType = 803
            ElseIf (ReportFilters(0) = "Stock Transfer_Job Issue") Then
                iCode = 5
                VchType = 5
                RecType = 50
            ElseIf (ReportFilters(0) = "Stock Journal_Job Issue") Then
                iCode = 8
                VchType = 8
                RecType = 52
            ElseIf (ReportFilters(0) = "Indent_In-House Requisitions") Then
                iCode = 31
                VchType = 31
                RecType = 37
            ElseIf (ReportFilters(0) = "Indent_Purchase Requisitions") Then
                iCode = 31
                VchType = 31
                RecType = 38
            ElseIf (ReportFilters(0) = "Indent_Production Order") Then
                iCode = 31
                VchType = 31
                RecType = 39
            ElseIf (ReportFilters(0) = "Delivery Note_Issued for Job Work (FG)") Then
                iCode = 11
                VchType = 11
                RecType = 1001
            ElseIf (ReportFilters(0) = "Material Receipt Note_Received for Job Work (FG)") Then
                iCode = 4
                VchType = 4
                RecType = 1002
            ElseIf (ReportFilters(0) = "Internal Challan Issue_Fixed Mode") Then
                iCode = 41
                VchType = 41
                RecType = 1003
            ElseIf (ReportFilters(0) = "Internal Challan Issue_Job Issue") Then
                iCode = 41
                VchType = 41
                RecType = 1004
            ElseIf (ReportFilters(0) = "Job Card_Item Level") Then
                iCode = 42
                VchType = 42
                RecType = 1005
            ElseIf (ReportFilters(0) = "Job Card_Parameter Level") Then
                iCode = 42
                VchType = 42
                RecType = 1006
            ElseIf (ReportFilters(0) = "Work Order_Fixed Mode") Then
                iCode = 30
                VchType = 30
                RecType = 1007
            ElseIf (ReportFilters(0) = "Work Order_Stock Transfer") Then
                iCode = 30
                VchType = 30
                RecType = 1008
            End If
            ' DISTINCT applies to all selected columns together, so rows sharing a T4 but
            ' differing in RefNo, Dated, parameters or T5 still come back separately. The loop
            ' below collapses them.
            mastItems = " select Distinct T4, "
            mastItems = mastItems & " (select  name from Master1 where Code = v.PartyCode )  as Pname,"
            mastItems = mastItems & " (select name from Master1 where Code = v.PartyCode) as process,"
            mastItems = mastItems & " (select name from Master1 where Code = v.ItemCode) as iname"
            ' For record types 50 and 52 (Stock Transfer and Stock Journal job issues), party and
            ' job card number come from the first OpenJobCardRef row whose refcode equals v.v6,
            ' instead of from PartyCode and T5.
            If RecType = 50 Or RecType = 52 Then
                mastItems = mastItems & ",(select name from master1 where code = (select top 1 partycode from OpenJobCardRef where refcode = v.v6)) as JobParty "
                mastItems = mastItems & ",(select top 1 vchno from OpenJobCardRef where refcode = v.v6) as JobCardNo "
            End If
            ' The main rows are always method 2 with the fixed VchType 1300. Only RecType varies,
            ' and it is concatenated as a bare number.
            mastItems = mastItems & " ,RefNo,Para1,Para2,Para3,Para4,Para5,Dated,T4,T5 from VchItemRef as v where method = 2 and VchType = 1300  and RecType = " & RecType & ""
            ' Both date bounds are inclusive and are rendered by GetSQLDate from the same filter
            ' values shown in the header.
            mastItems = mastItems & " and Dated >= " & GetSQLDate(ReportFilters(1), 0, False) & " and  Dated <=" & GetSQLDate(ReportFilters(2), 0, False)
            ' Rows are ordered by date rather than by T4, so repeated tracking IDs are adjacent
            ' only when their rows fall next to each other in date order.
            mastItems = mastItems & " order by Dated"
            mrs = QueryExecutor.RunSqlQueryReturn(mastItems, 1)
            FieldCount = 0
            ' The loop runs only when the recordset reports a positive RecordCount.
            If mrs.RecordCount > 0 Then
                Do While Not mrs.EOF
                    LastItmVal = mrs.Fields("T4").Value
                    ' Only a change of trimmed T4 against the last emitted value starts a new list
                    ' row. For example, T4 values A, A, B, A produce three rows (A, B, A), because
                    ' the second A repeats its neighbour but the last one does not.
                    If Not (Trim(LastItmVal) = Dummyvar) Then
                        ' The stop flag is checked only at a new tracking ID. Rows already added
                        ' remain in the list when the loop exits.
                        If (ReportState.reportAbort = True) Then
                            Exit Do
                        End If
                        ' For example, with RecordCount 3 the first emitted row gives
                        ' CInt(1/3*100) = 33. Skipped duplicate rows do not advance the counter,
                        ' so the bar can end below 100.
                        PrgressBar.Value = CInt((tmpcnt_cur / mrs.RecordCount) * 100)
                        tmpcnt_cur += 1
                        FieldCount = 0
                        ' Slots 0 to 14 are blanked for each new row, and the party and job card
                        ' values are reset so a null field shows as empty and not as the previous
                        ' row's value.
                        aryItems(0) = ""
                        aryItems(1) = ""
                        aryItems(2) = ""
                        aryItems(3) = ""
                        aryItems(4) = ""
                        aryItems(5) = ""
                        aryItems(6) = ""
                        aryItems(7) = ""
                        aryItems(8) = ""
                        aryItems(9) = ""
                        aryItems(10) = ""
                        aryItems(11) = ""
                        aryItems(12) = ""
                        aryItems(13) = ""
                        aryItems(14) = ""
                        DummyJobCardNo = ""
                        DummyvarName = ""
                        ' The cleared quantity is the sum of MainQty over method-2 VchType-1300
                        ' rows in the same date range whose RefCode appears among the Method=1
                        ' rows of the selected voucher type and whose left-trimmed T4 equals this
                        ' tracking ID. RecType does not filter this sum.
                        mastItems = "select Sum(MainQty) as clrQty  from VchItemRef where method = 2 and VchType = 1300 "
                        ' Single quotes in the tracking ID are doubled so the value stays inside
                        ' the SQL string literal.
                        mastItems = mastItems & "and RefCode In (select RefCode  from VchItemRef where Method=1 and VchType = " & VchType & ") and ltrim(T4) = '" & Replace(Trim(LastItmVal), "'", "''")
                        mastItems = mastItems & "' and Dated >= " & GetSQLDate(ReportFilters(1), 0, False) & " and  Dated <=" & GetSQLDate(ReportFilters(2), 0, False)
                        mrs1 = QueryExecutor.RunSqlQueryReturn(mastItems, 1)
                        ' Slot 0: reference number.
                        If Not IsDBNull(mrs.Fields("RefNo").Value) Then
                            aryItems(FieldCount) = Trim(mrs.Fields("RefNo").Value)
                        Else
                            aryItems(FieldCount) = ""
                        End If
                        FieldCount = FieldCount + 1
                        ' Slot 1: tracking ID. Dummyvar is updated here, and only when T4 is not
                        ' null, so the next row's T4 is compared with this one.
                        If Not IsDBNull(mrs.Fields("T4").Value) Then
                            aryItems(FieldCount) = Trim(mrs.Fields("T4").Value)
                            Dummyvar = Trim(mrs.Fields("T4").Value)
                        Else
                            aryItems(FieldCount) = ""
                        End If
                        FieldCount = FieldCount + 1
                        ' Slot 2: the process column, read from the name looked up through
                        ' v.PartyCode.
                        If Not IsDBNull(mrs.Fields("process").Value) Then
                            aryItems(FieldCount) = Trim(mrs.Fields("process").Value)
                        Else
                            aryItems(FieldCount) = ""
                        End If
                        FieldCount = FieldCount + 1

                        ' Slot 3: item name looked up through v.ItemCode.
                        If Not IsDBNull(mrs.Fields("iname").Value) Then
                            aryItems(FieldCount) = Trim(mrs.Fields("iname").Value)
                        Else
                            aryItems(FieldCount) = ""
                        End If
                        FieldCount = FieldCount + 1

                        ' Both values are only read when not null. Otherwise they keep the empty
                        ' strings set at the start of this row.
                        If RecType = 50 Or RecType = 52 Then
                            If Not IsDBNull(mrs.Fields("JobParty").Value) Then
                                DummyvarName = Trim(mrs.Fields("JobParty").Value)
                            End If
                            If Not IsDBNull(mrs.Fields("JobCardNo").Value) Then
                                DummyJobCardNo = Trim(mrs.Fields("JobCardNo").Value)
                            End If
                        Else
                            If Not IsDBNull(mrs.Fields("Pname").Value) Then
                                DummyvarName = Trim(mrs.Fields("Pname").Value)
                            End If

                            ' For the other record types, T5 supplies the value shown under Open
                            ' Job Card No.
                            If Not IsDBNull(mrs.Fields("T5").Value) Then
                                DummyJobCardNo = Trim(mrs.Fields("T5").Value)
                            End If
                        End If

                        ' Slot 4: party name, empty when the chosen source field was null.
                        aryItems(FieldCount) = DummyvarName

                        FieldCount = FieldCount + 1

                        ' Parameter slots start at 5. Each non-null code goes through
                        ' MasterData.MasterParameterCode2Name, and a null code gives an empty
                        ' cell. For example, with NumberofParameter 3 slots 5, 6 and 7 are filled
                        ' and FieldCount ends at 8.
                        If (InventorySettings.udtInvParameterDet.NumberofParameter = 1) Then
                            If Not IsDBNull(mrs.Fields("Para1").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para1").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                        ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 2) Then
                            If Not IsDBNull(mrs.Fields("Para1").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para1").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para2").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para2").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                        ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 3) Then
                            If Not IsDBNull(mrs.Fields("Para1").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para1").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para2").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para2").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para3").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para3").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                        ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 4) Then
                            If Not IsDBNull(mrs.Fields("Para1").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para1").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para2").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para2").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para3").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para3").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para4").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para4").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                        ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 5) Then
                            If Not IsDBNull(mrs.Fields("Para1").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para1").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para2").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para2").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para3").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para3").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para4").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para4").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                            If Not IsDBNull(mrs.Fields("Para5").Value) Then
                                aryItems(FieldCount) = MasterData.MasterParameterCode2Name(mrs.Fields("Para5").Value)
                            Else
                                aryItems(FieldCount) = ""
                            End If
                            FieldCount = FieldCount + 1
                        End If
                        ' A null sum (no matching rows) leaves the cell blank. A negative sum is
                        ' negated before formatting with 2 passed to ToNumeric, so -12.5 shows as
                        ' 12.5.
                        If Not (IsDBNull(mrs1.Fields("clrQty").Value)) Then
                            If (mrs1.Fields("clrQty").Value < 0) Then
                                aryItems(FieldCount) = ToNumeric((mrs1.Fields("clrQty").Value * -1), 2)
                            Else
                                aryItems(FieldCount) = ToNumeric(mrs1.Fields("clrQty").Value, 2)
                            End If
                        Else
                            aryItems(FieldCount) = ""
                        End If
                        FieldCount = FieldCount + 1
                        ' The job card number takes the slot after the quantity. With 3
                        ' parameters, the quantity is slot 8 and the job card number slot 9.
                        aryItems(FieldCount) = DummyJobCardNo
                        FieldCount = FieldCount + 1
                        ' The first array element becomes the item text and the rest become
                        ' subitems. Slots past the last column are carried along but are not shown
                        ' as columns.
                        FillLView = New ListViewItem(aryItems)
                        MastList.Items.Add(FillLView)
                        ' Only this branch adds a row. The Else branch only advances past a
                        ' repeated tracking ID.
                        mrs.MoveNext()
                    Else
                        mrs.MoveNext()
                    End If
                Loop
            End If
        End If
        ' Both paths end here. This method never sets reportAbort back to False, so a later load
        ' adds rows only if other code clears the flag before calling.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        ' Gives the UI a chance to process the progress bar change before control returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
