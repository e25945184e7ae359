' Builds a sales report grouped by item group for a date range into a ListView. When it is called
' again with the refresh box checked after a build, it only raises the shared abort flags and
' hides the progress bar. A build sets the heading and resets the footer labels, then adds columns
' chosen by the ReportFilters flags. It runs one aggregate query over tran2 that splits sales
' (vchtype 9) from sales returns (vchtype 3), and turns each result row into a ListView item.
' Cells are filled left to right with a running index that matches both the column order and the
' slot in Throw_Total_Footer, so columns, cells and footer totals must be written in the same
' order. ModuleERP.ErpState.reportAbort and tmpentercnt are set True both by the refresh branch
' and at the end of a completed build.
Partial Public Class SalePurchaseModule

    Sub loadSalesItemGroupWiseStandardDateRange(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared against Comp_CompanyDateType: when they match, tax columns are labelled VAT and
        ' the period header uses DatetoStringLocalFormat instead of the dd-MM-yyyy pattern.
        Const SknName As String = CompanyDateTypeAD
        ' Row counter for the progress bar; it is set to 1 just before the loop.
        Dim ii As Long
        ' ReportReload is ByRef and is set True below once a build starts. A later call with the
        ' refresh box checked therefore lands here and only signals the abort, leaving the list's
        ' current items in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            ModuleERP.ErpState.tmpentercnt = True
            ModuleERP.ErpState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks that a build has started, so the next call with the refresh box checked
            ' cancels instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Item Group Wise Sales (Date Range)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before any column is added or any total is written. It receives the header and
            ' footer labels and the Throw_Total_Footer array that the row loop later accumulates
            ' into.
            Call SetUpReportsFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Running cell index; it is a Double but is used as an index into BnkRcp and
            ' Throw_Total_Footer through implicit conversion.
            Dim cnt As Double
            Dim bnm1 As String
            bnm1 = ""
            ' bnm1 becomes an extra " and seriescode in (...)" clause appended to the inner WHERE.
            ' For "ALL", or a group type other than ONE or GROUP, it stays empty and no branch
            ' filter applies. GetReportBranchString gets False for ONE and True for GROUP.
            If ModuleERP.ErpState.ReportBranchName <> "ALL" Then
                If ModuleERP.ErpState.ReportBranchGroup = "ONE" Then
                    bnm1 = bnm1 & " and seriescode in (" & GetReportBranchString(ModuleERP.ErpState.ReportBranchName, False) & " ) "
                ElseIf ModuleERP.ErpState.ReportBranchGroup = "GROUP" Then
                    bnm1 = bnm1 & " and seriescode in (" & GetReportBranchString(ModuleERP.ErpState.ReportBranchName, True) & " ) "
                End If
            End If
            cnt = 0
            Dim AllString As String
            AllString = ""
            ' Column 0 is always the group name. The optional HSN and unit columns follow it, so
            ' every later column index shifts by 2 when ReportFilters(13) is "Y".
            MastList.Columns.Add("Item Group Name", 330, HorizontalAlignment.Left)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Hsncode", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 140, HorizontalAlignment.Left)
            End If


            ' ReportFilters(9) picks one of four layouts, and the same value picks the matching
            ' branch in the row loop, which must write cells in exactly this order. A value
            ' matching none of the four adds only the name (and HSN/unit) columns, and the loop
            ' then adds no rows.
            If ReportFilters(9) = "Sales Only" Then
                MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(8) = "Y" Then
                    ' Tax label choice: a date-type match gives VAT; otherwise a Comp_GSTType
                    ' other than "VAT" gives GST; otherwise "TIN/TAN Amt.". Every case adds
                    ' exactly two columns, so later positions do not depend on which label is
                    ' used.
                    If ModuleERP.ErpState.Comp_CompanyDateType = SknName Then
                        MastList.Columns.Add("VAT Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                    Else
                        If ModuleERP.ErpState.Comp_GSTType <> "VAT" Then
                            MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("TIN/TAN Amt.", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                        End If
                    End If
                End If
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then
                    MastList.Columns.Add("MRP Value", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                End If
            ElseIf ReportFilters(9) = "Sales Return Only" Then
                MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(8) = "Y" Then
                    If ModuleERP.ErpState.Comp_CompanyDateType = SknName Then
                        MastList.Columns.Add("VAT Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                    Else
                        If ModuleERP.ErpState.Comp_GSTType <> "VAT" Then
                            MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("TIN/TAN Amt.", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                        End If
                    End If
                End If
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then
                    MastList.Columns.Add("MRP Value", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                End If
            ElseIf ReportFilters(9) = "Net Sale" Then
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(8) = "Y" Then
                    If ModuleERP.ErpState.Comp_CompanyDateType = SknName Then
                        MastList.Columns.Add("VAT Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                    Else
                        If ModuleERP.ErpState.Comp_GSTType <> "VAT" Then
                            MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("TIN/TAN Amt.", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                        End If
                    End If

                End If
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then
                    MastList.Columns.Add("MRP Value", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                End If
            ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                ' This combined layout puts all three quantities before all three amounts, and the
                ' row branch writes its cells in this same order.
                MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                End If

                If ReportFilters(8) = "Y" Then
                    If ModuleERP.ErpState.Comp_CompanyDateType = SknName Then
                        MastList.Columns.Add("VAT Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                    Else
                        If ModuleERP.ErpState.Comp_GSTType <> "VAT" Then
                            MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("TIN/TAN Amt.", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
                        End If
                    End If

                End If

                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then
                    MastList.Columns.Add("MRP Value", 100, HorizontalAlignment.Right)
                End If
                ' Only this layout has two count columns, one for sale vouchers and one for return
                ' vouchers.
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("No. of vch(sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch(sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If
            ' SetUpListViewColumns is applied only after every column for the chosen layout has
            ' been added.
            Call SetUpListViewColumns(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Cell buffer with indexes 0 to 20. The widest layout (Sales And Sales Return with
            ' every option on) uses 15 cells, indexes 0 to 14.
            Dim BnkRcp(20) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' ReportFilters(0) "Y" selects a single MC value named in ReportFilters(1). That value
            ' also restricts the query below and is written into each item's Tag.
            If ReportFilters(0) = "Y" Then
                Lbl_Header2.Text = "All Groups , MC : " & ReportFilters(1)
            Else
                Lbl_Header2.Text = "All Groups , All MC "
            End If
            ' ReportFilters(2) and (3) are the start and end dates. They are also passed through
            ' CDate for the query, so both must parse as dates.
            If ModuleERP.ErpState.Comp_CompanyDateType = SknName Then
                Lbl_Header5.Text = "From : " & DatetoStringLocalFormat(ReportFilters(2)) & " To : " & DatetoStringLocalFormat(ReportFilters(3))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            Dim itname1, munit1 As String
            itname1 = ""
            munit1 = ""
            ' Per-row working values: suffix 1 holds sales, suffix 2 holds returns, amt3 holds the
            ' net quantity and amt4 the net amount. All are reset at the top of every loop pass,
            ' so nothing carries over from the previous record.
            Dim qty1, amt1, amt2, amt4, sgst1, sgst2, sgst4, avg1, rvalue, avg2, rvalue2, salecount, sreturncount, avg4 As Double
            Dim qty2, amt3, salecount2 As Double
            Dim sql1, code1 As String
            Dim RsReg As ADODB.Recordset
            Dim mrp, mrp1, mrp2 As Double
            rvalue = 0
            rvalue2 = 0
            mrp = 0
            mrp1 = 0
            mrp2 = 0
            avg1 = 0
            avg2 = 0
            avg4 = 0
            qty1 = 0
            amt1 = 0
            sgst1 = 0
            salecount = 0
            sreturncount = 0
            amt2 = 0
            qty2 = 0
            sgst2 = 0
            amt4 = 0
            sgst4 = 0
            amt3 = 0
            salecount2 = 0
            ' The outer query sums the inner rows into one row per group name, unit, mastercode2
            ' (mc1), group code and the group's t1 value, which is exposed as HSNCODE. Because mc1
            ' and munit are in its GROUP BY, one item group can produce several ListView rows.
            sql1 = "   select  pgroup, munit, mm1.t1 as HSNCODE,pgroupcode, sum(svcount) as salecount, sum(srvcount) as sreturncount,mc1,sum(Smrp1) as Smrp,sum(SRmrp1) as SRmrp,"
            sql1 = sql1 & "   sum(qty) as saleqty,sum(srqty) as sreturnqty,sum(amt) as saleamt,sum(sramt) as sreturnamt,sum(igst1) as salegst ,sum(srgst) as sreturngst"
            sql1 = sql1 & "   from ( select vchcode,mastercode1 ,"
            ' ReportFilters(4) is concatenated in as a column name of master1. It is read from the
            ' parent group record of the item (mastercode1 to parentgrp), so the displayed group
            ' label is whichever master1 column the filter names.
            sql1 = sql1 & "   (select " & ReportFilters(4) & " from master1 where code in(select parentgrp from master1 as m where m.code=tran2.mastercode1)) as pgroup ,"
            sql1 = sql1 & " (select parentgrp from master1 as m where m.code=tran2.mastercode1) as pgroupcode ,"
            sql1 = sql1 & "   (select name from master1 as m where m.code=tran2.v4) as munit ,"
            ' Each IIF routes an inner group's sums by vchtype: 9 fills the sale columns, 3 fills
            ' the return columns, and the other column gets 0, so the outer SUMs add sales and
            ' returns separately. Sale amount and sale tax are multiplied by -1 here; return
            ' values are not.
            sql1 = sql1 & "    IIF(vchtype = 9 , SUM(V65), 0) as  Smrp1,"
            sql1 = sql1 & " 	IIF(vchtype = 3 , SUM(V65), 0) as SRmrp1,"
            sql1 = sql1 & " 				IIF(vchtype = 9 , SUM(V45) * -1, 0) as  amt,"
            sql1 = sql1 & " 	IIF(vchtype = 3 , SUM(V45), 0) as sramt,"

            sql1 = sql1 & " 	   IIF(vchtype = 9 , SUM(v145), 0) as  qty,"
            sql1 = sql1 & " 	IIF(vchtype = 3 , SUM(v145), 0) as srqty,"

            ' count(vchcode) counts the tran2 rows inside each inner group. The outer sum of these
            ' counts is what the "No. of vch" columns display.
            sql1 = sql1 & " 	  IIF(vchtype = 9 , count(vchcode), 0) as  svcount,"
            sql1 = sql1 & " 	IIF(vchtype = 3 , count(vchcode), 0) as srvcount,"
            sql1 = sql1 & "    IIF(vchtype = 9 , SUM(v15 + v16 + v17) * -1, 0) as  igst1,"
            sql1 = sql1 & " 	 IIF(vchtype = 3 ,  SUM(v15 + v16 + v17), 0) as srgst,"
            sql1 = sql1 & " mastercode2  as mc1,"
            ' Only trantype 1 rows are read. The outer filter on VchType in (9,3) then drops every
            ' other voucher type that the inner query grouped.
            sql1 = sql1 & "           vchtype from tran2 where   trantype=1 "
            ' Both date bounds are inclusive, and the branch clause bnm1 follows them.
            sql1 = sql1 & " and dated >= " & GetSQLDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & GetSQLDate(CDate(ReportFilters(3)), 0, False) & " " & bnm1
            ' The inner GROUP BY includes vchcode, so each inner row belongs to a single voucher;
            ' v4 (the unit's code) and v65 are also grouping keys. The left join keeps rows whose
            ' parent group has no master1 record, and those rows get a null HSN.
            sql1 = sql1 & " group by vchcode,mastercode1,mastercode2,vchtype,v4,v65) as v  left join master1 as mm1 on mm1.code = v.pgroupcode where v.VchType in (9,3)"
            ' MasterName2Code converts the name in ReportFilters(1) into code(s) with type 11,
            ' which are placed inside an IN list on mc1.
            If ReportFilters(0) = "Y" Then
                sql1 = sql1 & " and  v.mc1 in (" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 11, 0) & ")"
            End If

            sql1 = sql1 & " group by pgroup,munit,mc1,pgroupcode,mm1.t1"

            RsReg = New ADODB.Recordset
            ' The returned recordset's RecordCount is the divisor for the progress percentage in
            ' the loop.
            RsReg = QueryExecutor.RunSqlQueryReturn(sql1, 1)
            Dim hsncode2 As String
            hsncode2 = ""
            ii = 1
            ' BeginUpdate suspends repainting. Both the abort exit and the normal end call
            ' EndUpdate before leaving.
            MastList.BeginUpdate()
            While RsReg.EOF = False

                ' reportAbort is shared state. Once it is True, the loop stops at the next record,
                ' keeps the rows already added, and skips the footer total step and the closing
                ' flag updates.
                If ModuleERP.ErpState.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                ' ii starts at 1, so with RecordCount 4 the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (ii / RsReg.RecordCount) * 100
                ii = ii + 1
                ' Clears cells 0 to 15, which covers every cell any layout writes, so a row never
                ' shows a value left over from the previous record.
                BnkRcp(0) = ""
                BnkRcp(1) = ""
                BnkRcp(2) = ""
                BnkRcp(3) = ""
                BnkRcp(4) = ""
                BnkRcp(5) = ""
                BnkRcp(6) = ""
                BnkRcp(7) = ""
                BnkRcp(8) = ""
                BnkRcp(9) = ""
                BnkRcp(10) = ""
                BnkRcp(11) = ""
                BnkRcp(12) = ""
                BnkRcp(13) = ""
                BnkRcp(14) = ""
                BnkRcp(15) = ""
                hsncode2 = ""
                cnt = 0
                itname1 = ""
                munit1 = ""
                amt1 = 0
                amt2 = 0
                amt3 = 0
                amt4 = 0
                sgst1 = 0
                sgst2 = 0
                sgst4 = 0
                salecount = 0
                sreturncount = 0
                rvalue = 0
                rvalue2 = 0
                avg1 = 0
                avg2 = 0
                avg4 = 0
                qty1 = 0
                qty2 = 0
                salecount2 = 0
                mrp1 = 0
                mrp2 = 0
                mrp = 0
                ' A null field leaves the zero or empty string set just above. For example, a
                ' group with no sales in the period gets 0 for every sale figure.
                If IsDBNull(RsReg.Fields("smrp").Value) = False Then
                    mrp1 = RsReg.Fields("smrp").Value
                End If
                If IsDBNull(RsReg.Fields("SRmrp").Value) = False Then
                    mrp2 = RsReg.Fields("SRmrp").Value
                End If
                If IsDBNull(RsReg.Fields("Hsncode").Value) = False Then
                    hsncode2 = RsReg.Fields("Hsncode").Value
                End If
                ' Net MRP is sale MRP minus return MRP; for example, 500 and 120 give 380.
                mrp = mrp1 - mrp2
                If IsDBNull(RsReg.Fields("pgroup").Value) = False Then 'Item Group Name
                    itname1 = RsReg.Fields("pgroup").Value
                End If
                If IsDBNull(RsReg.Fields("munit").Value) = False Then 'Unit Name
                    munit1 = RsReg.Fields("munit").Value
                End If
                If IsDBNull(RsReg.Fields("saleqty").Value) = False Then 'Sale Qty
                    qty1 = RsReg.Fields("saleqty").Value
                End If
                If IsDBNull(RsReg.Fields("saleamt").Value) = False Then
                    amt1 = RsReg.Fields("saleamt").Value
                End If
                ' Double division does not throw: a qty1 of 0 makes avg1 NaN or infinity. The
                ' Sales Only branch, the only one that shows avg1, requires qty1 to be non-zero.
                avg1 = amt1 / qty1

                If IsDBNull(RsReg.Fields("salegst").Value) = False Then 'sgst1
                    sgst1 = RsReg.Fields("salegst").Value
                End If
                If IsDBNull(RsReg.Fields("salecount").Value) = False Then
                    salecount = RsReg.Fields("salecount").Value
                End If

                If IsDBNull(RsReg.Fields("sreturnqty").Value) = False Then ''Sale Return Qty 
                    qty2 = RsReg.Fields("sreturnqty").Value
                End If
                If IsDBNull(RsReg.Fields("sreturnamt").Value) = False Then
                    amt2 = RsReg.Fields("sreturnamt").Value
                End If
                ' avg2 is shown only by the Sales Return Only branch, which requires qty2 to be
                ' non-zero.
                avg2 = amt2 / qty2
                If IsDBNull(RsReg.Fields("sreturngst").Value) = False Then 'sgst2
                    sgst2 = RsReg.Fields("sreturngst").Value
                End If
                If IsDBNull(RsReg.Fields("sreturncount").Value) = False Then
                    sreturncount = RsReg.Fields("sreturncount").Value
                End If

                'Nett qty,amt,gst,counts
                amt3 = qty1 + qty2
                amt4 = amt1 + amt2
                ' avg4 is net amount over net quantity. It is shown only in the two branches that
                ' require amt3 (net quantity) to be non-zero. For example, qty1 -10 and qty2 2
                ' give amt3 -8, which is displayed as 8 after the later sign flip.
                avg4 = amt4 / amt3
                sgst4 = sgst1 + sgst2
                ' The net voucher count subtracts the return count from the sale count, whereas
                ' the net quantity and net amount add the two sides.
                salecount2 = salecount - sreturncount

                'Sales only
                If ReportFilters(9) = "Sales Only" Then
                    ' Sales Only rows appear only when both sale quantity and sale amount are
                    ' non-zero, so groups that have only returns are skipped.
                    If qty1 <> 0 And amt1 <> 0 Then

                        ' cnt is both the cell index and the column index. For example, with
                        ' HSN/unit, amount, tax and count on and MRP off, the cells are name 0,
                        ' HSN 1, unit 2, qty 3, amount 4, tax 5, total 6, average 7 and count 8,
                        ' matching the columns added above.
                        BnkRcp(cnt) = itname1
                        cnt = cnt + 1
                        If ReportFilters(13) = "Y" Then
                            BnkRcp(cnt) = hsncode2
                            cnt = cnt + 1
                            BnkRcp(cnt) = munit1
                            cnt = cnt + 1
                        End If
                        ' The quantity is shown and totalled with its sign flipped, rounded to
                        ' objInventorySetting.QtyDecimal places.
                        BnkRcp(cnt) = FormatDecimal(qty1 * (-1), objInventorySetting.QtyDecimal)
                        ' Each footer slot sits at the same index as its cell. A blank slot starts
                        ' at 0; the stored text is then parsed with CDbl, the value is added, and
                        ' the sum is formatted back, so the footer holds running totals as
                        ' strings. For example, "12.50" plus 3.25 becomes "15.75" at two places.
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (qty1 * (-1)), objInventorySetting.QtyDecimal)
                        cnt = cnt + 1
                        If ReportFilters(5) = "Y" Then
                            ' amt1 was already negated in the query, so this second flip displays
                            ' the plain SUM(V45) of the sale vouchers.
                            BnkRcp(cnt) = FormatDecimal(amt1 * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt1 * (-1)), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                        End If
                        If ReportFilters(8) = "Y" Then

                            BnkRcp(cnt) = FormatDecimal(sgst1 * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (sgst1 * (-1)), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                            ' The total is amount plus tax, with the sign flipped like the other
                            ' sale cells; for example, amt1 -100 and sgst1 -18 display 118.
                            BnkRcp(cnt) = FormatDecimal((amt1 + sgst1) * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + ((amt1 + sgst1) * (-1)), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                        End If
                        ' The average cell and the voucher count cell are never added into
                        ' Throw_Total_Footer by this method.
                        If ReportFilters(5) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(avg1, DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                        End If
                        ' This layout shows sale MRP only (mrp1). The net mrp is used by the Net
                        ' Sale and combined layouts.
                        If ReportFilters(12) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(mrp1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (mrp1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1

                        End If

                        If ReportFilters(10) = "Y" Then

                            BnkRcp(cnt) = salecount
                            cnt = cnt + 1
                        End If
                        Call FillListVw(MastList, BnkRcp, 0, 1, 1, 1, 0)
                        ' ListViewItem built from a string array takes the first entry (the group
                        ' name) as the item text and the remaining entries as subitems.
                        Dim objItemX As New ListViewItem(BnkRcp)
                        ' Tag fields, each ended by ";": a fixed report key, "GROUP", the group
                        ' name from the current record, and fixed placeholders. The lines after
                        ' this append the MC choice ("ONE" with ReportFilters(1), or "ALL"),
                        ' "Date-Wise", both dates, and filters 5, 8, 10, 9 and 6.
                        objItemX.Tag = "SalesItemWiseStandardDateVoucherWise;" & "GROUP;" & RsReg.Fields("pgroup").Value & ";" & "" & ";" & "All" & ";" & "" & ";" & "" & ";"
                        If ReportFilters(0) = "Y" Then
                            objItemX.Tag = objItemX.Tag & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";"
                        Else
                            objItemX.Tag = objItemX.Tag & "ALL" & ";" & "" & ";" & "" & ";"
                        End If
                        ' The same Tag field order is built in all four branches, so a change to
                        ' it must be repeated in each one.
                        objItemX.Tag = objItemX.Tag & "Date-Wise" & ";;" & ReportFilters(2) & ";;" & ReportFilters(3) & ";" & "Name" & ";" & "Main" & ";" & ReportFilters(5) & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(9) & ";" & ReportFilters(6) & ";"
                        MastList.Items.Add(objItemX)
                    End If
                ElseIf ReportFilters(9) = "Sales Return Only" Then

                    ' Return rows need a non-zero return quantity and amount. Their values are
                    ' shown without a sign flip, because the query leaves the return sums
                    ' unnegated.
                    If qty2 <> 0 And amt2 <> 0 Then

                        BnkRcp(cnt) = itname1
                        cnt = cnt + 1
                        If ReportFilters(13) = "Y" Then
                            BnkRcp(cnt) = hsncode2
                            cnt = cnt + 1
                            BnkRcp(cnt) = munit1
                            cnt = cnt + 1
                        End If
                        BnkRcp(cnt) = FormatDecimal(qty2, objInventorySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (qty2), objInventorySetting.QtyDecimal)
                        cnt = cnt + 1
                        If ReportFilters(5) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(amt2, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt2), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(sgst2, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (sgst2), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                            BnkRcp(cnt) = FormatDecimal(amt2 + sgst2, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt2 + sgst2), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            ' In this layout the return average and the MRP cell and total use a
                            ' fixed 2 places rather than CurrencyDecimalPlace.
                            BnkRcp(cnt) = FormatDecimal(avg2, 2)
                            cnt = cnt + 1
                        End If
                        If ReportFilters(12) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(mrp2, 2)

                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (mrp2), 2)
                            cnt = cnt + 1
                        End If

                        If ReportFilters(10) = "Y" Then

                            ' A Double stored into the string buffer through implicit conversion.
                            BnkRcp(cnt) = sreturncount

                            cnt = cnt + 1
                        End If


                        Call FillListVw(MastList, BnkRcp, 0, 1, 1, 1, 0)
                        Dim objItemX As New ListViewItem(BnkRcp)
                        objItemX.Tag = "SalesItemWiseStandardDateVoucherWise;" & "GROUP;" & RsReg.Fields("pgroup").Value & ";" & "" & ";" & "All" & ";" & "" & ";" & "" & ";"
                        If ReportFilters(0) = "Y" Then
                            objItemX.Tag = objItemX.Tag & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";"
                        Else
                            objItemX.Tag = objItemX.Tag & "ALL" & ";" & "" & ";" & "" & ";"
                        End If
                        objItemX.Tag = objItemX.Tag & "Date-Wise" & ";;" & ReportFilters(2) & ";;" & ReportFilters(3) & ";" & "Name" & ";" & "Main" & ";" & ReportFilters(5) & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(9) & ";" & ReportFilters(6) & ";"
                        MastList.Items.Add(objItemX)
                    End If
                ElseIf ReportFilters(9) = "Net Sale" Then
                    'For Net Sale

                    If amt3 <> 0 And amt4 <> 0 Then

                        ' Net Sale rows need both net quantity and net amount to be non-zero, so a
                        ' group whose returns exactly cancel its sales is left out.
                        BnkRcp(cnt) = itname1
                        cnt = cnt + 1
                        If ReportFilters(13) = "Y" Then
                            BnkRcp(cnt) = hsncode2
                            cnt = cnt + 1
                            BnkRcp(cnt) = munit1
                            cnt = cnt + 1
                        End If
                        ' In this layout every net figure, including the quantity, is rounded to a
                        ' fixed 2 places.
                        BnkRcp(cnt) = FormatDecimal(amt3 * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt3 * (-1)), 2)
                        cnt = cnt + 1
                        If ReportFilters(5) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(amt4 * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt4 * (-1)), 2)
                            cnt = cnt + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(sgst4 * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (sgst4 * (-1)), 2)
                            cnt = cnt + 1
                            BnkRcp(cnt) = FormatDecimal((amt4 + sgst4) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + ((amt4 + sgst4) * (-1)), 2)
                            cnt = cnt + 1
                        End If

                        If ReportFilters(5) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(avg4, 2)
                            cnt = cnt + 1
                        End If
                        If ReportFilters(12) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(mrp, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (mrp), 2)
                            cnt = cnt + 1
                        End If
                        If ReportFilters(10) = "Y" Then

                            BnkRcp(cnt) = salecount2
                            cnt = cnt + 1
                        End If


                        Call FillListVw(MastList, BnkRcp, 0, 1, 1, 1, 0)
                        Dim objItemX As New ListViewItem(BnkRcp)
                        objItemX.Tag = "SalesItemWiseStandardDateVoucherWise;" & "GROUP;" & RsReg.Fields("pgroup").Value & ";" & "" & ";" & "All" & ";" & "" & ";" & "" & ";"
                        If ReportFilters(0) = "Y" Then
                            objItemX.Tag = objItemX.Tag & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";"
                        Else
                            objItemX.Tag = objItemX.Tag & "ALL" & ";" & "" & ";" & "" & ";"
                        End If
                        objItemX.Tag = objItemX.Tag & "Date-Wise" & ";;" & ReportFilters(2) & ";;" & ReportFilters(3) & ";" & "Name" & ";" & "Main" & ";" & ReportFilters(5) & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(9) & ";" & ReportFilters(6) & ";"
                        MastList.Items.Add(objItemX)
                    End If
                ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                    ' The combined layout uses the net tests, so a group appears only when its net
                    ' quantity and net amount are both non-zero, even when its separate sale and
                    ' return figures are not zero.
                    If amt3 <> 0 And amt4 <> 0 Then

                        BnkRcp(cnt) = itname1
                        cnt = cnt + 1
                        If ReportFilters(13) = "Y" Then
                            BnkRcp(cnt) = hsncode2
                            cnt = cnt + 1
                            BnkRcp(cnt) = munit1
                            cnt = cnt + 1
                        End If
                        ' Three quantity cells follow in order: sale (flipped), return (as
                        ' stored), and net (flipped). For example, qty1 -10 and qty2 2 give 10, 2
                        ' and 8.
                        BnkRcp(cnt) = FormatDecimal(qty1 * (-1), objInventorySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (qty1 * (-1)), objInventorySetting.QtyDecimal)
                        cnt = cnt + 1
                        BnkRcp(cnt) = FormatDecimal(qty2, objInventorySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (qty2), objInventorySetting.QtyDecimal)
                        cnt = cnt + 1
                        ' Here the net quantity is rounded to QtyDecimal, whereas the Net Sale
                        ' branch rounds it to 2 places.
                        BnkRcp(cnt) = FormatDecimal(amt3 * (-1), objInventorySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt3 * (-1)), objInventorySetting.QtyDecimal)
                        cnt = cnt + 1

                        If ReportFilters(5) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(amt1 * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt1 * (-1)), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                            BnkRcp(cnt) = FormatDecimal(amt2, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt2), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                            ' The tax and total cells that follow use the net tax sgst4 and the
                            ' net amount amt4, not the sale-only values.
                            BnkRcp(cnt) = FormatDecimal(amt4 * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (amt4 * (-1)), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1

                        End If

                        If ReportFilters(8) = "Y" Then

                            BnkRcp(cnt) = FormatDecimal(sgst4 * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (sgst4 * (-1)), 2)
                            cnt = cnt + 1
                            BnkRcp(cnt) = FormatDecimal((amt4 + sgst4) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + ((amt4 + sgst4) * (-1)), 2)
                            cnt = cnt + 1
                        End If


                        If ReportFilters(5) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(avg4, 2)
                            cnt = cnt + 1
                        End If

                        If ReportFilters(12) = "Y" Then
                            BnkRcp(cnt) = FormatDecimal(mrp, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + (mrp), DefaultInfoSettings.CurrencyDecimalPlace)
                            cnt = cnt + 1
                        End If
                        If ReportFilters(10) = "Y" Then

                            ' Two count cells, sale then return, matching the two count columns
                            ' added for this layout.
                            BnkRcp(cnt) = salecount
                            cnt = cnt + 1
                            BnkRcp(cnt) = sreturncount
                            cnt = cnt + 1
                        End If

                        Call FillListVw(MastList, BnkRcp, 0, 1, 1, 1, 0)
                        Dim objItemX As New ListViewItem(BnkRcp)
                        objItemX.Tag = "SalesItemWiseStandardDateVoucherWise;" & "GROUP;" & RsReg.Fields("pgroup").Value & ";" & "" & ";" & "All" & ";" & "" & ";" & "" & ";"
                        If ReportFilters(0) = "Y" Then
                            objItemX.Tag = objItemX.Tag & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";"
                        Else
                            objItemX.Tag = objItemX.Tag & "ALL" & ";" & "" & ";" & "" & ";"
                        End If
                        objItemX.Tag = objItemX.Tag & "Date-Wise" & ";;" & ReportFilters(2) & ";;" & ReportFilters(3) & ";" & "Name" & ";" & "Main" & ";" & ReportFilters(5) & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(9) & ";" & ReportFilters(6) & ";"
                        MastList.Items.Add(objItemX)
                    End If

                End If
                ' The recordset advances after every record, whether or not a row was added for
                ' it.
                RsReg.MoveNext()

            End While

            ' SetTotalline receives the accumulated footer array, and its return value replaces
            ' that array. This step is reached only when the loop ends without an abort.
            Throw_Total_Footer = SetTotalline(MastList, Throw_Total_Footer)

            MastList.EndUpdate()
            ' After a completed build, both shared flags get the same values that the refresh
            ' branch sets.
            ModuleERP.ErpState.tmpentercnt = True
            ModuleERP.ErpState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
