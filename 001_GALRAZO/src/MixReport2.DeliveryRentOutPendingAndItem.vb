' Builds two rent-out delivery reports into a caller-supplied ListView: a per-voucher list for one
' item and party, and a per-item, per-party summary of referenced and pending quantity. Each
' method either stops, when RefreshReport is ticked and ReportReload is already True, or rebuilds
' the columns, header labels and rows from an ADODB recordset returned by exS.RunSqlQueryReturn.
' Rows come from VchItemRef, where each rent-out reference row (VchType 11, Method 1) is paired
' with the sum of the VchType 4, Method 2 rows that share its item and reference code. Running
' column totals are kept as strings in Throw_Total_Footer, at the same index as their column. Each
' summary row carries a tag that names the detail report for drill-down.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportReload works as a toggle shared with the caller. If RefreshReport is ticked and
    ''' ReportReload is already True, the call only stops the run. Otherwise the report is rebuilt
    ''' and ReportReload is left True for the next call.
    ''' </summary>
    Public Sub loadDeliveryRentOutPendingDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean) 'Rent Out Pending details Report.
        If ((RefreshReport.Checked = True) And (ReportReload = True)) Then
            AppGlobals.tmpentercnt = True
            ' Both row loops test reportAbort on every record, so raising it here makes a running
            ' loop leave at its next check.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Rent Out Pending details "
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Empties the header and footer labels and the footer totals, so the sums below start
            ' from blank slots.
            clear_reports_heading_footers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clear_reports_heading_footers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The column order fixes the subitem indices used below: Ref. Qty. is index 6 and Adj.
            ' Qty is index 7, and the same indices select their slots in Throw_Total_Footer.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)

            Dim LvwSubItem(40) As String
            Dim LvwItem As ListViewItem
            Dim LvwSubItemIndex As Integer
            Dim tmpvchcode As Long = -1
            Dim tmprefcode As Long = -1
            Dim tmpseriescode As Long = -1

            ' In this report ReportFilters(0) is the item name, (1) is the party name, and (5) and
            ' (6) are the from and to dates.
            Lbl_Header2.Text = "Party Name : " & ReportFilters(1)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)

            If AppGlobals.Comp_CompanyDateType = Comp_Company_Date_Type_Date Then
                Lbl_Header5.Text = "From : " & FormatCompanyDate(CType(ReportFilters(5), Date)) & " To : " & FormatCompanyDate(CType(ReportFilters(6), Date))
            Else
                Lbl_Header5.Text = "From : " & Format(CType(ReportFilters(5), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(6), Date), "dd-MM-yyyy")
            End If


            Dim tmpsqlstring As String = ""
            tmpsqlstring = "select * from ("
            ' The first branch returns the rent-out reference rows. Pending is MainQty plus the
            ' summed MainQty of the matching VchType 4, Method 2 rows, with 0 used when there are
            ' none. For example, MainQty 10 with matching rows summing to -4 gives Pending 6.
            tmpsqlstring &= " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, " & _
                " (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from ((VchItemRef as vr" & _
                " LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            tmpsqlstring &= " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4" & _
                "    GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            ' Item and party names are turned into codes through MasterName2Code, using master
            ' type 6 for the item and 2 for the party.
            tmpsqlstring &= " where VchType = 11 And vr.ItemCode =" & ms.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & " And method = 1 And RecType = 64 "

            tmpsqlstring &= " and PartyCode =" & ms.MasterName2Code(CType(ReportFilters(1), String), 2, 0)

            tmpsqlstring &= " and dated between " & GetDateQueryString(CDate(ReportFilters(5)), 0, False) & "  and " & GetDateQueryString(CDate(ReportFilters(6)), 0, False)


            tmpsqlstring &= "   union all "

            ' The second branch returns the adjustment rows with VchType forced to the literal 4.
            ' Its Pending is worked out against the VchType 11, Method 1 rows.
            tmpsqlstring &= " select Dated,DueDate,VchNo,vchcode,4 as VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, " & _
                " (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from (( VchItemRef as vr" & _
                " LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            tmpsqlstring &= " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 1 AND VchType = 11" & _
                "      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"
            tmpsqlstring &= " where VchType = 4 And vr.ItemCode =" & ms.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & " And method = 2 And RecType = 64  "
            tmpsqlstring &= " and PartyCode =" & ms.MasterName2Code(CType(ReportFilters(1), String), 2, 0)
            tmpsqlstring &= " and dated between " & GetDateQueryString(CDate(ReportFilters(5)), 0, False) & "  and " & GetDateQueryString(CDate(ReportFilters(6)), 0, False)
            ' The outer filter drops rows with zero quantity. Sorting by RefCode, then Dated,
            ' places each reference beside its adjustments in date order.
            tmpsqlstring &= ") as v where MainQty <>0 order by RefCode ,Dated "

            Dim rs As New Recordset
            rs = exS.RunSqlQueryReturn(tmpsqlstring, 1)

            Dim tmpRecCnt As Integer
            tmpRecCnt = 1
            While rs.EOF = False
                If AppGlobals.reportAbort Then Exit While
                ' Sets the bar to the share of records reached. For example, record 3 of 12 gives
                ' 3 / 12 * 100 = 25.
                PrgressBar.Value = (tmpRecCnt / rs.RecordCount) * 100
                tmpRecCnt = tmpRecCnt + 1


                ' Only the first 16 slots are reset for each row. That is enough, because this
                ' report fills at most 8 cells.
                For i As Integer = 0 To 15
                    LvwSubItem(i) = ""
                Next
                LvwSubItemIndex = 0

                If AppGlobals.Comp_CompanyDateType = Comp_Company_Date_Type_Date Then
                    LvwSubItem(LvwSubItemIndex) = FormatCompanyDate(rs.Fields("Dated").Value)
                Else
                    LvwSubItem(LvwSubItemIndex) = Format(rs.Fields("Dated").Value, "dd-MM-yyyy")
                End If
                LvwSubItemIndex = LvwSubItemIndex + 1

                If AppGlobals.Comp_CompanyDateType = Comp_Company_Date_Type_Date Then
                    LvwSubItem(LvwSubItemIndex) = FormatCompanyDate(rs.Fields("DueDate").Value)
                Else
                    LvwSubItem(LvwSubItemIndex) = Format(rs.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                LvwSubItemIndex = LvwSubItemIndex + 1

                ' A row with a negative vchcode shows its RefNo in place of VchNo.
                If rs.Fields("vchcode").Value < 0 Then
                    LvwSubItem(LvwSubItemIndex) = Trim(rs.Fields("refno").Value)
                    LvwSubItemIndex = LvwSubItemIndex + 1
                Else
                    LvwSubItem(LvwSubItemIndex) = Trim(rs.Fields("VchNo").Value)
                    LvwSubItemIndex = LvwSubItemIndex + 1

                End If

                LvwSubItem(LvwSubItemIndex) = ms.Vchtype2ShortName(rs.Fields("vchtype").Value)
                LvwSubItemIndex = LvwSubItemIndex + 1

                tmpvchcode = rs.Fields("vchcode").Value
                tmprefcode = rs.Fields("refcode").Value
                LvwSubItem(LvwSubItemIndex) = rs.Fields("iname").Value
                LvwSubItemIndex = LvwSubItemIndex + 1
                ' When MainQty is null, the unit and both quantity cells stay blank from the
                ' reset, and no total changes.
                If IsDBNull(rs.Fields("MainQty").Value) = False Then
                    LvwSubItem(LvwSubItemIndex) = rs.Fields("Unit_name").Value
                    LvwSubItemIndex = LvwSubItemIndex + 1
                    ' The sign of MainQty picks the column. A positive value goes under Ref. Qty.
                    ' (index 6). A negative value goes under Adj. Qty (index 7) as its absolute
                    ' value, so -3 shows as 3 and adds 3 to that total. Zero cannot reach this
                    ' point, because the query removes it.
                    If rs.Fields("MainQty").Value > 0 Then
                        LvwSubItem(LvwSubItemIndex) = str(rs.Fields("MainQty").Value, 2)
                        ' An empty total slot is seeded with 0 first, because CDbl of an empty
                        ' string would throw.
                        If Len(Trim(Throw_Total_Footer(LvwSubItemIndex))) = 0 Then
                            Throw_Total_Footer(LvwSubItemIndex) = 0
                        End If
                        Throw_Total_Footer(LvwSubItemIndex) = str((CDbl(Throw_Total_Footer(LvwSubItemIndex)) + CDbl(rs.Fields("MainQty").Value)), 2)
                        LvwSubItemIndex = LvwSubItemIndex + 1
                    Else
                        LvwSubItem(LvwSubItemIndex) = ""
                        LvwSubItemIndex = LvwSubItemIndex + 1
                    End If

                    If rs.Fields("MainQty").Value < 0 Then
                        LvwSubItem(LvwSubItemIndex) = str(rs.Fields("MainQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(LvwSubItemIndex))) = 0 Then
                            Throw_Total_Footer(LvwSubItemIndex) = 0
                        End If
                        Throw_Total_Footer(LvwSubItemIndex) = str((CDbl(Throw_Total_Footer(LvwSubItemIndex)) + CDbl(rs.Fields("MainQty").Value * -1)), 2)
                        LvwSubItemIndex = LvwSubItemIndex + 1
                    Else
                        LvwSubItem(LvwSubItemIndex) = ""
                        LvwSubItemIndex = LvwSubItemIndex + 1
                    End If
                End If
                LvwItem = New ListViewItem(LvwSubItem)
                ' The tag holds vchcode, series and vchtype, each followed by a semicolon.
                LvwItem.Tag = rs.Fields("vchcode").Value & ";" & _
                      rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(LvwItem)

                rs.MoveNext()
            End While
        End If

        ' This runs after either branch: it sets the list's view style, leaves reportAbort True
        ' and hides the progress bar.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Uses the same RefreshReport and ReportReload toggle as the detail report above.
    ''' </summary>
    Public Sub loadDeliveryRentOutItemdl(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean) 'Item wise pending rent out details report.
        If ((RefreshReport.Checked = True) And (ReportReload = True)) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Pending Rent Out Details(Item Wise)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clear_reports_heading_footers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' Ref. Qty. and Pen. Qty sit at indices 3 and 4. Those are also the footer slots that
            ' gather their totals.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim LvwSubItem(30) As String
            Dim LvwItem As ListViewItem
            Dim LvwSubItemIndex As Integer = 0
            Dim tmpname As String = ""

            ' The list is registered under this report name with vchtype_array.
            ' vchtype_array_for_optionfield is then called for each row below.
            vchtype_array("DeliveryRentOutItemdl", MastList)
            ' Repainting of the list is suspended until the EndUpdate at the end of the method.
            MastList.BeginUpdate()
            Dim rs As New ADODB.Recordset
            Dim tmp_sqlstring As String
            ' The outer query merges the inner rows by item, unit, MC and party, adding their
            ' MainQty into qty1 and their pending into pending1.
            tmp_sqlstring = " Select v.party_name as pname,v.Item_name as iname,v.unit_name as uname,sum(qty)as qty1,sum(Pending) as pending1 ,v.Mc_name as mcname from( "
            tmp_sqlstring = tmp_sqlstring + " SELECT "
            tmp_sqlstring = tmp_sqlstring + "  vr.RefNo as refnoo,VR.dated,  (select seriescode from tran1 as t where t.vchcode=vr.vchcode) as series,vr.VchCode as vchcodee,vr.VchType as vchtypee"
            tmp_sqlstring = tmp_sqlstring + " , VR.VchNo as Vchnoo, m1.name as Party_name, m2.name as Item_name, m3.name as Mc_name, VR.MainQty as qty , "
            tmp_sqlstring = tmp_sqlstring + "   vr.MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending, "
            tmp_sqlstring = tmp_sqlstring + "  (SELECT name FROM master1 WHERE code IN ( SELECT v1 FROM master1 WHERE mastertype = 6 AND code = VR.ItemCode )) AS unit_name,"
            tmp_sqlstring = tmp_sqlstring + " vr.Para1,vr.Para2,vr.Para3,vr.Para4,vr.Para5,vr.Para6,vr.Para7,vr.Para8,vr.Para9,vr.Para10,vr.Para11,vr.Para12,VR.Amount / VR.MainQty AS price, VR.Amount as Amountt "
            tmp_sqlstring = tmp_sqlstring + " FROM ((((VchItemRef AS VR"
            tmp_sqlstring = tmp_sqlstring + " LEFT JOIN master1 AS m1 ON VR.PartyCode = m1.Code) "
            tmp_sqlstring = tmp_sqlstring + " LEFT JOIN master1 AS m2 ON VR.ItemCode = m2.Code)"
            tmp_sqlstring = tmp_sqlstring + " LEFT JOIN master1 AS m3 ON VR.MCCode = m3.Code)"
            tmp_sqlstring = tmp_sqlstring + " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4    GROUP BY ItemCode, RefCode ) as A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            ' RecType 65 is accepted along with 64 here, whereas the detail report takes 64 only.
            tmp_sqlstring = tmp_sqlstring + " WHERE VR.VchType = 11 AND VR.Method = 1 and vr.RecType in(64,65) "
            tmp_sqlstring = tmp_sqlstring + " and  dated between " & GetDateQueryString(CDate(ReportFilters(5)), 0, False) & " and " & GetDateQueryString(CDate(ReportFilters(6)), 0, False)
            ' Each non-empty filter adds an equality on its code: party from ReportFilters(0) with
            ' type 2, item from (1) with type 6, and MC from (4) with type 11.
            If ReportFilters(0) <> "" Then
                tmp_sqlstring = tmp_sqlstring + " and vr.PartyCode = " & ms.MasterName2Code(ReportFilters(0), 2, 0)
            End If
            If ReportFilters(1) <> "" Then
                tmp_sqlstring = tmp_sqlstring + " and vr.itemCode = " & ms.MasterName2Code(ReportFilters(1), 6, 0)
            End If
            If ReportFilters(4) <> "" Then
                tmp_sqlstring = tmp_sqlstring + " and vr.mccode = " & ms.MasterName2Code(ReportFilters(4), 11, 0)
            End If

            ' ReportFilters(0) is also read as a mode. ALL adds nothing. GROUP keeps parties under
            ' the groups named in ReportFilters(1). ONE matches the name or alias in
            ' ReportFilters(2). SELECTED inserts AppGlobals.TempSelectedAccount as the code list.
            ' Any other value adds no clause here.
            If ReportFilters(0) = "ALL" Then
                tmp_sqlstring = tmp_sqlstring & ""
            Else
                If ReportFilters(0) = "GROUP" Then
                    ' The literal -1 is appended directly after the returned list, inside the IN
                    ' clause.
                    tmp_sqlstring = tmp_sqlstring & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & GetMultiSelectedMasterNameQueryString(CStr(ReportFilters(1)), False) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    ' Single quotes are doubled, so a name that contains an apostrophe stays
                    ' inside the SQL literal.
                    Dim tmpaccname As String = Replace(Convert.ToString(ReportFilters(2)), "'", "''")
                    tmp_sqlstring = tmp_sqlstring & " and partycode in (select code from master1 where  mastertype=2  and (name='" & tmpaccname & "' or alias='" & tmpaccname & "') )"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    tmp_sqlstring = tmp_sqlstring & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
                End If
            End If
            ' The query has no ORDER BY, so rows arrive in whatever order the grouped query
            ' returns them.
            tmp_sqlstring = tmp_sqlstring + " ) as v  group by v.Item_name,v.unit_name,v.Mc_name,v.Party_name "

            rs = exS.RunSqlQueryReturn(tmp_sqlstring, 1)
            Dim tmpRecCnt As Integer
            tmpRecCnt = 1
            ' The header reflects the mode. CATEGORY changes only the label, because the query
            ' above has no CATEGORY clause.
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
            ' Here the dates are always shown as dd-MM-yyyy, whatever the company date type.
            Lbl_Header3.Text = "From : " & Format(CType(ReportFilters(5), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(6), Date), "dd-MM-yyyy")

            Do While rs.EOF = False
                If AppGlobals.reportAbort Then Exit Do
                PrgressBar.Value = (tmpRecCnt / rs.RecordCount) * 100
                tmpRecCnt = tmpRecCnt + 1

                LvwSubItemIndex = 0

                ' The item name is blanked only when it equals the name on the row just before.
                ' For example, rows Bolt/A then Bolt/B show Bolt, then a blank cell beside party
                ' B.
                If tmpname <> rs.Fields("iname").Value Then
                    LvwSubItem(LvwSubItemIndex) = rs.Fields("iname").Value
                    LvwSubItemIndex = LvwSubItemIndex + 1
                Else
                    LvwSubItem(LvwSubItemIndex) = ""
                    ' The index is set straight to 1, so the party name lands in column 1 on
                    ' either path.
                    LvwSubItemIndex = 1

                End If
                tmpname = rs.Fields("iname").Value

                LvwSubItem(LvwSubItemIndex) = rs.Fields("pname").Value
                LvwSubItemIndex = LvwSubItemIndex + 1

                LvwSubItem(LvwSubItemIndex) = rs.Fields("uname").Value
                LvwSubItemIndex = LvwSubItemIndex + 1

                ' Cells are formatted with InventorySettings.QtyDecimal, while the footer totals
                ' are formatted with gc_buffer.CurrencyDecimalPlace.
                LvwSubItem(LvwSubItemIndex) = convert_amonut_string_from_decimalpoint_setting(rs.Fields("qty1").Value, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(LvwSubItemIndex))) = 0 Then
                    Throw_Total_Footer(LvwSubItemIndex) = 0
                End If
                Throw_Total_Footer(LvwSubItemIndex) = str((CDbl(Throw_Total_Footer(LvwSubItemIndex)) + CDbl(rs.Fields("qty1").Value)), gc_buffer.CurrencyDecimalPlace)

                LvwSubItemIndex = LvwSubItemIndex + 1

                LvwSubItem(LvwSubItemIndex) = convert_amonut_string_from_decimalpoint_setting(rs.Fields("Pending1").Value, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(LvwSubItemIndex))) = 0 Then
                    Throw_Total_Footer(LvwSubItemIndex) = 0
                End If
                Throw_Total_Footer(LvwSubItemIndex) = str((CDbl(Throw_Total_Footer(LvwSubItemIndex)) + CDbl(rs.Fields("Pending1").Value)), gc_buffer.CurrencyDecimalPlace)
                LvwSubItemIndex = LvwSubItemIndex + 1
                ' The filled row array is passed to vchtype_array_for_optionfield before the
                ' ListViewItem is built from it.
                vchtype_array_for_optionfield(MastList, LvwSubItem, 0, 1, 1, 1, 0)

                LvwItem = New ListViewItem(LvwSubItem)
                ' After the report name, the tag lists item, party, "ONE", an empty field, MC,
                ' from date and to date. In that order, item, party and the two dates land at the
                ' positions 0, 1, 5 and 6 that loadDeliveryRentOutPendingDet reads from
                ' ReportFilters.
                LvwItem.Tag = "DeliveryRentOutPendingDet" & ";" & rs.Fields("iname").Value & ";" & rs.Fields("pname").Value & ";" & "ONE" & ";" & "" & ";" & rs.Fields("mcname").Value & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";"
                MastList.Items.Add(LvwItem)
                rs.MoveNext()
            Loop
        End If
        ' EndUpdate runs after either branch and ends the suspension started by BeginUpdate.
        MastList.EndUpdate()
        ' Leaves tmpentercnt and reportAbort True and hides the progress bar, as the refresh
        ' branch does.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()
    End Sub
End Class
