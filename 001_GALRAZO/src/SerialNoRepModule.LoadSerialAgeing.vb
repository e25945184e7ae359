' Builds a serial-number ageing report in a ListView. It first sets up the columns and header
' labels from the ReportFilters list. It then queries each distinct item, MC and serial in
' ItemSerialNumer within the date range. For each of those it runs a second query for dated
' quantities and sorts them into day buckets counted back from the "as on" date. Column totals
' build up in Throw_Total_Footer. The shared AppGlobals.reportAbort flag is checked once per
' serial so a running load can be stopped, and ReportReload marks that a load has started.
Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Public Class SerialNoRepModule

    Sub LoadSerialAgeing(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim AppConfig As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim StockFlag As String
        Dim tmpentercnt As Long

        ' When refresh is checked and a load has already been marked, this call only sets the
        ' abort flags, hides the progress bar and lets pending messages run, so a loop in progress
        ' stops at its next abort check.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Setting this here is what makes the guard above fire on a later call.
        ReportReload = True

        Dim Total_Item As Double
        Dim Days_0_30 As Double, Days_31_60 As Double, Days_61_90 As Double, Days_91_120 As Double, Days_121_150 As Double, Days_151_Above As Double
        Dim MasterItem As ListViewItem, Spname As String, Months(10) As Object
        Dim rsTemp As ADODB.Recordset, tmpSql As String, ItemCode As Double
        Dim days As Object

        LableHading.Text = "Serial Ageing"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Calc_ArrayValue(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' StockFlag lists the voucher types left out of every ItemSerialNumer query; type 39 is
        ' excluded only when job-work-out transfer quantity is disabled.
        If AppConfig.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            StockFlag = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            StockFlag = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If


        ' One list row: item, serial, date, qty, optional amount, unit and six buckets use at most
        ' indices 0 to 11.
        Dim RowValue(15) As String
        Dim qty As Double = 0, amt As Double = 0
        ''HEADER_ADDING
        If ReportFilters.Item(0) = "ONE" Then
        Else
            MastList.Columns.Add("Item Details", 330)
        End If

        MastList.Columns.Add("Serial No", 150)
        MastList.Columns.Add("Date", 150)
        MastList.Columns.Add("Total Qty", 100, HorizontalAlignment.Right)
        ' Filter index 9 = "Y" adds the amount column; the matching test near the end of the loop
        ' fills it.
        If ReportFilters.Item(9) = "Y" Then
            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Unit", 100)
        Call Calc_ArrayValue(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Bucket bounds are inclusive: 30 days falls in 0-30 and 31 in 31-60. A negative day
        ' count, meaning a date after the as-on date, matches no bucket.
        Months(0) = "0" : Months(1) = "30"
        Months(2) = "31" : Months(3) = "60"
        Months(4) = "61" : Months(5) = "90"
        Months(6) = "91" : Months(7) = "120"
        Months(8) = "121" : Months(9) = "150"
        Months(10) = "151"

        MastList.Columns.Add("(" & Months(0) & "-" & Months(1) & ") Days", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("(" & Months(2) & "-" & Months(3) & ") Days", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("(" & Months(4) & "-" & Months(5) & ") Days", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("(" & Months(6) & "-" & Months(7) & ") Days", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("(" & Months(8) & "-" & Months(9) & ") Days", 100, HorizontalAlignment.Right)
        MastList.Columns.Add(">=" & Months(10) & "Days", 100, HorizontalAlignment.Right)

        Call SetHeads_tolist(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call LoadAgeingReport_Heading("SerialAgeing", MastList)
        Call Calc_ArrayValue(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Filter slots used here: 0 item mode, 1 group name, 2 item or category name, 3 MC mode, 5
        ' MC name, 6 and 7 from and to dates, 8 as-on date.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group Name : " & ReportFilters.Item(1)
        Else
            Lbl_Header2.Text = "All Items"
        End If

        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header4.Text = "MC Name : " & ReportFilters.Item(5)
        Else
            Lbl_Header4.Text = "All MC"
        End If

        If AppGlobals.Comp_CompanyDateType = GREGORIAN_DATE Then
            Lbl_Header3.Text = "From : " & Date_Rsource(ReportFilters.Item(6)) & " To : " & Date_Rsource(ReportFilters.Item(7))
        Else
            Lbl_Header3.Text = "From : " & VB.Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If

        If AppGlobals.Comp_CompanyDateType = GREGORIAN_DATE Then
            Lbl_Header5.Text = "Serial Status as on : " & Date_Rsource(ReportFilters.Item(8))
        Else
            Lbl_Header5.Text = "Serial Status as on : " & VB.Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy")
        End If

        ' The outer query groups to one row per ItemCode, mccode and SerialNo. Iname comes from
        ' the master1 column named by filter index 10, and the unit is the name of the item's v1
        ' master. Ordering by Iname keeps each item's serials adjacent, which the blank-name logic
        ' in the loop depends on.
        tmpSql = "select * from (select ItemCode,mccode,SerialNo,(Select " & ReportFilters.Item(10) & " from master1 where code=ItemSerialNumer.ItemCode) as Iname, " & _
                 "(select name from master1 where code in (select v1 from master1 where code=ItemSerialNumer.ItemCode)) as unit from ItemserialNumer  "

        ' Leaves out vouchers found in tran2 with adjrectype 25 or 8 on vchtype 9 or 2; the inner
        ' query repeats this filter so both queries count the same rows.
        tmpSql = tmpSql & " where " & StockFlag & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "


        ' Both ends of the from/to range are inclusive.
        tmpSql = tmpSql & " and dated >= " & SqlFormatter.FB_HashSign(CDate(ReportFilters.Item(6)), 0, False) & " and dated <= " & SqlFormatter.FB_HashSign(CDate(ReportFilters.Item(7)), 0, False) & " "

        ''ITEM
        If ReportFilters.Item(0) = "ALL" Then
            tmpSql = tmpSql & ""
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' The group's code list is closed with -1 before the parenthesis, so the IN list
            ' always has a final element.
            tmpSql = tmpSql & " and  ItemCode in (select code from master1 where parentgrp in (" & GroupCodeWithUnderGroup(ReportFilters.Item(1)) & "-1))"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            tmpSql = tmpSql & " and ItemCode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' The comma list in AppGlobals.TempSelectedItem goes into the IN clause exactly as it
            ' is stored.
            tmpSql = tmpSql & " and ItemCode in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            tmpSql = tmpSql & " and ItemCode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 121, 0) & ")"
        End If
        ''MC
        If ReportFilters.Item(3) = "ALL" Then
            tmpSql = tmpSql & ""
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            tmpSql = tmpSql & " and  MCCode in (select code from master1 where parentgrp in (" & GroupCodeWithUnderGroupMC(ReportFilters.Item(4)) & "-1))"
        ElseIf ReportFilters.Item(3) = "ONE" Then
            tmpSql = tmpSql & " and MCCode = " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " "
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            tmpSql = tmpSql & " and MCCode in ( " & AppGlobals.TempSelectedMC & ") "
        End If

        tmpSql = tmpSql & "group by ItemCode,mccode,SerialNo ) as A order by Iname,SerialNo"

        rsTemp = New ADODB.Recordset
        rsTemp = AppGlobals.RunSqlQueryReturn(tmpSql, 1)
        days = 0
        ' Starting at -1 makes the first printed row show its item name.
        ItemCode = -1
        tmpentercnt = 1
        While Not rsTemp.EOF
            If AppGlobals.reportAbort Then
                rsTemp.Close()
                Exit Sub
            End If
            ' Percent of outer rows done, e.g. the 3rd of 12 gives CInt(0.25 * 100) = 25.
            PrgressBar.Value = CInt((tmpentercnt / CDbl(rsTemp.RecordCount)) * 100) : tmpentercnt = tmpentercnt + 1
            ' Buckets reset once per serial, not per date, so they add up across all of that
            ' serial's dates.
            Days_0_30 = 0 : Days_31_60 = 0 : Days_61_90 = 0 : Days_91_120 = 0 : Days_121_150 = 0 : Days_151_Above = 0
            Total_Item = 0
            RowValue(0) = " " : RowValue(1) = " " : RowValue(2) = " " : RowValue(3) = " " : RowValue(4) = " "
            RowValue(5) = " " : RowValue(6) = " " : RowValue(7) = " " : RowValue(8) = " " : RowValue(9) = " "
            RowValue(10) = " " : RowValue(11) = " " : RowValue(12) = " " : RowValue(13) = " "

            ' The inner query gets per-date quantities for this MC, item and serial under the same
            ' voucher filters and date range. Single quotes in the serial are doubled so the
            ' literal stays valid.
            Spname = "select Dated, ItemCode,"
            Spname = Spname & " SerialNo, sum(MainQty) as qty from ItemSerialNumer "


            Spname = Spname & "where " & StockFlag & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mccode=" & rsTemp.Fields("mccode").Value & " and ItemCode=" & rsTemp.Fields("ItemCode").Value & " and SerialNo='" & Replace(rsTemp.Fields("SerialNo").Value & "", "'", "''") & "'  "
            Spname = Spname & " and dated >= " & SqlFormatter.FB_HashSign(CDate(ReportFilters.Item(6)), 0, False) & " and dated <= " & SqlFormatter.FB_HashSign(CDate(ReportFilters.Item(7)), 0, False) & " "

            Spname = Spname & " group by Dated, ItemCode, SerialNo order by SerialNo,Dated"

            Dim rsTemp1 As ADODB.Recordset
            rsTemp1 = New ADODB.Recordset : rsTemp1 = AppGlobals.RunSqlQueryReturn(Spname, 1)

            Dim ColCount As Integer = 0

            While Not rsTemp1.EOF
                ' Days from the row's date to the as-on date (filter 8): dated 1 Jan with as-on 15
                ' Feb gives 45, which lands in 31-60.
                days = DateDiff(DateInterval.Day, rsTemp1.Fields("dated").Value, CDate(ReportFilters.Item(8)))
                If days >= Months(0) And days <= Months(1) Then
                    Days_0_30 = Days_0_30 + NumberFormat(rsTemp1.Fields("qty").Value, 2)
                ElseIf days >= Months(2) And days <= Months(3) Then
                    Days_31_60 = Days_31_60 + NumberFormat(rsTemp1.Fields("qty").Value, 2)
                ElseIf days >= Months(4) And days <= Months(5) Then
                    Days_61_90 = Days_61_90 + NumberFormat(rsTemp1.Fields("qty").Value, 2)
                ElseIf days >= Months(6) And days <= Months(7) Then
                    Days_91_120 = Days_91_120 + NumberFormat(rsTemp1.Fields("qty").Value, 2)
                ElseIf days >= Months(8) And days <= Months(9) Then
                    Days_121_150 = Days_121_150 + NumberFormat(rsTemp1.Fields("qty").Value, 2)
                ElseIf days >= Months(10) Then
                    Days_151_Above = Days_151_Above + NumberFormat(rsTemp1.Fields("qty").Value, 2)
                End If
                ' This is a running total over the serial's dates so far. If the first date adds 5
                ' in 0-30 and the second adds 3 in 31-60, the second row shows 5 and 3 with a
                ' total of 8, and 5 then 8 go into the footer.
                Total_Item = Days_0_30 + Days_31_60 + Days_61_90 + Days_91_120 + Days_121_150 + Days_151_Above
                ColCount = 0
                ' Rows whose running total is zero, such as offsetting quantities or only
                ' unbucketed dates, are not printed and leave ItemCode unchanged.
                If Total_Item <> 0 Then
                    If ReportFilters.Item(0) = "ONE" Then
                    Else
                        ' The name appears only on an item's first printed row; later rows of the
                        ' same item get an empty first cell.
                        If ItemCode <> rsTemp.Fields("ItemCode").Value Then
                            RowValue(ColCount) = rsTemp.Fields("Iname").Value : ColCount = ColCount + 1
                        Else

                            RowValue(ColCount) = "" : ColCount = ColCount + 1
                        End If
                    End If

                    ' The amount is the serial's costing as of the to-date (filter 7), computed
                    ' again for each printed row.
                    amt = MasterData.ItemSerialNoCosting(rsTemp.Fields("itemcode").Value, rsTemp.Fields("mccode").Value, CDate(ReportFilters.Item(7)), 0, rsTemp.Fields("serialno").Value, 0)
                    ItemCode = rsTemp.Fields("ItemCode").Value
                    RowValue(ColCount) = rsTemp.Fields("SerialNo").Value : ColCount = ColCount + 1
                    If AppGlobals.Comp_CompanyDateType = GREGORIAN_DATE Then
                        RowValue(ColCount) = Trim(Date_Rsource(rsTemp1.Fields("dated").Value))
                    Else
                        RowValue(ColCount) = Trim(VB.Format(rsTemp1.Fields("dated").Value, "dd-MM-yyyy"))
                    End If : ColCount = ColCount + 1
                    RowValue(ColCount) = NumberFormat(Total_Item, 2)
                    ' Footer slots use the same index as the row cell, so totals line up with
                    ' columns; an empty slot starts at 0 before the value is added.
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = NumberFormat(Throw_Total_Footer(ColCount) + Total_Item, 2) : ColCount = ColCount + 1
                    If ReportFilters.Item(9) = "Y" Then
                        RowValue(ColCount) = NumberFormat(amt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = NumberFormat(Throw_Total_Footer(ColCount) + amt, 2) : ColCount = ColCount + 1
                    End If
                    RowValue(ColCount) = rsTemp.Fields("Unit").Value : ColCount = ColCount + 1

                    RowValue(ColCount) = NumberFormat(Days_0_30, 2)
                    ColCount = ColCount + 1 : RowValue(ColCount) = NumberFormat(Days_31_60, 2)
                    ColCount = ColCount + 1 : RowValue(ColCount) = NumberFormat(Days_61_90, 2)
                    ColCount = ColCount + 1 : RowValue(ColCount) = NumberFormat(Days_91_120, 2)
                    ColCount = ColCount + 1 : RowValue(ColCount) = NumberFormat(Days_121_150, 2)
                    ColCount = ColCount + 1 : RowValue(ColCount) = NumberFormat(Days_151_Above, 2)

                    AddDataToListView(MastList, RowValue, 0, 1, 1, 1, 0)

                    MasterItem = New ListViewItem(RowValue)
                    ' The Tag is a semicolon-separated record starting with ItemSerialNoHis: from
                    ' and to dates, item name, "ONE", MC name, serial, then fixed Y/N flags. The
                    ' field positions carry the meaning, so the order must not change.
                    MasterItem.Tag = "ItemSerialNoHis;" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & _
                     ";Y;" & MasterData.MasterCode2Name(rsTemp.Fields("itemcode").Value) & ";" & "ONE" & ";;" & _
                     MasterData.MasterCode2Name(rsTemp.Fields("mccode").Value) & ";" & rsTemp1.Fields("SerialNo").Value & ";" & _
                     "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";"
                    MastList.Items.Add(MasterItem)
                End If
                rsTemp1.MoveNext()
            End While
            ' Each serial's inner recordset is closed before moving to the next outer row.
            rsTemp1.Close()
            rsTemp.MoveNext()
        End While
        rsTemp.Close()
        ' BalanceColummTotal's result replaces the footer array the loop built.
        Throw_Total_Footer = BalanceColummTotal(MastList, Throw_Total_Footer)
        ' Finishes with the same flag state as the early-exit path: both globals set and the
        ' progress bar hidden.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
