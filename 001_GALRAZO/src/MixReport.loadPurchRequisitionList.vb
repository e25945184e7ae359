' Fills a details-view ListView with purchase requisition voucher lines for a date range and an
' optional series, one row per item line. Voucher header cells appear only on the first line of
' each voucher. Flags in ReportFilters decide which columns are created and also which cells each
' row fills, so the column layout and the cell positions must change together. Quantity, price and
' amount are summed into Throw_Total_Footer at the same index as the column they appear in. Under
' each item line, optional serial, batch, parameter and MRP queries add a green heading row and
' chocolate detail rows. When RefreshReport is checked and a load has already run, a call only
' sets the shared abort flags. The row loop checks the abort flag before each record, and both
' paths end by hiding the progress bar.
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the series name or "--All Series--", and 1 and
    ''' 2 are the from and to dates as strings CDate can parse. Indexes 3 and 4 are master1 column
    ''' expressions for the party and item names. Index 5 shows material centre, 6 shows price and
    ''' amount, 7 shows GST number, and 8 to 11 turn on serial, batch, parameter and MRP details.
    ''' Flags count as on only when they equal "Y".
    ''' </summary>
    Public Sub loadPurchRequisitionList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Local aliases for the shared query runner and the inventory settings, which supply the
        ' quantity and price decimal places used when formatting cells.
        Dim cnnVOUCHER As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim gApplication As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim rCount As Long
        ' Works as a toggle. The first call sets ReportReload to True, so a later call with
        ' RefreshReport checked stops the load instead of rebuilding the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These shared flags are what the record loop polls, and the common exit code sets
            ' them too.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here lets the caller's next call take the stop
            ' branch above.
            ReportReload = True
            ' Columns are cleared as well as items, because which columns exist depends on the
            ' filters given to this call.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            LableHading.Text = "List of Purchase Requisition Vouchers"

            ' Starts as a large number so the first record's voucher code compares unequal and
            ' that record gets the date, number and party cells.
            Dim vchCode As Double = CDbl("99999999999.99")
            ' Column order must match the order in which cells are written into strArrAccount.
            ' Date, voucher number and party are always cells 0 to 2, and the optional columns
            ' follow. With GST, material centre and price all on, item is cell 5, qty 6, unit 7,
            ' price 8 and amount 9. With all three off, item is 3, qty 4 and unit 5.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            ' GST is added before material centre, and every row fill below writes those two cells
            ' in that same order.
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            ' Both branches add an identical Item Name column, so its header does not depend on
            ' the serial, batch, parameter or MRP flags.
            If ReportFilters(8) = "N" And ReportFilters(9) = "N" And ReportFilters(10) = "N" And ReportFilters(11) = "N" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            ' Price and Amount are added as a pair. Every row below fills either both or neither,
            ' depending on the same flag.
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True

            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            LoadListViewSetting("PurchRequisitionList", MastList)
            Dim rowCount As Double
            ' Ten cells (indexes 0 to 9) are enough for the widest layout, with GST, material
            ' centre, price and amount all on. One array is reused for every row added to the
            ' list.
            Dim strArrAccount(9) As String
            Dim lvi As ListViewItem
            Dim SQuery As String
            Dim RsList As ADODB.Recordset
            ' rowCount is the index of the next cell to write in strArrAccount, not a count of
            ' rows.
            Dim rowcode As String

            ' Each record is one tran2 line. Correlated subqueries turn the codes into text: the
            ' party name and GST number come from v80, the item name and unit code from
            ' mastercode1, and the material centre name from mastercode2.
            SQuery = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1, "
            ' The filter values at indexes 3 and 4 are inserted as column expressions, not as
            ' quoted values, so they must name columns of master1.
            SQuery = SQuery & " (select " & ReportFilters(3) & " from master1 where code in (tran2.v80)) as partyName,"
            SQuery = SQuery & " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
            SQuery = SQuery & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
            SQuery = SQuery & "    (select t10 from master1 where code = tran2.v80) as gstno,"
            SQuery = SQuery & " v1  as qty , v43 as price,v11  as amount"
            SQuery = SQuery & " from tran2 "
            ' Limits the result to purchase requisition lines. Other voucher types stored in tran2
            ' are left out.
            SQuery = SQuery & " where trantype=1  and vchtype=" & enumTranType.PurchaseRequisitionPrint & ""
            ' The "--All Series--" sentinel adds no condition. Any other name is turned into a
            ' series code for this voucher type.
            If ReportFilters(0) = "--All Series--" Then
                SQuery = SQuery & ""
            Else
                SQuery = SQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), enumTranType.PurchaseRequisitionPrint) & "  "
            End If
            ' Both bounds are inclusive. The same two filter dates are reused to limit every
            ' detail query below.
            SQuery = SQuery & " and dated >= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & _
                            "  and dated <= " & getDateForDB(CDate(ReportFilters(2)), 0, False) & " "

            ' Sorting by date, voucher number and voucher code keeps each voucher's lines
            ' together. The voucher code comparison in the loop depends on that to print header
            ' cells once per voucher. srno keeps line order within a voucher.
            SQuery = SQuery & "  order by dated,vchno,vchcode,srno "


            RsList = New ADODB.Recordset
            RsList = cnnVOUCHER.RunSqlQueryReturn(SQuery, 1)
            rowcode = ""
            ' Runs before the header labels below are set, so the series and date text written to
            ' labels 4 and 5 is what stays on screen.
            Call loadReportFooterArea(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
            ' The company date type decides the display format. AD companies get getDateForReport,
            ' and the rest get a fixed dd-MM-yyyy string.
            If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                Lbl_Header5.Text = "Date From : " & getDateForReport(CDate(ReportFilters(1))) & " To : " & getDateForReport(CDate(ReportFilters(2)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            ' Starts at 1 so the progress value reaches 100 on the last record. With 4 records the
            ' values are 25, 50, 75 and 100.
            rCount = 1
            Do While RsList.EOF = False
                ' Checked once per main record, so a stop takes effect before the next voucher
                ' line is read, not partway through its detail rows.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = ((rCount) / RsList.RecordCount) * 100
                rCount = rCount + 1
                ' All ten cells are cleared so values from the previous row cannot leak into
                ' columns this row does not write.
                strArrAccount(0) = ""
                strArrAccount(1) = ""
                strArrAccount(2) = ""
                strArrAccount(3) = ""
                strArrAccount(4) = ""
                strArrAccount(5) = ""
                strArrAccount(6) = ""
                strArrAccount(7) = ""
                strArrAccount(8) = ""
                strArrAccount(9) = ""
                rowCount = 0
                ' A new voucher code means the first line of a new voucher. Only that line shows
                ' date, voucher number, party and the optional GST and material centre cells.
                If vchCode <> RsList.Fields("vchcode").Value Then

                    If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                        strArrAccount(0) = getDateForReport(CDate(RsList.Fields("dated").Value))
                    Else
                        strArrAccount(0) = Format(RsList.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    strArrAccount(1) = Trim(RsList.Fields("vchno").Value)
                    ' The optional cells start at index 2, so rowCount moves to each next free
                    ' cell whichever flags are on.
                    rowCount = 2
                    ' A null party still uses up its cell, which keeps the later cells under their
                    ' columns.
                    If IsDBNull(RsList.Fields("partyName").Value) = False Then
                        strArrAccount(rowCount) = RsList.Fields("partyName").Value
                        rowCount = rowCount + 1
                    Else
                        strArrAccount(rowCount) = ""
                        rowCount = rowCount + 1
                    End If
                    ' When enabled, GST goes directly after party. A null GST number becomes an
                    ' empty cell so the index still advances.
                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(RsList.Fields("gstno").Value) = True Then
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                        Else
                            strArrAccount(rowCount) = RsList.Fields("gstno").Value
                            rowCount = rowCount + 1
                        End If
                    End If
                    If ReportFilters(5) = "Y" Then
                        strArrAccount(rowCount) = RsList.Fields("MC").Value
                        rowCount = rowCount + 1
                    End If
                Else
                    ' A later line of the same voucher blanks the first three cells and puts
                    ' single spaces in the enabled GST and material centre cells. The item cell
                    ' then lands at the same index as on the first line.
                    strArrAccount(0) = ""
                    strArrAccount(1) = ""
                    strArrAccount(2) = ""
                    rowCount = 3
                    If ReportFilters(7) = "Y" Then
                        strArrAccount(rowCount) = " "
                        rowCount = rowCount + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        strArrAccount(rowCount) = " "
                        rowCount = rowCount + 1
                    End If

                End If

                ' Saved after the header decision so the next record is compared with this
                ' record's voucher.
                vchCode = RsList.Fields("vchcode").Value
                strArrAccount(rowCount) = RsList.Fields("itemName").Value
                rowCount = rowCount + 1

                ' Quantity is shown and totalled as a positive number. A line of -5 shows 5 and
                ' adds 5, and a zero quantity goes through the negating branch and stays 0.
                If RsList.Fields("qty").Value > 0 Then
                    strArrAccount(rowCount) = ConvIntoIndianCurrency(RsList.Fields("qty").Value, gApplication.QtyDecimal)
                    ' The footer array uses the same index as the cell, so each total sits under
                    ' its column. An empty entry is set to 0 first so CDbl does not fail. With
                    ' quantities 2.5 and 3 in cell 4, entry 4 becomes 5.5, rounded to 2 places.
                    If Len(Trim(Throw_Total_Footer(rowCount))) = 0 Then Throw_Total_Footer(rowCount) = 0
                    Throw_Total_Footer(rowCount) = funManageDecimalPlace(CDbl(Throw_Total_Footer(rowCount)) + CDbl(RsList.Fields("qty").Value), 2)
                    rowCount = rowCount + 1
                Else
                    strArrAccount(rowCount) = ConvIntoIndianCurrency(RsList.Fields("qty").Value * -1, gApplication.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(rowCount))) = 0 Then Throw_Total_Footer(rowCount) = 0
                    Throw_Total_Footer(rowCount) = funManageDecimalPlace(CDbl(Throw_Total_Footer(rowCount)) + CDbl(RsList.Fields("qty").Value * -1), 2)
                    rowCount = rowCount + 1
                End If
                ' The query returns only the unit's master code, and MasterCode2Name turns it into
                ' the text shown.
                strArrAccount(rowCount) = MasterData.MasterCode2Name(RsList.Fields("unit").Value)
                rowCount = rowCount + 1

                ' Price and amount are added to their footer totals as they are, without sign
                ' flipping. Only quantity is made positive.
                If ReportFilters(6) = "Y" Then
                    strArrAccount(rowCount) = funManageDecimalPlace(CDbl(RsList.Fields("price").Value), gApplication.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(rowCount))) = 0 Then Throw_Total_Footer(rowCount) = 0
                    Throw_Total_Footer(rowCount) = funManageDecimalPlace(CDbl(Throw_Total_Footer(rowCount)) + CDbl(RsList.Fields("price").Value), 2)
                    rowCount = rowCount + 1

                    ' Amount uses the company currency decimal places for display, while the
                    ' footer total is rounded to 2 places.
                    strArrAccount(rowCount) = funManageDecimalPlace(CDbl(RsList.Fields("amount").Value), Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(rowCount))) = 0 Then Throw_Total_Footer(rowCount) = 0
                    Throw_Total_Footer(rowCount) = funManageDecimalPlace(CDbl(Throw_Total_Footer(rowCount)) + CDbl(RsList.Fields("amount").Value), 2)
                End If

                ' The first array element becomes the item text, and the rest become subitems in
                ' column order.
                lvi = New ListViewItem(strArrAccount)
                ' The tag packs voucher code, series code and voucher type, each followed by a
                ' semicolon, so the row can be traced back to its voucher.
                lvi.Tag = RsList.Fields("Vchcode").Value & ";" & RsList.Fields("SeriesCode").Value & ";" & enumTranType.PurchaseRequisitionPrint & ";"
                MastList.Items.Add(lvi)
                If ReportFilters(8) = "Y" Then
                    ' Serial rows are matched by item code, the voucher code of the current line,
                    ' the BranchTransferMaterialIssue voucher type and the report's date range.
                    Dim strSerial As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & RsList.Fields("mastercode1").Value & " and vchtype=" & enumTranType.BranchTransferMaterialIssue & " and vchcode=" & RsList.Fields("vchcode").Value & " and dated>= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(2)), 0, False) & ""
                    Dim RsSerial As New ADODB.Recordset
                    RsSerial = cnnVOUCHER.RunSqlQueryReturn(strSerial, 1)
                    rCount = 1

                    ' The green heading row is added only when serial records exist. The heading
                    ' text goes in the item column, and the qty, unit and any price and amount
                    ' cells are blanked.
                    If RsSerial.RecordCount > 0 Then
                        strArrAccount(0) = ""
                        strArrAccount(1) = ""
                        strArrAccount(2) = ""
                        rowCount = 3
                        If ReportFilters(7) = "Y" Then
                            strArrAccount(rowCount) = " "
                            rowCount = rowCount + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            strArrAccount(rowCount) = " "
                            rowCount = rowCount + 1
                        End If
                        strArrAccount(rowCount) = "***** serial no. wise details *****"
                        rowCount = rowCount + 1
                        strArrAccount(rowCount) = ""
                        rowCount = rowCount + 1
                        strArrAccount(rowCount) = ""
                        rowCount = rowCount + 1
                        If ReportFilters(6) = "Y" Then
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            strArrAccount(rowCount) = ""
                        End If
                        lvi = New ListViewItem(strArrAccount)
                        lvi.ForeColor = Color.Green
                        MastList.Items.Add(lvi)
                    End If
                    ' One chocolate row per serial record, except records whose vchtype equals
                    ' SalesChallan, which are passed over without a row.
                    Do While RsSerial.EOF = False
                        ' Each detail row is built the same way. The first three cells are
                        ' blanked, spaces fill the enabled GST and material centre cells, and the
                        ' description goes in the item column.
                        If RsSerial.Fields("vchtype").Value <> enumTranType.SalesChallan Then
                            strArrAccount(0) = ""
                            strArrAccount(1) = ""
                            strArrAccount(2) = ""
                            rowCount = 3
                            If ReportFilters(7) = "Y" Then
                                strArrAccount(rowCount) = " "
                                rowCount = rowCount + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                strArrAccount(rowCount) = " "
                                rowCount = rowCount + 1
                            End If
                            ' The description joins the serial number, quantity and, when price is
                            ' shown, v3, separated by seven spaces. Negative values are flipped,
                            ' so a quantity of -2 is shown as 2 to two decimals.
                            If RsSerial.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    strArrAccount(rowCount) = RsSerial.Fields("serialno").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsSerial.Fields("mainqty").Value), 2) & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsSerial.Fields("v3").Value), 2)
                                    rowCount = rowCount + 1
                                Else
                                    strArrAccount(rowCount) = RsSerial.Fields("serialno").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsSerial.Fields("mainqty").Value), 2)
                                    rowCount = rowCount + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    strArrAccount(rowCount) = RsSerial.Fields("serialno").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsSerial.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsSerial.Fields("v3").Value * -1), 2)
                                    rowCount = rowCount + 1
                                Else
                                    strArrAccount(rowCount) = RsSerial.Fields("serialno").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsSerial.Fields("mainqty").Value * -1), 2)
                                    rowCount = rowCount + 1
                                End If
                            End If
                            ' The remaining qty and unit cells, and price and amount when enabled,
                            ' are blanked. That way detail rows carry no numbers in the totalled
                            ' columns.
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            If ReportFilters(6) = "Y" Then
                                strArrAccount(rowCount) = ""
                                rowCount = rowCount + 1
                                strArrAccount(rowCount) = ""
                            End If
                            lvi = New ListViewItem(strArrAccount)
                            lvi.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvi)

                        End If
                        RsSerial.MoveNext()
                    Loop
                End If

                If ReportFilters(9) = "Y" Then
                    ' Batch rows match batchdetails.mastercode2 against the line's item code.
                    ' Voucher code, voucher type and dates are filtered the same way as the serial
                    ' query.
                    Dim strBatch As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & RsList.Fields("mastercode1").Value & " and vchtype=" & enumTranType.BranchTransferMaterialIssue & " and vchcode=" & RsList.Fields("vchcode").Value & " "
                    strBatch = strBatch & "  and dated>= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(2)), 0, False) & ""
                    Dim RsBatch As New ADODB.Recordset
                    RsBatch = cnnVOUCHER.RunSqlQueryReturn(strBatch, 1)
                    rCount = 1
                    ' Same heading-then-details pattern as serials: a green heading only when
                    ' records exist, then one chocolate row per non-SalesChallan record.
                    If RsBatch.RecordCount > 0 Then
                        strArrAccount(0) = ""
                        strArrAccount(1) = ""
                        strArrAccount(2) = ""
                        rowCount = 3
                        If ReportFilters(7) = "Y" Then
                            strArrAccount(rowCount) = " "
                            rowCount = rowCount + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            strArrAccount(rowCount) = " "
                            rowCount = rowCount + 1
                        End If
                        strArrAccount(rowCount) = "***** Batch no. wise details *****"
                        rowCount = rowCount + 1
                        strArrAccount(rowCount) = ""
                        rowCount = rowCount + 1
                        strArrAccount(rowCount) = ""
                        rowCount = rowCount + 1
                        If ReportFilters(6) = "Y" Then
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            strArrAccount(rowCount) = ""
                        End If
                        lvi = New ListViewItem(strArrAccount)
                        lvi.ForeColor = Color.Green
                        MastList.Items.Add(lvi)
                    End If
                    Do While RsBatch.EOF = False
                        If RsBatch.Fields("vchtype").Value <> enumTranType.SalesChallan Then
                            strArrAccount(0) = ""
                            strArrAccount(1) = ""
                            strArrAccount(2) = ""
                            rowCount = 3
                            If ReportFilters(7) = "Y" Then
                                strArrAccount(rowCount) = " "
                                rowCount = rowCount + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                strArrAccount(rowCount) = " "
                                rowCount = rowCount + 1
                            End If
                            ' The text is the batch number, quantity and optional v3, with
                            ' negative values made positive as in the serial rows.
                            If RsBatch.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    strArrAccount(rowCount) = RsBatch.Fields("batchno").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2) & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("v3").Value), 2)
                                    rowCount = rowCount + 1
                                Else
                                    strArrAccount(rowCount) = RsBatch.Fields("batchno").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2)
                                    rowCount = rowCount + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    strArrAccount(rowCount) = RsBatch.Fields("batchno").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("v3").Value * -1), 2)
                                    rowCount = rowCount + 1
                                Else
                                    strArrAccount(rowCount) = RsBatch.Fields("batchno").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2)
                                    rowCount = rowCount + 1
                                End If
                            End If
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            If ReportFilters(6) = "Y" Then
                                strArrAccount(rowCount) = ""
                                rowCount = rowCount + 1
                                strArrAccount(rowCount) = ""
                            End If
                            lvi = New ListViewItem(strArrAccount)
                            lvi.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvi)
                        End If
                        RsBatch.MoveNext()
                    Loop
                End If


                If ReportFilters(10) = "Y" Then
                    ' Loads the settings of the item's parent group. Its ParameterConfigType
                    ' decides which parameterconfig rows are read.
                    Dim udtMasterItemGrp As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(RsList.Fields("mastercode1").Value))
                    Dim strParameterConfig As String
                    ' Type 0 queries itemgrpcode -1. Any other type uses the parent group of the
                    ' line's item.
                    If udtMasterItemGrp.ParameterConfigType = 0 Then
                        strParameterConfig = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        strParameterConfig = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & RsList.Fields("mastercode1").Value & ")"
                    End If
                    Dim NoofparameterRS As New ADODB.Recordset
                    NoofparameterRS = cnnVOUCHER.RunSqlQueryReturn(strParameterConfig, 1)
                    ' Holds the numberofparameter value of the current configuration row. It
                    ' decides how many P labels the detail text carries.
                    Dim objNoofparameter
                    ' Each configuration row runs its own detail query. Two matching configuration
                    ' rows would add the heading and detail rows twice.
                    Do While NoofparameterRS.EOF = False
                        ' Clears cells 0 to 8 before the detail query. The cells actually shown
                        ' are rewritten below in any case.
                        strArrAccount(0) = ""
                        strArrAccount(1) = ""
                        strArrAccount(2) = ""
                        strArrAccount(3) = ""
                        strArrAccount(4) = ""
                        strArrAccount(5) = ""
                        strArrAccount(6) = ""
                        strArrAccount(7) = ""
                        strArrAccount(8) = ""
                        objNoofparameter = NoofparameterRS.Fields("numberofparameter").Value

                        ' Reads up to five parameter codes and the quantity for this item and
                        ' voucher. munit is the name of the unit master referenced by the item's
                        ' v1.
                        Dim strBatch As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & RsList.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & RsList.Fields("mastercode1").Value & ""
                        strBatch = strBatch & " and vchcode=" & RsList.Fields("Vchcode").Value & " and vchtype=" & enumTranType.BranchTransferMaterialIssue & " "
                        strBatch = strBatch & " and dated>= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(2)), 0, False) & ""
                        Dim RsBatch As New ADODB.Recordset
                        RsBatch = cnnVOUCHER.RunSqlQueryReturn(strBatch, 1)
                        ' The green heading is added only when parameter records exist, and the
                        ' detail loop also runs only in that case.
                        If RsBatch.RecordCount > 0 Then
                            strArrAccount(0) = ""
                            strArrAccount(1) = ""
                            strArrAccount(2) = ""
                            rowCount = 3
                            If ReportFilters(7) = "Y" Then
                                strArrAccount(rowCount) = " "
                                rowCount = rowCount + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                strArrAccount(rowCount) = " "
                                rowCount = rowCount + 1
                            End If
                            strArrAccount(rowCount) = "***** Parameters wise details *****"
                            rowCount = rowCount + 1
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            If ReportFilters(6) = "Y" Then
                                strArrAccount(rowCount) = ""
                                rowCount = rowCount + 1
                                strArrAccount(rowCount) = ""
                            End If
                            lvi = New ListViewItem(strArrAccount)
                            lvi.ForeColor = Color.Green
                            MastList.Items.Add(lvi)

                            Do While RsBatch.EOF = False
                                strArrAccount(0) = ""
                                strArrAccount(1) = ""
                                strArrAccount(2) = ""
                                rowCount = 3
                                If ReportFilters(7) = "Y" Then
                                    strArrAccount(rowCount) = " "
                                    rowCount = rowCount + 1
                                End If
                                If ReportFilters(5) = "Y" Then
                                    strArrAccount(rowCount) = " "
                                    rowCount = rowCount + 1
                                End If
                                ' Quantity is shown as a positive value. The sign only chooses
                                ' which branch builds the text.
                                If RsBatch.Fields("mainqty").Value >= 0 Then

                                    ' The count picks how many P labels are written. With 2, the
                                    ' text reads "P1(label) : name , P2(label) : name , Qty :
                                    ' 3.00(unit)". The labels come from the configuration row, and
                                    ' the names come from MasterParameterCode2Name. A count
                                    ' outside 1 to 5 writes no item text and does not advance
                                    ' rowCount.
                                    If objNoofparameter = 1 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    ElseIf objNoofparameter = 2 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , P2(" & NoofparameterRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para2").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    ElseIf objNoofparameter = 3 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , P2(" & NoofparameterRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para2").Value) & " , P3(" & NoofparameterRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para3").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    ElseIf objNoofparameter = 4 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , P2(" & NoofparameterRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para2").Value) & " , P3(" & NoofparameterRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para3").Value) & " , P4(" & NoofparameterRS.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para4").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    ElseIf objNoofparameter = 5 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , P2(" & NoofparameterRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para2").Value) & " , P3(" & NoofparameterRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para3").Value) & " , P4(" & NoofparameterRS.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para4").Value) & " , P5(" & NoofparameterRS.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para5").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    End If
                                Else
                                    ' Same five layouts as the branch above, with the negative
                                    ' quantity multiplied by -1 before formatting.
                                    If objNoofparameter = 1 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    ElseIf objNoofparameter = 2 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , P2(" & NoofparameterRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para2").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    ElseIf objNoofparameter = 3 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , P2(" & NoofparameterRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para2").Value) & " , P3(" & NoofparameterRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para3").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    ElseIf objNoofparameter = 4 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , P2(" & NoofparameterRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para2").Value) & " , P3(" & NoofparameterRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para3").Value) & " , P4(" & NoofparameterRS.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para4").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    ElseIf objNoofparameter = 5 Then
                                        strArrAccount(rowCount) = "P1(" & NoofparameterRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para1").Value) & " , P2(" & NoofparameterRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para2").Value) & " , P3(" & NoofparameterRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para3").Value) & " , P4(" & NoofparameterRS.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para4").Value) & " , P5(" & NoofparameterRS.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsBatch.Fields("para5").Value) & " , Qty : " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2) & "(" & RsBatch.Fields("munit").Value & ")"
                                        rowCount = rowCount + 1
                                    End If
                                End If

                                ' Blanks the cells after the description. Their positions depend
                                ' on whether the parameter branch above advanced rowCount.
                                strArrAccount(rowCount) = ""
                                rowCount = rowCount + 1
                                strArrAccount(rowCount) = ""
                                rowCount = rowCount + 1
                                If ReportFilters(6) = "Y" Then
                                    strArrAccount(rowCount) = ""
                                    rowCount = rowCount + 1
                                    strArrAccount(rowCount) = ""
                                End If
                                lvi = New ListViewItem(strArrAccount)

                                lvi.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvi)
                                ' Moves to the next parameter record inside the heading check. An
                                ' empty result skips both the heading and this loop.
                                RsBatch.MoveNext()
                            Loop


                        End If
                        ' Moves to the next configuration row, which repeats the parameter query
                        ' for the same item and voucher.
                        NoofparameterRS.MoveNext()
                    Loop
                End If


                If ReportFilters(11) = "Y" Then
                    ' MRP rows are read from itemmrpwisedetails using the same item, voucher code,
                    ' voucher type and date filters as the serial and batch queries.
                    Dim strBatch As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & RsList.Fields("mastercode1").Value & " and vchtype=" & enumTranType.BranchTransferMaterialIssue & " and vchcode=" & RsList.Fields("vchcode").Value & ""
                    strBatch = strBatch & " and dated>= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(2)), 0, False) & ""
                    Dim RsBatch As New ADODB.Recordset
                    RsBatch = cnnVOUCHER.RunSqlQueryReturn(strBatch, 1)
                    rCount = 1
                    ' A green heading when records exist, then chocolate rows. SalesChallan
                    ' records are again passed over.
                    If RsBatch.RecordCount > 0 Then
                        strArrAccount(0) = ""
                        strArrAccount(1) = ""
                        strArrAccount(2) = ""
                        rowCount = 3
                        If ReportFilters(7) = "Y" Then
                            strArrAccount(rowCount) = " "
                            rowCount = rowCount + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            strArrAccount(rowCount) = " "
                            rowCount = rowCount + 1
                        End If
                        strArrAccount(rowCount) = "***** MRP wise details *****"
                        rowCount = rowCount + 1
                        strArrAccount(rowCount) = ""
                        rowCount = rowCount + 1
                        strArrAccount(rowCount) = ""
                        rowCount = rowCount + 1
                        If ReportFilters(6) = "Y" Then
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            strArrAccount(rowCount) = ""
                        End If
                        lvi = New ListViewItem(strArrAccount)
                        lvi.ForeColor = Color.Green
                        MastList.Items.Add(lvi)
                    End If
                    Do While RsBatch.EOF = False
                        If RsBatch.Fields("vchtype").Value <> enumTranType.SalesChallan Then
                            strArrAccount(0) = ""
                            strArrAccount(1) = ""
                            strArrAccount(2) = ""
                            rowCount = 3
                            If ReportFilters(7) = "Y" Then
                                strArrAccount(rowCount) = " "
                                rowCount = rowCount + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                strArrAccount(rowCount) = " "
                                rowCount = rowCount + 1
                            End If
                            ' The text starts with "MRP:" and the MRP value, then the quantity and
                            ' optional v3 made positive, separated by seven spaces.
                            If RsBatch.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    strArrAccount(rowCount) = "MRP:" & RsBatch.Fields("mrp").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2) & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("v3").Value), 2)
                                    rowCount = rowCount + 1
                                Else
                                    strArrAccount(rowCount) = "MRP:" & RsBatch.Fields("mrp").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value), 2)
                                    rowCount = rowCount + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    strArrAccount(rowCount) = "MRP:" & RsBatch.Fields("mrp").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("v3").Value * -1), 2)
                                    rowCount = rowCount + 1
                                Else
                                    strArrAccount(rowCount) = "MRP:" & RsBatch.Fields("mrp").Value & " " & Space(5) & " " & funManageDecimalPlace(CDbl(RsBatch.Fields("mainqty").Value * -1), 2)
                                    rowCount = rowCount + 1
                                End If
                            End If
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            strArrAccount(rowCount) = ""
                            rowCount = rowCount + 1
                            If ReportFilters(6) = "Y" Then
                                strArrAccount(rowCount) = ""
                                rowCount = rowCount + 1
                                strArrAccount(rowCount) = ""
                            End If
                            lvi = New ListViewItem(strArrAccount)
                            lvi.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvi)
                        End If
                        RsBatch.MoveNext()
                    Loop
                End If
                ' Advances the main record only after all enabled detail blocks for the current
                ' line have added their rows.
                RsList.MoveNext()
            Loop

        End If
        ' Both the stop branch and a finished or aborted load end here. The shared flags are left
        ' set, the progress bar is hidden, and DoEvents lets the form repaint before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
