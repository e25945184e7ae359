' Builds the Job Work In statement in a ListView. It clears the list and the header and footer
' labels, then adds columns according to the ReportFilters switches and writes the filter captions
' into the header labels. It then runs one SQL query over vchjobdetails records of type 803 with
' voucher type 4 and method 1, and adds one row per record, with red adjustment rows under it when
' adjustment detail is on. Column totals build up in Throw_Total_Footer at the same index as each
' column. The region at the end maps the names the report calls onto AppGlobals instances and
' shared helpers by plain forwarding.
Imports ADODB
Partial Public Class JobWorkRepModule
    Public Sub loadJobWorkInStatement(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcnt As Long
        ' When refresh is checked and a load has already started (ReportReload True), this call
        ' only raises reportAbort, which the record loop below tests before each record, then
        ' hides the progress bar and pumps messages; nothing is rebuilt on this path.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here tells the caller a load is under way, and
            ' the next call with RefreshReport checked takes the abort branch above.
            ReportReload = True
            LableHading.Text = "Job Work In Statements"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call Clear_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' With filter 13 set to "Y", the whole report is handed to JobWorkInParaStatement with
            ' the same arguments and this method returns at once. None of the column setup, query
            ' or closing steps below run in that case; the list and labels have already been
            ' cleared.
            If ReportFilters(13) = "Y" Then
                JobWorkInParaStatement(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
                Exit Sub
            End If
            ' Column order here must match the order in which the record loop fills array
            ' positions, and the footer totals use the same positions, so adding or moving a
            ' column means changing both places.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Job Id", 100, HorizontalAlignment.Center)
            ' The optional Tracking ID column sits at position 3 and shifts every later column,
            ' and the loop's running index, by one.
            If ReportFilters(14) = "Y" Then
                MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Wastage Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
            ' Price and Amount appear only when filter 10 is "Y"; the row loop and the adjustment
            ' padding add their cells under the same test.
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' The Process column depends on the global setting rather than on a filter; the row
            ' loop and the blank padding of adjustment rows test the same setting.
            If InventorySettings.EnableProcessManagement = True Then
                MastList.Columns.Add("Process", 330, HorizontalAlignment.Left)
            End If
            ' Adjustment detail columns come after every main column, so adjustment rows blank all
            ' main positions before writing their own cells.
            If ReportFilters(11) = "Y" Then    'Adj Detail
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Adj. Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            End If
            gridViewHeaderCheckboxClick(MastList)
            ' Filter 0 holds the account selection mode, and filters 1 and 2 supply the group name
            ' or the account or category name shown. A mode not listed leaves Lbl_Header2 as
            ' Clear_Header_Footer left it.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "All Accounts"
            End If
            If ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Accounts"
            End If
            If ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
            End If
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            End If
            If ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
            End If

            ' Item captions follow the same pattern, with filter 3 as the mode and filters 4 and 5
            ' as the group name or the item or category name.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header3.Text = "All Items"
            End If
            If ReportFilters(3) = "SELECTED" Then
                Lbl_Header3.Text = "Selected Items"
            End If
            If ReportFilters(3) = "GROUP" Then
                Lbl_Header3.Text = "Group Name : " & ReportFilters(4)
            End If
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
            End If
            If ReportFilters(3) = "CATEGORY" Then
                Lbl_Header3.Text = "Category Name : " & ReportFilters(5)
            End If
            Lbl_Header4.Text = "Unit : " & ReportFilters(9) & ""
            ' Filters 6 and 7 hold the date range. With the alternative company date type they go
            ' through setDateFormat, which forwards to FormatCompanyDate; otherwise they are shown
            ' as day-month-year.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header5.Text = "From : " & setDateFormat(CDate(ReportFilters(6))) & " To : " & setDateFormat(CDate(ReportFilters(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If


            Dim rd As ListViewItem
            ' The buffer has 41 slots and the loop clears positions 0 to 39. With every option on,
            ' a row uses 20 columns: 11 main, Price and Amount, Process, then 6 adjustment
            ' columns.
            Dim array(40) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' BeginUpdate suspends repainting while rows are added. The matching EndUpdate comes
            ' after the If block.
            MastList.BeginUpdate()
            ' Forwards to LoadColumnWidths with the report key "JobWorkInStatement".
            PutLvHeaderCtrls("JobWorkInStatement", MastList)

            Dim AdjRs As New ADODB.Recordset
            Dim MasterJWStr As String = ""
            ' Each outer row is one method 1 record. Correlated subqueries look up names from
            ' master1 and sum every record that shares its refcode: method 1 for issued quantity
            ' and amount, method 2 for adjustments.
            MasterJWStr = "select * from "
            MasterJWStr &= " (select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid "
            MasterJWStr &= " ,processid,(select name from master1 where code=vchjobdetails.processid) as Processname"
            ' Filter 8 is inserted as the master1 column read for the item caption, so the caller
            ' chooses which item field is shown.
            MasterJWStr &= " ,mastercode1,(select " & ReportFilters(8) & " from master1 where code=vchjobdetails.mastercode1) as ItemName"
            MasterJWStr &= " ,mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName"
            MasterJWStr &= " ,v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
            ' MActQty sums v3 over method 1 records and MAdjQty over method 2 records. The loop
            ' shows MAdjQty negated as the cleared quantity.
            MasterJWStr &= " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (" & 803 & "))  as MActQty"
            MasterJWStr &= " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (" & 803 & "))  as MAdjQty"
            ' WastageQty is v17 negated and summed over method 2 records; the display negates it
            ' again.
            MasterJWStr &= " ,(select sum(vjd.v17 * -1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (" & 803 & "))  as WastageQty"
            ' MPenQty adds v3 over both methods, which nets adjustments against the issued
            ' quantity. Example: issued v3 of 100 and an adjustment with v3 -60 and v17 5 give
            ' MActQty 100, MAdjQty -60, WastageQty -5 and MPenQty 40.
            MasterJWStr &= " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (" & 803 & "))  as MPenQty"
            MasterJWStr &= " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1) and rectype in (" & 803 & "))  as MActAmt"
            MasterJWStr &= " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (2) and rectype in (" & 803 & "))  as MadjAmt"
            ' Only method 1 records of voucher type 4 become rows. Method 2 records reach the
            ' report only through the subquery sums and the adjustment detail query.
            MasterJWStr &= "  from vchjobdetails where vchtype=4 and method=1 "

            ' Both date bounds are inclusive and are inserted as the text FormatDateTime returns
            ' for format 0.
            MasterJWStr &= " and dated>=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(7)), 0, False) & " "
            MasterJWStr &= " and rectype in (" & 803 & ")"
            ' The item condition depends on the filter 3 mode. ALL, and any mode not listed, adds
            ' no condition.
            If ReportFilters(3) = "ALL" Then
                MasterJWStr &= ""
            End If
            If ReportFilters(3) = "GROUP" Then
                ' -1 is appended as the last IN entry, so an empty helper result still gives the
                ' valid list (-1).
                MasterJWStr &= " and  mastercode1 in (select code from master1 where parentgrp in (" & makeInQry(ReportFilters(4)) & "-1))"
            End If
            If ReportFilters(3) = "ONE" Then
                ' ONE and CATEGORY turn names into codes through MasterName2Code with the master
                ' type number shown. SELECTED inserts the code list held in
                ' AppGlobals.TempSelectedItem, which must be filled before this call.
                MasterJWStr &= " and mastercode1 = " & SageMaster.MasterName2Code(ReportFilters(5), 6, 0) & ""
            End If
            If ReportFilters(3) = "SELECTED" Then
                MasterJWStr &= " and mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
            End If
            If ReportFilters(3) = "CATEGORY" Then
                MasterJWStr &= " and mastercode1 in(select mastercode from mastercategory where catecode in (" & SageMaster.MasterName2Code(ReportFilters(5), 121, 0) & "))"
            End If


            ' The party condition on mastercode2 mirrors the item condition. Its group branch also
            ' limits master1 to mastertype 2.
            If ReportFilters(0) = "ALL" Then
                MasterJWStr &= ""
            End If
            If ReportFilters(0) = "GROUP" Then
                ' As with items, -1 closes the IN list, so an empty group expansion still yields
                ' (-1).
                MasterJWStr &= " and mastercode2 in (select code from master1 where mastertype=2 and parentgrp in (" & makeInQryGroup(ReportFilters(1), False) & "-1))"
            End If
            If ReportFilters(0) = "ONE" Then
                MasterJWStr &= " and mastercode2 = " & SageMaster.MasterName2Code(ReportFilters(2), 2, 0) & ""
            End If
            If ReportFilters(0) = "SELECTED" Then
                MasterJWStr &= " and mastercode2 in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            If ReportFilters(0) = "CATEGORY" Then
                MasterJWStr &= " and mastercode2 in(select mastercode from mastercategory where catecode in (" & SageMaster.MasterName2Code(ReportFilters(2), 101, 0) & "))"
            End If

            ' The process condition uses filter 15 as the mode, filter 16 for a process group name
            ' and filter 17 for a single process name. Any other mode adds nothing.
            If ReportFilters(15) = "ALL" Then
                MasterJWStr &= ""
            End If
            If ReportFilters(15) = "GROUP" Then
                MasterJWStr &= " and processid in (select code from master1 as m where m.parentgrp in (" & SageMaster.MasterName2Code(ReportFilters(16), 207, 0) & "))"
            End If
            If ReportFilters(15) = "ONE" Then
                MasterJWStr &= " and processid=" & SageMaster.MasterName2Code(ReportFilters(17), 206, 0) & ""
            End If
            ' Rows come out by date, then voucher number, then voucher code; this is the order in
            ' which rows and their adjustment rows are added.
            MasterJWStr &= " ) as v order by dated,vchno,vchcode "

            Dim MasterJW As New ADODB.Recordset
            Dim tmpdsplvarq As Integer
            ' The loop below reads RecordCount for the progress bar.
            MasterJW = QueryExecutor.RunSqlQueryReturn(MasterJWStr, 1)
            tmpcnt = 1
            Dim cntrec As Integer = 0
            Dim reccnt As Boolean = False
            Do While MasterJW.EOF = False
                ' Because this is checked before each record, raising reportAbort elsewhere, as
                ' the abort branch does, ends the loop after the current record; rows already
                ' added stay in the list.
                If AppGlobals.reportAbort Then Exit Do
                ' Progress is the 1-based record position divided by RecordCount, times 100. With
                ' 200 records, the 50th record sets 25.
                PrgressBar.Value = (CInt(tmpcnt) / CInt(MasterJW.RecordCount)) * 100 : tmpcnt = tmpcnt + 1
                Dim qty As Double
                ' Blanking positions 0 to 39 for each record means null values and skipped
                ' optional columns leave empty cells rather than the previous record's text.
                For j As Integer = 0 To 39
                    array(j) = ""
                Next

                ' qty becomes pending plus the wastage sum. With the earlier example, 40 + (-5) =
                ' 35, the value shown as Pending Qty and used for price and row colour.
                tmpdsplvarq = 0 : qty = 0 : reccnt = False
                If IsDBNull(MasterJW("MPenQty").Value) = False Then qty = MasterJW("MPenQty").Value
                If IsDBNull(MasterJW("WastageQty").Value) = False Then qty = qty + MasterJW("WastageQty").Value
                ' With filter 12 set to "Y", only records whose qty is above zero are shown;
                ' otherwise every record is. A skipped record also skips its adjustment rows.
                If ReportFilters(12) = "Y" Then
                    If qty > 0 Then
                        reccnt = True
                    End If
                Else
                    reccnt = True
                End If
                ' tmpdsplvarq is the running column index. It advances after every column even
                ' when the value is null, so each value lands under its own header.
                If reccnt = True Then
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        array(tmpdsplvarq) = setDateFormat(CDate(MasterJW("dated").Value))
                    Else
                        array(tmpdsplvarq) = Format(MasterJW("dated").Value, "dd-MM-yyyy")
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1
                    If IsDBNull(MasterJW("vchno").Value) = False Then
                        array(tmpdsplvarq) = Trim(MasterJW("vchno").Value)
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1
                    If IsDBNull(MasterJW("jobid").Value) = False Then
                        array(tmpdsplvarq) = MasterJW("jobid").Value
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1
                    ' The tracking cell is filled only when its column was added, keeping later
                    ' indexes aligned with the headers.
                    If ReportFilters(14) = "Y" Then
                        If IsDBNull(MasterJW("trackingid").Value) = False Then
                            array(tmpdsplvarq) = MasterJW("trackingid").Value
                        End If
                        tmpdsplvarq = tmpdsplvarq + 1
                    End If
                    If IsDBNull(MasterJW("PartyName").Value) = False Then
                        array(tmpdsplvarq) = MasterJW("PartyName").Value
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1
                    If IsDBNull(MasterJW("ItemName").Value) = False Then
                        array(tmpdsplvarq) = MasterJW("ItemName").Value
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1
                    If IsDBNull(MasterJW("UnitName").Value) = False Then
                        array(tmpdsplvarq) = MasterJW("UnitName").Value
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1
                    ' Each numeric column adds its value to Throw_Total_Footer at its own index.
                    ' An empty slot is set to 0 first so CDbl does not fail on blank text, and the
                    ' running total is stored back as 2-decimal text.
                    If IsDBNull(MasterJW("MActQty").Value) = False Then
                        array(tmpdsplvarq) = FormatNumber(MasterJW("MActQty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(tmpdsplvarq))) = 0 Then Throw_Total_Footer(tmpdsplvarq) = 0
                        Throw_Total_Footer(tmpdsplvarq) = FormatNumber(CDbl(Throw_Total_Footer(tmpdsplvarq)) + MasterJW("MActQty").Value, 2)
                    End If

                    tmpdsplvarq = tmpdsplvarq + 1
                    ' Method 2 quantities carry the opposite sign to the cleared amount shown, so
                    ' both the cell and the total are negated; MAdjQty -60 shows as 60.00.
                    If IsDBNull(MasterJW("MAdjQty").Value) = False Then
                        array(tmpdsplvarq) = FormatNumber(MasterJW("MAdjQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmpdsplvarq))) = 0 Then Throw_Total_Footer(tmpdsplvarq) = 0
                        Throw_Total_Footer(tmpdsplvarq) = FormatNumber(CDbl(Throw_Total_Footer(tmpdsplvarq)) + MasterJW("MAdjQty").Value * -1, 2)
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1
                    ' Negating the negative WastageQty back gives a positive cell; -5 shows as
                    ' 5.00 and adds 5 to the total.
                    If IsDBNull(MasterJW("WastageQty").Value) = False Then
                        array(tmpdsplvarq) = FormatNumber(MasterJW("WastageQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmpdsplvarq))) = 0 Then Throw_Total_Footer(tmpdsplvarq) = 0
                        Throw_Total_Footer(tmpdsplvarq) = FormatNumber(CDbl(Throw_Total_Footer(tmpdsplvarq)) + MasterJW("WastageQty").Value * -1, 2)
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1
                    ' qty is a Double and never DBNull, so the pending cell is always filled and
                    ' totalled, zero and negative values included.
                    If IsDBNull(qty) = False Then
                        array(tmpdsplvarq) = FormatNumber(qty, 2)
                        If Len(Trim(Throw_Total_Footer(tmpdsplvarq))) = 0 Then Throw_Total_Footer(tmpdsplvarq) = 0
                        Throw_Total_Footer(tmpdsplvarq) = FormatNumber(CDbl(Throw_Total_Footer(tmpdsplvarq)) + qty, 2)
                    End If
                    tmpdsplvarq = tmpdsplvarq + 1

                    ' Amount is the method 1 amount less the size of the method 2 amount: a
                    ' positive MadjAmt is subtracted after negation, and a negative one is added
                    ' as it stands. MActAmt 1000 with MadjAmt -600 gives 400.
                    If ReportFilters(10) = "Y" Then
                        Dim amt As Double = 0
                        If IsDBNull(MasterJW("MActAmt").Value) = False Then amt = MasterJW("MActAmt").Value

                        If IsDBNull(MasterJW("MadjAmt").Value) = False Then
                            If MasterJW("MadjAmt").Value > 0 Then amt = amt + (MasterJW("MadjAmt").Value * -1)
                            If MasterJW("MadjAmt").Value < 0 Then amt = amt + MasterJW("MadjAmt").Value
                        End If

                        ' Price is amount per pending quantity, so 400 over 35 shows 11.43. A zero
                        ' qty shows a price of 0.00 and avoids dividing by zero.
                        If qty <> 0 Then
                            array(tmpdsplvarq) = FormatNumber(amt / qty, 2)
                        Else
                            array(tmpdsplvarq) = FormatNumber(0, 2)
                        End If
                        tmpdsplvarq = tmpdsplvarq + 1
                        ' amt is a Double, so this test always passes. With zero qty the amount
                        ' cell stays blank and nothing is added to its footer total.
                        If IsDBNull(amt) = False Then
                            If qty <> 0 Then
                                array(tmpdsplvarq) = FormatNumber(amt, 2)
                                If Len(Trim(Throw_Total_Footer(tmpdsplvarq))) = 0 Then Throw_Total_Footer(tmpdsplvarq) = 0
                                Throw_Total_Footer(tmpdsplvarq) = FormatNumber(CDbl(Throw_Total_Footer(tmpdsplvarq)) + amt, 2)
                            Else
                                array(tmpdsplvarq) = ""
                            End If
                        End If
                        tmpdsplvarq = tmpdsplvarq + 1
                    End If

                    ' The Process cell follows Price and Amount, matching the header order built
                    ' above.
                    If InventorySettings.EnableProcessManagement = True Then
                        If IsDBNull(MasterJW("Processname").Value) = False Then
                            array(tmpdsplvarq) = MasterJW("Processname").Value
                        End If
                        tmpdsplvarq = tmpdsplvarq + 1
                    End If
                    rd = New ListViewItem(array)
                    ' Rows with zero or negative pending quantity are drawn in red.
                    If qty <= 0 Then
                        rd.ForeColor = System.Drawing.Color.Red
                    End If
                    ' Tag packs semicolon-separated fields in a fixed order: a fixed key; party,
                    ' item and process names converted from codes; the from and to dates; filters
                    ' 8, 9 and 10; the refcode; and filter 14, with a trailing semicolon. The
                    ' adjustment rows below build the same string, so change both together.
                    rd.Tag = "JobWorkInStatementdet" & ";" & SageMaster.MasterCode2Name(MasterJW("mastercode2").Value) & ";" & SageMaster.MasterCode2Name(MasterJW("mastercode1").Value) & ";" & SageMaster.MasterCode2Name(MasterJW("processid").Value) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & MasterJW("refcode").Value & ";" & ReportFilters(14) & ";"

                    MastList.Items.Add(rd)
                    ' For each shown record, adjustment detail reads the method 2 records with the
                    ' same refcode, grouped by date, voucher and remarks, and adds one red row per
                    ' group directly under the main row.
                    If ReportFilters(11) = "Y" Then    'Adj Detail
                        Dim qrystrAdj As String = "select dated,vchtype,vchno,sum(v3) as qty,sum(v15) as amt,remarks"
                        qrystrAdj = qrystrAdj & " from vchjobdetails where method=2 and refcode=" & MasterJW("refcode").Value & " and rectype in (" & 803 & ") "
                        qrystrAdj &= " group by dated,vchtype,vchno,remarks"
                        AdjRs = QueryExecutor.RunSqlQueryReturn(qrystrAdj, 1)
                        Do While AdjRs.EOF = False
                            ' The buffer is reused without being cleared. Every main position is
                            ' blanked under the same optional-column tests as the headers, so the
                            ' adjustment cells land under the Adj. columns.
                            tmpdsplvarq = 0
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            If ReportFilters(14) = "Y" Then
                                array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            End If
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            If ReportFilters(10) = "Y" Then
                                array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                                array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            End If
                            If InventorySettings.EnableProcessManagement = True Then
                                array(tmpdsplvarq) = "" : tmpdsplvarq = tmpdsplvarq + 1
                            End If
                            ' The adjustment date uses the same two date styles as the main rows.
                            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                                array(tmpdsplvarq) = setDateFormat(CDate(AdjRs("dated").Value))
                            Else
                                array(tmpdsplvarq) = Format(AdjRs("dated").Value, "dd-MM-yyyy")
                            End If
                            tmpdsplvarq = tmpdsplvarq + 1
                            ' Adj. By shows the voucher type's short name and the voucher number
                            ' separated by " ; ", or a blank cell when the number is null.
                            If IsDBNull(AdjRs("vchno").Value) = False Then
                                array(tmpdsplvarq) = SageMaster.Vchtype2ShortName(AdjRs("vchtype").Value) & " ; " & Trim(AdjRs("vchno").Value)
                            Else
                                array(tmpdsplvarq) = ""
                            End If
                            tmpdsplvarq = tmpdsplvarq + 1

                            Dim adjactqty As Double = 0

                            ' The adjustment quantity is negated like Cleared Qty. FormatNumber
                            ' returns text that is converted back into the Double, so the value is
                            ' rounded to 2 decimals before it is shown and totalled.
                            If IsDBNull(AdjRs("qty").Value) = False Then
                                adjactqty = FormatNumber(AdjRs("qty").Value * -1, 2)
                            End If
                            If IsDBNull(adjactqty) = False Then
                                array(tmpdsplvarq) = FormatNumber(adjactqty, 2)
                                If Len(Trim(Throw_Total_Footer(tmpdsplvarq))) = 0 Then Throw_Total_Footer(tmpdsplvarq) = 0
                                Throw_Total_Footer(tmpdsplvarq) = FormatNumber(CDbl(Throw_Total_Footer(tmpdsplvarq)) + adjactqty, 2)
                            End If

                            tmpdsplvarq = tmpdsplvarq + 1
                            ' Adj. Price and Adj. Amount are written only when their columns
                            ' exist, under the same filter 10 test as the headers.
                            If ReportFilters(10) = "Y" Then
                                Dim adjamount As Double = 0
                                If IsDBNull(AdjRs("amt").Value) = False Then
                                    ' adjamount is the absolute value of the grouped amount, and
                                    ' the price below is also forced non-negative, so both appear
                                    ' as positive sizes. For example, amt -300 with v3 -30 shows a
                                    ' price of 10.00 and an amount of 300.00.
                                    If AdjRs("amt").Value > 0 Then adjamount = AdjRs("amt").Value
                                    If AdjRs("amt").Value < 0 Then adjamount = AdjRs("amt").Value * -1
                                End If
                                ' A zero adjustment quantity shows a price of 0.00 instead of
                                ' dividing.
                                If adjactqty <> 0 Then
                                    If adjamount / adjactqty < 0 Then
                                        array(tmpdsplvarq) = FormatNumber((adjamount / adjactqty) * -1, 2)
                                    Else
                                        array(tmpdsplvarq) = FormatNumber(adjamount / adjactqty, 2)
                                    End If
                                Else
                                    array(tmpdsplvarq) = FormatNumber(0, 2)
                                End If
                                tmpdsplvarq = tmpdsplvarq + 1
                                ' adjamount is a Double, so this test always passes; a null
                                ' database amount is shown and totalled as 0.00.
                                If IsDBNull(adjamount) = False Then
                                    array(tmpdsplvarq) = FormatNumber(adjamount, 2)
                                    If Len(Trim(Throw_Total_Footer(tmpdsplvarq))) = 0 Then Throw_Total_Footer(tmpdsplvarq) = 0
                                    Throw_Total_Footer(tmpdsplvarq) = FormatNumber(CDbl(Throw_Total_Footer(tmpdsplvarq)) + adjamount, 2)
                                End If
                                tmpdsplvarq = tmpdsplvarq + 1
                            End If

                            ' Remarks always takes the last filled position, so a null remark
                            ' leaves the cell blank.
                            If IsDBNull(AdjRs("remarks").Value) = False Then
                                array(tmpdsplvarq) = AdjRs("remarks").Value
                            Else
                                array(tmpdsplvarq) = ""
                            End If
                            tmpdsplvarq = tmpdsplvarq + 1
                            ' The PutFromLv wrapper passes only the list and the array on to
                            ' FillListValues; the numeric flags and the party code are dropped
                            ' there.
                            PutFromLv(MastList, array, 0, 1, 1, 1, MasterJW("masterCode2").Value)
                            rd = New ListViewItem(array)
                            ' Adjustment rows carry the same Tag as their main row and are always
                            ' drawn in red, whatever their quantity.
                            rd.Tag = "JobWorkInStatementdet" & ";" & SageMaster.MasterCode2Name(MasterJW("mastercode2").Value) & ";" & SageMaster.MasterCode2Name(MasterJW("mastercode1").Value) & ";" & SageMaster.MasterCode2Name(MasterJW("processid").Value) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & MasterJW("refcode").Value & ";" & ReportFilters(14) & ";"
                            rd.ForeColor = Color.Red
                            MastList.Items.Add(rd)
                            AdjRs.MoveNext()
                        Loop
                    End If
                End If
                ' MoveNext runs for every record, shown or filtered out, so the loop and the
                ' progress counter advance together.
                MasterJW.MoveNext()
            Loop
        End If
        ' Reached both on the abort branch and after a full build; the para statement path returns
        ' before this point.
        MastList.EndUpdate()
        ' Both flags are left True at the end of every run that reaches this point.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

#Region "Helpers under the names this report class calls them"
    ' Each hands on to the one helper or instance that does the step: the MasterService, query,
    ' master and configuration instances and the settings of AppGlobals, its ClearReportLabels,
    ' ApplyListViewStyle, LoadColumnWidths, FillListValues, ShowListTotal, GetGroupMemberCodes and
    ' GetBranchSeriesCodes, NumberToWords.FormatAmount, SqlFormatter's FormatDateLiteral,
    ' FormatCompanyDate, GetMonthNo and GetMonthName, or StockValuationReport.GroupCodeWithUnderGroup.
    Private ReadOnly RsMaster1 As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' RsMaster1 and SageMaster are two names for the AppGlobals.MasterData reference, read once
    ''' when the instance is created. The report uses SageMaster for code and name lookups.
    ''' </summary>
    Private ReadOnly SageMaster As MasterService = AppGlobals.MasterData
    Private ReadOnly gQueryExec As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly Rs_ItemGroup As MasterConfig = AppGlobals.MasterSettings
    ''' <summary>
    ''' The three configuration names hold the same AppGlobals.Configuration reference, captured at
    ''' construction like the fields above.
    ''' </summary>
    Private ReadOnly objCollection As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly objParameterConfig As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly Rs_ConfigParameter As ConfigurationInfo = AppGlobals.Configuration
    ''' <summary>
    ''' These three properties read AppGlobals.InventorySettings on each access, so unlike the
    ''' fields above they see a later change to it; all three return the same value.
    ''' </summary>
    Private ReadOnly Property gcompinfo As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property Rs_Company As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property systemSetting As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' Label-clearing aliases: each passes its whole argument array to ClearReportLabels.
    ''' </summary>
    Private Sub BlankHederFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadExitReportLabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ShowFilters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Both style aliases forward the list to ApplyListViewStyle; the report calls
    ''' gridViewHeaderCheckboxClick after adding its columns.
    ''' </summary>
    Private Sub FillColumnListCombo(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub gridViewHeaderCheckboxClick(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' Three names for LoadColumnWidths, each keyed by the report name passed in.
    ''' </summary>
    Private Sub AddBlankListItems(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub initProgress(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub PutLvHeaderCtrls(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' The row-filling aliases pass the list and the cell array to FillListValues and ignore Flags.
    ''' </summary>
    Private Sub AddValuesListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub FillListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub PutFromLv(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' The numeric aliases forward the amount and the decimal count to FormatAmount unchanged.
    ''' </summary>
    Private Function CalDecimalValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Fm2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funcRoundDbl(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function gcf(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The date literal aliases pass value, style and includeTime on to FormatDateLiteral.
    ''' </summary>
    Private Function FormatDateForSave(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcDateNum(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSQLDateTimeValue(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Company date aliases; setDateFormat is the one the report uses under the alternative date
    ''' type.
    ''' </summary>
    Private Function Convert2FinDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertedEntered(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetDateForDateTimePicker(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function setDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' Each group alias ignores IsGroup and returns GroupCodeWithUnderGroup for the names.
    ''' makeInQry and makeInQryGroup feed the group IN lists in the query, so makeInQryGroup's False
    ''' argument changes nothing.
    ''' </summary>
    Private Function ConvertGroupNameToCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function filITGRP(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function filMultiparty(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FuncGetAcGroupsUnder(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FuncGetGroupsUnder(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Get_Master_Group_LedgerList(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMaster_Group_ItmGrpList(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function makeInQry(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function makeInQryGroup(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ' The helpers and state the job work out statement reaches through MainModule.
    Private ReadOnly Property MainModule As JobWorkRepModule
        Get
            ' MainModule returns this same instance, so calls made through it reach this class's
            ' own members.
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Each instance gets its own new StockValuationReport.ReportOptions.
    ''' </summary>
    Private ReadOnly gAppState As New StockValuationReport.ReportOptions
    Private ReportRowCounter As Long
    Private Const COMPANY_DATE_TYPE_AD As String = CompanyDateTypeAD
    Private Sub su(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetListViewColor(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ListView_Add(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Function cdtfo(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function SF(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Ledger2Groups(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' The optional fields of the voucher series these statements would read; they load no series,
    ''' so no optional field is counted and the Op cells stay as the rows left them.
    ''' </summary>
    Private gOtherInfo As ConfigurationInfo.udtVoucherSeriesConfig
    Private ReadOnly Property OptFld As Long
        Get
            Return gOtherInfo.OptFld
        End Get
    End Property
    ''' <summary>An item group whose parameters follow the common configuration (group -1).</summary>
    Private Enum ConfigYesORNo
        No = MasterConfig.EnumGrpCategory.DefaultConfig
    End Enum
    ''' <summary>
    ''' A field named RunSqlQueryReturn holds the same executor reference as gQueryExec.
    ''' </summary>
    Private ReadOnly RunSqlQueryReturn As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
#End Region
End Class
