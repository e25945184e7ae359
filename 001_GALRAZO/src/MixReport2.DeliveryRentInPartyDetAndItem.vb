' Builds two pending rent-in reports in a ListView from VchItemRef rows. loadDeliveryRentInItemdl
' totals reference and pending quantities per item and party. Each of its rows carries a tag
' naming DeliveryRentInPartyDet, followed by the item, party, machine and date range in the same
' positions that loadDeliveryRentInPartyDet reads from ReportFilters. loadDeliveryRentInPartyDet
' lists the individual vouchers for one item and party. Both methods follow one pattern: if the
' refresh box is ticked and a load has already run, they only raise the abort flags; otherwise
' they rebuild columns and headers, run one SQL query, add one row per record and add quantity
' columns into Throw_Total_Footer.
Partial Public Class MixReport2

    ''' <summary>
    ''' Voucher-level report for one item and one party. ReportReload is ByRef, so the caller sees
    ''' it become True after a load.
    ''' </summary>
    Public Sub loadDeliveryRentInPartyDet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' With refresh ticked after an earlier load, this branch only stops the report and hides
        ' the progress bar. The common tail at the end of the method still runs.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Setting this first means the next call with refresh ticked takes the abort branch
            ' instead of reloading.
            ReportReload = True

            LableHading.Text = "Rent In Pending details "

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            clearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            clearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column order fixes the array indices used below: Ref. Qty. is index 6 and Adj. Qty
            ' is index 7, and those same indices are used in Throw_Total_Footer.
            MastList.Columns.Add("Date", 100, 0)
            MastList.Columns.Add("Due Date", 100, 0)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, 0)
            MastList.Columns.Add("Unit", 80, 0)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)

            Dim VchDet(40) As String
            loadGridCustomization("DeliveryRentInPartyDet", MastList)
            Dim LI As ListViewItem
            Dim i As Integer

            Dim OldVchCode As Long = -1
            Dim VchCode As Long = -1
            Dim RefCode As Long = -1

            ' This method reads ReportFilters as follows: 0 is the item name, 1 the party name, 4
            ' an optional machine name, and 5 and 6 the from and to dates.
            Lbl_Header2.Text = "Party Name : " & ReportFilters(1)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)

            ' With the BS date type, dates go through BSDate; otherwise they are shown as
            ' dd-MM-yyyy.
            If Comp_CompanyDateType = BSdateType Then
                Lbl_Header5.Text = "From : " & BSDate(CDate(ReportFilters(5))) & " To : " & BSDate(CDate(ReportFilters(6)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            ' The first half of the union takes type 4, method 1, RecType 66 rows. It left-joins
            ' the summed MainQty of type 4, method 2 rows that share the item and RefCode. Pending
            ' is computed, but the loop below never reads it.
            Dim tmpstr As String = "select * from ("
            tmpstr = tmpstr & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, " & _
                " (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name," & _
                "MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from ((VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "

            tmpstr = tmpstr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4"
            tmpstr = tmpstr & "    GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "

            ' Item and party names are turned into codes and concatenated as bare numbers. BETWEEN
            ' includes both end dates.
            tmpstr = tmpstr & " where VchType = 4 And vr.ItemCode =" & MasterData.MasterName2Code(ReportFilters(0), FieldType.ItemName, 0) & " And method = 1 And RecType = 66 " & _
                        " and PartyCode =" & MasterData.MasterName2Code(ReportFilters(1), FieldType.PartyName, 0) & _
                        " and dated between " & ConvertDateToSqlFormat(CDate(ReportFilters(5)), 0, False) & "  and " & ConvertDateToSqlFormat(CDate(ReportFilters(6)), 0, False)
            ' The machine condition is added only when a machine name is given, and the same check
            ' is repeated for the second half.
            If ReportFilters(4) <> "" Then tmpstr = tmpstr & " and vr.MCCode = " & MasterData.MasterName2Code(ReportFilters(4), FieldType.MachineName, 0)

            ' The second half mirrors the first for type 11: method 2, RecType 67 rows, with
            ' adjustments summed from type 11, method 1 rows.
            tmpstr = tmpstr & "   union all "
            tmpstr = tmpstr & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, " & _
                " (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name," & _
                "MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from (( VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "

            tmpstr = tmpstr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 1 AND VchType = 11"
            tmpstr = tmpstr & "      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"

            tmpstr = tmpstr & " where VchType = 11 And vr.ItemCode =" & MasterData.MasterName2Code(ReportFilters(0), FieldType.ItemName, 0) & " And method = 2 And RecType = 67  " & _
                        " and PartyCode =" & MasterData.MasterName2Code(ReportFilters(1), FieldType.PartyName, 0) & _
                        " and dated between " & ConvertDateToSqlFormat(CDate(ReportFilters(5)), 0, False) & "  and " & ConvertDateToSqlFormat(CDate(ReportFilters(6)), 0, False)
            If ReportFilters(4) <> "" Then tmpstr = tmpstr & " and vr.MCCode = " & MasterData.MasterName2Code(ReportFilters(4), FieldType.MachineName, 0)
            ' Rows with zero MainQty are dropped, so each quantity that reaches the loop is either
            ' positive or negative. Ordering by RefCode, then Dated, keeps each reference next to
            ' its adjustments.
            tmpstr = tmpstr & ") as v where MainQty <>0 order by RefCode ,Dated "

            Dim RsAccount As New ADODB.Recordset
            RsAccount = QueryExecutor.RunSqlQueryReturn(tmpstr, 1)

            Dim run_i As Integer
            run_i = 1
            Do While RsAccount.EOF = False

                ' If AppGlobals.reportAbort is already True when the loop starts, no rows are
                ' added.
                If AppGlobals.reportAbort = True Then Exit Do

                ' Example: record 3 of 12 gives (3 / 12) * 100 = 25.
                PrgressBar.Value = (run_i / RsAccount.RecordCount) * 100
                run_i += 1

                ' VchDet is reused for every row, so these slots are reset so that blanks left by
                ' the null-quantity path do not carry over from the previous record.
                VchDet(0) = ""
                VchDet(1) = ""
                VchDet(2) = ""
                VchDet(3) = ""
                VchDet(4) = ""
                VchDet(5) = ""
                VchDet(6) = ""
                VchDet(7) = ""
                VchDet(8) = ""
                VchDet(9) = ""
                VchDet(10) = ""
                VchDet(11) = ""
                VchDet(12) = ""
                VchDet(13) = ""
                VchDet(14) = ""
                VchDet(15) = ""

                i = 0
                If Comp_CompanyDateType = BSdateType Then
                    VchDet(i) = BSDate(RsAccount.Fields("Dated").Value)
                Else
                    VchDet(i) = Format(RsAccount.Fields("Dated").Value, "dd-MM-yyyy")
                End If
                i += 1
                If Comp_CompanyDateType = BSdateType Then
                    VchDet(i) = BSDate(RsAccount.Fields("DueDate").Value)
                Else
                    VchDet(i) = Format(RsAccount.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                i += 1

                ' A negative vchcode makes the row show RefNo instead of VchNo.
                If RsAccount.Fields("vchcode").Value < 0 Then
                    VchDet(i) = Trim(RsAccount.Fields("refno").Value)
                    i += 1
                Else
                    VchDet(i) = Trim(RsAccount.Fields("VchNo").Value)
                    i += 1
                End If
                VchDet(i) = MasterData.Vchtype2ShortName(RsAccount.Fields("vchtype").Value)
                i += 1
                VchCode = RsAccount.Fields("vchcode").Value
                RefCode = RsAccount.Fields("refcode").Value

                VchDet(i) = RsAccount.Fields("iname").Value
                i += 1

                ' When MainQty is null, the unit and both quantity cells stay blank, but the row
                ' is still added.
                If IsDBNull(RsAccount.Fields("MainQty").Value) = False Then


                    VchDet(i) = RsAccount.Fields("Unit_name").Value
                    i += 1
                    ' A positive quantity goes to Ref. Qty. and is added to footer index 6.
                    If RsAccount.Fields("MainQty").Value > 0 Then
                        VchDet(i) = myFormat(RsAccount.Fields("MainQty").Value, 2)

                        ' An empty footer slot is seeded with 0 so that CDbl does not fail on the
                        ' first addition.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                        Throw_Total_Footer(i) = myFormat(CDbl(Throw_Total_Footer(i)) + CDbl(RsAccount.Fields("MainQty").Value), 2)
                        i += 1
                    Else
                        VchDet(i) = ""
                        i += 1
                    End If

                    ' A negative quantity is shown without its sign under Adj. Qty. For example,
                    ' -5 shows as 5.00 and adds 5 to footer index 7.
                    If RsAccount.Fields("MainQty").Value < 0 Then
                        VchDet(i) = myFormat(RsAccount.Fields("MainQty").Value * -1, 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                        Throw_Total_Footer(i) = myFormat(CDbl(Throw_Total_Footer(i)) + CDbl(RsAccount.Fields("MainQty").Value * -1), 2)
                        i += 1
                    Else
                        VchDet(i) = ""
                        i += 1
                    End If

                End If


                ' The tag holds vchcode, series and vchtype, each followed by a semicolon.
                LI = New ListViewItem(VchDet)
                LI.Tag = RsAccount.Fields("vchcode").Value & ";" & _
                RsAccount.Fields("series").Value & ";" & _
                RsAccount.Fields("vchtype").Value & ";"

                MastList.Items.Add(LI)

                RsAccount.MoveNext()

            Loop
        End If

        ' This tail runs after both branches and always leaves reportAbort True with the progress
        ' bar hidden.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Item-wise summary of pending rent-in quantities per party. It uses the same refresh and
    ''' abort pattern as loadDeliveryRentInPartyDet.
    ''' </summary>
    Public Sub loadDeliveryRentInItemdl(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' Same abort-only branch as the detail report.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Pending Rent In Details(Item Wise)"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Quantity columns land at indices 3 (Ref. Qty.) and 4 (Pen. Qty), which are also
            ' their footer indices.
            MastList.Columns.Add("Item Name", 330, 0)
            MastList.Columns.Add("Party Name", 330, 0)
            MastList.Columns.Add("Unit", 80, 0)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim MastDet(30) As String
            Dim Li As ListViewItem
            Dim i As Integer = 0
            Dim OldItem As String = ""
            loadGridCustomization("DeliveryRentInItemdl", MastList)
            MastList.BeginUpdate()

            Dim RsStock As New ADODB.Recordset
            Dim TStr As String

            ' The outer query sums quantity and pending per item, unit, machine and party. The
            ' same item and party used on two machines therefore gives two rows.
            TStr = " Select v.party_name as pname,v.Item_name as iname,v.unit_name as uname,sum(qty)as qty1,sum(Pending) as pending1 ,v.Mc_name as mcname from( "
            TStr = TStr & " SELECT "
            TStr = TStr & "  vr.RefNo as refnoo,VR.dated,  (select seriescode from tran1 as t where t.vchcode=vr.vchcode) as series,vr.VchCode as vchcodee,vr.VchType as vchtypee"
            TStr = TStr & " , VR.VchNo as Vchnoo, m1.name as Party_name, m2.name as Item_name, m3.name as Mc_name, VR.MainQty as qty , "
            ' Pending adds the adjustment sum as stored, so a MainQty of 10 with adjustments
            ' summing to -4 gives 6. When there are no adjustments, the IIF turns the null into 0.
            TStr = TStr & "   vr.MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending, "
            TStr = TStr & "  (SELECT name FROM master1 WHERE code IN ( SELECT v1 FROM master1 WHERE mastertype = 6 AND code = VR.ItemCode )) AS unit_name,"
            TStr = TStr & " vr.Para1,vr.Para2,vr.Para3,vr.Para4,vr.Para5,vr.Para6,vr.Para7,vr.Para8,vr.Para9,vr.Para10,vr.Para11,vr.Para12,VR.Amount / VR.MainQty AS price, VR.Amount as Amountt "
            TStr = TStr & " FROM ((((VchItemRef AS VR"
            TStr = TStr & " LEFT JOIN master1 AS m1 ON VR.PartyCode = m1.Code) "
            TStr = TStr & " LEFT JOIN master1 AS m2 ON VR.ItemCode = m2.Code)"
            TStr = TStr & " LEFT JOIN master1 AS m3 ON VR.MCCode = m3.Code)"

            ' Adjustments here come only from type 11, method 2 rows that match on item and
            ' RefCode.
            TStr = TStr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 11    GROUP BY ItemCode, RefCode ) as A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            TStr = TStr & " WHERE VR.VchType = 4 AND VR.Method = 1 and vr.RecType in(66) "
            TStr = TStr & " and  dated between " & ConvertDateToSqlFormat(CDate(ReportFilters(5)), 0, False) & " and " & ConvertDateToSqlFormat(CDate(ReportFilters(6)), 0, False)

            ' Party, item and machine filters are added only when their value is not empty and
            ' is not used by the account mode.
            If ReportFilters(0) <> "" And ReportFilters(0) <> "ALL" And ReportFilters(0) <> "GROUP" And ReportFilters(0) <> "ONE" And ReportFilters(0) <> "SELECTED" Then
                TStr = TStr & " and vr.PartyCode = " & MasterData.MasterName2Code(ReportFilters(0), FieldType.PartyName, 0)
            End If
            ' In GROUP mode ReportFilters(1) holds the group name, so the item filter is skipped.
            If ReportFilters(1) <> "" And ReportFilters(0) <> "GROUP" Then
                TStr = TStr & " and vr.itemCode = " & MasterData.MasterName2Code(ReportFilters(1), FieldType.ItemName, 0)
            End If
            If ReportFilters(4) <> "" Then
                TStr = TStr & " and vr.mccode = " & MasterData.MasterName2Code(ReportFilters(4), FieldType.MachineName, 0)
            End If

            If ReportFilters(0) = "ALL" Then
                TStr = TStr & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' Limits the report to parties of master type 2 whose parent group is in the list
                ' returned by getGroupsOfParent, with -1 appended as the last entry of the IN
                ' list.
                TStr = TStr & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & getGroupsOfParent(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                ' Single quotes in the account name are doubled before being embedded, and the
                ' name can match either the party name or its alias.
                TStr = TStr & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' The selected-account list is inserted into the IN clause as it stands.
                TStr = TStr & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If

            TStr = TStr & " ) as v  group by v.Item_name,v.unit_name,v.Mc_name,v.Party_name "


            RsStock = QueryExecutor.RunSqlQueryReturn(TStr, 1)

            Dim run_i As Integer
            run_i = 1

            ' The header reflects the account mode. CATEGORY changes only this label and adds no
            ' query condition.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If

            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")

            Do While RsStock.EOF = False
                If AppGlobals.reportAbort = True Then Exit Do

                PrgressBar.Value = (run_i / RsStock.RecordCount) * 100
                run_i += 1
                i = 0

                ' An item name repeated from the previous row is shown blank. Setting i to 1 still
                ' places the party name in column 1.
                If OldItem <> RsStock.Fields("iname").Value Then
                    MastDet(i) = RsStock.Fields("iname").Value
                    i += 1
                Else
                    MastDet(i) = ""
                    i = 1
                End If
                OldItem = RsStock.Fields("iname").Value

                MastDet(i) = RsStock.Fields("pname").Value
                i += 1

                MastDet(i) = RsStock.Fields("uname").Value
                i += 1
                MastDet(i) = FormatQty(RsStock.Fields("qty1").Value, InventorySettings.QtyDecimal)
                ' An empty footer slot is seeded with 0 before adding, as in the detail report.
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                Throw_Total_Footer(i) = myFormat(CDbl(Throw_Total_Footer(i)) + CDbl(RsStock.Fields("qty1").Value), CompanyInfo.CurrencyDecimalPlace)
                i += 1

                MastDet(i) = FormatQty(RsStock.Fields("Pending1").Value, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                Throw_Total_Footer(i) = myFormat(CDbl(Throw_Total_Footer(i)) + CDbl(RsStock.Fields("Pending1").Value), CompanyInfo.CurrencyDecimalPlace)
                i += 1

                modify_gridstring(MastList, MastDet, 0, 1, 1, 1, 0)

                Li = New ListViewItem(MastDet)
                ' The tag names DeliveryRentInPartyDet, then lists the item, party, ONE, an empty
                ' field, the machine, and the from and to dates. After the first field, these line
                ' up with ReportFilters positions 0 to 6 as read by loadDeliveryRentInPartyDet.
                Li.Tag = "DeliveryRentInPartyDet;" & RsStock.Fields("iname").Value & ";" & RsStock.Fields("pname").Value & ";" & "ONE" & ";" & "" & ";" & RsStock.Fields("mcname").Value & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";"
                MastList.Items.Add(Li)

                RsStock.MoveNext()

            Loop
        End If

        ' This tail runs after both branches, so EndUpdate is called even when the abort branch
        ' was taken.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
