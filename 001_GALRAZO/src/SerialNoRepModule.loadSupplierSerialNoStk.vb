' Builds the supplier-wise serial number stock report into a ListView from the itemserialnumer
' table, as of a chosen date. ReportFilters drives everything: its scope entries choose the party
' and item conditions and the header texts, and its "Y" flags choose which optional columns
' appear. The same flags must therefore be tested in the same order when columns are added and
' when each row is filled. One SQL statement with correlated sub-queries returns per-record stock
' totals, and the loop turns them into rows, skipping zero serial quantities and blanking repeated
' supplier and item cells. Running column totals go into Throw_Total_Footer, and the shared
' AppGlobals.reportAbort flag both cancels the loop and marks the report finished.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class SerialNoRepModule

    ''' <summary>
    ''' Filter slots used here: 0 to 2 hold party scope, group and name; 3 to 5 hold item scope,
    ''' group and name; 6 holds the as-on date; 7 to 14 are column flags compared against "Y".
    ''' ReportFilters must therefore hold at least 15 entries. ReportReload and the footer array are
    ''' ByRef because the method changes them for the caller.
    ''' </summary>
    Public Sub loadSupplierSerialNoStk(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpInvCheck As Long
        Dim vchtypecon As String
        ' A later call with RefreshReport ticked, after a load has already happened, rebuilds
        ' nothing. It only sets the finish flags, hides the progress bar and jumps to the end,
        ' leaving the existing list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : GoTo LastLine
        End If
        ' This is set before any work so that the next call with RefreshReport ticked takes the
        ' early exit above.
        ReportReload = True
        LableHading.Text = "Item Serial Number Stock"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        Dim FistCol As Integer = -1, LastCol_Rate As Integer = -1 : Dim LastSupp As String = ""
        ' The voucher-type exclusion string is pasted into every sub-query and into the outer
        ' WHERE. The two branches differ only in whether type 39 is also excluded, which depends
        ' on the job-work transfer quantity setting.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
            vchtypecon = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            vchtypecon = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        FillReportHeadFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The column order below must match the order in which each row fills RowData, because
        ' ListViewItem places array elements into columns by position. Quantity columns appear
        ' twice: the set before Serial No holds bin-level totals shown once per supplier and item,
        ' and the set after it holds per-serial figures.
        MastList.Columns.Add("Supplier Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Location", 200, HorizontalAlignment.Left)
        If ReportFilters(14) = "Y" Then MastList.Columns.Add("Bin Name", 200, HorizontalAlignment.Left)
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Alt. Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Serial No", 200, HorizontalAlignment.Left)
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Value", 100, HorizontalAlignment.Right)
        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Alt. Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
        ' NumberofPriceFld 1 adds one price column, 2 adds two, and any other value adds all
        ' three; the row loop repeats this exact split.
        If ReportFilters(12) = "Y" Then
            If InventorySettings.udtInvSerialNoDet.NumberofPriceFld = 1 Then
                MastList.Columns.Add(InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName1, 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvSerialNoDet.NumberofPriceFld = 2 Then
                MastList.Columns.Add(InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName1, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName2, 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName1, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName2, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName3, 100, HorizontalAlignment.Right)
            End If
        End If
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        ' ind is the next free column slot for the current row. It also serves as the index into
        ' Throw_Total_Footer, so footer totals line up with the columns they sum.
        Dim RowData(39) As String, ind As Integer

        FillReportHeadFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header texts reuse the scope slots: slot 2 is the party name for ONE and the category
        ' name for CATEGORY, and slot 5 does the same for items. An unrecognised scope leaves the
        ' header as FillReportHeadFooter set it.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Parties "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Party Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Party Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Selected Party"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Party Category : " & ReportFilters(2)
        End If
        If ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "All Items "
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Items"
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(5)
        End If
        ' The as-on date in slot 6 must parse with CDate. The company date type decides between
        ' VB6ADDateFormater and a fixed dd-MM-yyyy format.
        If AppGlobals.Comp_CompanyDateType = DateType_Ad Then
            Lbl_Header5.Text = "Report as on : " & VB6ADDateFormater(CDate(ReportFilters(6)))
        Else
            Lbl_Header5.Text = "Report as on : " & VB.Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If
        Call loadListViewHead("SupplierSerialNoStk", MastList)
        ' The inner query yields one row per qualifying itemserialnumer record, with names looked
        ' up from master1. The outer select wraps it so the result can be ordered by the looked-up
        ' names.
        Dim Qry As String = " select * from (select vchtype,itemcode,mccode,v4,supplier,BinCode,"
        Qry += "(select name from master1 as m1 where m1.code=itemserialnumer.itemcode) as IName,"
        Qry += "(select name from master1 as m1 where m1.code=itemserialnumer.supplier) as SupplierName,"
        Qry += "(select name from master1 as m2 where m2.code=itemserialnumer.mccode) as MCName,"
        ' ISMQty, ISAQty, ISSQty and Amt sum the quantities and v5 over every record with the same
        ' item, supplier, mccode and BinCode, giving the bin-level figures shown once per supplier
        ' and item. Each sub-query repeats the voucher-type and vchcode exclusions so the totals
        ' cover the same kind of records as the outer query.
        Qry += "(select sum(mainqty) from itemserialnumer as s1 where s1." & vchtypecon & " and s1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and s1.itemcode=itemserialnumer.itemcode and s1.supplier=itemserialnumer.supplier and s1.mccode=itemserialnumer.mccode and s1.BinCode=itemserialnumer.BinCode "
        ' The date helper's output is concatenated straight into the comparison, so its text must
        ' be something the database accepts as a date value.
        Qry += " and s1.dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
        Qry += ") as ISMQty,"
        Qry += "(select sum(altqty) from itemserialnumer as s2 where s2." & vchtypecon & " and s2.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and s2.itemcode=itemserialnumer.itemcode and s2.mccode=itemserialnumer.mccode and s2.supplier=itemserialnumer.supplier and s2.BinCode=itemserialnumer.BinCode  "
        Qry += " and s2.dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
        Qry += ") as ISAQty,"
        Qry += "(select sum(subqty) from itemserialnumer as s3 where s3." & vchtypecon & " and s3.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and s3.itemcode=itemserialnumer.itemcode and s3.mccode=itemserialnumer.mccode and s3.supplier=itemserialnumer.supplier and s3.BinCode=itemserialnumer.BinCode "
        Qry += " and s3.dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
        Qry += ") as ISSQty,"
        Qry += "(select sum(v5) from itemserialnumer as s4 where s4." & vchtypecon & " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and s4.itemcode=itemserialnumer.itemcode and s4.mccode=itemserialnumer.mccode and s4.supplier=itemserialnumer.supplier and s4.BinCode=itemserialnumer.BinCode  "
        Qry += "and s4.dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
        Qry += ") as Amt,serialno"
        ' SMQty, SAmt, SAQty and SSQty group by item, supplier, mccode and serialno instead of
        ' BinCode, giving the figures for one serial number.
        Qry += ",(select sum(mainqty) from itemserialnumer as s4 where s4." & vchtypecon & " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and s4.itemcode=itemserialnumer.itemcode and s4.mccode=itemserialnumer.mccode and s4.supplier=itemserialnumer.supplier and s4.serialno=itemserialnumer.serialno "
        Qry += " and s4.dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
        Qry += ") as SMQty"
        Qry += ",(select sum(v5) from itemserialnumer as s7 where s7." & vchtypecon & " and s7.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and s7.itemcode=itemserialnumer.itemcode and s7.mccode=itemserialnumer.mccode and s7.supplier=itemserialnumer.supplier and s7.serialno=itemserialnumer.serialno "
        Qry += " and s7.dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
        Qry += " ) as SAmt"
        Qry += ",(select sum(altqty) from itemserialnumer as s5 where s5." & vchtypecon & " and s5.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and s5.itemcode=itemserialnumer.itemcode and s5.supplier=itemserialnumer.supplier and s5.mccode=itemserialnumer.mccode and s5.serialno=itemserialnumer.serialno "
        Qry += " and s5.dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
        Qry += ") as SAQty"
        Qry += ",(select sum(subqty) from itemserialnumer as s6 where s6." & vchtypecon & " and s6.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and s6.itemcode=itemserialnumer.itemcode and s6.supplier=itemserialnumer.supplier and s6.mccode=itemserialnumer.mccode and s6.serialno=itemserialnumer.serialno "
        Qry += " and s6.dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
        Qry += ") as SSQty"
        Qry += ",mrp,saleprice1, saleprice2, saleprice3"
        Qry += ",(select name from master1 as m2 where m2.code=itemserialnumer.BinCode) as BinName"
        ' The outer WHERE additionally drops vchtype 9 rows, which the sub-queries still include
        ' in their sums.
        Qry += " from itemserialnumer  where " & vchtypecon & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and vchtype<>9 "
        Qry += " and dated <=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""

        ' Item scope "ALL" adds no condition. The other scopes narrow itemcode by group, by a
        ' single code, by the preselected list in AppGlobals.TempSelectedItem, or by category
        ' membership.
        If ReportFilters(3) = "ALL" Then
            Qry += ""
        ElseIf ReportFilters(3) = "GROUP" Then
            ' -1 is appended as the last element after the group code list the helper returns,
            ' closing the IN list.
            Qry += " and  itemcode in (select code from master1 where parentgrp in (" & GroupAllGrpCode(ReportFilters(4)) & "-1))"
        ElseIf ReportFilters(3) = "ONE" Then
            Qry += " and itemcode = " & MasterData.MasterName2Code(ReportFilters(5), 6, 0) & " "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Qry += " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Qry += " and itemcode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ")"
        End If
        ' Party scope works the same way on supplier, and "ALL" has no branch, so it adds no
        ' condition. Name-to-code lookups pass 2 for parties and 101 for categories, against 6 and
        ' 121 on the item side.
        If ReportFilters(0) = "ONE" Then
            Qry += " and supplier = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            Qry += " and  supplier in (select code from master1 where parentgrp in (" & GroupAllGrpCode(ReportFilters(1), False) & " -1) )"
        ElseIf ReportFilters(0) = "SELECTED" Then
            Qry += " and supplier in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Qry += " and supplier in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If

        ' Sorting by supplier name first keeps each supplier's rows adjacent, which the
        ' repeated-cell blanking in the loop relies on.
        Qry += "  ) as v order by SupplierName,MCName,BinName,serialno"
        Dim ReportRecordSet As Recordset = New Recordset
        ' The second argument, 1, is passed as is to RunSqlQueryReturn.
        ReportRecordSet = QueryExecutor.RunSqlQueryReturn(Qry, 1)
        tmpInvCheck = 1

        While Not ReportRecordSet.EOF
            ' reportAbort is checked on every record. The caller must clear it before calling, or
            ' the loop closes the recordset and exits at the first record, skipping the finish
            ' steps at the end. Progress is the record position over RecordCount times 100; the
            ' 3rd of 12 records gives 25.
            If AppGlobals.reportAbort = True Then ReportRecordSet.Close() : Exit Sub Else PrgressBar.Value = (tmpInvCheck / ReportRecordSet.RecordCount) * 100 : tmpInvCheck += 1
            ' RowData is reused for every row, so values left from the previous row are wiped
            ' before the new row is filled.
            RowData(0) = "" : RowData(1) = "" : RowData(2) = ""
            RowData(3) = "" : RowData(4) = "" : RowData(5) = ""
            RowData(6) = "" : RowData(7) = "" : RowData(8) = ""
            RowData(9) = "" : RowData(10) = "" : RowData(11) = ""
            RowData(12) = "" : RowData(13) = "" : RowData(14) = ""
            RowData(15) = "" : RowData(16) = "" : RowData(17) = ""
            RowData(18) = "" : RowData(19) = "" : RowData(20) = ""
            RowData(21) = "" : RowData(22) = "" : RowData(23) = ""
            RowData(24) = "" : RowData(25) = "" : RowData(26) = ""
            RowData(27) = "" : RowData(28) = "" : RowData(29) = ""
            RowData(30) = "" : RowData(31) = "" : RowData(32) = ""
            RowData(33) = "" : RowData(34) = "" : RowData(35) = ""
            RowData(36) = "" : RowData(37) = ""

            ' These locals are redeclared inside the loop body and start empty or zero for each
            ' record. A database NULL leaves that default in place, so a missing sum counts as 0.
            ind = 0
            Dim psupp As String = ""
            Dim pitem As String = ""
            Dim pbin As String = ""
            Dim lbin As String = ""
            Dim lqtyi As Double = 0
            Dim lqtya As Double = 0
            Dim lqtys As Double = 0
            Dim Lsno As String = ""
            Dim lsqtyi As Double = 0
            Dim lsqtyamt As Double = 0
            Dim lsqtya As Double = 0
            Dim lqtyamt As Double = 0
            Dim lsqtys As Double = 0
            Dim lmrp As Double = 0
            Dim lsp1 As Double = 0
            Dim lsp2 As Double = 0
            Dim lsp3 As Double = 0

            If IsDBNull(ReportRecordSet.Fields("SupplierName").Value) = False Then psupp = ReportRecordSet.Fields("SupplierName").Value
            If IsDBNull(ReportRecordSet.Fields("IName").Value) = False Then pitem = ReportRecordSet.Fields("IName").Value
            If IsDBNull(ReportRecordSet.Fields("MCName").Value) = False Then pbin = ReportRecordSet.Fields("MCName").Value
            If IsDBNull(ReportRecordSet.Fields("BinName").Value) = False Then lbin = ReportRecordSet.Fields("BinName").Value
            If IsDBNull(ReportRecordSet.Fields("ISMQty").Value) = False Then lqtyi = ReportRecordSet.Fields("ISMQty").Value
            If IsDBNull(ReportRecordSet.Fields("ISAQty").Value) = False Then lqtya = ReportRecordSet.Fields("ISAQty").Value
            If IsDBNull(ReportRecordSet.Fields("ISSQty").Value) = False Then lqtys = ReportRecordSet.Fields("ISSQty").Value
            If IsDBNull(ReportRecordSet.Fields("serialno").Value) = False Then Lsno = ReportRecordSet.Fields("serialno").Value
            If IsDBNull(ReportRecordSet.Fields("SMQty").Value) = False Then lsqtyi = ReportRecordSet.Fields("SMQty").Value
            If IsDBNull(ReportRecordSet.Fields("SAmt").Value) = False Then lsqtyamt = ReportRecordSet.Fields("SAmt").Value
            If IsDBNull(ReportRecordSet.Fields("SAQty").Value) = False Then lsqtya = ReportRecordSet.Fields("SAQty").Value
            If IsDBNull(ReportRecordSet.Fields("SSQty").Value) = False Then lsqtys = ReportRecordSet.Fields("SSQty").Value
            If IsDBNull(ReportRecordSet.Fields("mrp").Value) = False Then lmrp = ReportRecordSet.Fields("mrp").Value
            If IsDBNull(ReportRecordSet.Fields("saleprice1").Value) = False Then lsp1 = ReportRecordSet.Fields("saleprice1").Value
            If IsDBNull(ReportRecordSet.Fields("saleprice2").Value) = False Then lsp2 = ReportRecordSet.Fields("saleprice2").Value
            If IsDBNull(ReportRecordSet.Fields("saleprice3").Value) = False Then lsp3 = ReportRecordSet.Fields("saleprice3").Value
            ' A serial whose main quantity sums to zero, or is NULL, up to the as-on date gets no
            ' row and adds nothing to the footers.
            If lsqtyi = 0 Then GoTo nextrec
            ' The key joins the supplier code, "$" and the item name. The first row for a pair
            ' prints supplier, item, location, bin and bin-level quantities, and later rows with
            ' the same key get blanks in those slots. For example, rows keyed "5$Bolt", "5$Bolt",
            ' "5$Nut" show the names on the first and third rows only.
            If LastSupp <> ReportRecordSet.Fields("supplier").Value & "$" & pitem Then
                RowData(ind) = psupp
                ind = ind + 1
                RowData(ind) = pitem
                ind = ind + 1
                If ReportFilters(7) = "Y" Then
                    RowData(ind) = pbin
                    ind = ind + 1
                End If
                If ReportFilters(14) = "Y" Then
                    RowData(ind) = lbin
                    ind = ind + 1
                End If
                If ReportFilters(8) = "Y" Then
                    RowData(ind) = lqtyi
                    ind = ind + 1
                End If
                If ReportFilters(9) = "Y" Then
                    RowData(ind) = lqtya
                    ind = ind + 1
                End If
                If ReportFilters(10) = "Y" Then
                    RowData(ind) = lqtys
                    ind = ind + 1
                End If
            Else
                ' The blanks still advance ind for every enabled optional column, so the
                ' serial-level cells land under the correct headers.
                RowData(ind) = ""
                ind = ind + 1
                RowData(ind) = ""
                ind = ind + 1
                If ReportFilters(7) = "Y" Then
                    RowData(ind) = ""
                    ind = ind + 1
                End If
                If ReportFilters(14) = "Y" Then
                    RowData(ind) = ""
                    ind = ind + 1
                End If
                If ReportFilters(8) = "Y" Then
                    RowData(ind) = ""
                    ind = ind + 1
                End If
                If ReportFilters(9) = "Y" Then
                    RowData(ind) = ""
                    ind = ind + 1
                End If
                If ReportFilters(10) = "Y" Then
                    RowData(ind) = ""
                    ind = ind + 1
                End If
            End If
            ' This is updated after both branches so the next record compares against this one.
            LastSupp = ReportRecordSet.Fields("supplier").Value & "$" & pitem
            RowData(ind) = Lsno
            ind = ind + 1
            ' Footer totals are accumulated only for serial-level columns; the bin-level columns
            ' before Serial No are never totalled. For example, with only flags 7 and 8 on, the
            ' columns are Supplier 0, Item 1, Location 2, Main Qty 3, Serial No 4 and Main Qty 5,
            ' so serial main quantities add into Throw_Total_Footer(5).
            If ReportFilters(8) = "Y" Then
                RowData(ind) = ConvertNumberToAmountFormated(lsqtyi, 2)
                ' An empty footer slot is seeded with 0 so CDbl can read it. The slot then holds
                ' the formatted running total: a total of 3 plus a serial quantity of 2 gives 5,
                ' formatted with precision 2.
                If VB.Len(Trim(Throw_Total_Footer(ind))) = 0 Then Throw_Total_Footer(ind) = 0
                Throw_Total_Footer(ind) = ConvertNumberToAmountFormated(CDbl(Throw_Total_Footer(ind)) + lsqtyi, 2)
                ind = ind + 1
            End If
            If ReportFilters(13) = "Y" Then
                RowData(ind) = ConvertNumberToAmountFormated(lsqtyamt, 2)
                If VB.Len(Trim(Throw_Total_Footer(ind))) = 0 Then Throw_Total_Footer(ind) = 0
                Throw_Total_Footer(ind) = ConvertNumberToAmountFormated(CDbl(Throw_Total_Footer(ind)) + lsqtyamt, 2)
                ind = ind + 1
            End If
            If ReportFilters(9) = "Y" Then
                RowData(ind) = ConvertNumberToAmountFormated(lsqtya, 2)
                If VB.Len(Trim(Throw_Total_Footer(ind))) = 0 Then Throw_Total_Footer(ind) = 0
                Throw_Total_Footer(ind) = ConvertNumberToAmountFormated(CDbl(Throw_Total_Footer(ind)) + lsqtya, 2)
                ind = ind + 1
            End If
            If ReportFilters(10) = "Y" Then
                RowData(ind) = ConvertNumberToAmountFormated(lsqtys, 2)
                If VB.Len(Trim(Throw_Total_Footer(ind))) = 0 Then Throw_Total_Footer(ind) = 0
                Throw_Total_Footer(ind) = ConvertNumberToAmountFormated(CDbl(Throw_Total_Footer(ind)) + lsqtys, 2)
                ind = ind + 1
            End If
            ' MRP is stored as the raw number rather than passed through the amount formatter used
            ' by the neighbouring columns.
            If ReportFilters(11) = "Y" Then
                RowData(ind) = lmrp
                ind = ind + 1
            End If
            ' This mirrors the price column split made when the headers were added.
            If ReportFilters(12) = "Y" Then
                If InventorySettings.udtInvSerialNoDet.NumberofPriceFld = 1 Then
                    RowData(ind) = ConvertNumberToAmountFormated(lsp1, 2)
                    ind = ind + 1
                ElseIf InventorySettings.udtInvSerialNoDet.NumberofPriceFld = 2 Then
                    RowData(ind) = ConvertNumberToAmountFormated(lsp1, 2)
                    ind = ind + 1
                    RowData(ind) = ConvertNumberToAmountFormated(lsp2, 2)
                    ind = ind + 1
                Else
                    RowData(ind) = ConvertNumberToAmountFormated(lsp1, 2)
                    ind = ind + 1
                    RowData(ind) = ConvertNumberToAmountFormated(lsp2, 2)
                    ind = ind + 1
                    RowData(ind) = ConvertNumberToAmountFormated(lsp3, 2)
                    ind = ind + 1
                End If
            End If
            ' The whole RowData array becomes the item's text and subitems, in order.
            Dim Lv As ListViewItem = New ListViewItem(RowData)
            ' Tag is a semicolon-joined string: a fixed "ItemSerialNoHis" marker,
            ' BLANK_STRING(""), the as-on date, "Y", the item name, the serial number, flags 7 to
            ' 12, "N", flag 13 and "Y", ending with a trailing semicolon. Its fixed positions
            ' carry the row's item, serial and current filter flags for any code that reads Tag.
            Lv.Tag = "ItemSerialNoHis;" & BLANK_STRING("") & ";" & ReportFilters(6) & ";" & "Y" & ";" & ReportRecordSet.Fields("IName").Value & ";" & ReportRecordSet.Fields("SerialNo").Value & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "Y" & ";"
            MastList.Items.Add(Lv)
' This is the label target of the zero-quantity skip, so skipped records still advance the cursor.
nextrec:    ReportRecordSet.MoveNext()
        End While
        ReportRecordSet.Close()
        ' Setting these flags at the end marks the report finished. It leaves tmpentercnt,
        ' reportAbort and the progress bar in the same state as the early refresh exit, so the
        ' caller sees the same result on both paths.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
LastLine:
    End Sub
End Class
