' Lists batch rows whose expiry date falls on or before a cutoff date, showing per-voucher
' quantities in and out, optional amounts, and the expired quantity left. It adds the columns,
' fills the header labels, builds one SQL query from ReportFilters, and then turns each record
' into a list row while adding its figures to Throw_Total_Footer. Each optional column added here
' must match a cell that the row loop fills in the same order, because cells are placed by a
' running index. AppGlobals.reportAbort is read on every row to stop early and is reset at the
' end, along with AppGlobals.tmpentercnt.
Imports ADODB
Imports System.Data.SqlClient

Imports VB = Microsoft.VisualBasic
Imports System.Data.SQLite
Imports System.Drawing.Printing
Partial Public Class BatchRepModule


    Public Sub loadBatchExp(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportProgressCount As Long
        Dim SqlStr_AccmAdjVchCode As String
        ' With refresh checked, only the first call loads the list. Later calls just reset the
        ' abort state and hide the bar, until the caller sets ReportReload back to False.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True

            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Batch Expiry"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ClearReportHeader_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The only difference between the two filters is type 39: it is excluded unless the
            ' job work transfer quantity setting is on.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                SqlStr_AccmAdjVchCode = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                SqlStr_AccmAdjVchCode = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' With a single item chosen, the name is shown in the header instead. The row loop
            ' skips the name cell for the same case, so the cells stay aligned.
            If ReportFilters.Item(2) <> "ONE" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            ' The row loop adds a party cell under this same setting.
            If InventorySettings.udtInvBatchDet.MaintainSupplier = True Then
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Batch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Mfg. Date", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Expiry Date", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Dated", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Qty In", 100, HorizontalAlignment.Right)
            ' Each amount column sits right after its quantity column, in the same order the row
            ' loop fills them.
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("Amount In", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty Out", 100, HorizontalAlignment.Right)
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("Amount Out", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Expired Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("Net. Amount", 100, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ClearReportHeader_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            If ReportFilters(2) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(4)
            ElseIf ReportFilters(2) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(4)
            ElseIf ReportFilters(2) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(4)
            ElseIf ReportFilters(2) = "GROUP" Then
                Lbl_Header2.Text = "Group Name : " & ReportFilters(3)
            Else
                Lbl_Header2.Text = "All Items"
            End If
            If ReportFilters(0) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "All MC"
            End If

            ' ReportFilters(6) is the as-on date that the expiry cutoff is built from.
            Lbl_Header5.Text = "Date as on Expiry : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")

            Dim SelectedColumn(15) As String

            Call LoadMyListView("BatchExp", MastList)

            Dim Qty As Double = 0, qty1 As Double = 0, Amount As Double = 0, Amount2 As Double = 0, NetQty As Double = 0, NetAmount As Double = 0
            Dim sSQL As String
            Dim PostApprovalStatus As String = ""

            ' Unless filter 10 is "Y", rows with PostApprovalStatus 0 are left out. With "Y" they
            ' are kept and drawn in maroon further down.
            If ReportFilters(10) <> "Y" Then
                PostApprovalStatus = "and PostApprovalStatus <> 0"
            End If

            ' The outer select wraps the query so the order by can use the Iname alias.
            ' ReportFilters(5) supplies the master1 column shown as the item name.
            sSQL = "select * from(Select Batchno,PostApprovalStatus, Vchcode,Vchtype, vchno,Dated, SupplierName,Expdated, MfgDated,Mastercode1, Mastercode2,(Select " & ReportFilters(5) & " from master1 where code=batchdetails.mastercode2) as Iname,(select name from master1 where code in (select v1 from master1 where code=Batchdetails.MasterCode2)) as unit,"
            ' The in and out sums cover every batchdetails row of the same voucher and batch, so
            ' all such rows show the same totals. In skips types 9 and 10, and Out skips 2, 3 and
            ' 0, so any other type is summed into both.
            sSQL = sSQL & "  (select sum(v5) from batchdetails as b where b.vchcode=batchdetails.vchcode  AND b.BatchNo = BatchDetails.BatchNo and Vchtype not in(9,10)) as amtIn,"
            sSQL = sSQL & "(select sum(v5) from batchdetails as b where b.vchcode=batchdetails.vchcode  AND b.BatchNo = BatchDetails.BatchNo and Vchtype not in(2,3,0)) as amtOut,"
            sSQL = sSQL & "(select sum(mainqty)from batchdetails as b where b.vchcode=batchdetails.vchcode  AND b.BatchNo = BatchDetails.BatchNo and Vchtype not in(9,10)) as QtyIn,"
            sSQL = sSQL & "(select sum(mainqty) from batchdetails as b where b.vchcode=batchdetails.vchcode  AND b.BatchNo = BatchDetails.BatchNo and Vchtype not in(2,3,0)) as QtyOut,v5"
            sSQL = sSQL & ",(select seriescode from tran1 as t where t.vchcode=batchdetails.vchcode)as series"
            sSQL = sSQL & ",(select name from master1 where code=batchdetails.SupplierName) as PName from batchdetails where "
            ' With filter 7 set, the cutoff moves forward by ReportFilters(8) days. For example,
            ' as-on 01-03 plus 30 gives expdated up to 31-03. In the filter on tran2, AND binds
            ' before OR, so a voucher is dropped if it matches both the adjrectype and vchtype
            ' lists, or if its series code is listed.
            If ReportFilters(7) = "Y" Then
                sSQL = sSQL & "  " & SqlStr_AccmAdjVchCode & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and expdated <= " & MasterData.getLongDate(VB.Format(DateAdd("d", Val(ReportFilters(8)), ReportFilters(6)), "dd-MM-yyyy")) & "  "

            Else
                sSQL = sSQL & "  " & SqlStr_AccmAdjVchCode & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) ) " & " and  expdated <= " & DateToLongString(CDate(ReportFilters(6)), 0, False) & " "

            End If

            If ReportFilters(2) = "ALL" Then
                sSQL = sSQL & ""

            ElseIf ReportFilters.Item(2) = "GROUP" Then
                ' The formatted group list is closed with -1 inside the IN clause.
                sSQL = sSQL & " and  Mastercode2 in (select code from master1 where parentgrp in (" & FormatString_for_sql_In_Clause(CStr(ReportFilters.Item(3))) & "-1))"

            ElseIf ReportFilters.Item(2) = "ONE" Then
                sSQL = sSQL & " and Mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(4)), 6, 0) & " "

            ElseIf ReportFilters.Item(2) = "SELECTED" Then
                ' AppGlobals.TempSelectedItem is put into the IN clause as it stands, so it must
                ' already hold a list of item codes.
                sSQL = sSQL & " and Mastercode2 in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters.Item(2) = "CATEGORY" Then
                sSQL = sSQL & " and mastercode2 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(4)), 121, 0) & ")"

            End If

            If ReportFilters.Item(0) = "Y" Then
                sSQL = sSQL & " and MasterCode1= " & MasterData.MasterName2Code(CStr(ReportFilters.Item(1)), 11, 0) & " "
            End If

            ' Only rows with a positive main quantity are read. Sorting by date first means rows
            ' of one item need not be next to each other, which affects the name and unit blanking
            ' below.
            sSQL = sSQL & "  and mainqty>0 " & PostApprovalStatus & ") as v order by Dated,Iname,vchtype,Batchno,PostApprovalStatus"

            Dim MyRs As ADODB.Recordset
            MyRs = New ADODB.Recordset
            MyRs = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
            ReportProgressCount = 1

            Dim lvItems As ListViewItem
            Dim ColIncI As Integer
            Dim SortKey_Int As Integer = -1, Unit_Int As Integer = -1, BatchNo_Int As Integer = -1

            While Not MyRs.EOF
                If AppGlobals.reportAbort = True Then Exit While
                ' For example, record 45 of 60 sets the bar to 75.
                PrgressBar.Value = CInt((ReportProgressCount / MyRs.RecordCount) * 100)
                ReportProgressCount += 1

                Dim TQty As Double = 0, OQty As Double = 0, IQty As Double = 0, RQty As Double = 0, TAmountIn As Double = 0, TAmountOut As Double = 0, NetQtyIn As Double = 0, NetQtyOut As Double = 0

                SelectedColumn(0) = ""
                SelectedColumn(1) = ""
                SelectedColumn(2) = ""
                SelectedColumn(3) = ""
                SelectedColumn(4) = ""
                SelectedColumn(5) = ""
                SelectedColumn(6) = ""
                SelectedColumn(7) = ""
                SelectedColumn(8) = ""
                SelectedColumn(9) = ""
                SelectedColumn(10) = ""
                SelectedColumn(11) = ""

                qty1 = 0
                Amount2 = 0
                Qty = 0
                Amount = 0
                NetQty = 0
                NetAmount = 0

                ' A null sum leaves its value at 0. Out quantity and amount are stored negated, so
                ' the row later shows them negated back, and NetQty comes out as in minus out.
                If IsDBNull(MyRs.Fields("QtyIn").Value) = False Then
                    Qty = MyRs.Fields("QtyIn").Value
                End If
                If IsDBNull(MyRs.Fields("amtIn").Value) = False Then
                    Amount = MyRs.Fields("amtIn").Value
                End If
                If IsDBNull(MyRs.Fields("QtyOut").Value) = False Then
                    qty1 = MyRs.Fields("QtyOut").Value * -1
                End If
                If IsDBNull(MyRs.Fields("amtOut").Value) = False Then
                    Amount2 = MyRs.Fields("amtOut").Value * -1
                End If
                ColIncI = 0
                ' Must match the Item Name column being left out for a single item.
                If ReportFilters.Item(2) = "ONE" Then
                Else

                    ' The name is shown only when the item code differs from the row above.
                    ' SortKey_Int starts at -1, so the first row always shows it.
                    If SortKey_Int <> MyRs.Fields("mastercode2").Value Then
                        SelectedColumn(ColIncI) = MyRs.Fields("Iname").Value
                        ColIncI += 1
                    Else
                        SelectedColumn(ColIncI) = ""
                        ColIncI += 1
                    End If
                    SortKey_Int = MyRs.Fields("mastercode2").Value
                End If

                ' The unit is tracked by the same item code but separately from the name. So even
                ' with a single item, it shows only on the first row and after each change of
                ' item.
                If Unit_Int <> MyRs.Fields("mastercode2").Value Then
                    SelectedColumn(ColIncI) = MyRs.Fields("unit").Value
                    ColIncI += 1
                Else
                    SelectedColumn(ColIncI) = ""
                    ColIncI += 1
                End If
                Unit_Int = MyRs.Fields("mastercode2").Value

                If InventorySettings.udtInvBatchDet.MaintainSupplier = True Then
                    ' A row with no supplier name shows "---".
                    If IsDBNull(MyRs.Fields("pname").Value) = True Then
                        SelectedColumn(ColIncI) = "---"
                        ColIncI += 1
                    Else
                        SelectedColumn(ColIncI) = MyRs.Fields("pname").Value
                        ColIncI += 1
                    End If
                End If

                SelectedColumn(ColIncI) = MyRs.Fields("BatchNo").Value
                ColIncI += 1
                SelectedColumn(ColIncI) = VB.Format(MyRs.Fields("mfgdated").Value, "dd-MM-yyyy")
                ColIncI += 1
                SelectedColumn(ColIncI) = VB.Format(MyRs.Fields("Expdated").Value, "dd-MM-yyyy")
                ColIncI += 1
                If MyRs.Fields("VchType").Value = 0 Then
                    SelectedColumn(ColIncI) = "OpnBl"
                    ColIncI += 1
                Else
                    SelectedColumn(ColIncI) = MasterData.Vchtype2ShortName(MyRs.Fields("VchType").Value)
                    ColIncI += 1
                End If
                SelectedColumn(ColIncI) = VB.Format(MyRs.Fields("Dated").Value, "dd-MM-yyyy")
                ColIncI += 1
                ' Footer totals use the same index as the list column, so each total lands under
                ' its own column. A blank slot is set to 0 before adding, and the running total is
                ' passed through getRoundDown to 2 places after each row.
                SelectedColumn(ColIncI) = getRoundDown(Qty, 2)
                If Len(Trim(Throw_Total_Footer(ColIncI))) = 0 Then
                    Throw_Total_Footer(ColIncI) = 0
                End If
                Throw_Total_Footer(ColIncI) = getRoundDown(CDbl(Throw_Total_Footer(ColIncI)) + Qty, 2)
                ColIncI += 1
                If ReportFilters(9) = "Y" Then
                    SelectedColumn(ColIncI) = getRoundDown(Amount, 2)
                    If Len(Trim(Throw_Total_Footer(ColIncI))) = 0 Then
                        Throw_Total_Footer(ColIncI) = 0
                    End If
                    Throw_Total_Footer(ColIncI) = getRoundDown(CDbl(Throw_Total_Footer(ColIncI)) + Amount, 2)
                    ColIncI += 1
                End If
                SelectedColumn(ColIncI) = getRoundDown(qty1 * -1, 2)
                If Len(Trim(Throw_Total_Footer(ColIncI))) = 0 Then
                    Throw_Total_Footer(ColIncI) = 0
                End If
                Throw_Total_Footer(ColIncI) = getRoundDown(CDbl(Throw_Total_Footer(ColIncI)) + (qty1 * -1), 2)
                ColIncI += 1
                If ReportFilters(9) = "Y" Then
                    SelectedColumn(ColIncI) = getRoundDown(Amount2 * -1, 2)
                    If Len(Trim(Throw_Total_Footer(ColIncI))) = 0 Then
                        Throw_Total_Footer(ColIncI) = 0
                    End If
                    Throw_Total_Footer(ColIncI) = getRoundDown(CDbl(Throw_Total_Footer(ColIncI)) + (Amount2 * -1), 2)
                    ColIncI += 1
                End If
                ' Expired quantity is in minus out. For example, in 10 and out 4 gives qty1 = -4,
                ' so Out shows 4 and Expired shows 6. Out 12 gives -2, which shows 0 and adds
                ' nothing to the footer.
                NetQty = Qty + qty1
                If NetQty < 0 Then
                    SelectedColumn(ColIncI) = getRoundDown(0, 2)
                    ColIncI += 1
                Else
                    SelectedColumn(ColIncI) = getRoundDown(NetQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColIncI))) = 0 Then
                        Throw_Total_Footer(ColIncI) = 0
                    End If
                    Throw_Total_Footer(ColIncI) = getRoundDown(CDbl(Throw_Total_Footer(ColIncI)) + NetQty, 2)
                    ColIncI += 1
                End If
                NetAmount = Amount + Amount2

                If ReportFilters(9) = "Y" Then
                    ' A negative net amount shows 0 and is not added to the footer. This is the
                    ' last cell, so not advancing ColIncI moves nothing after it.
                    If NetAmount < 0 Then
                        SelectedColumn(ColIncI) = getRoundDown(0, 2)
                    Else
                        SelectedColumn(ColIncI) = getRoundDown(NetAmount, 2)
                        If Len(Trim(Throw_Total_Footer(ColIncI))) = 0 Then
                            Throw_Total_Footer(ColIncI) = 0
                        End If
                        Throw_Total_Footer(ColIncI) = getRoundDown(CDbl(Throw_Total_Footer(ColIncI)) + NetAmount, 2)
                        ColIncI += 1
                    End If
                End If
                ' The tag carries filters 0 to 6 and 9 plus the batch number, each followed by
                ' ";". All three branches build the same tag, and the only difference is the
                ' maroon colour for status-0 rows when they are included.
                If ReportFilters(10) <> "Y" Then
                    lvItems = New ListViewItem(SelectedColumn)
                    lvItems.Tag = "BatchExp1" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & MyRs.Fields("batchno").Value & ";"
                    MastList.Items.Add(lvItems)
                Else
                    If MyRs.Fields("PostApprovalStatus").Value = 0 Then
                        lvItems = New ListViewItem(SelectedColumn)
                        lvItems.Tag = "BatchExp1" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & MyRs.Fields("batchno").Value & ";"
                        lvItems.ForeColor = Color.Maroon
                        MastList.Items.Add(lvItems)
                    Else
                        lvItems = New ListViewItem(SelectedColumn)
                        lvItems.Tag = "BatchExp1" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & MyRs.Fields("batchno").Value & ";"
                        MastList.Items.Add(lvItems)

                    End If
                End If

                MyRs.MoveNext()
            End While
            ' An abort leaves through Exit While, so the recordset is closed here in that case
            ' too.
            MyRs.Close()
        End If
        ' Runs after both the skipped reload and a full load, so the abort state is reset and the
        ' bar hidden either way.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
