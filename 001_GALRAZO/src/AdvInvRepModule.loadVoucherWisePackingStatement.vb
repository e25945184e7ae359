' Builds a packing statement in a ListView. Each packing line of a type 35 voucher in a date range
' gets one row, optionally followed by rows for the items packed in that line, and running column
' totals are kept for the footer. The method first lays out columns from the filter flags, then
' runs one query for the packing lines and, for each line, a second query for its items. The
' column order and the order in which each row's string array is filled follow the same flag
' checks, so a column added in one place must be filled at the same position in the other. Totals
' go into the caller's Throw_Total_Footer array, indexed by column position, and every call ends
' by setting the AppGlobals abort flags and hiding the progress bar.
Imports ADODB

Partial Public Class AdvInvRepModule

    ''' <summary>
    ''' ReportFilters is read by index: 0 is the party mode (ONE, GROUP, ALL, or anything else,
    ''' which is treated as SELECTED), 1 is the group name, 2 is the party name, 3 and 4 are the
    ''' from and to dates, 5 is "Y" for packed item detail, 6 is "Y" for the marka column, 7 is "Y"
    ''' for the MC column, and 8 chooses the quantity pair as Main, Alternate or Sub.
    ''' Throw_Total_Footer must have at least as many slots as there are columns.
    ''' </summary>
    Sub loadVoucherWisePackingStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim TotRecords As Long
        Dim OldVchCode As Long
        ' With the refresh box checked and a report already loaded, this call only raises the
        ' abort flags and hides the progress bar, so a loop still running in a parallel load stops
        ' at its next check. Both branches then reach the common tail at the end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload here is what makes the next call with the refresh box checked
            ' take the stop-only branch above.
            ReportReload = True
            LableHading.Text = "Packing Statement"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Dim Counter As Double = 0
            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 120, HorizontalAlignment.Left)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("MC", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Packing Material", 150, HorizontalAlignment.Left)
            End If

            ' Exactly one of the three quantity pairs is added for the values Main, Alternate and
            ' Sub; any other value adds none, and the row filling below then skips the pair as
            ' well, so the two stay in step.
            If ReportFilters.Item(8) = "Main" Then
                MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(8) = "Alternate" Then
                MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(8) = "Sub" Then
                MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            End If
            ' These four columns are always present and come after the optional MC, packing
            ' material and quantity columns. Their index therefore shifts with the flags: with MC
            ' off, packing detail on and Main chosen, Packed Qty is column 6.
            MastList.Columns.Add("Packed Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Packed Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Gross weight", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Packed Number", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Marka No.", 100, HorizontalAlignment.Right)
            End If
            ' The item columns appear only when packed item detail is on, and their inner order
            ' (name, quantity pair, MRP, supplier, lot, tracking, barcode) must match the fill
            ' order in the item loop further down.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Packed Item Name", 100, HorizontalAlignment.Left)
                If ReportFilters.Item(8) = "Main" Then
                    MastList.Columns.Add("Packed Item Main Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Packed Item Main Unit", 100, HorizontalAlignment.Left)
                End If
                If ReportFilters.Item(8) = "Alternate" Then
                    MastList.Columns.Add("Packed Item Alt Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Packed Item Alt Unit", 100, HorizontalAlignment.Left)
                End If
                If ReportFilters.Item(8) = "Sub" Then
                    MastList.Columns.Add("Packed Item sub Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Packed Item Sub Unit", 100, HorizontalAlignment.Left)
                End If
                If gCompanyInfo.udtInvParameterDet.MaintainMRP Then
                    MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
                End If
                If gCompanyInfo.udtInvParameterDet.MaintainSupplierDetails = True Then
                    MastList.Columns.Add("Supplier", 100, HorizontalAlignment.Left)
                End If
                If gCompanyInfo.udtInvParameterDet.MaintainLotNumber = True Then
                    MastList.Columns.Add("Lot NO.", 100, HorizontalAlignment.Right)
                End If
                If gCompanyInfo.udtInvParameterDet.MaintainTrackingNo = True Then
                    MastList.Columns.Add("Tracking ID", 100, HorizontalAlignment.Right)
                End If
                If gCompanyInfo.udtInvParameterDet.MaintainBarcode Then
                    MastList.Columns.Add("BCN", 100, HorizontalAlignment.Left)
                End If

            End If
            ' The amount column is added whatever flag 5 holds. Only item rows write to it, so
            ' when item detail is off, packing rows leave it as the blank left by the per-row
            ' clearing.
            MastList.Columns.Add("Packed Item Amount", 100, HorizontalAlignment.Left)

            ' Columns are sized first and stored widths are then applied under the report key, so
            ' the later call decides the final widths.
            Call AutoFitAllColumn(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call UpdateListViewColumnWidth("VoucherWisePackingStatement", MastList)
            ' The array has 81 slots, 0 to 80, and is reused for every row. Each ListViewItem
            ' takes its subitem text from the array when it is built, so overwriting the array for
            ' the next row leaves earlier items unchanged.
            Dim vchArr(80) As String
            ' Redrawing is suspended until EndUpdate in the common tail, which avoids repainting
            ' after each added row.
            MastList.BeginUpdate()
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header2.Text = ("Party Name : " & ReportFilters.Item(2))
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = ("Party Group : " & ReportFilters.Item(1))
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = ("All Parties")
            Else
                ' The mode is rewritten to SELECTED so that the SQL branch below, which tests for
                ' that exact value, adds the selected account filter.
                ReportFilters.Item(0) = "SELECTED"
                Lbl_Header2.Text = ("Party Selected : " & AppGlobals.TempSelectedItem)
            End If

            ' The date format depends on the company date type: ADEY converts through GetAD, and
            ' any other type shows dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = ADEY Then
                Lbl_Header5.Text = ("From : " & GetAD(ReportFilters.Item(3)) & " To : " & GetAD(ReportFilters.Item(4)))
            Else
                Lbl_Header5.Text = ("From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy"))
            End If

            Dim itm As ListViewItem
            Dim strFetchingRecord As String

            ' Packing lines are tran2 rows with trantype 1. The voucher's party is found through
            ' tran1.v1 for the same vchcode, and the unit and material names are looked up in
            ' master1 from the code columns.
            strFetchingRecord = "select dated,vchno,srno,seriescode,vchcode,vchtype,mastercode2,"
            strFetchingRecord = strFetchingRecord & " (select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as Party_name,"
            strFetchingRecord = strFetchingRecord & " v1 as main_qty,v5 as alt_qty,v8 as sub_qty,"
            strFetchingRecord = strFetchingRecord & " (select name from master1 where master1.code=tran2.mastercode1) as Packing_material,"
            strFetchingRecord = strFetchingRecord & " (select name from master1 as m where m.code=tran2.v4)  as main_unit,"
            strFetchingRecord = strFetchingRecord & " (select name from master1 as m where m.code=tran2.v7)  as Alt_unit,"
            strFetchingRecord = strFetchingRecord & " (select name from master1 as m where m.code=tran2.v10)  as sub_unit,"
            strFetchingRecord = strFetchingRecord & " (select name from master1 as m where m.code=tran2.mastercode2) as MC,"
            strFetchingRecord = strFetchingRecord & " v33 as packed_qty,v40 as value1,t32 as remarks,"
            strFetchingRecord = strFetchingRecord & " (select name from master1 where master1.code=tran2.v34) as packed_unit,"
            strFetchingRecord = strFetchingRecord & " v39 as gross_wt,t24 as Packed_number,t25 as marka_number"
            strFetchingRecord = strFetchingRecord & " from tran2 where trantype=1 "
            If ReportFilters.Item(0) = "ONE" Then
                ' The party name is turned into a code here, so the name in ReportFilters(2)
                ' must match the master name exactly. The party is the voucher's (tran1.v1);
                ' a packing line's mastercode1 is its packing material.
                strFetchingRecord = strFetchingRecord & "  and vchcode in (select vchcode from tran1 where v1 = " & gfOpenRecordSet.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")   "
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' The group list text is placed directly before -1, so when it is not empty it has
                ' to end with a comma. The -1 keeps the IN list valid when the function returns an
                ' empty string.
                strFetchingRecord = strFetchingRecord & " and  vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & g_varget_GroupName_SubGroupName_Under_Selected_Group(ReportFilters.Item(1), False) & "-1 ))) "
            ElseIf ReportFilters.Item(0) = "ALL" Then
                strFetchingRecord = strFetchingRecord & " "
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' TempSelectedAccount is put into the SQL as it stands, so it must already be a
                ' comma separated list of account codes.
                strFetchingRecord = strFetchingRecord & " and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & "))  "
            End If
            ' Both ends of the range are inclusive, and each date goes through g_Date before it is
            ' placed into the SQL text.
            strFetchingRecord = strFetchingRecord & " and dated >= " & g_Date(CDate(ReportFilters.Item(3)), 0, False) & "  and dated <= " & g_Date(CDate(ReportFilters.Item(4)), 0, False) & ""

            strFetchingRecord = strFetchingRecord & " and vchtype=35 order by dated  "

            Dim Txn_Rst As New ADODB.Recordset
            Txn_Rst = gRunSQLQuery.RunSqlQueryReturn(strFetchingRecord, 1)

            ' The counter starts at 1 so that the first row shows a non-zero share. With 4 records
            ' the bar reads 25, 50, 75 and then 100.
            TotRecords = 1

            Do While Txn_Rst.EOF = False
                ' This method never sets reportAbort to False, and the tail sets it True. It must
                ' therefore be False on entry, or the loop ends before the first row.
                If AppGlobals.reportAbort = True Then Exit Do

                PrgressBar.Value = CInt((TotRecords / Txn_Rst.RecordCount) * 100)
                TotRecords = TotRecords + 1

                ' Slots 0 to 15 are cleared here and the rest just after. Cells that are skipped
                ' on purpose, such as a null MC, rely on this clearing to appear blank.
                vchArr(0) = ""
                vchArr(1) = ""
                vchArr(2) = ""
                vchArr(3) = ""
                vchArr(4) = ""
                vchArr(5) = ""
                vchArr(6) = ""
                vchArr(7) = ""
                vchArr(8) = ""
                vchArr(9) = ""
                vchArr(10) = ""
                vchArr(11) = ""
                vchArr(12) = ""
                vchArr(13) = ""
                vchArr(14) = ""
                vchArr(15) = ""
                For ClearIdx As Integer = 16 To vchArr.Length - 1
                    vchArr(ClearIdx) = ""
                Next
                ' Counter is the write position in vchArr and therefore also the column index,
                ' which is why it restarts at 0 for every row.
                Counter = 0
                ' Each row is compared only with the previous row. OldVchCode starts at 0, so the
                ' first row always gets the date, number and party, and later rows of the same
                ' voucher show blanks in those cells.
                If OldVchCode <> Txn_Rst.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = ADEY Then
                        vchArr(Counter) = GetAD(Txn_Rst.Fields("dated").Value)
                    Else
                        vchArr(Counter) = Format(Txn_Rst.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Counter = Counter + 1

                    vchArr(Counter) = (Trim(Txn_Rst.Fields("vchno").Value))
                    Counter = Counter + 1

                    vchArr(Counter) = If(IsDBNull(Txn_Rst.Fields("Party_name").Value), "", Txn_Rst.Fields("Party_name").Value)
                    Counter = Counter + 1

                    If ReportFilters.Item(7) = "Y" Then
                        If Not IsDBNull(Txn_Rst.Fields("MC").Value) Then
                            vchArr(Counter) = (Txn_Rst.Fields("MC").Value)
                        End If
                        Counter = Counter + 1
                    End If
                Else
                    ' Even when blank, the MC slot has to be stepped over whenever its column
                    ' exists, so that later cells stay under the right headers.
                    vchArr(Counter) = ""
                    Counter = Counter + 1
                    vchArr(Counter) = ""
                    Counter = Counter + 1
                    vchArr(Counter) = ""
                    Counter = Counter + 1
                    If ReportFilters.Item(7) = "Y" Then
                        vchArr(Counter) = ""
                        Counter = Counter + 1
                    End If
                End If
                ' The voucher code is remembered before moving on, so the next packing line can
                ' tell whether it belongs to the same voucher.
                OldVchCode = Txn_Rst.Fields("vchcode").Value

                If ReportFilters.Item(5) = "Y" Then
                    vchArr(Counter) = (Txn_Rst.Fields("Packing_material").Value)
                    Counter = Counter + 1
                End If

                ' The quantity cell shows the value formatted to the item price decimals. The
                ' footer slot for the same column starts at 0 when it is blank and adds the raw
                ' value, rounded to 2 places each time: a total of "10.5" plus a quantity of 2.25
                ' gives 12.75.
                If ReportFilters.Item(8) = "Main" Then
                    vchArr(Counter) = (FormatNumber(Txn_Rst.Fields("main_qty").Value, gCompanyInfo.ItemPriceDecimal))
                    If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                        Throw_Total_Footer(Counter) = 0
                    End If
                    Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rst.Fields("main_qty").Value), 2)

                    Counter = Counter + 1
                    ' A unit the line does not have (code 0, no name) shows blank.
                    vchArr(Counter) = If(IsDBNull(Txn_Rst.Fields("main_unit").Value), "", Txn_Rst.Fields("main_unit").Value)
                    Counter = Counter + 1
                End If
                If ReportFilters.Item(8) = "Alternate" Then
                    vchArr(Counter) = (FormatNumber(Txn_Rst.Fields("alt_qty").Value, gCompanyInfo.ItemPriceDecimal))
                    If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                        Throw_Total_Footer(Counter) = 0
                    End If
                    Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rst.Fields("alt_qty").Value), 2)

                    Counter = Counter + 1
                    vchArr(Counter) = If(IsDBNull(Txn_Rst.Fields("Alt_unit").Value), "", Txn_Rst.Fields("Alt_unit").Value)
                    Counter = Counter + 1
                End If
                If ReportFilters.Item(8) = "Sub" Then
                    vchArr(Counter) = (FormatNumber(Txn_Rst.Fields("sub_qty").Value, gCompanyInfo.ItemPriceDecimal))
                    If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                        Throw_Total_Footer(Counter) = 0
                    End If
                    Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rst.Fields("sub_qty").Value), 2)

                    Counter = Counter + 1
                    vchArr(Counter) = If(IsDBNull(Txn_Rst.Fields("sub_unit").Value), "", Txn_Rst.Fields("sub_unit").Value)
                    Counter = Counter + 1
                End If
                ' The packed quantity and gross weight are totalled the same way and always,
                ' because their columns exist whatever the flags.
                vchArr(Counter) = (FormatNumber(Txn_Rst.Fields("packed_qty").Value, gCompanyInfo.ItemPriceDecimal))
                If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                    Throw_Total_Footer(Counter) = 0
                End If
                Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rst.Fields("packed_qty").Value), 2)

                Counter = Counter + 1
                vchArr(Counter) = If(IsDBNull(Txn_Rst.Fields("packed_unit").Value), "", Txn_Rst.Fields("packed_unit").Value)
                Counter = Counter + 1
                ' The gross weight is shown rounded to 2 places, while its total adds the
                ' unrounded field value before rounding the sum.
                vchArr(Counter) = (gfun_Round_Funcation(Txn_Rst.Fields("gross_wt").Value, 2))
                If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                    Throw_Total_Footer(Counter) = 0
                End If
                Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rst.Fields("gross_wt").Value), 2)

                Counter = Counter + 1
                ' The packed number and marka are written as they come from t24 and t25, with no
                ' null check.
                vchArr(Counter) = (Txn_Rst.Fields("Packed_number").Value)
                Counter = Counter + 1
                If ReportFilters.Item(6) = "Y" Then
                    vchArr(Counter) = (Txn_Rst.Fields("marka_number").Value)
                    Counter = Counter + 1
                End If

                ' The row array is passed in before the item is built, so any cell this call
                ' writes into vchArr shows in the packing row.
                Call FindDrCrToDisplay(MastList, vchArr, Txn_Rst.Fields("vchcode").Value, 1, 1, 1, Txn_Rst.Fields("masterCode2").Value)
                itm = New ListViewItem(vchArr)
                ' The tag holds vchcode, vchtype and seriescode joined by semicolons, with a
                ' trailing semicolon, for example "120;35;4;".
                itm.Tag = Txn_Rst.Fields("vchcode").Value & ";" & Txn_Rst.Fields("vchtype").Value & ";" & Txn_Rst.Fields("seriescode").Value & ";"
                MastList.Items.Add(itm)


                ' The items of a packing line are tran2 rows with trantype 8 in the same voucher
                ' whose v153 equals the packing line's srno.
                If ReportFilters.Item(5) = "Y" Then
                    Dim strFetchingRecordItem As String
                    Dim Txn_Rs2 As New ADODB.Recordset

                    strFetchingRecordItem = "select dated,"
                    strFetchingRecordItem = strFetchingRecordItem & "(select name from master1 where master1.code=tran2.mastercode1) as Packed_itemname,"
                    strFetchingRecordItem = strFetchingRecordItem & " t27 as p1,t28 as p2,t29 as p3,t30 as p4,t31 as p5,v56 as mrp,"
                    strFetchingRecordItem = strFetchingRecordItem & " (select name from master1 as m where m.code=tran2.v35) as supplier_name,"
                    strFetchingRecordItem = strFetchingRecordItem & " t25 as lot_number,TrackID as trackid,t26 as bcn,v19 as packed_amount,"
                    strFetchingRecordItem = strFetchingRecordItem & " (select name from master1 where code = tran2.v4) as main_unit,"
                    strFetchingRecordItem = strFetchingRecordItem & " (select name from master1 where code = tran2.v10) as sub_unit,"
                    strFetchingRecordItem = strFetchingRecordItem & " (select name from master1 where code = tran2.v7) as Alt_unit,v1 as Main_qty,"
                    strFetchingRecordItem = strFetchingRecordItem & " v5 as alt_qty,v8 as sub_qty"
                    strFetchingRecordItem = strFetchingRecordItem & " from tran2  where trantype=8 and vchtype=35 and vchcode=" & Txn_Rst.Fields("vchcode").Value & " and v153=" & Txn_Rst.Fields("srno").Value & ""


                    Txn_Rs2 = gRunSQLQuery.RunSqlQueryReturn(strFetchingRecordItem, 1)
                    ' TotRecords is left as is, so the outer progress value carries on across
                    ' packing lines.
                    Do While Txn_Rs2.EOF = False

                        If AppGlobals.reportAbort = True Then Exit Do

                        ' Item rows restart at column 0 and blank every packing column, using the
                        ' same flag checks as the packing row, so the item values land in the item
                        ' columns.
                        Counter = 0

                        OldVchCode = Txn_Rst.Fields("vchcode").Value
                        vchArr(Counter) = ""
                        Counter = Counter + 1

                        vchArr(Counter) = ""
                        Counter = Counter + 1

                        vchArr(Counter) = ""
                        Counter = Counter + 1

                        If ReportFilters.Item(7) = "Y" Then

                            vchArr(Counter) = ""
                            Counter = Counter + 1

                        End If

                        ' Flag 5 is always Y inside this block, so this slot, the packing material
                        ' column, is always skipped here.
                        If ReportFilters.Item(5) = "Y" Then
                            vchArr(Counter) = ""
                            Counter = Counter + 1
                        End If

                        If ReportFilters.Item(8) = "Main" Then
                            vchArr(Counter) = ""
                            Counter = Counter + 1
                            vchArr(Counter) = ""
                            Counter = Counter + 1
                        End If

                        If ReportFilters.Item(8) = "Alternate" Then
                            vchArr(Counter) = ""
                            Counter = Counter + 1
                            vchArr(Counter) = ""
                            Counter = Counter + 1
                        End If
                        If ReportFilters.Item(8) = "Sub" Then
                            vchArr(Counter) = ""
                            Counter = Counter + 1
                            vchArr(Counter) = ""
                            Counter = Counter + 1
                        End If

                        vchArr(Counter) = ""
                        Counter = Counter + 1

                        vchArr(Counter) = ""
                        Counter = Counter + 1

                        vchArr(Counter) = ""
                        Counter = Counter + 1

                        vchArr(Counter) = ""
                        Counter = Counter + 1

                        If ReportFilters.Item(6) = "Y" Then
                            vchArr(Counter) = ""
                            Counter = Counter + 1

                        End If

                        ' The parameter suffix uses as many of p1 to p5 as NumberofParameter says
                        ' for the values 1 to 4, and all five for any other value, 0 included. For
                        ' example, a setting of 2 gives "Name(Parameters : A , B)".
                        vchArr(Counter) = Txn_Rs2.Fields("Packed_itemname").Value
                        If gCompanyInfo.udtInvParameterDet.NumberofParameter = 1 Then
                            vchArr(Counter) = vchArr(Counter) & "(Parameters : " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p1").Value) & ")"
                        ElseIf gCompanyInfo.udtInvParameterDet.NumberofParameter = 2 Then
                            vchArr(Counter) = vchArr(Counter) & "(Parameters : " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p1").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p2").Value) & ")"
                        ElseIf gCompanyInfo.udtInvParameterDet.NumberofParameter = 3 Then
                            vchArr(Counter) = vchArr(Counter) & "(Parameters : " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p1").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p2").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p3").Value) & ")"
                        ElseIf gCompanyInfo.udtInvParameterDet.NumberofParameter = 4 Then
                            vchArr(Counter) = vchArr(Counter) & "(Parameters : " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p1").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p2").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p3").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p4").Value) & ")"
                        Else
                            vchArr(Counter) = vchArr(Counter) & "(Parameters : " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p1").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p2").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p3").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p4").Value) & " , " & gfOpenRecordSet.MasterParameterCode2Name(Txn_Rs2.Fields("p5").Value) & ")"
                        End If
                        Counter = Counter + 1
                        ' Item quantities are summed into the footer slot of the item quantity
                        ' column, which is a separate slot from the packing quantity total.
                        If ReportFilters.Item(8) = "Main" Then
                            vchArr(Counter) = (FormatNumber(Txn_Rs2.Fields("Main_qty").Value, gCompanyInfo.ItemPriceDecimal))
                            If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                                Throw_Total_Footer(Counter) = 0
                            End If
                            Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rs2.Fields("Main_qty").Value), 2)

                            Counter = Counter + 1
                            vchArr(Counter) = If(IsDBNull(Txn_Rs2.Fields("main_unit").Value), "", Txn_Rs2.Fields("main_unit").Value)
                            Counter = Counter + 1
                        End If
                        If ReportFilters.Item(8) = "Alternate" Then
                            vchArr(Counter) = (FormatNumber(Txn_Rs2.Fields("alt_qty").Value, gCompanyInfo.ItemPriceDecimal))
                            If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                                Throw_Total_Footer(Counter) = 0
                            End If
                            Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rs2.Fields("alt_qty").Value), 2)

                            Counter = Counter + 1
                            vchArr(Counter) = If(IsDBNull(Txn_Rs2.Fields("Alt_unit").Value), "", Txn_Rs2.Fields("Alt_unit").Value)
                            Counter = Counter + 1
                        End If
                        If ReportFilters.Item(8) = "Sub" Then
                            vchArr(Counter) = (FormatNumber(Txn_Rs2.Fields("sub_qty").Value, gCompanyInfo.ItemPriceDecimal))
                            If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                                Throw_Total_Footer(Counter) = 0
                            End If
                            Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rs2.Fields("sub_qty").Value), 2)

                            Counter = Counter + 1
                            vchArr(Counter) = If(IsDBNull(Txn_Rs2.Fields("sub_unit").Value), "", Txn_Rs2.Fields("sub_unit").Value)
                            Counter = Counter + 1
                        End If
                        ' These four optional cells are filled in the same order in which their
                        ' columns were added, each only when its company setting is on.
                        If gCompanyInfo.udtInvParameterDet.MaintainMRP = True Then
                            vchArr(Counter) = (Txn_Rs2.Fields("mrp").Value)
                            Counter = Counter + 1
                        End If
                        If gCompanyInfo.udtInvParameterDet.MaintainSupplierDetails = True Then
                            ' A null supplier leaves the cell blank but still advances the
                            ' column, keeping MRP, lot and barcode aligned.
                            If Not IsDBNull(Txn_Rs2.Fields("supplier_name").Value) Then
                                vchArr(Counter) = (Txn_Rs2.Fields("supplier_name").Value)
                            Else
                                vchArr(Counter) = ""
                            End If
                            Counter = Counter + 1
                        End If

                        If gCompanyInfo.udtInvParameterDet.MaintainLotNumber = True Then
                            vchArr(Counter) = (Txn_Rs2.Fields("lot_number").Value)
                            Counter = Counter + 1
                        End If

                        If gCompanyInfo.udtInvParameterDet.MaintainTrackingNo = True Then
                            vchArr(Counter) = (Txn_Rs2.Fields("trackid").Value)
                            Counter = Counter + 1
                        End If

                        If gCompanyInfo.udtInvParameterDet.MaintainBarcode = True Then
                            vchArr(Counter) = (Txn_Rs2.Fields("bcn").Value)
                            Counter = Counter + 1
                        End If

                        ' The amount cell is rounded to the currency decimal places, while its
                        ' footer total is rounded to 2 places.
                        vchArr(Counter) = (gfun_Round_Funcation(Txn_Rs2.Fields("packed_amount").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                        If Len(Trim(Throw_Total_Footer(Counter))) = 0 Then
                            Throw_Total_Footer(Counter) = 0
                        End If
                        Throw_Total_Footer(Counter) = gfun_Round_Funcation(CDbl(Throw_Total_Footer(Counter)) + CDbl(Txn_Rs2.Fields("packed_amount").Value), 2)

                        Counter = Counter + 1
                        ' Each item row gets the same tag as its packing line, so acting on an
                        ' item row opens the same voucher.
                        Call FindDrCrToDisplay(MastList, vchArr, Txn_Rst.Fields("vchcode").Value, 1, 1, 1, Txn_Rst.Fields("seriescode").Value)
                        itm = New ListViewItem(vchArr)
                        itm.Tag = Txn_Rst.Fields("vchcode").Value & ";" & Txn_Rst.Fields("vchtype").Value & ";" & Txn_Rst.Fields("seriescode").Value & ";"
                        MastList.Items.Add(itm)
                        Txn_Rs2.MoveNext()
                    Loop
                    ' The item recordset is closed for each packing line before the outer cursor
                    ' moves on.
                    Txn_Rs2.Close()
                End If

                Txn_Rst.MoveNext()
            Loop
            Txn_Rst.Close()
        End If

        ' Both branches end here: redrawing resumes, both global flags are set True, the progress
        ' bar is hidden, and pending window messages are processed.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
