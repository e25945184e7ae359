' Builds the party-wise rent-out detail report for one party and one item into a ListView. Control
' runs in one pass: set up the columns and header labels from the filters, build a single UNION
' query, then walk the recordset row by row. While walking, it fills the Ref. Qty and Adj. Qty
' columns and keeps running totals for them in Throw_Total_Footer. AppGlobals.reportAbort is
' shared with the caller and checked on every row, so the loop can be stopped while
' Application.DoEvents lets the UI run.
Imports ADODB
Imports GALRAZO.CommonModule
Partial Public Class MixReport2

    Public Sub loadDeliveryRentOutDetCharges(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When refresh is ticked and a reload is already flagged, the report is not rebuilt: the
        ' abort flags are raised and the progress bar is hidden. Otherwise ReportReload is set so
        ' the next call with refresh ticked takes this abort path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Rent Out (Party Wise)- details "
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Reset_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Reset_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The eight columns match itm indices 0 to 7, filled in the same order inside the loop
            ' below.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)

            Call check_mdiToolsTrack("DeliveryRentOutDetCharges", MastList)

            Dim itm(40) As String
            Dim LvItm As ListViewItem
            Dim colIndex As Integer
            Dim x As Long
            Dim vno As Long
            Dim rcrd As Long

            x = -1
            vno = -1
            rcrd = -1
            ' ReportFilters is read by position: 0 is the party name, 1 is the item name, and 5
            ' and 6 are the from and to dates.
            Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_Bs Then
                Lbl_Header5.Text = "From : " & GetDateEngBs(ReportFilters(5)) & " To : " & GetDateEngBs(ReportFilters(6))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            Dim Qry As String

            ' Three branches are joined with UNION ALL. VchType 11 rows use method 1 and RecType
            ' 64. VchType 4 and 9 rows use method 2 and RecType 65. Each branch left-joins a per
            ' ItemCode and RefCode sum of the opposite side, with a null sum counted as 0 in
            ' Pending.
            Qry = "select * from ("
            'rent out '4
            Qry = Qry & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series,  (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from ((VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            Qry = Qry & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4"
            Qry = Qry & "    GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "

            ' Names are turned into codes with MasterName2Code (type 6 for the item, type 2 for
            ' the party), and the codes are placed straight into the SQL text.
            Qry = Qry & " where VchType = 11 And vr.ItemCode =" & MasterData.MasterName2Code(ReportFilters(1), 6, 0)
            Qry = Qry & " And method = 1 And RecType = 64 "
            Qry = Qry & " and PartyCode =" & MasterData.MasterName2Code(ReportFilters(0), 2, 0)
            Qry = Qry & " and dated between " & adsf(CDate(ReportFilters(5)), 0, False) & "  and " & adsf(CDate(ReportFilters(6)), 0, False)


            Qry = Qry & "   union all "
            Qry = Qry & " select Dated,DueDate,VchNo,vchcode, VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series,  (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from (( VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            Qry = Qry & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 1 AND VchType = 11"
            Qry = Qry & "      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"

            Qry = Qry & " where VchType = 4 And vr.ItemCode =" & MasterData.MasterName2Code(ReportFilters(1), 6, 0)
            Qry = Qry & " And method = 2 And RecType = 65  "
            Qry = Qry & " and PartyCode =" & MasterData.MasterName2Code(ReportFilters(0), 2, 0)
            Qry = Qry & " and dated between " & adsf(CDate(ReportFilters(5)), 0, False) & "  and " & adsf(CDate(ReportFilters(6)), 0, False)

            Qry = Qry & "   union all "
            Qry = Qry & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series,  (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from (( VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            Qry = Qry & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 1 AND VchType = 11"
            Qry = Qry & "      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"

            Qry = Qry & " where VchType = 9 And vr.ItemCode =" & MasterData.MasterName2Code(ReportFilters(1), 6, 0)
            Qry = Qry & " And method = 2 And RecType = 65  "
            Qry = Qry & " and PartyCode =" & MasterData.MasterName2Code(ReportFilters(0), 2, 0)
            Qry = Qry & " and dated between " & adsf(CDate(ReportFilters(5)), 0, False) & "  and " & adsf(CDate(ReportFilters(6)), 0, False)

            ' The outer filter drops rows whose MainQty is exactly zero, so every listed row lands
            ' in either the Ref. Qty column or the Adj. Qty column.
            Qry = Qry & " ) as v where MainQty <>0 "


            Dim rsTmp As Recordset
            rsTmp = New Recordset
            rsTmp = QueryExecutor.RunSqlQueryReturn(Qry, 1)

            Dim cnt As Integer
            cnt = 1
            While Not rsTmp.EOF
                ' This is checked before each row, so raising reportAbort from elsewhere stops the
                ' fill partway and keeps the rows already added.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' The progress value is a percentage of rows read. For example, row 10 of 50 gives
                ' (10/50)*100 = 20.
                PrgressBar.Value = (cnt / rsTmp.RecordCount) * 100
                cnt = cnt + 1
                Application.DoEvents()
                ' itm is reused for every row, so it is blanked first. If MainQty is null, columns
                ' 5 to 7 are never written, and without this they would keep the previous row's
                ' values.
                itm(0) = ""
                itm(1) = ""
                itm(2) = ""
                itm(3) = ""
                itm(4) = ""
                itm(5) = ""
                itm(6) = ""
                itm(7) = ""
                itm(8) = ""
                itm(9) = ""
                itm(10) = ""
                itm(11) = ""
                itm(12) = ""
                itm(13) = ""
                itm(14) = ""
                itm(15) = ""

                colIndex = 0
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_Bs Then
                    itm(colIndex) = GetDateEngBs(rsTmp.Fields("Dated").Value)
                Else
                    itm(colIndex) = Format(rsTmp.Fields("Dated").Value, "dd-MM-yyyy")
                End If
                colIndex = colIndex + 1
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_Bs Then
                    itm(colIndex) = GetDateEngBs(rsTmp.Fields("DueDate").Value)
                Else
                    itm(colIndex) = Format(rsTmp.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                colIndex = colIndex + 1
                ' A negative vchcode shows RefNo in the Vch. No. column instead of VchNo.
                If rsTmp.Fields("vchcode").Value < 0 Then
                    itm(colIndex) = Trim(rsTmp.Fields("refno").Value)
                    colIndex = colIndex + 1
                Else
                    itm(colIndex) = Trim(rsTmp.Fields("VchNo").Value)
                    colIndex = colIndex + 1
                End If

                itm(colIndex) = MasterData.Vchtype2ShortName(rsTmp.Fields("vchtype").Value)
                colIndex = colIndex + 1

                vno = rsTmp.Fields("vchcode").Value
                rcrd = rsTmp.Fields("refcode").Value

                itm(colIndex) = rsTmp.Fields("iname").Value
                colIndex = colIndex + 1

                ' With a null MainQty, the Unit and both quantity cells stay blank and no totals
                ' change.
                If IsDBNull(rsTmp.Fields("MainQty").Value) = False Then
                    itm(colIndex) = If(IsDBNull(rsTmp.Fields("Unit_name").Value), "", rsTmp.Fields("Unit_name").Value)
                    colIndex = colIndex + 1

                    ' The sign of MainQty picks the column. A positive value goes to Ref. Qty
                    ' (index 6), and a negative value goes to Adj. Qty (index 7) as its absolute
                    ' value. For example, -5 shows as 5 under Adj. Qty, and 5 is added to
                    ' Throw_Total_Footer(7).
                    If rsTmp.Fields("MainQty").Value > 0 Then
                        itm(colIndex) = Fn_g(rsTmp.Fields("MainQty").Value, 2)
                        ' A footer slot that is still blank is set to 0 first, so the addition
                        ' below works on a number rather than an empty string. The total is passed
                        ' back through Fn_g with 2 after each row.
                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                            Throw_Total_Footer(colIndex) = 0
                        End If
                        Throw_Total_Footer(colIndex) = Fn_g(Throw_Total_Footer(colIndex) + CDbl(rsTmp.Fields("MainQty").Value), 2)
                        colIndex = colIndex + 1
                    Else
                        itm(colIndex) = ""
                        colIndex = colIndex + 1
                    End If

                    ' Both sign checks always move colIndex on, so Adj. Qty stays at index 7 even
                    ' when the Ref. Qty cell was left empty.
                    If rsTmp.Fields("MainQty").Value < 0 Then
                        itm(colIndex) = Fn_g(rsTmp.Fields("MainQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                            Throw_Total_Footer(colIndex) = 0
                        End If
                        Throw_Total_Footer(colIndex) = Fn_g(Throw_Total_Footer(colIndex) + CDbl(rsTmp.Fields("MainQty").Value * -1), 2)
                        colIndex = colIndex + 1
                    Else
                        itm(colIndex) = ""
                        colIndex = colIndex + 1
                    End If
                End If

                ' The ListViewItem takes the whole 41-entry array. Only the first eight entries
                ' have columns to show in.
                LvItm = New ListViewItem(itm)
                ' The Tag stores vchcode, series and vchtype as semicolon-terminated fields in
                ' that order.
                LvItm.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("series").Value & ";" & rsTmp.Fields("vchtype").Value & ";"
                MastList.Items.Add(LvItm)
                rsTmp.MoveNext()

            End While
            rsTmp.Close()
        End If

        ' These settings run on both the build path and the abort path, so the list view and
        ' progress bar end up in the same state either way.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
