' Builds a batch ageing report in a ListView. It lists batches per item, MC and bin whose rows
' have an mfgdated inside a date range, and splits each batch's quantity into age buckets measured
' from those mfgdated values to a status date. LoadBatchAgeingmfgdated first lays out the columns
' and then runs one grouped query for the batch list. For every batch row it runs a second query
' for that batch's dated rows, sorts them into six buckets and, when amounts are on, values them
' through MasterData.ItemBatchCosting. Cell values are written by position into one reused string
' array, and the same positions index the running column totals in Throw_Total_Footer, so column
' order, cell order and footer slots must stay in step. ReportVars.reportAbort and
' ReportVars.tmpentercnt are shared with the caller: the row loop stops when reportAbort is True,
' and both flags are set True on either exit.
Partial Public Class BatchRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item scope (ALL, GROUP, ONE, SELECTED), 1 the
    ''' item group list, 2 the item name, 3 the MC scope, 4 the MC group list, 5 the MC name, 6 the
    ''' bin scope, 7 and 8 the date range, 9 the status date, 10 "Y" to add amount columns, and 11
    ''' the column expression used for the item name. reportAbort is never set False here and is
    ''' left True on exit, so the caller must clear it before each run or the row loop ends at once.
    ''' </summary>
    Public Sub LoadBatchAgeingmfgdated(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim BatchVchTypeFilter As String
        Dim reportLocal As Long
        Dim rsTmp As ADODB.Recordset
        Dim rsTmp1 As ADODB.Recordset
        Dim StockValue As Double
        Dim Str1 As String
        Dim HelpStr() As String
        Dim listitem As System.Windows.Forms.ListViewItem
        Dim i As Integer
        Dim TmpStr As String
        Dim LastMCCode As Double = -1
        Dim LastICode As Double = -1
        Dim Daysdiff As Object
        Dim arrday(10) As Object
        Dim qty0To30 As Double
        Dim qty31To60 As Double
        Dim qty61To90 As Double
        Dim qty91To120 As Double
        Dim qty121To150 As Double
        Dim qtymorethan150 As Double
        Dim TotalqtyBatch As Double
        Dim TotalAmtBatch As Double
        Dim tempAmt As Double
        Dim amt0To30 As Double
        Dim amt31To60 As Double
        Dim amt61To90 As Double
        Dim amt91To120 As Double
        Dim amt121To150 As Double
        Dim amtmorethan150 As Double

        ' When RefreshReport is checked and ReportReload is already True, nothing is rebuilt and
        ' the current rows stay. The method sets the same flags as its normal end, hides the
        ' progress bar and returns. ReportReload is set True right after this test, so only the
        ' first call after the caller clears it gets past.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportVars.tmpentercnt = True
            ReportVars.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Batch Ageing"
        ' Both items and columns are cleared because the column set depends on ReportFilters(0)
        ' and ReportFilters(10). Leftover columns from an earlier layout would shift every cell.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Refresh_Screen(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' vchtype 39 is excluded only when EnableJobWorkOut_JobTranfQty is off, so with the
        ' setting on, those rows count toward quantities. The same filter text is reused in the
        ' main where clause, in both correlated sums and in the per-batch query, so all of them
        ' see the same set of rows.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            BatchVchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            BatchVchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        StockValue = 0
        tempAmt = 0

        ' HelpStr has 26 slots. At most 20 are filled: item, location, batch, qty, amount, unit,
        ' pending, pending amount and six bucket pairs. Slots past the last column are never
        ' written.
        ReDim HelpStr(25)
        ' With a single item chosen there is no Item Details column. The item name goes into the
        ' header instead, and each row starts with the MC name under Location. The columns added
        ' here must stay in the same order as the cells written for each row.
        If ReportFilters(0) = "ONE" Then
        Else
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Batch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Total Qty", 100, HorizontalAlignment.Right)
        ' Each amount column sits right after its quantity column and is added only when
        ' ReportFilters(10) is "Y". The row code writes an amount cell right after each quantity
        ' cell under the same test. With all items and amounts there are 20 columns; with ONE item
        ' and no amounts there are 11.
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Total Amt.", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        ' Pending receives the sum of this batch's age buckets. That is not the same figure as
        ' Total Qty, which comes from the main query.
        MastList.Columns.Add("Pending", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Pending Amt.", 100, HorizontalAlignment.Right)
        End If

        Call Refresh_Screen(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The bucket limits are kept as strings and feed both the header text and the bucket
        ' tests, so editing a pair changes the label and the range together. The Long from
        ' DateDiff is compared with these strings as numbers. Ranges are inclusive at both ends
        ' and step by one day, so any whole day count from 0 up lands in exactly one bucket: 30
        ' goes to 0-30, 31 to 31-60, and 151 or more to the last bucket.
        arrday(0) = "0"
        arrday(1) = "30"
        arrday(2) = "31"
        arrday(3) = "60"
        arrday(4) = "61"
        arrday(5) = "90"
        arrday(6) = "91"
        arrday(7) = "120"
        arrday(8) = "121"
        arrday(9) = "150"
        arrday(10) = "151"

        MastList.Columns.Add("(" & arrday(0) & "-" & arrday(1) & ") Days", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("(" & arrday(2) & "-" & arrday(3) & ") Days", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("(" & arrday(4) & "-" & arrday(5) & ") Days", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("(" & arrday(6) & "-" & arrday(7) & ") Days", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("(" & arrday(8) & "-" & arrday(9) & ") Days", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add(">=" & arrday(10) & "Days", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' Details view is needed for the added columns and subitems to show as a grid.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call FillColumnHand("BatchAgeingmfgdated", MastList)
        Call Refresh_Screen(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        Else
            Lbl_Header2.Text = "All Items"
        End If

        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "MC Name : " & ReportFilters(5)
        Else
            Lbl_Header4.Text = "All MC"
        End If
        ' Ages are measured against the status date in ReportFilters(9). ReportFilters(7) and
        ' ReportFilters(8) only bound which mfgdated rows are picked.
        Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
        Lbl_Header5.Text = "Batch Status as on : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
        ' The inner select groups batchdetails by item code (mastercode2), MC code (mastercode1),
        ' bincode, BatchNo and vchtype. It reads the item name through the column named in
        ' ReportFilters(11), the MC name from master1 with mastertype 11, and the unit through the
        ' item's V1. qty and amt are correlated sums of mainqty and v3 over all rows with the same
        ' item, MC and batch under the same voucher filters, without the date range. Because
        ' vchtype is grouped, one batch can yield several identical inner rows. The outer group by
        ' collapses them to one row per item, MC, bin and batch.
        Str1 = "select iname,mcname,bincode,unit,qty,amt,BatchNo, mastercode2,mastercode1 from " & _
                "(select mastercode2,mastercode1,bincode,BatchNo,(select " & ReportFilters(11) & " from master1 where code=batchdetails.MasterCode2) as Iname," & _
                    "(select name from master1 where code=batchdetails.MasterCode1 and mastertype=11) as MCname," & _
                "(select name from master1 where code in (select V1 from master1 where code=batchdetails.MasterCode2 ))  as unit," & _
                "(select sum(mainqty) from batchdetails as b where b.mastercode2=batchdetails.mastercode2 and b.mastercode1=batchdetails.mastercode1 and b.batchno=batchdetails.batchno and b." & BatchVchTypeFilter & " and b.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & EnumAdjAgainst.Invoice & "," & EnumAdjAgainst.ChallanOut & ") and t.vchtype in(" & EnumTranType2.CreditNote & "," & EnumTranType2.DebitNote & "))) as qty," & _
                "(select sum(v3) from batchdetails as b where b.mastercode2=batchdetails.mastercode2 and b.mastercode1=batchdetails.mastercode1 and b.batchno=batchdetails.batchno and b." & BatchVchTypeFilter & " and b.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & EnumAdjAgainst.Invoice & "," & EnumAdjAgainst.ChallanOut & ") and t.vchtype in(" & EnumTranType2.CreditNote & "," & EnumTranType2.DebitNote & "))) as amt " & _
                "from batchdetails "
        ' Only rows that pass the vchtype filter appear. Vouchers that tran2 records as credit or
        ' debit notes with adjrectype Invoice or ChallanOut are also left out, and mfgdated must
        ' lie between ReportFilters(7) and ReportFilters(8), both ends included.
        Str1 = Str1 & " where " & BatchVchTypeFilter & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & EnumAdjAgainst.Invoice & "," & EnumAdjAgainst.ChallanOut & ") and t.vchtype in(" & EnumTranType2.CreditNote & "," & EnumTranType2.DebitNote & ")) "
        Str1 = Str1 & " and mfgdated >= " & FormatedSysDate(CDate(ReportFilters(7)), 0, False) & " and mfgdated <= " & FormatedSysDate(CDate(ReportFilters(8)), 0, False) & " "
        ' ONE turns the name in ReportFilters(2) into an item code. SELECTED pastes
        ' ReportVars.TempSelectedItem straight into an IN list, so it must already hold
        ' comma-separated codes. ALL, or any value not listed, adds no condition.
        If ReportFilters(0) = "ALL" Then
            Str1 = Str1 + ""
        ElseIf ReportFilters(0) = "GROUP" Then
            Str1 = Str1 & " and  mastercode2 in (select code from master1 where parentgrp in (" & ConvertArrayIntoString(ReportFilters(1)) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            Str1 = Str1 & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), eMasterType.Item, 0) & " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Str1 = Str1 & " and mastercode2 in ( " & ReportVars.TempSelectedItem & ") "
        End If

        ' MC scope works like item scope, using ReportFilters(3) to (5) and
        ' ReportVars.TempSelectedMC.
        If ReportFilters(3) = "ALL" Then
            Str1 = Str1 + ""
        ElseIf ReportFilters(3) = "GROUP" Then
            Str1 = Str1 & " and  mastercode1 in (select code from master1 where parentgrp in (" & ConvertMCArrayIntoString(ReportFilters(4)) & "-1))"
        ElseIf ReportFilters(3) = "ONE" Then
            Str1 = Str1 & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), eMasterType.Material_Center, 0) & " "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Str1 = Str1 & " and mastercode1 in ( " & ReportVars.TempSelectedMC & ") "
        End If

        If ReportFilters(6) = "ALL" Then
            Str1 = Str1 + ""
        ElseIf ReportFilters(6) = "Under MC" Then
            Str1 = Str1 & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(7), eMasterType.Material_Center, 0) & " "
        ElseIf ReportFilters(6) = "ONE" Then
            Str1 = Str1 & " and bincode = " & MasterData.MasterName2Code(ReportFilters(8), eMasterType.Bin, 0) & " "
        End If
        ' Sorting by item name, MC name and batch keeps the rows of one item and one MC next to
        ' each other. The name blanking further down relies on that adjacency.
        Str1 = Str1 & "   group by mastercode2,mastercode1,bincode,BatchNo,vchtype) as v group by iname,mcname,bincode,unit,qty,amt,BatchNo, mastercode2,mastercode1 order by Iname,mcname,BatchNo "
        rsTmp = New ADODB.Recordset
        rsTmp = QueryExecutor.RunSqlQueryReturn(Str1, 1)
        Daysdiff = 0
        ' Both codes start at -1, so the first printed row never matches them and shows its names.
        LastICode = -1
        LastMCCode = -1
        reportLocal = 1
        While Not rsTmp.EOF
            ' The abort flag is checked once per batch. Rows already added stay in the list, and
            ' the closing block after the loop still runs.
            If ReportVars.reportAbort = True Then
                Exit While
            End If

            ' reportLocal counts rows from 1, so the bar moves to reportLocal / RecordCount * 100.
            ' With 40 rows, the 20th row sets 50 and the 40th sets 100.
            PrgressBar.Value = (reportLocal / rsTmp.RecordCount) * 100
            reportLocal = reportLocal + 1
            ' Every bucket, amount and total is reset for each batch row so that nothing from the
            ' previous batch carries into the next.
            qty0To30 = 0
            qty31To60 = 0
            qty61To90 = 0
            qty91To120 = 0
            qty121To150 = 0
            qtymorethan150 = 0
            TotalqtyBatch = 0
            amt0To30 = 0
            amt31To60 = 0
            amt61To90 = 0
            amt91To120 = 0
            amt121To150 = 0
            amtmorethan150 = 0
            TotalAmtBatch = 0

            ' Only slots 0 to 13 are blanked here. Every printed row still rewrites each slot up
            ' to its last column, so no cell value leaks from one row to the next.
            HelpStr(0) = " "
            HelpStr(1) = " "
            HelpStr(2) = " "
            HelpStr(3) = " "
            HelpStr(4) = " "
            HelpStr(5) = " "
            HelpStr(6) = " "
            HelpStr(7) = " "
            HelpStr(8) = " "
            HelpStr(9) = " "
            HelpStr(10) = " "
            HelpStr(11) = " "
            HelpStr(12) = " "
            HelpStr(13) = " "

            ' tempAmt is the value for the batch as a whole, taken from ItemBatchCosting with the
            ' to date and a quantity argument of 0. It fills the Total Amt. cell, while each
            ' bucket amount passes that dated row's qty1 instead.
            tempAmt = MasterData.ItemBatchCosting(rsTmp.Fields("mastercode2").Value, rsTmp.Fields("mastercode1").Value, ReportFilters(8), 0, rsTmp.Fields("BatchNo").Value, 0)
            ' Uses the same voucher filters and date range as the main query, narrowed to this
            ' row's item, MC, bin and batch. Grouping by mfgdated and Srno makes each result row
            ' one dated quantity and its value. In the batch literal, & "" turns a null into empty
            ' text and Replace doubles single quotes, so O'1 is written as 'O''1'.
            TmpStr = "select mfgdated, MasterCode2,"
            TmpStr = TmpStr & " Srno, sum(Mainqty) as qty1,sum(v3) as amt1 from batchdetails "
            TmpStr = TmpStr & "where " & BatchVchTypeFilter & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & EnumAdjAgainst.Invoice & "," & EnumAdjAgainst.ChallanOut & ") and t.vchtype in(" & EnumTranType2.CreditNote & "," & EnumTranType2.DebitNote & ")) and mastercode2=" & rsTmp.Fields("MasterCode2").Value & " and mastercode1=" & rsTmp.Fields("MasterCode1").Value & " and bincode=" & rsTmp.Fields("bincode").Value & " and BatchNo='" & Replace(rsTmp.Fields("BatchNo").Value & "", "'", "''") & "'  "
            TmpStr = TmpStr & " and mfgdated >= " & FormatedSysDate(CDate(ReportFilters(7)), 0, False) & " and mfgdated <= " & FormatedSysDate(CDate(ReportFilters(8)), 0, False) & " "
            TmpStr = TmpStr & "group by mfgdated,MasterCode2,Srno,batchno order by batchno,mfgdated"
            rsTmp1 = New ADODB.Recordset
            rsTmp1 = QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
            While Not rsTmp1.EOF
                ' Counts the days from manufacture to the status date. A row made 45 days before
                ' the status date lands in 31-60. A mfgdated after the status date gives a
                ' negative count, which matches no bucket, so that quantity is left out of every
                ' bucket and of Pending.
                Daysdiff = DateDiff(DateInterval.Day, rsTmp1.Fields("mfgdated").Value, ReportFilters(9))
                If Daysdiff >= arrday(0) And Daysdiff <= arrday(1) Then
                    ' The quantity is rounded to 2 places before it is added. The costing call
                    ' still receives the unrounded qty1.
                    qty0To30 = qty0To30 + FormatFloat(rsTmp1.Fields("qty1").Value, 2)
                    amt0To30 = amt0To30 + MasterData.ItemBatchCosting(rsTmp.Fields("mastercode2").Value, rsTmp.Fields("mastercode1").Value, ReportFilters(8), rsTmp1.Fields("qty1").Value, rsTmp.Fields("BatchNo").Value, 0)
                ElseIf Daysdiff >= arrday(2) And Daysdiff <= arrday(3) Then
                    qty31To60 = qty31To60 + FormatFloat(rsTmp1.Fields("qty1").Value, 2)
                    amt31To60 = amt31To60 + MasterData.ItemBatchCosting(rsTmp.Fields("mastercode2").Value, rsTmp.Fields("mastercode1").Value, ReportFilters(8), rsTmp1.Fields("qty1").Value, rsTmp.Fields("BatchNo").Value, 0)
                ElseIf Daysdiff >= arrday(4) And Daysdiff <= arrday(5) Then
                    qty61To90 = qty61To90 + FormatFloat(rsTmp1.Fields("qty1").Value, 2)
                    amt61To90 = amt61To90 + MasterData.ItemBatchCosting(rsTmp.Fields("mastercode2").Value, rsTmp.Fields("mastercode1").Value, ReportFilters(8), rsTmp1.Fields("qty1").Value, rsTmp.Fields("BatchNo").Value, 0)
                ElseIf Daysdiff >= arrday(6) And Daysdiff <= arrday(7) Then
                    qty91To120 = qty91To120 + FormatFloat(rsTmp1.Fields("qty1").Value, 2)
                    amt91To120 = amt91To120 + MasterData.ItemBatchCosting(rsTmp.Fields("mastercode2").Value, rsTmp.Fields("mastercode1").Value, ReportFilters(8), rsTmp1.Fields("qty1").Value, rsTmp.Fields("BatchNo").Value, 0)
                ElseIf Daysdiff >= arrday(8) And Daysdiff <= arrday(9) Then
                    qty121To150 = qty121To150 + FormatFloat(rsTmp1.Fields("qty1").Value, 2)
                    amt121To150 = amt121To150 + MasterData.ItemBatchCosting(rsTmp.Fields("mastercode2").Value, rsTmp.Fields("mastercode1").Value, ReportFilters(8), rsTmp1.Fields("qty1").Value, rsTmp.Fields("BatchNo").Value, 0)
                ElseIf Daysdiff >= arrday(10) Then
                    qtymorethan150 = qtymorethan150 + FormatFloat(rsTmp1.Fields("qty1").Value, 2)
                    amtmorethan150 = amtmorethan150 + MasterData.ItemBatchCosting(rsTmp.Fields("mastercode2").Value, rsTmp.Fields("mastercode1").Value, ReportFilters(8), rsTmp1.Fields("qty1").Value, rsTmp.Fields("BatchNo").Value, 0)
                End If
                ' The totals are recomputed on every pass, so after the loop they equal the bucket
                ' sums. With no dated rows they stay at the 0 set during the reset.
                TotalqtyBatch = qty0To30 + qty31To60 + qty61To90 + qty91To120 + qty121To150 + qtymorethan150
                TotalAmtBatch = amt0To30 + amt31To60 + amt61To90 + amt91To120 + amt121To150 + amtmorethan150
                rsTmp1.MoveNext()
            End While
            i = 0
            ' A batch whose main-query qty is exactly zero gets no row. LastICode and LastMCCode
            ' are not updated for it, so the next printed row is compared with the last printed
            ' one.
            If rsTmp.Fields("qty").Value <> 0 Then
                ' With a single item, the first cell is the MC name. It is shown only when the MC
                ' code differs from the previous printed row and is blank otherwise.
                If ReportFilters(0) = "ONE" Then
                    If LastMCCode <> rsTmp.Fields("mastercode1").Value Then
                        HelpStr(i) = rsTmp.Fields("mcname").Value
                        i = i + 1
                    Else
                        HelpStr(i) = ""
                        i = i + 1
                    End If
                Else
                    ' Otherwise the item name comes first, then the MC name. Each is printed only
                    ' when its own code differs from the previous printed row, and the two are
                    ' checked separately: a new item under the same MC shows the item name with a
                    ' blank location. An item code of 0 leaves the item cell blank.
                    If LastICode <> rsTmp.Fields("mastercode2").Value Then
                        If rsTmp.Fields("mastercode2").Value = 0 Then
                            HelpStr(i) = ""
                            i = i + 1
                        Else
                            HelpStr(i) = rsTmp.Fields("Iname").Value
                            i = i + 1
                        End If
                        If LastMCCode <> rsTmp.Fields("mastercode1").Value Then
                            HelpStr(i) = rsTmp.Fields("mcname").Value
                            i = i + 1
                        Else
                            HelpStr(i) = ""
                            i = i + 1
                        End If
                    Else
                        HelpStr(i) = ""
                        i = i + 1
                        If LastMCCode <> rsTmp.Fields("mastercode1").Value Then
                            HelpStr(i) = rsTmp.Fields("mcname").Value
                            i = i + 1
                        Else
                            HelpStr(i) = ""
                            i = i + 1
                        End If
                    End If
                End If
                LastICode = rsTmp.Fields("mastercode2").Value
                LastMCCode = rsTmp.Fields("mastercode1").Value
                ' The batch number always follows the one or two name cells, whichever layout was
                ' used.
                HelpStr(i) = rsTmp.Fields("Batchno").Value
                i = i + 1
                ' A positive qty is shown as is and anything else is multiplied by -1, so qty -5
                ' shows 5 and adds 5 to the column total. The Total Amt. cell follows qty's sign
                ' rather than its own: qty -5 with tempAmt -200 shows 200, but qty -5 with tempAmt
                ' 200 shows -200.
                If rsTmp.Fields("qty").Value > 0 Then
                    HelpStr(i) = FormatFloat(rsTmp.Fields("qty").Value, 2)
                    ' Throw_Total_Footer uses the same index i as the cell, so each slot totals
                    ' one column. A blank or whitespace slot starts at 0. The running total is
                    ' stored back as text rounded to 2 places on every add. The array needs a slot
                    ' for the highest column index written.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + CDbl(rsTmp.Fields("qty").Value), 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(tempAmt, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + tempAmt, 2)
                        i = i + 1
                    End If
                Else
                    HelpStr(i) = FormatFloat(rsTmp.Fields("qty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + CDbl(rsTmp.Fields("qty").Value * -1), 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(tempAmt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + tempAmt * -1, 2)
                        i = i + 1
                    End If
                End If
                ' A null unit gives an empty cell. The unit column, like the name and batch
                ' columns, never adds to a footer total.
                If IsDBNull(rsTmp.Fields("Unit").Value) Then
                    HelpStr(i) = ""
                    i = i + 1
                Else
                    HelpStr(i) = rsTmp.Fields("Unit").Value
                    i = i + 1
                End If
                ' Pending uses the same sign rule as Total Qty. Its amount takes the sign of the
                ' pending quantity, not its own.
                If TotalqtyBatch > 0 Then
                    HelpStr(i) = FormatFloat(TotalqtyBatch, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + TotalqtyBatch, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(TotalAmtBatch, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + TotalAmtBatch, 2)
                        i = i + 1
                    End If
                Else
                    HelpStr(i) = FormatFloat(TotalqtyBatch * -1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + TotalqtyBatch * -1, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(TotalAmtBatch * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + TotalAmtBatch * -1, 2)
                        i = i + 1
                    End If
                End If
                ' The six bucket blocks share one pattern, and their order must match the bucket
                ' columns added earlier. A zero bucket goes to the else branch, so it still writes
                ' a cell and adds zero to its total, which keeps i aligned with the columns.
                If qty0To30 > 0 Then
                    HelpStr(i) = FormatFloat(qty0To30, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty0To30, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt0To30, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt0To30, 2)
                        i = i + 1
                    End If
                Else
                    HelpStr(i) = FormatFloat(qty0To30 * -1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty0To30 * -1, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt0To30 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt0To30 * -1, 2)
                        i = i + 1
                    End If
                End If
                ' This is the 31-60 bucket. The quantity is again shown by magnitude, and the
                ' amount follows the quantity's sign.
                If qty31To60 > 0 Then
                    HelpStr(i) = FormatFloat(qty31To60, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty31To60, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt31To60, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt31To60, 2)
                        i = i + 1
                    End If
                Else
                    HelpStr(i) = FormatFloat(qty31To60 * -1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty31To60 * -1, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt31To60 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt31To60 * -1, 2)
                        i = i + 1
                    End If
                End If
                ' This is the 61-90 bucket. It follows the same rule as the buckets before it.
                If qty61To90 > 0 Then
                    HelpStr(i) = FormatFloat(qty61To90, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty61To90, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt61To90, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt61To90, 2)
                        i = i + 1
                    End If
                Else
                    HelpStr(i) = FormatFloat(qty61To90 * -1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty61To90 * -1, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt61To90 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt61To90 * -1, 2)
                        i = i + 1
                    End If
                End If
                ' This is the 91-120 bucket. It follows the same rule as the buckets before it.
                If qty91To120 > 0 Then
                    HelpStr(i) = FormatFloat(qty91To120, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty91To120, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt91To120, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt91To120, 2)
                        i = i + 1
                    End If
                Else
                    HelpStr(i) = FormatFloat(qty91To120 * -1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty91To120 * -1, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt91To120 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt91To120 * -1, 2)
                        i = i + 1
                    End If
                End If
                ' This is the 121-150 bucket. It follows the same rule as the buckets before it.
                If qty121To150 > 0 Then
                    HelpStr(i) = FormatFloat(qty121To150, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty121To150, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt121To150, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt121To150, 2)
                        i = i + 1
                    End If
                Else
                    HelpStr(i) = FormatFloat(qty121To150 * -1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qty121To150 * -1, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amt121To150 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amt121To150 * -1, 2)
                        i = i + 1
                    End If
                End If
                ' The last bucket holds every dated row 151 days old or more and has no upper
                ' limit.
                If qtymorethan150 > 0 Then
                    HelpStr(i) = FormatFloat(qtymorethan150, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qtymorethan150, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amtmorethan150, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amtmorethan150, 2)
                        i = i + 1
                    End If
                Else
                    HelpStr(i) = FormatFloat(qtymorethan150 * -1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + qtymorethan150 * -1, 2)
                    i = i + 1
                    If ReportFilters(10) = "Y" Then
                        HelpStr(i) = FormatFloat(amtmorethan150 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatFloat(Throw_Total_Footer(i) + amtmorethan150 * -1, 2)
                        i = i + 1
                    End If
                End If
                ' The item is built from the whole array. Entries beyond the number of columns are
                ' carried as subitems but do not show as columns.
                listitem = New System.Windows.Forms.ListViewItem(HelpStr)
                ' The tag is a positional, semicolon-separated string beginning with BatchRefDtl
                ' and ending in a trailing semicolon. Only fields 9 and 10 vary: field 9 is Y when
                ' AltUnit is on and field 10 is Y when SubUnit is on. The from and to dates go in
                ' exactly as held in ReportFilters(7) and (8), and ReportFilters(10) passes on the
                ' amount choice. Both settings are Boolean, so exactly one branch applies.
                If InventorySettings.AltUnit = False And InventorySettings.SubUnit = False Then
                    listitem.Tag = "BatchRefDtl;" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & rsTmp.Fields("Iname").Value & ";" & rsTmp.Fields("MCname").Value & ";" & rsTmp.Fields("Batchno").Value & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "N" & ";"
                ElseIf InventorySettings.AltUnit = False And InventorySettings.SubUnit = True Then
                    listitem.Tag = "BatchRefDtl;" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & rsTmp.Fields("Iname").Value & ";" & rsTmp.Fields("MCname").Value & ";" & rsTmp.Fields("Batchno").Value & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "N" & ";"
                ElseIf InventorySettings.AltUnit = True And InventorySettings.SubUnit = False Then
                    listitem.Tag = "BatchRefDtl;" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & rsTmp.Fields("Iname").Value & ";" & rsTmp.Fields("MCname").Value & ";" & rsTmp.Fields("Batchno").Value & ";" & "Y" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "N" & ";"
                ElseIf InventorySettings.AltUnit = True And InventorySettings.SubUnit = True Then
                    listitem.Tag = "BatchRefDtl;" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & rsTmp.Fields("Iname").Value & ";" & rsTmp.Fields("MCname").Value & ";" & rsTmp.Fields("Batchno").Value & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "N" & ";"
                End If
                MastList.Items.Add(listitem)
            End If

            rsTmp.MoveNext()
        End While
        ' This is reached after a full run or an abort. It leaves the same state as the early exit
        ' at the top, so reportAbort stays True until the caller resets it.
        ReportVars.tmpentercnt = True
        ReportVars.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
