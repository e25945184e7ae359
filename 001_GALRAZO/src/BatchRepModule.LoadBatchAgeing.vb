' Builds a batch ageing report in the given ListView: one row per item, MC, bin and batch number
' with nonzero stock, showing quantity, optional amount, unit, a pending total and six age
' buckets. The bucket bounds come from a configuration2 row, and each batch's transactions are
' placed into buckets by how many days old they are on the status date. The ReportFilters list
' drives the filters, the header texts and the columns. Throw_Total_Footer gathers a running total
' per column, using the same index as the row cells. ReportState.reportAbort is shared with the
' caller, so a later call can cancel a load that is still running.
Imports ADODB
Imports System.Data.SQLite
Partial Public Class BatchRepModule

    ''' <summary>
    ''' The first call fills the report and sets ReportReload to True. A later call with
    ''' RefreshReport checked takes the cancel branch instead. If ReportFilters(6) is "Batch
    ''' Manufacturing Date", the work is passed to LoadBatchAgeingmfgdated with the same arguments.
    ''' </summary>
    Sub LoadBatchAgeing(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim invtyp As String
        Dim ndx As Long

        ' This is the cancel branch. Raising reportAbort makes a load already running in an
        ' earlier call leave its batch loop at the next record check.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' ReportReload is set before the delegation below, so LoadBatchAgeingmfgdated also
            ' receives True.
            ReportReload = True

            LableHading.Text = "Batch Ageing"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            Call FooterSettings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Both strings start with the column name vchtype, so the same fragment works bare in
            ' a WHERE clause and prefixed as b.vchtype in the correlated subqueries. Type 39 is
            ' excluded only when EnableJobWorkOut_JobTranfQty is off.
            If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                invtyp = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                invtyp = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            Dim amt As Double = 0
            ' This holds the ItemBatchCosting result for the current batch. It is shown in the
            ' Batch Amt. column and added to that column's footer.
            Dim value As Double = 0

            ' Exit Sub skips the closing block at the end of this method. The delegate is then
            ' left to clear the progress bar and set the abort flag.
            If ReportFilters(6) = "Batch Manufacturing Date" Then
                LoadBatchAgeingmfgdated(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4,
                                        Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
                Exit Sub
            End If

            ' These are the row cells, with indexes 0 to 25. Each row writes its cells in column
            ' order through the cursor i, so ListItm(i) and Throw_Total_Footer(i) always refer to
            ' the same column.
            Dim ListItm(25) As String
            Dim itm As ListViewItem
            Dim sqlBatchAgeing As String
            ' This holds the age in days of one transaction row, counted up to the status date in
            ' ReportFilters(9).
            Dim dtw As Object
            ' This holds v2 to v12 of the ageing settings. Pairs 0-1, 2-3, 4-5, 6-7 and 8-9 are
            ' the inclusive bounds of buckets one to five, and temp(10) is the lower bound of the
            ' last, open-ended bucket.
            Dim temp(10) As Object

            ' With a single item selected, the item name goes in the header instead, so the Item
            ' Details column is left out and every later cell moves one index to the left.
            If ReportFilters(0) = "ONE" Then
            Else
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Batch No", 100, HorizontalAlignment.Left)

            MastList.Columns.Add("Batch Qty", 100, HorizontalAlignment.Right)
            ' Each quantity column gets an Amount column right after it when ReportFilters(10) is
            ' "Y". The row fill below uses the same test, which keeps cells and headers aligned.
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Batch Amt.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Pending", 100, HorizontalAlignment.Right)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Pending Amt.", 100, HorizontalAlignment.Right)
            End If

            Call FooterSettings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            sqlBatchAgeing = " select v2,v3,v4,v5,v6,v7,v8,v9,v10,v11,v12 "
            sqlBatchAgeing = sqlBatchAgeing & " from configuration2 where mastercode=11 and mastertype=11"

            Dim RsAgeingSettings As New ADODB.Recordset
            RsAgeingSettings = QueryExecutor.RunSqlQueryReturn(sqlBatchAgeing, 1)

            ' Every settings row adds six bucket headers, but temp is overwritten on each pass.
            ' Bucketing therefore uses the bounds of the last row read, and the row fill writes
            ' only one set of bucket cells.
            While RsAgeingSettings.EOF = False
                temp(0) = RsAgeingSettings.Fields("v2").Value
                temp(1) = RsAgeingSettings.Fields("v3").Value
                temp(2) = RsAgeingSettings.Fields("v4").Value
                temp(3) = RsAgeingSettings.Fields("v5").Value
                temp(4) = RsAgeingSettings.Fields("v6").Value
                temp(5) = RsAgeingSettings.Fields("v7").Value
                temp(6) = RsAgeingSettings.Fields("v8").Value
                temp(7) = RsAgeingSettings.Fields("v9").Value
                temp(8) = RsAgeingSettings.Fields("v10").Value
                temp(9) = RsAgeingSettings.Fields("v11").Value
                temp(10) = RsAgeingSettings.Fields("v12").Value
                ' For example, a settings row with v2=0 and v3=30 gives the header "(0-30) Days".
                MastList.Columns.Add("(" & RsAgeingSettings.Fields("v2").Value & "-" & RsAgeingSettings.Fields("v3").Value & ") Days", 100, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("(" & RsAgeingSettings.Fields("v4").Value & "-" & RsAgeingSettings.Fields("v5").Value & ") Days", 100, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("(" & RsAgeingSettings.Fields("v6").Value & "-" & RsAgeingSettings.Fields("v7").Value & ") Days", 100, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("(" & RsAgeingSettings.Fields("v8").Value & "-" & RsAgeingSettings.Fields("v9").Value & ") Days", 100, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("(" & RsAgeingSettings.Fields("v10").Value & "-" & RsAgeingSettings.Fields("v11").Value & ") Days", 100, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add(">=" & RsAgeingSettings.Fields("v12").Value, 100, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                RsAgeingSettings.MoveNext()
            End While

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call TitleRecordCnt("BatchAgeing", MastList)

            Call FooterSettings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' "SELECTED" shows ReportFilters(2) in the same way as "ONE". The MC header only tells
            ' "ONE" apart from every other MC mode.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1)
            Else
                Lbl_Header2.Text = "All Items"
            End If
            If ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(5)
            Else
                Lbl_Header4.Text = "All MC"
            End If
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
            Lbl_Header5.Text = "Batch Status as on : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")

            ' The inner query yields one row per item, MC, bin, batch and voucher type. The outer
            ' GROUP BY folds the per-type duplicates into one row per item, MC, bin and batch,
            ' ordered by item name, MC name and batch number.
            sqlBatchAgeing = "select iname,mcname,bincode,unit,qty,amt,BatchNo, mastercode2,mastercode1 from ("
            ' ReportFilters(11) is placed in the SQL as a column name of master1, so it chooses
            ' which master1 field appears as the item name.
            sqlBatchAgeing = sqlBatchAgeing & "select mastercode2,mastercode1,bincode,BatchNo,(select " & ReportFilters(11) & " from master1 where code=batchdetails.MasterCode2) as Iname,"
            sqlBatchAgeing = sqlBatchAgeing & "(select name from master1 where code=batchdetails.MasterCode1 and mastertype=11) as MCname,"
            sqlBatchAgeing = sqlBatchAgeing & "(select name from master1 where code in (select V1 from master1 where code=batchdetails.MasterCode2 )) "
            sqlBatchAgeing = sqlBatchAgeing & " as unit,"
            ' The qty and amt subqueries add up mainqty and v3 over every allowed batchdetails row
            ' with the same item, MC and batch number. They do not limit by bin or by the date
            ' range, and they leave out only the adjrectype and vchtype pairs, not the series
            ' codes of the outer filter.
            sqlBatchAgeing = sqlBatchAgeing & "(select sum(mainqty) from batchdetails as b where b." & invtyp & " and b.mastercode2=batchdetails.mastercode2 and b.mastercode1=batchdetails.mastercode1 and b.batchno=batchdetails.batchno and b.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & "))) as qty,"

            sqlBatchAgeing = sqlBatchAgeing & "(select sum(v3) from batchdetails as b where b." & invtyp & " and b.mastercode2=batchdetails.mastercode2 and b.mastercode1=batchdetails.mastercode1 and b.batchno=batchdetails.batchno and b.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & "))) as amt from batchdetails "
            ' Vouchers that appear in tran2 with those adjrectype and vchtype pairs, or with any
            ' of the listed series codes, are left out of the batch list. The same test is
            ' repeated in the per-batch query below.
            sqlBatchAgeing = sqlBatchAgeing & " where " & invtyp & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "

            ' Both date bounds are inclusive. funcDate turns each filter date into the SQL date
            ' text.
            sqlBatchAgeing = sqlBatchAgeing & " and dated >= " & funcDate(CDate(ReportFilters(7)), 0, False) & " and dated <= " & funcDate(CDate(ReportFilters(8)), 0, False) & " "

            If ReportFilters(0) = "ALL" Then
                sqlBatchAgeing = sqlBatchAgeing & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The funcGroup text is followed directly by "-1)". For example, a result of
                ' "5,6," gives "in (5,6,-1)", and an empty result gives "in (-1)".
                sqlBatchAgeing = sqlBatchAgeing & " and  mastercode2 in (select code from master1 where parentgrp in (" & funcGroup(ReportFilters(1)) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                sqlBatchAgeing = sqlBatchAgeing & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " "
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' TempSelectedItem is placed into the IN list as it is, so it must already be a
                ' comma-separated list of item codes.
                sqlBatchAgeing = sqlBatchAgeing & " and mastercode2 in ( " & ReportState.TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                sqlBatchAgeing = sqlBatchAgeing & " and mastercode2 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            End If

            If ReportFilters(3) = "ALL" Then
                sqlBatchAgeing = sqlBatchAgeing & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                sqlBatchAgeing = sqlBatchAgeing & " and  mastercode1 in (select code from master1 where parentgrp in (" & funcMCGroup(ReportFilters(4)) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                sqlBatchAgeing = sqlBatchAgeing & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
            ElseIf ReportFilters(3) = "SELECTED" Then
                ' TempSelectedMC works like TempSelectedItem, but filters MC codes.
                sqlBatchAgeing = sqlBatchAgeing & " and mastercode1 in ( " & ReportState.TempSelectedMC & ") "
            End If

            ' ReportFilters(6) adds a third filter, which can be by MC or by bin. "Batch
            ' Manufacturing Date" never gets here because of the early exit above.
            If ReportFilters(6) = "ALL" Then
                sqlBatchAgeing = sqlBatchAgeing & ""
            ElseIf ReportFilters(6) = "Under MC" Then
                sqlBatchAgeing = sqlBatchAgeing & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(7), 11, 0) & " "
            ElseIf ReportFilters(6) = "ONE" Then
                sqlBatchAgeing = sqlBatchAgeing & " and bincode = " & MasterData.MasterName2Code(ReportFilters(8), 130, 0) & " "
            End If
            sqlBatchAgeing = sqlBatchAgeing & " group by mastercode2,mastercode1,bincode,BatchNo,vchtype ) as v group by iname,mcname,bincode,unit,qty,amt,BatchNo, mastercode2,mastercode1 order by Iname,mcname,BatchNo "

            Dim rs As ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(sqlBatchAgeing, 1)

            dtw = 0
            ' These start at -1, so the first row shown prints its item and MC names, unless a
            ' code is itself -1.
            Dim old As Double = -1
            Dim oldmc As Double = -1
            ' The counter starts at 1 so that the last record sets the bar to exactly 100. With 4
            ' records the bar shows 25, 50, 75 and 100.
            ndx = 1

            While rs.EOF = False
                ' Exit While still runs rs.Close and the closing block. Rows added before the
                ' abort stay in the list.
                If ReportState.reportAbort = True Then Exit While

                PrgressBar.Value = (ndx / rs.RecordCount) * 100
                ndx = ndx + 1

                ' The bucket sums are reset for each batch row. A batch with no transactions in
                ' range gets zeros in every bucket and in Pending.
                Dim batc1_qty As Double = 0
                Dim batc2_qty As Double = 0
                Dim batc3_qty As Double = 0
                Dim batc4_qty As Double = 0
                Dim batc5_qty As Double = 0
                Dim batcgt5_qty As Double = 0

                Dim batc1_amt As Double = 0
                Dim batc2_amt As Double = 0
                Dim batc3_amt As Double = 0
                Dim batc4_amt As Double = 0
                Dim batc5_amt As Double = 0
                Dim batcgt5_amt As Double = 0


                Dim tutqty As Double = 0
                Dim tutamt As Double = 0

                ' Only slots 0 to 13 are blanked here. Every cell up to the last column is
                ' overwritten below in any case.
                ListItm(0) = " "
                ListItm(1) = " "
                ListItm(2) = " "
                ListItm(3) = " "
                ListItm(4) = " "
                ListItm(5) = " "
                ListItm(6) = " "
                ListItm(7) = " "
                ListItm(8) = " "
                ListItm(9) = " "
                ListItm(10) = " "
                ListItm(11) = " "
                ListItm(12) = " "
                ListItm(13) = " "

                ' The quantity argument is 0 here, while the bucket loop below passes each row's
                ' qty1 to get that row's amount.
                value = MasterData.ItemBatchCosting(rs.Fields("mastercode2").Value, rs.Fields("mastercode1").Value, ReportFilters(8), 0, rs.Fields("BatchNo").Value, 0)

                Dim sqlTran As String

                sqlTran = "select Dated, MasterCode2,"
                sqlTran = sqlTran & " Srno, sum(Mainqty) as qty1,sum(v3) as amt1 from batchdetails "
                ' Replace doubles any single quote in the batch number so the SQL literal stays
                ' intact. Adding "" turns a null BatchNo into an empty string before Replace.
                sqlTran = sqlTran & "where " & invtyp & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ") or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and mastercode2=" & rs.Fields("MasterCode2").Value & " and mastercode1=" & rs.Fields("MasterCode1").Value & " and bincode=" & rs.Fields("bincode").Value & " and BatchNo='" & Replace(rs.Fields("BatchNo").Value & "", "'", "''") & "'  "

                sqlTran = sqlTran & " and dated >= " & funcDate(CDate(ReportFilters(7)), 0, False) & " and dated <= " & funcDate(CDate(ReportFilters(8)), 0, False) & " "
                ' Rows are grouped by date, item and Srno, so one date can give several rows, and
                ' each row is bucketed by itself.
                sqlTran = sqlTran & "group by Dated,MasterCode2,Srno,batchno order by batchno,dated"
                Dim rsTran As New ADODB.Recordset
                rsTran = QueryExecutor.RunSqlQueryReturn(sqlTran, 1)

                While rsTran.EOF = False
                    ' For example, with a status date of 31 March and a transaction dated 14
                    ' February, dtw is 45. With bounds 0-30 and 31-60, that row goes into the
                    ' second bucket.
                    dtw = DateDiff(DateInterval.Day, CDate(rsTran.Fields("dated").Value), CDate(ReportFilters(9)))
                    ' The first matching range wins, so overlapping ranges fill the earlier
                    ' bucket. A dtw that falls in a gap between ranges, or is below temp(0), goes
                    ' into no bucket and is left out of Pending.
                    If dtw >= temp(0) And dtw <= temp(1) Then
                        ' FormatQty applies the company quantity decimals before each row is
                        ' added. The bucket quantity is therefore a sum of rounded values.
                        batc1_qty = batc1_qty + FormatQty(rsTran.Fields("qty1").Value, CompanyInfo.QtyDecimal)
                        batc1_amt = batc1_amt + MasterData.ItemBatchCosting(rs.Fields("mastercode2").Value, rs.Fields("mastercode1").Value, ReportFilters(8), rsTran.Fields("qty1").Value, rs.Fields("BatchNo").Value, 0)
                    ElseIf dtw >= temp(2) And dtw <= temp(3) Then
                        batc2_qty = batc2_qty + FormatQty(rsTran.Fields("qty1").Value, CompanyInfo.QtyDecimal)
                        batc2_amt = batc2_amt + MasterData.ItemBatchCosting(rs.Fields("mastercode2").Value, rs.Fields("mastercode1").Value, ReportFilters(8), rsTran.Fields("qty1").Value, rs.Fields("BatchNo").Value, 0)
                    ElseIf dtw >= temp(4) And dtw <= temp(5) Then
                        batc3_qty = batc3_qty + FormatQty(rsTran.Fields("qty1").Value, CompanyInfo.QtyDecimal)
                        batc3_amt = batc3_amt + MasterData.ItemBatchCosting(rs.Fields("mastercode2").Value, rs.Fields("mastercode1").Value, ReportFilters(8), rsTran.Fields("qty1").Value, rs.Fields("BatchNo").Value, 0)
                    ElseIf dtw >= temp(6) And dtw <= temp(7) Then
                        batc4_qty = batc4_qty + FormatQty(rsTran.Fields("qty1").Value, CompanyInfo.QtyDecimal)
                        batc4_amt = batc4_amt + MasterData.ItemBatchCosting(rs.Fields("mastercode2").Value, rs.Fields("mastercode1").Value, ReportFilters(8), rsTran.Fields("qty1").Value, rs.Fields("BatchNo").Value, 0)
                    ElseIf dtw >= temp(8) And dtw <= temp(9) Then
                        batc5_qty = batc5_qty + FormatQty(rsTran.Fields("qty1").Value, CompanyInfo.QtyDecimal)
                        batc5_amt = batc5_amt + MasterData.ItemBatchCosting(rs.Fields("mastercode2").Value, rs.Fields("mastercode1").Value, ReportFilters(8), rsTran.Fields("qty1").Value, rs.Fields("BatchNo").Value, 0)
                    ElseIf dtw >= temp(10) Then
                        batcgt5_qty = batcgt5_qty + FormatQty(rsTran.Fields("qty1").Value, CompanyInfo.QtyDecimal)
                        batcgt5_amt = batcgt5_amt + MasterData.ItemBatchCosting(rs.Fields("mastercode2").Value, rs.Fields("mastercode1").Value, ReportFilters(8), rsTran.Fields("qty1").Value, rs.Fields("BatchNo").Value, 0)
                    End If
                    ' Pending is the sum of the six buckets, recomputed after every row. It can
                    ' differ from the Batch Qty column, which comes from the wider main-query sum.
                    tutqty = batc1_qty + batc2_qty + batc3_qty + batc4_qty + batc5_qty + batcgt5_qty
                    tutamt = batc1_amt + batc2_amt + batc3_amt + batc4_amt + batc5_amt + batcgt5_amt
                    rsTran.MoveNext()
                End While
                rsTran.Close()

                Dim i As Integer = 0
                ' Batches whose main-query qty is zero get no row and add nothing to the footers.
                ' They also leave old and oldmc unchanged, so the next row still compares with the
                ' last row shown.
                If rs.Fields("qty").Value <> 0 Then
                    If ReportFilters(0) = "ONE" Then
                        ' A name cell is filled only when its code differs from the previous row
                        ' shown, which makes the list look grouped. Because it is sorted by item
                        ' and then MC, repeated names show as blanks.
                        If oldmc <> rs.Fields("mastercode1").Value Then
                            ListItm(i) = rs.Fields("mcname").Value
                            i = i + 1
                        Else
                            ListItm(i) = ""
                            i = i + 1
                        End If
                    Else
                        ' An item code of 0 shows an empty item cell, even on the first row of
                        ' that code.
                        If old <> rs.Fields("mastercode2").Value Then
                            If rs.Fields("mastercode2").Value = 0 Then
                                ListItm(i) = ""
                                i = i + 1
                            Else
                                ListItm(i) = rs.Fields("Iname").Value
                                i = i + 1
                            End If
                            ' The MC name is compared only with the previous MC code. A new item
                            ' under the same MC as the row before therefore shows a blank MC cell.
                            If oldmc <> rs.Fields("mastercode1").Value Then
                                ListItm(i) = rs.Fields("mcname").Value
                                i = i + 1
                            Else
                                ListItm(i) = ""
                                i = i + 1
                            End If
                        Else
                            ListItm(i) = ""
                            i = i + 1
                            If oldmc <> rs.Fields("mastercode1").Value Then
                                ListItm(i) = rs.Fields("mcname").Value
                                i = i + 1
                            Else
                                ListItm(i) = ""
                                i = i + 1
                            End If
                        End If
                    End If

                    ' These are updated only for rows that are added, which keeps the blank-name
                    ' grouping tied to what is visible.
                    old = rs.Fields("mastercode2").Value
                    oldmc = rs.Fields("mastercode1").Value
                    ListItm(i) = rs.Fields("Batchno").Value
                    i = i + 1
                    ' Negative stock is shown as a positive number, but the footer adds the signed
                    ' value. For example, a qty of -5 shows "5" and lowers the Batch Qty footer by
                    ' 5.
                    If rs.Fields("qty").Value > 0 Then
                        ListItm(i) = FormatQty(rs.Fields("qty").Value, CompanyInfo.QtyDecimal)
                        ' This guard keeps CDbl from failing on a footer slot that
                        ' ReportHeadingSetting or FooterSettings left empty or blank.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("qty").Value), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ' The amount is formatted with the currency decimals, while the footer
                            ' always keeps 2 decimals.
                            ListItm(i) = Micro2(value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(value), 2)
                            i = i + 1
                        End If
                    Else
                        ListItm(i) = FormatQty(rs.Fields("qty").Value * -1, CompanyInfo.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("qty").Value), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ' The shown amount is negated to match the shown quantity, while the
                            ' footer still gets the signed value.
                            ListItm(i) = Micro2(value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(value), 2)
                            i = i + 1
                        End If
                    End If

                    'For Unit Purpose
                    If IsDBNull(rs.Fields("Unit").Value) = True Then
                        ' A null unit still writes an empty cell and moves i forward. Skipping it
                        ' would shift Pending and every bucket into the wrong column and footer
                        ' slot.
                        ListItm(i) = ""
                        i = i + 1
                    Else
                        ListItm(i) = rs.Fields("Unit").Value
                        i = i + 1
                    End If

                    ' A zero Pending falls into the else branch and shows 0, because 0 times -1 is
                    ' 0. The footer then adds 0.
                    If tutqty > 0 Then
                        ListItm(i) = Micro2(tutqty, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(tutqty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(tutamt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(tutamt), 2)
                            i = i + 1
                        End If
                    Else
                        ListItm(i) = Micro2(tutqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(tutqty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(tutamt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(tutamt), 2)
                            i = i + 1
                        End If
                    End If

                    ' Each of the six buckets repeats the pattern used for Pending. The cell shows
                    ' the size of the sum, the amount cell follows when ReportFilters(10) is "Y",
                    ' and the footer in the same slot gets the signed total.
                    If batc1_qty > 0 Then
                        ListItm(i) = Micro2(batc1_qty, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc1_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc1_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc1_amt), 2)
                            i = i + 1
                        End If
                    Else
                        ListItm(i) = Micro2(batc1_qty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc1_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc1_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc1_amt), 2)
                            i = i + 1
                        End If
                    End If

                    If batc2_qty > 0 Then
                        ListItm(i) = Micro2(batc2_qty, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc2_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc2_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc2_amt), 2)
                            i = i + 1
                        End If
                    Else
                        ListItm(i) = Micro2(batc2_qty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc2_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc2_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc2_amt), 2)
                            i = i + 1
                        End If
                    End If

                    If batc3_qty > 0 Then
                        ListItm(i) = Micro2(batc3_qty, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc3_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc3_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc3_amt), 2)
                            i = i + 1
                        End If
                    Else
                        ListItm(i) = Micro2(batc3_qty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc3_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc3_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc3_amt), 2)
                            i = i + 1
                        End If
                    End If

                    If batc4_qty > 0 Then
                        ListItm(i) = Micro2(batc4_qty, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc4_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc4_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc4_amt), 2)
                            i = i + 1
                        End If
                    Else
                        ListItm(i) = Micro2(batc4_qty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc4_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc4_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc4_amt), 2)
                            i = i + 1
                        End If
                    End If

                    If batc5_qty > 0 Then
                        ListItm(i) = Micro2(batc5_qty, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc5_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc5_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc5_amt), 2)
                            i = i + 1
                        End If
                    Else
                        ListItm(i) = Micro2(batc5_qty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc5_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batc5_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batc5_amt), 2)
                            i = i + 1
                        End If
                    End If

                    ' This is the open-ended bucket for ages of temp(10) days or more. It is the
                    ' last cell of the row, so its index sets how many footer slots a report uses.
                    If batcgt5_qty > 0 Then
                        ListItm(i) = Micro2(batcgt5_qty, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batcgt5_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batcgt5_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batcgt5_amt), 2)
                            i = i + 1
                        End If
                    Else
                        ListItm(i) = Micro2(batcgt5_qty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batcgt5_qty), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            ListItm(i) = Micro2(batcgt5_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Micro2(CDbl(Throw_Total_Footer(i)) + CDbl(batcgt5_amt), 2)
                            i = i + 1
                        End If
                    End If


                    ' The item is built from the whole ListItm array. Only the cells up to the
                    ' last column header are shown.
                    itm = New ListViewItem(ListItm)
                    ' The tag is a semicolon-separated record: "BatchRefDtl", the from and to
                    ' dates, "Y", then item, MC and batch names, "Y", an alternate-unit flag, a
                    ' sub-unit flag, "Y", "Y", the amount option, "N", and a trailing semicolon.
                    ' The four branches differ only in the two unit flags, which follow
                    ' CompanyInfo.AltUnit and CompanyInfo.SubUnit.
                    If CompanyInfo.AltUnit = False And CompanyInfo.SubUnit = False Then
                        itm.Tag = "BatchRefDtl" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & rs.Fields("Iname").Value & ";" & rs.Fields("MCname").Value & ";" & rs.Fields("Batchno").Value & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "N" & ";"
                    ElseIf CompanyInfo.AltUnit = False And CompanyInfo.SubUnit = True Then
                        itm.Tag = "BatchRefDtl" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & rs.Fields("Iname").Value & ";" & rs.Fields("MCname").Value & ";" & rs.Fields("Batchno").Value & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "N" & ";"
                    ElseIf CompanyInfo.AltUnit = True And CompanyInfo.SubUnit = False Then
                        itm.Tag = "BatchRefDtl" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & rs.Fields("Iname").Value & ";" & rs.Fields("MCname").Value & ";" & rs.Fields("Batchno").Value & ";" & "Y" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "N" & ";"
                    ElseIf CompanyInfo.AltUnit = True And CompanyInfo.SubUnit = True Then
                        itm.Tag = "BatchRefDtl" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & rs.Fields("Iname").Value & ";" & rs.Fields("MCname").Value & ";" & rs.Fields("Batchno").Value & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "N" & ";"
                    End If
                    MastList.Items.Add(itm)
                End If
                ' MoveNext sits outside the nonzero-qty test, so skipped batches still move the
                ' cursor and the progress count.
                rs.MoveNext()
            End While
            rs.Close()
        End If
        ' This runs after both a full build and a cancel, leaving the abort flag set and the bar
        ' hidden. A later load starts with reportAbort already True, so a load has to clear it
        ' before its batch loop, or the loop exits at its first record.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
