' Builds a party-wise rent-in detail report for one item in a ListView by running one three-part
' SQL union over voucher item references and adding one row per record. Filters are read by
' position from ReportFilters: index 0 is the party name, 1 the item name, 5 and 6 the date range,
' and 8 a reference code. If the refresh box is checked and ReportReload is already True, the
' method sets the shared abort flags instead of rebuilding, and the row loop stops on its next
' pass once AppGlobals.reportAbort is True. Positive quantities go to the Ref. Qty. column and
' negative ones, sign flipped, go to Adj. Qty. Each is also summed into Throw_Total_Footer at the
' same column index.
Partial Public Class MixReport2

    Public Sub loadDeliveryRentDetInCharges(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' VB's And evaluates both operands, so both conditions are read every time; only the
        ' combination of a checked box and an earlier load takes the abort path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting this ByRef flag means a later call with the refresh box checked takes the
            ' abort branch instead of starting a second build.
            ReportReload = True
            LableHading.Text = "Rent In (Party Wise)- details "
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The eight columns are indices 0 to 7, the same positions the row loop fills in
            ' Colvalues and uses in Throw_Total_Footer, so adding or reordering a column means
            ' updating the III sequence below.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)

            ' The saved widths can only be applied once the columns exist, so this call has to
            ' follow the Add calls.
            LoadColumnWidths("DeliveryRentDetInCharges", MastList)
            ' The array is reused for every row and handed whole to ListViewItem, so entries past
            ' index 7 become subitems beyond the eight columns.
            Dim Colvalues(40) As String
            Dim NewItem As ListViewItem
            Dim III As Integer
            Dim VchCode As Long = -1
            Dim VchSrl As Long = -1
            Dim refcode As Long = -1

            Lbl_Header2.Text = "Party Name : " & ReportFilters.Item(0)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
            ' Header dates and row dates follow the same company date setting, so the two stay in
            ' one calendar.
            If AppGlobals.Comp_CompanyDateType = DtpBs Then
                Lbl_Header5.Text = "From : " & ToBsDateString(ReportFilters.Item(5)) & " To : " & ToBsDateString(ReportFilters.Item(6))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If

            Dim Qrystr As String
            ' Three unions: type 4 rows with method 1 and RecType 66, then type 11 and type 9 rows
            ' with method 2 and RecType 67. Each carries a Pending value, which is its MainQty
            ' plus the summed MainQty of the opposite side for the same item and RefCode, with a
            ' missing sum counted as 0.
            Qrystr = "select * from ("
            Qrystr = Qrystr & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, " & _
                                     " (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from ((VchItemRef as vr" & _
                                    " LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            Qrystr = Qrystr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 11"
            Qrystr = Qrystr & "    GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            ' The refcode subquery widens the match. If filter 8 is 15, every refcode on any
            ' voucher that has a row with refcode 15 is included. Item and party names become
            ' codes through MasterName2Code with types 6 and 2.
            Qrystr = Qrystr & " where VchType = 4 and vr.refcode in ( select v.refcode  from vchitemref as v left join vchitemref  as v2 on v.vchcode = v2.vchcode  where v2.refcode= " & Val(ReportFilters.Item(8)) & " )  And vr.ItemCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " And method = 1 And RecType = 66 "
            Qrystr = Qrystr & " and PartyCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and dated between " & SqlFormatter.CDDate1(CDate(ReportFilters.Item(5)), 0, False) & "  and " & SqlFormatter.CDDate1(CDate(ReportFilters.Item(6)), 0, False)
            Qrystr = Qrystr & "   union all "
            Qrystr = Qrystr & " select Dated,DueDate,VchNo,vchcode, VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, " & _
                            " (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from (( VchItemRef as vr" & _
                            " LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            Qrystr = Qrystr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 1 AND VchType = 4"
            Qrystr = Qrystr & "      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"
            Qrystr = Qrystr & " where VchType = 11 and vr.refcode in ( select v.refcode  from vchitemref as v left join vchitemref  as v2 on v.vchcode = v2.vchcode  where v2.refcode= " & Val(ReportFilters.Item(8)) & " ) And vr.ItemCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " And method = 2 And RecType = 67  "
            Qrystr = Qrystr & " and PartyCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and dated between " & SqlFormatter.CDDate1(CDate(ReportFilters.Item(5)), 0, False) & "  and " & SqlFormatter.CDDate1(CDate(ReportFilters.Item(6)), 0, False)
            Qrystr = Qrystr & "   union all "
            Qrystr = Qrystr & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, " & _
                            " (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from (( VchItemRef as vr" & _
                          " LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            Qrystr = Qrystr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 1 AND VchType = 4"
            Qrystr = Qrystr & "      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"
            Qrystr = Qrystr & " where VchType = 9 and vr.refcode in ( select v.refcode  from vchitemref as v left join vchitemref  as v2 on v.vchcode = v2.vchcode  where v2.refcode= " & Val(ReportFilters.Item(8)) & " ) And vr.ItemCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " And method = 2 And RecType = 67  "
            Qrystr = Qrystr & " and PartyCode =" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and dated between " & SqlFormatter.CDDate1(CDate(ReportFilters.Item(5)), 0, False) & "  and " & SqlFormatter.CDDate1(CDate(ReportFilters.Item(6)), 0, False)
            ' Rows with zero MainQty are dropped, so every row that has a quantity fills exactly
            ' one of the two quantity columns.
            Qrystr = Qrystr & " ) as v where MainQty <>0 "

            Dim rst As ADODB.Recordset
            rst = New ADODB.Recordset
            ' The loop's progress math divides by RecordCount, so it depends on this recordset
            ' reporting a real count.
            rst = AppGlobals.QueryExecutor.RunSqlQueryReturn(Qrystr, 1)
            Dim tmpcnt As Integer
            tmpcnt = 1
            While Not rst.EOF

                If AppGlobals.reportAbort = True Then Exit While
                ' tmpcnt starts at 1, so with 50 records the 10th row gives 20 and the last gives
                ' 100.
                PrgressBar.Value = (tmpcnt / rst.RecordCount) * 100
                tmpcnt = tmpcnt + 1
                Application.DoEvents()

                ' These slots must be blanked because the array carries over from the previous
                ' row. A row with null MainQty skips the quantity block and would otherwise show
                ' the last row's unit and quantities.
                Colvalues(0) = ""
                Colvalues(1) = ""
                Colvalues(2) = ""
                Colvalues(3) = ""
                Colvalues(4) = ""
                Colvalues(5) = ""
                Colvalues(6) = ""
                Colvalues(7) = ""
                Colvalues(8) = ""
                Colvalues(9) = ""
                Colvalues(10) = ""
                Colvalues(11) = ""
                Colvalues(12) = ""
                Colvalues(13) = ""
                Colvalues(14) = ""
                Colvalues(15) = ""

                III = 0
                If AppGlobals.Comp_CompanyDateType = DtpBs Then
                    Colvalues(III) = ToBsDateString(rst.Fields("Dated").Value)
                Else
                    Colvalues(III) = Format(rst.Fields("Dated").Value, "dd-MM-yyyy")
                End If
                III = III + 1
                If AppGlobals.Comp_CompanyDateType = DtpBs Then
                    Colvalues(III) = ToBsDateString(rst.Fields("DueDate").Value)
                Else
                    Colvalues(III) = Format(rst.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                III = III + 1
                ' A negative voucher code shows the record's RefNo in the Vch. No. column instead
                ' of VchNo.
                If rst.Fields("vchcode").Value < 0 Then
                    Colvalues(III) = Trim(rst.Fields("refno").Value)
                    III = III + 1
                Else
                    Colvalues(III) = Trim(rst.Fields("VchNo").Value)
                    III = III + 1
                End If

                Colvalues(III) = AppGlobals.MasterData.Vchtype2ShortName(rst.Fields("vchtype").Value)
                III = III + 1
                ' Both codes are read from every row so they hold the current record's values
                ' while the row is being built.
                VchCode = rst.Fields("vchcode").Value
                refcode = rst.Fields("refcode").Value
                Colvalues(III) = rst.Fields("iname").Value
                III = III + 1
                ' With a null MainQty the unit and both quantity columns stay blank and nothing is
                ' added to the footer totals.
                If Not IsDBNull(rst.Fields("MainQty").Value) Then
                    Colvalues(III) = If(IsDBNull(rst.Fields("Unit_name").Value), "", rst.Fields("Unit_name").Value)
                    III = III + 1
                    ' Here III is 6. A MainQty of 12.5 is shown rounded to two places under Ref.
                    ' Qty. and added to footer slot 6.
                    If rst.Fields("MainQty").Value > 0 Then
                        Colvalues(III) = NumberToWords.RoundFormat(rst.Fields("MainQty").Value, 2)
                        ' A blank footer slot is seeded with 0 so the CDbl below has a number to
                        ' add to. The footer array must hold at least eight entries.
                        If Len(Trim(Throw_Total_Footer(III))) = 0 Then
                            Throw_Total_Footer(III) = 0
                        End If
                        Throw_Total_Footer(III) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(III)) + CDbl(rst.Fields("MainQty").Value), 2)
                        III = III + 1
                    Else
                        Colvalues(III) = ""
                        III = III + 1
                    End If
                    ' Here III is 7. A MainQty of -3 is shown as 3 under Adj. Qty. and 3 is added
                    ' to footer slot 7.
                    If rst.Fields("MainQty").Value < 0 Then
                        Colvalues(III) = NumberToWords.RoundFormat((rst.Fields("MainQty").Value * (-1)), 2)
                        If Len(Trim(Throw_Total_Footer(III))) = 0 Then
                            Throw_Total_Footer(III) = 0
                        End If
                        Throw_Total_Footer(III) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(III)) + CDbl(rst.Fields("MainQty").Value * (-1)), 2)
                        III = III + 1
                    Else
                        Colvalues(III) = ""
                        III = III + 1
                    End If
                End If

                NewItem = New ListViewItem(Colvalues)
                ' The tag packs voucher code, series and voucher type, each followed by a
                ' semicolon, for example "120;3;4;".
                NewItem.Tag = rst.Fields("vchcode").Value & ";" & rst.Fields("series").Value & ";" & rst.Fields("vchtype").Value & ";"
                MastList.Items.Add(NewItem)

                rst.MoveNext()
            End While
            rst.Close()
        End If

        ' These display settings run on both branches, so the list keeps its detail layout even
        ' after an abort.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The flag is left True on both paths. A fresh run's loop therefore exits at its first
        ' record unless the flag is cleared before this method is called again.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
