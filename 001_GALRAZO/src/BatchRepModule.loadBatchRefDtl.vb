' Fills a ListView with a stock ledger for one batch number over a date range, optionally limited
' to one item. It builds the column set from the Y/N flags in ReportFilters and from the inventory
' batch settings. It then runs a single query against batchdetails and walks the recordset,
' writing each row's cells and the footer totals in exactly the order the columns were added.
' Opening rows (vchtype 0) are not listed, but they seed the running balance and the opening
' label. The shared AppGlobals.reportAbort flag can end the walk early, and every exit passes
' through one cleanup block that closes the recordset and hides the progress bar.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Math
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Partial Public Class BatchRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 and 3 the item
    ''' filter flag and item name, 5 the batch number, 6 to 8 the main, alt and sub quantity flags,
    ''' 9 MRP, 10 sale prices, 11 amount and 12 narration. Throw_Total_Footer is indexed by ListView
    ''' column position.
    ''' </summary>
    Sub loadBatchRefDtl(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim actpos As Long
        Dim tmpstr As String

        ' When the refresh checkbox is ticked and a report has already been loaded, nothing is
        ' rebuilt: the flags are reset, the progress bar is hidden and control jumps straight to
        ' cleanup with no recordset opened.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True  'reset CtrEscape press status temp
            PrgressBar.Visible = False : Application.DoEvents()
            GoTo Came_Outside
        End If
        ' Marks the report as loaded, so a later call with the refresh box ticked takes the skip
        ' path above.
        ReportReload = True

        Dim Rsr As ADODB.Recordset


        Dim currentBal As Double
        Dim closingBalance As Double
        Dim tmptrnbal As Double
        Dim unit As String


        LableHading.Text = "Batch Wise Ledger"


        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ResetFooterHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        closingBalance = 0
        unit = ""

        ' Voucher type 39 is listed only when job-work-out transfer quantity is enabled; the other
        ' listed types are always excluded from the ledger.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
            tmpstr = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            tmpstr = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If


        ' The four fixed columns occupy positions 0 to 3 and match tmpstr1(0) to tmpstr1(3) in the
        ' row loop.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

        ' All In columns come before all Out columns. The loop below fills cells in this same
        ' order, so the two blocks must be kept in step or cells land under the wrong headings.
        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Main Qty In", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Alt Qty In", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(8) = "Y" Then
            MastList.Columns.Add("Sub Qty In", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(11) = "Y" Then
            MastList.Columns.Add("Amount In", 150, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Main Qty Out", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Alt Qty Out", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(8) = "Y" Then
            MastList.Columns.Add("Sub Qty Out", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(11) = "Y" Then
            MastList.Columns.Add("Amount Out", 150, HorizontalAlignment.Right)
        End If


        ' Balance is always present, sitting after the Out group and before the optional price
        ' columns.
        MastList.Columns.Add("Balance", 100, HorizontalAlignment.Right)

        If ReportFilters.Item(9) = "Y" Then
            If InventorySettings.udtInvBatchDet.MaintainMRP = True Then
                MastList.Columns.Add("MRP", 150, HorizontalAlignment.Right)
            End If
        End If
        If ReportFilters.Item(10) = "Y" Then
            If InventorySettings.udtInvBatchDet.MaintainSalePrice = True Then
                ' PriceFld 1, 2 or 3 adds that many sale price columns, and any other value adds
                ' none. The row fill later branches on the same values.
                If InventorySettings.udtInvBatchDet.PriceFld = 1 Then
                    MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 150, HorizontalAlignment.Right)
                ElseIf InventorySettings.udtInvBatchDet.PriceFld = 2 Then
                    MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 150, HorizontalAlignment.Right)
                    MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName2, 150, HorizontalAlignment.Right)
                ElseIf InventorySettings.udtInvBatchDet.PriceFld = 3 Then
                    MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 150, HorizontalAlignment.Right)
                    MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName2, 150, HorizontalAlignment.Right)
                    MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName3, 150, HorizontalAlignment.Right)

                End If
            End If
        End If


        If ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Narration", 150, HorizontalAlignment.Left)
        End If
        MastList.View = View.Details
        MastList.GridLines = True

        MastList.FullRowSelect = True

        ' Run again after the columns are built; the header labels are set after this call so that
        ' the reset cannot clear them.
        ResetFooterHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters.Item(2) = "Y" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(3)
        End If
        ' CDate raises an error if either filter value is not a valid date, which ends the method
        ' before the query runs.
        Lbl_Header3.Text = "From : " & VB.Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")


        ' Holds 21 cells. The whole array becomes the ListViewItem, so unused trailing slots turn
        ' into empty subitems.
        Dim tmpstr1(20) As String
        Dim ListViewItem As System.Windows.Forms.ListViewItem
        Call AutoAdjustColumn("BatchRefDtl", MastList)

        Dim Query As String
        ' Item name, party name, unit and series come from correlated subqueries. The party is the
        ' master whose code is v1 on the voucher's tran1 row, and the unit is the master whose
        ' code is v1 on the item's own master row.
        Query = "select dated,expdated,mfgdated, BatchNo, Vchno, vchtype, vchcode, Mastercode1, Mastercode2,"
        Query = Query & " (select name from master1 where code=batchdetails.mastercode2) as Iname, "
        Query = Query & " (select name from master1 where code in(select v1 from tran1 as t where t.vchcode=batchdetails.vchcode)) as pname, "
        Query = Query & "(select name from master1 where code in(select v1 from master1 where code=batchdetails.mastercode2)) as unit,"
        Query = Query & " (select seriescode from tran1 as t where t.vchcode=batchdetails.vchcode) as series, "
        Query = Query & " mainqty, altqty, subqty, v5, MRP,SalePrice1,SalePrice2,SalePrice3,narration from batchdetails"
        ' In SQL, AND binds tighter than OR. A voucher is therefore dropped if it has a tran2 row
        ' with adjrectype 25 or 8 and vchtype 9 or 2, or if it has any tran2 row in one of the
        ' listed series codes.
        Query = Query & " where " & tmpstr & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "

        ' Both date bounds are inclusive.
        Query = Query & " and dated >=" & CDateToStrQuote(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <=" & CDateToStrQuote(CDate(ReportFilters.Item(1)), 0, False) & ""

        If ReportFilters.Item(2) = "Y" Then
            ' The item name from the filter is turned into its master code, so the filter relies
            ' on that name resolving to a code.
            Query = Query & " and  Mastercode2 = " & AppGlobals.MasterName2Code(ReportFilters.Item(3), 6, 0) & ""
        End If

        ' Single quotes in the batch number are doubled, so a batch entered as A'1 is matched as
        ' 'A''1'.
        Query = Query & " and BatchNo ='" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "'"

        ' This sort order sets the order in which quantities are added to the running balance.
        Query = Query & "order by dated, Vchno, vchcode "


        Rsr = New Recordset

        Rsr = AppGlobals.RunSqlQueryReturn(Query, 1)
        actpos = 1
        Dim tmpflg As Integer = 1
        Dim tmpcol As Integer = 1
        Dim x As Double
        Dim amt As Double
        While Not Rsr.EOF

            ' Any row checks the shared abort flag. This method never sets it to False, so it must
            ' already be False when the loop starts or no rows are listed, and the opening and
            ' closing labels are skipped.
            If AppGlobals.reportAbort = True Then
                GoTo Came_Outside
            End If
            ' The bar fills in proportion to the rows read; with 4 rows it reads 25, 50, 75 and
            ' 100.
            PrgressBar.Value = (actpos / Rsr.RecordCount) * 100
            actpos += 1


            ' Slots 0 to 16 are cleared on each row so that no values carry over from the previous
            ' row.
            tmpstr1(0) = ""
            tmpstr1(1) = ""
            tmpstr1(2) = ""
            tmpstr1(3) = ""
            tmpstr1(4) = ""
            tmpstr1(5) = ""
            tmpstr1(6) = ""
            tmpstr1(7) = ""
            tmpstr1(8) = ""
            tmpstr1(9) = ""
            tmpstr1(10) = ""
            tmpstr1(11) = ""
            tmpstr1(12) = ""
            tmpstr1(13) = ""
            tmpstr1(14) = ""
            tmpstr1(15) = ""
            tmpstr1(16) = ""

            ' Variable columns start at position 4, right after the fixed ones.
            tmpcol = 4

            ' An opening row's main quantity is kept in amt and added to every later balance.
            ' Opening rows are not shown as ledger lines.
            If Rsr.Fields("vchtype").Value = 0 Then

                amt = Rsr.Fields("mainqty").Value
                tmptrnbal = Rsr.Fields("mainqty").Value
            End If

            If Rsr.Fields("VchType").Value <> 0 Then

                ' The first listed row starts the running total at its own quantity, and each
                ' later row adds to it. Opening stock is kept separate in amt.
                If tmpflg = 1 Then
                    x = CDbl(Ar(Rsr.Fields("mainqty").Value, InventorySettings.QtyDecimal))
                    currentBal = x
                    tmpflg = 2
                Else
                    x = currentBal + CDbl(Ar(Rsr.Fields("mainqty").Value, InventorySettings.QtyDecimal))
                    currentBal = x
                End If

                tmpstr1(0) = VB.Format(Rsr.Fields("dated").Value, "dd-MM-yyyy")
                tmpstr1(1) = VB.Trim(Rsr.Fields("vchno").Value)


                If (Rsr.Fields("VchType").Value = 0) Then
                    tmpstr1(2) = "Opn"
                Else
                    tmpstr1(2) = AppGlobals.Vchtype2ShortName(Rsr.Fields("VchType").Value)

                End If


                ' The party name comes from the pname subquery.
                tmpstr1(3) = Rsr.Fields("pname").Value

                If ReportFilters.Item(6) = "Y" Then


                    ' A positive quantity goes under the In column and a negative one under the
                    ' Out column. A zero quantity leaves both blank, but tmpcol still advances so
                    ' that later cells stay aligned.
                    If Rsr.Fields("mainqty").Value > 0 Then

                        tmpstr1(tmpcol) = Ar(Rsr.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                        ' An empty footer slot is set to 0 first so the addition below starts from
                        ' zero. The running total is then stored back as a string with 2 decimals.
                        If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                            Throw_Total_Footer(tmpcol) = 0
                        End If
                        Throw_Total_Footer(tmpcol) = FormatNumber(Throw_Total_Footer(tmpcol) + Rsr.Fields("mainqty").Value, 2)
                        tmpcol += 1
                    Else
                        tmpstr1(tmpcol) = ""
                        tmpcol += 1
                    End If
                End If

                If ReportFilters.Item(7) = "Y" Then

                    If Rsr.Fields("altqty").Value > 0 Then
                        tmpstr1(tmpcol) = Ar(Rsr.Fields("altqty").Value, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                            Throw_Total_Footer(tmpcol) = 0
                        End If
                        Throw_Total_Footer(tmpcol) = FormatNumber(Throw_Total_Footer(tmpcol) + Rsr.Fields("altqty").Value, 2)
                        tmpcol += 1
                    Else
                        tmpstr1(tmpcol) = ""
                        tmpcol += 1
                    End If
                End If

                If ReportFilters.Item(8) = "Y" Then

                    If Rsr.Fields("subqty").Value > 0 Then

                        tmpstr1(tmpcol) = Ar(Rsr.Fields("subqty").Value, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                            Throw_Total_Footer(tmpcol) = 0
                        End If
                        Throw_Total_Footer(tmpcol) = FormatNumber(Throw_Total_Footer(tmpcol) + Rsr.Fields("subqty").Value, 2)
                        tmpcol += 1
                    Else
                        tmpstr1(tmpcol) = ""
                        tmpcol += 1
                    End If
                End If

                If ReportFilters.Item(11) = "Y" Then

                    If Rsr.Fields("v5").Value > 0 Then
                        tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("v5").Value, 2)
                        ' Val reads an empty footer slot as 0, so the amount totals need no
                        ' separate setup.
                        Throw_Total_Footer(tmpcol) = Val(Throw_Total_Footer(tmpcol)) + Rsr.Fields("v5").Value
                        tmpcol += 1
                    Else
                        tmpstr1(tmpcol) = ""
                        tmpcol += 1
                    End If
                End If

                If ReportFilters.Item(6) = "Y" Then

                    ' Outward quantities are stored negative and are shown and totalled as
                    ' positive values.
                    If Rsr.Fields("mainqty").Value < 0 Then
                        tmpstr1(tmpcol) = Ar(Rsr.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                            Throw_Total_Footer(tmpcol) = 0
                        End If
                        Throw_Total_Footer(tmpcol) = FormatNumber(Throw_Total_Footer(tmpcol) + Rsr.Fields("mainqty").Value * -1, 2)
                        tmpcol += 1
                    Else
                        tmpstr1(tmpcol) = ""
                        tmpcol += 1
                    End If
                End If

                If ReportFilters.Item(7) = "Y" Then

                    If Rsr.Fields("altqty").Value < 0 Then

                        tmpstr1(tmpcol) = Ar(Rsr.Fields("altqty").Value * -1, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                            Throw_Total_Footer(tmpcol) = 0
                        End If
                        Throw_Total_Footer(tmpcol) = FormatNumber(Throw_Total_Footer(tmpcol) + Rsr.Fields("altqty").Value * -1, 2)
                        tmpcol += 1
                    Else
                        tmpstr1(tmpcol) = ""
                        tmpcol += 1
                    End If
                End If

                If ReportFilters.Item(8) = "Y" Then

                    If Rsr.Fields("subqty").Value < 0 Then
                        tmpstr1(tmpcol) = Ar(Rsr.Fields("subqty").Value * -1, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                            Throw_Total_Footer(tmpcol) = 0
                        End If
                        Throw_Total_Footer(tmpcol) = FormatNumber(Throw_Total_Footer(tmpcol) + Rsr.Fields("subqty").Value * -1, 2)
                        tmpcol += 1
                    Else
                        tmpstr1(tmpcol) = ""
                        tmpcol += 1
                    End If
                End If

                If ReportFilters.Item(11) = "Y" Then

                    If Rsr.Fields("v5").Value < 0 Then
                        tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("v5").Value * -1, 2)
                        Throw_Total_Footer(tmpcol) = Val(Throw_Total_Footer(tmpcol)) + Rsr.Fields("v5").Value * -1
                        tmpcol += 1
                    Else
                        tmpstr1(tmpcol) = ""
                        tmpcol += 1
                    End If
                End If

                ' The balance is the running total plus the opening quantity. With an opening of
                ' 10 and rows of +5 and -3, the balance reads 15 and then 12.
                tmptrnbal = x + amt

                ' A negative balance is shown without its sign, so -4 and 4 look the same in the
                ' grid. The balance uses the currency decimal setting, not the quantity decimals.
                If tmptrnbal < 0 Then
                    tmpstr1(tmpcol) = FormatNumber(tmptrnbal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    tmpcol += 1

                Else
                    tmpstr1(tmpcol) = FormatNumber(tmptrnbal, DefaultInfoSettings.CurrencyDecimalPlace)
                    tmpcol += 1
                End If

                If ReportFilters.Item(9) = "Y" Then
                    If InventorySettings.udtInvBatchDet.MaintainMRP = True Then
                        tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("MRP").Value, 2)
                        tmpcol += 1
                    End If
                End If
                If ReportFilters.Item(10) = "Y" Then
                    If InventorySettings.udtInvBatchDet.MaintainSalePrice = True Then
                        If InventorySettings.udtInvBatchDet.PriceFld = 1 Then
                            tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("SalePrice1").Value, 2)
                            tmpcol += 1
                        ElseIf InventorySettings.udtInvBatchDet.PriceFld = 2 Then
                            tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("SalePrice1").Value, 2)
                            tmpcol += 1
                            tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("SalePrice2").Value, 2)
                            tmpcol += 1

                        ElseIf InventorySettings.udtInvBatchDet.PriceFld = 3 Then

                            tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("SalePrice1").Value, 2)
                            tmpcol += 1
                            tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("SalePrice2").Value, 2)
                            tmpcol += 1
                            tmpstr1(tmpcol) = FormatNumber(Rsr.Fields("SalePrice3").Value, 2)
                            tmpcol += 1
                        End If
                    End If
                End If


                ' Narration is the last cell, so tmpcol is not advanced after it.
                If ReportFilters.Item(12) = "Y" Then
                    tmpstr1(tmpcol) = Rsr.Fields("narration").Value
                End If

                ListViewItem = New System.Windows.Forms.ListViewItem(tmpstr1)
                ' The tag has the form vchcode;vchtype;series ; with a space before the final
                ' semicolon.
                ListViewItem.Tag = Rsr.Fields("vchcode").Value & ";" & Rsr.Fields("VchType").Value & ";" & Rsr.Fields("series").Value & " ;"
                MastList.Items.Add(ListViewItem)


            End If
            ' Runs for every row, opening rows included, so the label shows the batch dates taken
            ' from the last row read.
            If InventorySettings.udtInvBatchDet.MaintainManuFacturingDate = True And InventorySettings.udtInvBatchDet.MaintainExpDate = True Then
                Lbl_Header2.Text = "Batch No : " & ReportFilters.Item(5) & " , Mfg. Date : " & VB.Format(Rsr.Fields("mfgdated").Value, "dd-MM-yyyy") & " , Exp. Date : " & VB.Format(Rsr.Fields("expdated").Value, "dd-MM-yyyy")
            ElseIf InventorySettings.udtInvBatchDet.MaintainManuFacturingDate = True And Not InventorySettings.udtInvBatchDet.MaintainExpDate = True Then
                Lbl_Header2.Text = "Batch No : " & ReportFilters.Item(5) & " , Mfg. Date : " & VB.Format(Rsr.Fields("mfgdated").Value, "dd-MM-yyyy")
            ElseIf Not InventorySettings.udtInvBatchDet.MaintainManuFacturingDate = True And InventorySettings.udtInvBatchDet.MaintainExpDate = True Then
                Lbl_Header2.Text = "Batch No : " & ReportFilters.Item(5) & " , Exp. Date : " & VB.Format(Rsr.Fields("expdated").Value, "dd-MM-yyyy")
            ElseIf Not InventorySettings.udtInvBatchDet.MaintainManuFacturingDate = True And Not InventorySettings.udtInvBatchDet.MaintainExpDate = True Then
                Lbl_Header2.Text = "Batch No : " & ReportFilters.Item(5)
            End If
            ' Despite its name, closingBalance holds the opening row's quantity and feeds the
            ' Opening Bal. label.
            If Rsr.Fields("vchtype").Value = 0 Then
                closingBalance = CDbl(Ar(Rsr.Fields("mainqty").Value, InventorySettings.QtyDecimal))
            End If
            ' The label uses the last non-null unit found. If every unit is null, it stays empty.
            If Not IsDBNull(Rsr.Fields("unit").Value) Then
                unit = Rsr.Fields("unit").Value
            End If

            Rsr.MoveNext()
        End While

        ' Closing Bal. shows the signed last balance, unlike the grid. With no listed rows it
        ' equals the opening quantity, and with no rows at all it is 0.
        Lbl_Header5.Text = "Opening Bal. : " & FormatNumber(closingBalance, 2) & " (" & unit & ")"
        Lbl_Footer2.Text = "Closing Bal. : " & FormatNumber(tmptrnbal, 2) & " (" & unit & ")"

' Reached from the refresh skip path, from an abort, and after a normal finish.
Came_Outside:

        ' On the skip path Rsr was never assigned, so the Nothing test keeps Close from being
        ' called.
        If Rsr IsNot Nothing AndAlso Rsr.State = ObjectStateEnum.adStateOpen Then
            Rsr.Close()
        End If
        ' Both flags are left True on every exit, so the next run depends on reportAbort being set
        ' back to False before its loop starts.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True  'reset CtrEscape press status temp
        PrgressBar.Visible = False : Application.DoEvents()


    End Sub
End Class
