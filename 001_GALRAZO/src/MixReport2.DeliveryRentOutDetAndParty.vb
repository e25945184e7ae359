' Two loaders fill a ListView with rent-out rows read from VchItemRef through
' AppGlobals.QueryExecutor, and footer totals go into Throw_Total_Footer by column index. Each one
' works as a toggle. If RefreshReport is checked and ReportReload is already True, it only sets
' the abort flag and hides the progress bar. Otherwise it sets ReportReload and rebuilds the
' columns. It then builds SQL from positions 0, 1, 2, 4, 5 and 6 of ReportFilters and adds one
' item per record, checking AppGlobals.reportAbort before each row. The voucher-wise detail tags
' each row with voucher code, series and type. The party-wise summary tags each row with a report
' key and filter values.
Partial Public Class MixReport2

    Public Sub loadDeliveryRentOutDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                      ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                                      ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        '---------------------
        If RefreshReport.Checked And ReportReload Then
            ' This branch does no query. The row loop checks reportAbort before each record, so
            ' setting it True here makes that loop exit.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is passed ByRef, so setting it here makes the next call with
            ' RefreshReport checked take the abort branch instead of reloading.
            ReportReload = True

            LableHading.Text = "Rent Out (Party Wise)- details "
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer is passed in with the labels; the row loop below adds into it by
            ' column index and treats a blank entry as zero.
            Clear_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Clear_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The column order fixes the Col indices used below: Ref. Qty is index 6 and Adj. Qty
            ' is index 7, and footer totals are kept at those same indices.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)


            ' ListArr is reused for every row, and entries 0 to 15 are blanked at the start of
            ' each row so cells a row leaves unfilled don't keep the previous row's values.
            Dim ListArr(40) As String
            Dim ListItm As ListViewItem, tmpStr As String
            Dim Col As Integer
            Dim tmpCode As Long = -1, tmpCode2 As Long = -1, tmpCode3 As Long = -1

            Dim Temp_Rs As ADODB.Recordset

            ' ReportFilters is read by position here: 0 is the party name, 1 the item name, and 5
            ' and 6 the from and to dates. Dates are shown through BS when the company uses
            ' DateTypeBS, otherwise as dd-MM-yyyy.
            Lbl_Header2.Text = "Party Name : " & ReportFilters.Item(0)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
            If AppGlobals.Comp_CompanyDateType = DateTypeBS Then
                Lbl_Header5.Text = "From : " & BS(ReportFilters.Item(5)) & " To : " & BS(ReportFilters.Item(6))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If
            ' The union has two halves. The first takes VchType 11, method 1, RecType 64 rows for
            ' the chosen item and party in the date range. The second takes VchType 4, method 2,
            ' RecType 65 rows and reports them with VchType 4. The outer filter drops rows whose
            ' MainQty is 0.
            tmpStr = "select * from ("
            ' Series comes from Tran1 by VchCode. Unit_name is the Master1 name whose code is the
            ' v1 field of the item's type-6 master. Pending adds the summed MainQty of
            ' opposite-side rows sharing ItemCode and RefCode; for example, 10 plus adjustments
            ' summing to -4 gives 6, and IIF turns no match into 0.
            tmpStr = tmpStr & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series,  (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from ((VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            tmpStr = tmpStr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4"
            tmpStr = tmpStr & "    GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            ' Party and item names are turned into codes with MasterName2Code, using master type 6
            ' for items and 2 for parties, and the codes are concatenated into the SQL as numbers.
            tmpStr = tmpStr & " where VchType = 11 And vr.ItemCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " And method = 1 And RecType = 64 "
            tmpStr = tmpStr & " and PartyCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and dated between "
            tmpStr = tmpStr & Save_Date(CDate(ReportFilters.Item(5)), 0, False) & "  and " & Save_Date(CDate(ReportFilters.Item(6)), 0, False)
            tmpStr = tmpStr & "   union all "
            tmpStr = tmpStr & " select Dated,DueDate,VchNo,vchcode,4 as VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series,  (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from (( VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            tmpStr = tmpStr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 1 AND VchType = 11"
            tmpStr = tmpStr & "      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"
            tmpStr = tmpStr & " where VchType = 4 And vr.ItemCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " And method = 2 And RecType = 65  "
            tmpStr = tmpStr & " and PartyCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0)
            tmpStr = tmpStr & " and dated between " & Save_Date(CDate(ReportFilters.Item(5)), 0, False) & "  and " & Save_Date(CDate(ReportFilters.Item(6)), 0, False) & ") as v where MainQty <>0 "

            ' The new Recordset created here is replaced by the one RunSqlQueryReturn returns.
            Temp_Rs = New ADODB.Recordset
            Temp_Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpStr, 1)

            Dim tmpInt As Integer
            tmpInt = 1
            Do While Not Temp_Rs.EOF

                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress is the row number over RecordCount as a percent; with 3 records, row 1
                ' gives 33.33, stored as 33 on assignment.
                PrgressBar.Value = (tmpInt / Temp_Rs.RecordCount) * 100
                tmpInt += 1
                For I As Integer = 0 To 15
                    ListArr(I) = ""
                Next
                Col = 0
                If AppGlobals.Comp_CompanyDateType = DateTypeBS Then
                    ListArr(Col) = BS(Temp_Rs.Fields("Dated").Value)
                Else
                    ListArr(Col) = Format(Temp_Rs.Fields("Dated").Value, "dd-MM-yyyy")
                End If
                Col += 1
                If AppGlobals.Comp_CompanyDateType = DateTypeBS Then
                    ListArr(Col) = BS(Temp_Rs.Fields("DueDate").Value)
                Else
                    ListArr(Col) = Format(Temp_Rs.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                Col += 1
                ' A negative vchcode shows RefNo in the voucher-number column instead of VchNo.
                If Temp_Rs.Fields("vchcode").Value < 0 Then
                    ListArr(Col) = Trim(Temp_Rs.Fields("refno").Value)
                    Col += 1
                Else
                    ListArr(Col) = Trim(Temp_Rs.Fields("VchNo").Value)
                    Col += 1
                End If
                ' The second union half forces vchtype to 4, so its rows get the short name for
                ' type 4 whatever their stored type.
                ListArr(Col) = AppGlobals.MasterData.Vchtype2ShortName(Temp_Rs.Fields("vchtype").Value)
                Col = Col + 1
                '----
                tmpCode = Temp_Rs.Fields("vchcode").Value
                tmpCode2 = Temp_Rs.Fields("refcode").Value
                ListArr(Col) = Temp_Rs.Fields("iname").Value
                Col += 1
                ' When MainQty is null, the unit and both quantity cells stay blank and no totals
                ' change. Otherwise the sign picks the column: MainQty 5 puts "5.00" in Ref. Qty,
                ' while MainQty -3.5 puts "3.50" in Adj. Qty and adds 3.5 to footer index 7.
                If Not IsDBNull(Temp_Rs.Fields("MainQty").Value) Then
                    ListArr(Col) = Temp_Rs.Fields("Unit_name").Value
                    Col += 1
                    If Temp_Rs.Fields("MainQty").Value > 0 Then
                        ListArr(Col) = FormatDecimal(Temp_Rs.Fields("MainQty").Value, 2)
                        ' A blank footer entry is first set to 0 because CDbl on an empty string
                        ' would throw.
                        If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
                        Throw_Total_Footer(Col) = FormatDecimal(CDbl(Throw_Total_Footer(Col)) + CDbl(Temp_Rs.Fields("MainQty").Value), 2)
                        Col += 1
                    Else
                        ListArr(Col) = ""
                        Col += 1
                    End If
                    If Temp_Rs.Fields("MainQty").Value < 0 Then
                        ListArr(Col) = FormatDecimal(Temp_Rs.Fields("MainQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
                        Throw_Total_Footer(Col) = FormatDecimal(CDbl(Throw_Total_Footer(Col)) + CDbl(Temp_Rs.Fields("MainQty").Value * -1), 2)
                        Col += 1
                    Else
                        ListArr(Col) = ""
                        Col += 1
                    End If
                End If
                ListItm = New ListViewItem(ListArr)

                ' The tag is vchcode, series and vchtype joined with semicolons, each followed by
                ' one, for example "125;3;11;".
                ListItm.Tag = Temp_Rs.Fields("vchcode").Value & ";" & Temp_Rs.Fields("series").Value & ";" & Temp_Rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(ListItm)
                Temp_Rs.MoveNext()
            Loop
        End If

        ' These view settings run on both branches, so the list is in details mode even after an
        ' abort call.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True after a full load as well as after the abort branch.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    Public Sub loadDeliveryRentOutPartydl(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                      ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                                     ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)


        ' This is the same toggle as the detail loader: with RefreshReport checked and
        ' ReportReload True, it only aborts and hides the progress bar.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Pending Rent Out Details(Party Wise)"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Clear_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Ref. Qty is at index 3 and Pen. Qty at index 4, matching the Col values where footer
            ' totals are added.
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Every row writes indices 0 to 4, so those cells are always overwritten even though
            ' the array isn't cleared between rows.
            Dim ListArr(30) As String
            Dim itm As ListViewItem
            Dim Col As Integer = 0
            Dim refnameq As String = ""

            add_item2report("DeliveryRentOutPartydl", MastList)

            ' Repainting is suspended while rows are added; EndUpdate after the If resumes it.
            MastList.BeginUpdate()

            Dim tmpquery As String
            Dim Temp_Rs As ADODB.Recordset
            Temp_Rs = New ADODB.Recordset
            ' The inner query selects VchType 11, method 1 rows with RecType 64 or 65 in the date
            ' range. Pending subtracts or adds the summed VchType 4, method 2 quantities with the
            ' same ItemCode and RefCode. The outer query sums qty and pending per party, item,
            ' unit and MC name.
            tmpquery = " Select v.party_name as pname,v.Item_name as iname,v.unit_name as uname,sum(qty)as qty1,sum(Pending) as pending1 ,v.Mc_name as mcname from( "
            tmpquery = tmpquery & " SELECT "
            tmpquery = tmpquery & "  vr.RefNo as refnoo,VR.dated,  (select seriescode from tran1 as t where t.vchcode=vr.vchcode) as series,vr.VchCode as vchcodee,vr.VchType as vchtypee"
            tmpquery = tmpquery & " , VR.VchNo as Vchnoo, m1.name as Party_name, m2.name as Item_name, m3.name as Mc_name, VR.MainQty as qty , "
            tmpquery = tmpquery & "   vr.MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending, "
            tmpquery = tmpquery & "  (SELECT name FROM master1 WHERE code IN ( SELECT v1 FROM master1 WHERE mastertype = 6 AND code = VR.ItemCode )) AS unit_name,"
            tmpquery = tmpquery & " vr.Para1,vr.Para2,vr.Para3,vr.Para4,vr.Para5,vr.Para6,vr.Para7,vr.Para8,vr.Para9,vr.Para10,vr.Para11,vr.Para12,VR.Amount / VR.MainQty AS price, VR.Amount as Amountt "
            tmpquery = tmpquery & " FROM ((((VchItemRef AS VR"
            tmpquery = tmpquery & " LEFT JOIN master1 AS m1 ON VR.PartyCode = m1.Code) "
            tmpquery = tmpquery & " LEFT JOIN master1 AS m2 ON VR.ItemCode = m2.Code)"
            tmpquery = tmpquery & " LEFT JOIN master1 AS m3 ON VR.MCCode = m3.Code)"
            tmpquery = tmpquery & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4    GROUP BY ItemCode, RefCode ) as A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            tmpquery = tmpquery & " WHERE VR.VchType = 11 AND VR.Method = 1 and vr.RecType in(64,65) "
            tmpquery = tmpquery & " and  dated between " & Save_Date(CDate(ReportFilters.Item(5)), 0, False) & " and " & Save_Date(CDate(ReportFilters.Item(6)), 0, False)
            ' Position 0 holds either a mode keyword or a party name, and only a literal name adds
            ' a PartyCode condition. The item at position 1 is skipped in GROUP mode, where
            ' position 1 holds the group name. Position 4 names a type-11 master matched against
            ' MCCode.
            If ReportFilters.Item(0) <> "" AndAlso Array.IndexOf(New String() {"ALL", "GROUP", "ONE", "SELECTED", "CATEGORY"}, CStr(ReportFilters.Item(0))) < 0 Then tmpquery = tmpquery & " and vr.PartyCode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0)
            If ReportFilters.Item(1) <> "" AndAlso CStr(ReportFilters.Item(0)) <> "GROUP" Then tmpquery = tmpquery & " and vr.itemCode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
            If ReportFilters.Item(4) <> "" Then tmpquery = tmpquery & " and vr.mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0)

            If ReportFilters.Item(0) = "ALL" Then
                tmpquery = tmpquery & ""

            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' In GROUP mode, parties are limited to those whose parentgrp is in SetGroupArr's
                ' list, with -1 added to that IN list.
                tmpquery = tmpquery & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & SetGroupArr(ReportFilters.Item(1), False) & "-1))"

            ElseIf ReportFilters.Item(0) = "ONE" Then
                ' In ONE mode, the party at position 2 is matched by name or alias, with single
                ' quotes doubled for the SQL literal. SELECTED inserts TempSelectedAccount as it
                ' is, and CATEGORY adds no party condition here.
                tmpquery = tmpquery & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                tmpquery = tmpquery & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If

            ' Grouping happens on names rather than codes, so two masters with the same name fall
            ' into one row.
            tmpquery = tmpquery & " ) as v " & " group by v.Item_name,v.unit_name,v.Mc_name,v.Party_name "

            Temp_Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpquery, 1)
            Dim tmpInt As Integer
            tmpInt = 1
            ' The header text follows the same mode keywords; ONE and CATEGORY show position 2,
            ' and GROUP shows position 1.
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
            End If
            ' This loader always shows the range as dd-MM-yyyy, with no BS conversion.
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")

            Do While Temp_Rs.EOF = False
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = (tmpInt / Temp_Rs.RecordCount) * 100
                tmpInt += 1

                Col = 0
                ' The party name is written only when it differs from the previous row's, so rows
                ' for parties A, A, B show "A", "", "B".
                If refnameq <> Temp_Rs.Fields("pname").Value Then
                    ListArr(Col) = Temp_Rs.Fields("pname").Value
                    Col += 1
                Else
                    ListArr(Col) = ""
                    Col = 1
                End If
                refnameq = Temp_Rs.Fields("pname").Value
                ListArr(Col) = Temp_Rs.Fields("iname").Value
                Col += 1
                ListArr(Col) = Temp_Rs.Fields("uname").Value
                Col += 1

                ' Cells use the inventory quantity decimals, while the running totals are rounded
                ' to the currency decimal places.
                ListArr(Col) = format_Number(Temp_Rs.Fields("qty1").Value, AppGlobals.InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
                Throw_Total_Footer(Col) = FormatDecimal(CDbl(Throw_Total_Footer(Col)) + CDbl(Temp_Rs.Fields("qty1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Col += 1
                ListArr(Col) = format_Number(Temp_Rs.Fields("Pending1").Value, AppGlobals.InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
                Throw_Total_Footer(Col) = FormatDecimal(CDbl(Throw_Total_Footer(Col)) + CDbl(Temp_Rs.Fields("Pending1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Col += 1
                set_item_w_subtotal(MastList, ListArr, 0, 1, 1, 1, 0)

                itm = New ListViewItem(ListArr)
                ' The tag carries the key "DeliveryRentOutPendingDet", item, party, "ONE", an
                ' empty field, MC name and the from and to filters, all semicolon-joined with a
                ' trailing semicolon.
                itm.Tag = "DeliveryRentOutPendingDet" & ";" & Temp_Rs.Fields("iname").Value & ";" & Temp_Rs.Fields("pname").Value & ";" & "ONE" & ";" & "" & ";" & Temp_Rs.Fields("mcname").Value & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";"
                MastList.Items.Add(itm)
                Temp_Rs.MoveNext()
            Loop
        End If
        MastList.EndUpdate()

        ' tmpentercnt and reportAbort end True on both branches, as in the abort path.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
