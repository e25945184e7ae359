' Builds a purchase analysis for one party with one ListView row per item group: group name,
' quantities, amounts with average price, GST and voucher counts, with the columns chosen by
' ReportFilters. Groups come from master1, each group's items are looked up, and one aggregate
' query per item against tran1 and tran2 is summed into per-group accumulators. Cells are written
' in the order the columns were added, and Throw_Total_Footer keeps a running total per column
' index. AppGlobals.reportAbort stops the group loop, and RefreshReport with ReportReload decides
' whether anything is rebuilt.
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 the Y or N material-center switch, 2
    ''' material-center name, 3 and 4 start and end dates, 5 the mode text, 6 the group-name SQL
    ''' expression, 7 the show-all-groups switch, and 8 amounts, 9 GST and 10 voucher counts, each Y
    ''' to enable. Entries 11 to 13 are only copied into row tags, so the list needs at least 14
    ''' entries. Throw_Total_Footer is indexed like the row cells, up to index 12.
    ''' </summary>
    Sub loadPurchaseOnePartyAllItemGroups(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose how the header dates are
        ' written.
        Const conMasterDb As String = CompanyDateTypeAD
        ' One-based count of groups reached, used only for the progress bar.
        Dim ReportCounter As Long
        ' Only a refresh request after a completed build (checkbox ticked and ReportReload already
        ' True) takes this short branch. Nothing is queried and the grid is left as it is, and the
        ' shared tail at the end of the method then repeats the same flag and progress-bar steps.
        ' Any other call rebuilds the grid.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' reportAbort is the flag the group loop polls before each group, so setting it here
            ' ends any such loop at its next check.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building, so the next call with RefreshReport ticked goes to the short
            ' branch above instead of running the queries again. The caller sees this change
            ' through the ByRef parameter.
            ReportReload = True
            LableHading.Text = "One Party - All Item Group Purchase Analysis"
            ' Both items and columns are cleared because the column set depends on the mode and
            ' the three Y flags, which may differ from the last run. Refresh repaints the emptied
            ' list before the slower work starts.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' FormatLabel receives all header and footer labels and the footer array before
            ' anything is written. The header texts below are assigned after it, so they replace
            ' whatever it puts in those labels.
            FormatLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Account Name  : " & ReportFilters(0)
            ' Lbl_Header4 is written only when the material-center switch is Y; with N it keeps
            ' whatever FormatLabel left there.
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "Material Center : " & ReportFilters(2)
            End If
            ' When the company date type equals conMasterDb, the dates go through FormatDateShort.
            ' Any other type parses them with CDate and prints them as two-digit day, two-digit
            ' month and four-digit year, separated by dashes.
            If AppGlobals.Comp_CompanyDateType = conMasterDb Then
                Lbl_Header3.Text = "Date From : " + FormatDateShort(ReportFilters(3)) + " To : " + FormatDateShort(ReportFilters(4))
            Else
                Lbl_Header3.Text = "Date From : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' Column order is fixed: group, unit, quantities, amounts with average price, GST,
            ' then voucher counts. Both row-building branches below fill PrdctArr in exactly this
            ' order, so a column added or moved here needs the same change in both. The widest
            ' case, Purchase And Purchase Return with flags 8, 9 and 10 all Y, gives 2 + 3 + 4 + 2
            ' + 2 = 13 columns. Nett Purchase with all flags gives 2 + 1 + 2 + 2 + 2 = 9.
            MastList.Columns.Add("Group", 240, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            ' The mode is matched by exact text against four values. A value matching none adds no
            ' further columns, and the rows then carry only the group name and Unit.
            If ReportFilters(5) = "Nett Purchase" Then
                ' Nett Purchase shows a single quantity column, the net figure over both voucher
                ' types.
                MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            End If
            ' Amount columns need ReportFilters(8) = Y. Every mode ends its amounts with an Avg
            ' Price column, which the rows fill with an amount divided by a quantity.
            If ReportFilters(8) = "Y" Then
                If ReportFilters(5) = "Nett Purchase" Then
                    MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    ' The combined mode shows purchase, return and net amounts before the average.
                    MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If
            End If
            ' GST columns need ReportFilters(9) = Y. Both Nett Purchase and the combined mode show
            ' purchase-side and return-side GST separately; each single mode shows only its own
            ' side.
            If ReportFilters(9) = "Y" Then
                If ReportFilters(5) = "Nett Purchase" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Voucher-count columns need ReportFilters(10) = Y and are 60 wide. They are always
            ' the last cells of a row.
            If ReportFilters(10) = "Y" Then
                If ReportFilters(5) = "Nett Purchase" Then
                    MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
                End If
            End If
            ' Details view is what makes the columns visible; grid lines and full-row selection
            ' only affect appearance and selection.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called only once every column for this mode is in place, under the fixed key
            ' PurchaseOnePartyAllItemGroups, so it sees the complete column set.
            loadLVLayout("PurchaseOnePartyAllItemGroups", MastList)
            ' Holds one row's cells. Fourteen slots cover the widest layout of 13 columns. The
            ' whole array is handed to ListViewItem, so slots past the last column become subitems
            ' with empty text.
            Dim PrdctArr(13) As String
            Dim Item As ListViewItem
            Dim iGroup As String
            ' ReportFilters(6) is inserted verbatim as an SQL expression, both as the Groupname
            ' value and as the ORDER BY key, so groups appear sorted by the same text shown in the
            ' first column. Only master1 rows with mastertype 5 are read, and each one's code is
            ' used below to find its items.
            iGroup = "select (" & ReportFilters(6) & ") as Groupname,code from master1 where mastertype=5 order by " & ReportFilters(6) & ""
            Dim Rs As New ADODB.Recordset
            ' SalesQty receives the net quantity over both voucher types (alias nettsaleqty).
            ' PurchaseQty receives the vchtype 2 quantity (saleqty), and PurchaseRtnQty the
            ' vchtype 10 quantity (srtnqty).
            Dim SalesQty As Double
            Dim PurchaseQty As Double
            Dim PurchaseRtnQty As Double

            ' SalesVch receives the distinct-voucher count for vchtype 2 (salevch) and SalesRtnVch
            ' the count for vchtype 10 (srtnvch), both summed over the group's items.
            Dim SalesVch As Double
            Dim SalesRtnVch As Double

            ' GrandAmt1 to GrandAmt3 sum v3 for vchtype 2, vchtype 10 and both together. GrandAmt4
            ' and GrandAmt5 sum v15 + v16 + v17 for vchtype 2 and vchtype 10.
            Dim GrandAmt1 As Double
            Dim GrandAmt2 As Double
            Dim GrandAmt3 As Double
            Dim GrandAmt4 As Double
            Dim GrandAmt5 As Double
            ' Points to the next free cell of PrdctArr and, in step with it, to the
            ' Throw_Total_Footer entry that receives the same value.
            Dim recCount As Integer
            Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(iGroup, 1)
            ReportCounter = 1
            ' Produces at most one row per group. reportAbort is checked before each group and is
            ' never cleared here. Since every call ends by setting it True, it must be False again
            ' when a build starts, or the loop ends before the first group and the grid stays
            ' empty.
            While Rs.EOF <> True
                If AppGlobals.reportAbort Then Exit While
                ' Progress is the share of groups reached: with 4 groups the bar shows 25, 50, 75
                ' and 100. ReportCounter starts at 1 and is raised after the value is set, so the
                ' first group already counts as reached.
                PrgressBar.Value = CInt((ReportCounter / Rs.RecordCount) * 100)
                ReportCounter = ReportCounter + 1
                ' Every accumulator is zeroed per group so each row holds only its own group's
                ' figures. Without this, totals would roll from one group into the next.
                SalesVch = 0
                SalesRtnVch = 0
                PurchaseQty = 0
                PurchaseRtnQty = 0
                SalesQty = 0
                GrandAmt1 = 0
                GrandAmt2 = 0
                GrandAmt3 = 0
                GrandAmt4 = 0
                GrandAmt5 = 0
                recCount = 0
                Dim iitem As String
                ' Items are master1 rows with mastertype 6 whose parentgrp equals the group's
                ' code, which is inserted straight into the IN list.
                iitem = "select code from master1 where mastertype=6 and parentgrp in (" & Rs.Fields("code").Value & ")"
                Dim Rsitem As New ADODB.Recordset
                Rsitem = AppGlobals.QueryExecutor.RunSqlQueryReturn(iitem, 1)
                ' For each item, one query is built and run, and its results are added into the
                ' group accumulators. A group with no items keeps all zeros.
                While Rsitem.EOF <> True
                    Dim iSaleQty As String
                    ' The SELECT holds ten scalar subqueries. Each keeps this item's tran2 lines
                    ' whose vchcode appears in tran1 for the party code in v1, the voucher type,
                    ' and the inclusive range from ReportFilters(3) to ReportFilters(4). The party
                    ' code comes from MasterName2Code applied to the party name. This first
                    ' subquery counts distinct vchcode values of vchtype 2, so an item on three
                    ' lines of one voucher counts that voucher once.
                    iSaleQty = "select DISTINCT mastercode1 " & _
                    ",(select count(vchcode) FROM (SELECT DISTINCT vchcode " & _
                    " FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (2) and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ") "
                    ' With the switch at Y, the mastercode2 condition goes inside the tran2 part
                    ' before the parentheses and alias are closed; with N, the pieces are closed
                    ' without it. The derived-table name and column alias are part of both closing
                    ' strings. Both branches must spell the alias identically, because the reads
                    ' below look it up by name.
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as m ) as salevch"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as m ) as salevch"
                    End If

                    ' Same distinct-voucher count for vchtype 10, read back as srtnvch.
                    iSaleQty += ",(select count(vchcode) FROM (SELECT DISTINCT vchcode " & _
                    " FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (10)  and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ") "
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as v ) as srtnvch"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as v ) as srtnvch"
                    End If

                    ' Quantity is the sum of v145 over trantype 1 lines. The vchtype 2 sum is read
                    ' back as saleqty and becomes PurchaseQty.
                    iSaleQty += ",(select sum(v145) FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and trantype=1 and vchtype=2  and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (2)  and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleqty"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as saleqty"
                    End If

                    ' The vchtype 10 quantity, read back as srtnqty, becomes PurchaseRtnQty.
                    iSaleQty += ",(select sum(v145) FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (10) and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ") "
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnqty"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as srtnqty"
                    End If
                    ' Net quantity sums v145 over vchtype 2 and 10 in one pass, so the stored
                    ' signs decide how the two sides offset before the result is turned positive
                    ' below.
                    iSaleQty += ",(select sum(v145) FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (2,10) and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ")"

                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleqty"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as nettsaleqty"
                    End If

                    ' Amounts sum v3 over trantype 1 lines, with one subquery per voucher type and
                    ' one for both together.
                    iSaleQty += ",(select sum(v3) FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (2) and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ")"

                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleamt"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as saleamt"
                    End If

                    iSaleQty += ",(select sum(v3) FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (10) and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnamt"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as srtnamt"
                    End If
                    ' Net amount over both voucher types together, read back as nettsaleamt; it
                    ' feeds GrandAmt3 and the Nett Purchase average.
                    iSaleQty += ",(select sum(v3) FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (2,10) and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleamt"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as nettsaleamt"
                    End If

                    ' GST is v15 + v16 + v17 per line. Under SQL arithmetic, a line where any of
                    ' the three is NULL yields NULL, and SUM skips it.
                    iSaleQty += ",(select sum(v15+v16+v17) FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (2) and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as salegstamt"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as salegstamt"
                    End If

                    ' Return-side GST, read back as srtngstamt, feeds GrandAmt5.
                    iSaleQty += ",(select sum(v15+v16+v17) FROM tran2 " & _
                    " WHERE mastercode1 in (" & Rsitem.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (10) and dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtngstamt"
                    ElseIf ReportFilters(1) = "N" Then
                        iSaleQty += ") as srtngstamt"
                    End If

                    ' The outer FROM takes this item's trantype 1 lines of vchtype 2 or 10 dated
                    ' in range, using tran2's own dated column. DISTINCT mastercode1 collapses
                    ' them to one row, since the IN list holds a single code. An item with no such
                    ' lines returns no row and adds nothing. The outer part has no party
                    ' condition, so an item with lines only for other parties still returns a row
                    ' whose party-filtered subqueries come back NULL or zero.
                    iSaleQty += " FROM tran2 as t " & _
                    " WHERE t.mastercode1 in (" & Rsitem.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (2,10)  and t.dated >= " & FormatDate2String(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & FormatDate2String(CDate(ReportFilters(4)), 0, False) & ""
                    ' The material-center condition is applied to the outer row as well, on
                    ' t.mastercode2.
                    If ReportFilters(1) = "Y" Then
                        iSaleQty += " and t.mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")"
                    End If
                    Dim rssales As New ADODB.Recordset
                    rssales = AppGlobals.QueryExecutor.RunSqlQueryReturn(iSaleQty, 1)
                    ' Returns one row or none. Each field is checked for DBNull first, so a
                    ' subquery with no matching lines adds nothing.
                    While rssales.EOF <> True
                        If IsDBNull(rssales.Fields("salevch").Value) <> True Then SalesVch = SalesVch + rssales.Fields("salevch").Value
                        If IsDBNull(rssales.Fields("srtnvch").Value) <> True Then SalesRtnVch = SalesRtnVch + rssales.Fields("srtnvch").Value
                        ' Quantities are made positive before they are added: a saleqty of -12.5
                        ' adds 12.5, whatever sign v145 is stored with.
                        If IsDBNull(rssales.Fields("saleqty").Value) <> True Then
                            If rssales.Fields("saleqty").Value < 0 Then
                                PurchaseQty = PurchaseQty + (rssales.Fields("saleqty").Value * -1)
                            Else
                                PurchaseQty = PurchaseQty + rssales.Fields("saleqty").Value
                            End If

                        End If

                        If IsDBNull(rssales.Fields("srtnqty").Value) <> True Then
                            If rssales.Fields("srtnqty").Value < 0 Then
                                PurchaseRtnQty = PurchaseRtnQty + (rssales.Fields("srtnqty").Value * -1)
                            Else
                                PurchaseRtnQty = PurchaseRtnQty + rssales.Fields("srtnqty").Value
                            End If

                        End If
                        ' The net quantity is made positive per item, not per group, so items with
                        ' net -10 and +4 give a group SalesQty of 14, not 6.
                        If IsDBNull(rssales.Fields("nettsaleqty").Value) <> True Then
                            If rssales.Fields("nettsaleqty").Value < 0 Then
                                SalesQty = SalesQty + (rssales.Fields("nettsaleqty").Value * -1)
                            Else
                                SalesQty = SalesQty + rssales.Fields("nettsaleqty").Value
                            End If

                        End If

                        ' Amounts and GST are added with the sign they have in the result, unlike
                        ' the quantities above.
                        If IsDBNull(rssales.Fields("saleamt").Value) <> True Then GrandAmt1 = GrandAmt1 + rssales.Fields("saleamt").Value
                        If IsDBNull(rssales.Fields("srtnamt").Value) <> True Then GrandAmt2 = GrandAmt2 + rssales.Fields("srtnamt").Value
                        If IsDBNull(rssales.Fields("nettsaleamt").Value) <> True Then GrandAmt3 = GrandAmt3 + rssales.Fields("nettsaleamt").Value
                        If IsDBNull(rssales.Fields("salegstamt").Value) <> True Then GrandAmt4 = GrandAmt4 + rssales.Fields("salegstamt").Value
                        If IsDBNull(rssales.Fields("srtngstamt").Value) <> True Then GrandAmt5 = GrandAmt5 + rssales.Fields("srtngstamt").Value
                        ' Moves past the item's result row; this loop runs once or not at all.
                        rssales.MoveNext()
                    End While
                    ' The group's row is built only after every item has been summed.
                    Rsitem.MoveNext()
                End While

                ' All 14 cells are blanked for each group, so no row shows values left from the
                ' previous group.
                PrdctArr(0) = ""
                PrdctArr(1) = ""
                PrdctArr(2) = ""
                PrdctArr(3) = ""
                PrdctArr(4) = ""
                PrdctArr(5) = ""
                PrdctArr(6) = ""
                PrdctArr(7) = ""
                PrdctArr(8) = ""
                PrdctArr(9) = ""
                PrdctArr(10) = ""
                PrdctArr(11) = ""
                PrdctArr(12) = ""
                PrdctArr(13) = ""

                ' With ReportFilters(7) = Y, every group gets a row, zeros included. Otherwise the
                ' Else branch lists only groups with a non-zero purchase or return quantity. Both
                ' branches lay out cells and update footer totals identically and have to be kept
                ' in step.
                If ReportFilters(7) = "Y" Then
                    ' Cell 0 is the group name and cell 1 the fixed text Unit, leaving recCount at
                    ' 2, the first quantity column.
                    PrdctArr(recCount) = Rs.Fields("Groupname").Value
                    recCount = recCount + 1
                    PrdctArr(recCount) = "Unit"
                    recCount = recCount + 1

                    If ReportFilters(5) = "Nett Purchase" Then
                        PrdctArr(recCount) = formatCurrency(SalesQty, 2)
                        ' Footer totals are kept as text per column index. An empty entry is
                        ' seeded with 0, then the old total plus this row's value is stored,
                        ' formatted to two decimals by formatCurrency. Rows of 10 and 2.5 leave
                        ' 12.5, formatted, in that entry.
                        If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                        Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesQty, 2)
                        recCount = recCount + 1

                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        ' The combined mode fills cells 2, 3 and 4 with purchase, return and net
                        ' quantity, matching its three quantity columns.
                        PrdctArr(recCount) = formatCurrency(PurchaseQty, 2)
                        If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                        Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + PurchaseQty, 2)
                        recCount = recCount + 1

                        PrdctArr(recCount) = formatCurrency(PurchaseRtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                        Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + PurchaseRtnQty, 2)
                        recCount = recCount + 1

                        PrdctArr(recCount) = formatCurrency(SalesQty, 2)
                        If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                        Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesQty, 2)
                        recCount = recCount + 1

                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        PrdctArr(recCount) = formatCurrency(PurchaseQty, 2)
                        If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                        Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + PurchaseQty, 2)
                        recCount = recCount + 1

                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        PrdctArr(recCount) = formatCurrency(PurchaseRtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                        Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + PurchaseRtnQty, 2)
                        recCount = recCount + 1

                    End If

                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            ' Nett Purchase shows the net amount (GrandAmt3) and divides it by the
                            ' net quantity for the average.
                            PrdctArr(recCount) = formatCurrency(GrandAmt3, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt3, 2)
                            recCount = recCount + 1

                            ' Average price is amount over quantity: a net amount of 1500 over a
                            ' net quantity of 30 gives 50. A zero quantity writes 0 instead, since
                            ' Double division by zero yields infinity or NaN rather than an error.
                            ' The footer entry adds up the rows' averages: rows of 50 and 40 leave
                            ' 90 there.
                            If SalesQty <> 0 Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt3 / SalesQty, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + (GrandAmt3 / SalesQty), 2)
                                recCount = recCount + 1
                            Else
                                PrdctArr(recCount) = formatCurrency(0, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + 0, 2)
                                recCount = recCount + 1
                            End If

                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            ' Combined mode writes purchase amount, return amount, net amount,
                            ' then the net average, in the order of its four amount columns.
                            PrdctArr(recCount) = formatCurrency(GrandAmt1, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt1, 2)
                            recCount = recCount + 1

                            PrdctArr(recCount) = formatCurrency(GrandAmt2, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt2, 2)
                            recCount = recCount + 1

                            PrdctArr(recCount) = formatCurrency(GrandAmt3, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt3, 2)
                            recCount = recCount + 1

                            If SalesQty <> 0 Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt3 / SalesQty, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + (GrandAmt3 / SalesQty), 2)
                                recCount = recCount + 1
                            Else
                                PrdctArr(recCount) = formatCurrency(0, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + 0, 2)
                                recCount = recCount + 1
                            End If

                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            PrdctArr(recCount) = formatCurrency(GrandAmt1, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt1, 2)
                            recCount = recCount + 1

                            ' Purchase Only averages the purchase amount over the purchase
                            ' quantity; Purchase Return Only below uses the return amount and
                            ' quantity.
                            If PurchaseQty <> 0 Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt1 / PurchaseQty, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + (GrandAmt1 / PurchaseQty), 2)
                                recCount = recCount + 1
                            Else
                                PrdctArr(recCount) = formatCurrency(0, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + 0, 2)
                                recCount = recCount + 1
                            End If

                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            PrdctArr(recCount) = formatCurrency(GrandAmt2, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt2, 2)
                            recCount = recCount + 1

                            If PurchaseRtnQty <> 0 Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt2 / PurchaseRtnQty, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + (GrandAmt2 / PurchaseRtnQty), 2)
                                recCount = recCount + 1
                            Else
                                PrdctArr(recCount) = formatCurrency(0, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + 0, 2)
                                recCount = recCount + 1
                            End If

                        End If
                    End If


                    ' GST cells start wherever the previous block left recCount. In Purchase Only
                    ' with amounts off, the purchase GST lands in cell 3, right after the single
                    ' quantity, matching the column order set up earlier.
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            ' Nett Purchase and the combined mode both write purchase-side GST,
                            ' then return-side GST.
                            PrdctArr(recCount) = formatCurrency(GrandAmt4, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt4, 2)
                            recCount = recCount + 1

                            PrdctArr(recCount) = formatCurrency(GrandAmt5, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt5, 2)
                            recCount = recCount + 1

                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            PrdctArr(recCount) = formatCurrency(GrandAmt4, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt4, 2)
                            recCount = recCount + 1

                            PrdctArr(recCount) = formatCurrency(GrandAmt5, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt5, 2)
                            recCount = recCount + 1

                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            ' Purchase Only shows purchase-side GST only, and Purchase Return Only
                            ' below shows only the return side.
                            PrdctArr(recCount) = formatCurrency(GrandAmt4, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt4, 2)
                            recCount = recCount + 1

                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            PrdctArr(recCount) = formatCurrency(GrandAmt5, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt5, 2)
                            recCount = recCount + 1

                        End If
                    End If
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            ' Voucher counts are summed per item, so a voucher holding two items
                            ' of the same group counts twice for that group. They are formatted
                            ' with two decimals like the other cells.
                            PrdctArr(recCount) = formatCurrency(SalesVch, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesVch, 2)
                            recCount = recCount + 1

                            PrdctArr(recCount) = formatCurrency(SalesRtnVch, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesRtnVch, 2)

                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            PrdctArr(recCount) = formatCurrency(SalesVch, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesVch, 2)
                            recCount = recCount + 1

                            PrdctArr(recCount) = formatCurrency(SalesRtnVch, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesRtnVch, 2)

                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            PrdctArr(recCount) = formatCurrency(SalesVch, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesVch, 2)

                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            PrdctArr(recCount) = formatCurrency(SalesRtnVch, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesRtnVch, 2)

                        End If
                    End If

                    ' The first array entry becomes the item text and the rest become its
                    ' subitems.
                    Item = New ListViewItem(PrdctArr)
                    ' The Tag joins a report key, the group name and ReportFilters 0 to 13, each
                    ' followed by a semicolon. The row thus carries its group and the complete
                    ' filter set in one string.
                    Item.Tag = "PurchaseOnePartyGroupofItems;" & Rs.Fields("Groupname").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
                    MastList.Items.Add(Item)
                Else
                    ' A group with amounts or GST but zero purchase and return quantities is left
                    ' out here, and its figures are then missing from the footer totals too. The
                    ' test uses only PurchaseQty and PurchaseRtnQty, not SalesQty.
                    If PurchaseQty <> 0 Or PurchaseRtnQty <> 0 Then

                        ' From here, the cells are filled exactly as in the show-all branch above.
                        PrdctArr(recCount) = Rs.Fields("Groupname").Value
                        recCount = recCount + 1
                        PrdctArr(recCount) = "Unit"
                        recCount = recCount + 1

                        If ReportFilters(5) = "Nett Purchase" Then
                            PrdctArr(recCount) = formatCurrency(SalesQty, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesQty, 2)
                            recCount = recCount + 1

                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            PrdctArr(recCount) = formatCurrency(PurchaseQty, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + PurchaseQty, 2)
                            recCount = recCount + 1

                            PrdctArr(recCount) = formatCurrency(PurchaseRtnQty, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + PurchaseRtnQty, 2)
                            recCount = recCount + 1

                            PrdctArr(recCount) = formatCurrency(SalesQty, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesQty, 2)
                            recCount = recCount + 1

                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            PrdctArr(recCount) = formatCurrency(PurchaseQty, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + PurchaseQty, 2)
                            recCount = recCount + 1

                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            PrdctArr(recCount) = formatCurrency(PurchaseRtnQty, 2)
                            If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                            Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + PurchaseRtnQty, 2)
                            recCount = recCount + 1

                        End If

                        If ReportFilters(8) = "Y" Then
                            If ReportFilters(5) = "Nett Purchase" Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt3, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt3, 2)
                                recCount = recCount + 1

                                ' Same guard as in the show-all branch: a zero net quantity writes
                                ' 0 instead of dividing.
                                If SalesQty <> 0 Then
                                    PrdctArr(recCount) = formatCurrency(GrandAmt3 / SalesQty, 2)
                                    If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                    Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + (GrandAmt3 / SalesQty), 2)
                                    recCount = recCount + 1
                                Else
                                    PrdctArr(recCount) = formatCurrency(0, 2)
                                    If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                    Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + 0, 2)
                                    recCount = recCount + 1
                                End If

                            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt1, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt1, 2)
                                recCount = recCount + 1

                                PrdctArr(recCount) = formatCurrency(GrandAmt2, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt2, 2)
                                recCount = recCount + 1

                                PrdctArr(recCount) = formatCurrency(GrandAmt3, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt3, 2)
                                recCount = recCount + 1

                                If SalesQty <> 0 Then
                                    PrdctArr(recCount) = formatCurrency(GrandAmt3 / SalesQty, 2)
                                    If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                    Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + (GrandAmt3 / SalesQty), 2)
                                    recCount = recCount + 1
                                Else
                                    PrdctArr(recCount) = formatCurrency(0, 2)
                                    If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                    Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + 0, 2)
                                    recCount = recCount + 1
                                End If

                            ElseIf ReportFilters(5) = "Purchase Only" Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt1, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt1, 2)
                                recCount = recCount + 1

                                If PurchaseQty <> 0 Then
                                    PrdctArr(recCount) = formatCurrency(GrandAmt1 / PurchaseQty, 2)
                                    If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                    Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + (GrandAmt1 / PurchaseQty), 2)
                                    recCount = recCount + 1
                                Else
                                    PrdctArr(recCount) = formatCurrency(0, 2)
                                    If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                    Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + 0, 2)
                                    recCount = recCount + 1
                                End If

                            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt2, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt2, 2)
                                recCount = recCount + 1

                                If PurchaseRtnQty <> 0 Then
                                    PrdctArr(recCount) = formatCurrency(GrandAmt2 / PurchaseRtnQty, 2)
                                    If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                    Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + (GrandAmt2 / PurchaseRtnQty), 2)
                                    recCount = recCount + 1
                                Else
                                    PrdctArr(recCount) = formatCurrency(0, 2)
                                    If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                    Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + 0, 2)
                                    recCount = recCount + 1
                                End If

                            End If
                        End If

                        If ReportFilters(9) = "Y" Then
                            If ReportFilters(5) = "Nett Purchase" Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt4, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt4, 2)
                                recCount = recCount + 1

                                PrdctArr(recCount) = formatCurrency(GrandAmt5, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt5, 2)
                                recCount = recCount + 1

                            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt4, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt4, 2)
                                recCount = recCount + 1

                                PrdctArr(recCount) = formatCurrency(GrandAmt5, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt5, 2)
                                recCount = recCount + 1

                            ElseIf ReportFilters(5) = "Purchase Only" Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt4, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt4, 2)
                                recCount = recCount + 1

                            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                                PrdctArr(recCount) = formatCurrency(GrandAmt5, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + GrandAmt5, 2)
                                recCount = recCount + 1

                            End If
                        End If

                        ' Voucher cells come last. In the combined mode with every flag on, they
                        ' are cells 11 and 12, the final two of the 13 columns.
                        If ReportFilters(10) = "Y" Then
                            If ReportFilters(5) = "Nett Purchase" Then
                                PrdctArr(recCount) = formatCurrency(SalesVch, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesVch, 2)
                                recCount = recCount + 1

                                PrdctArr(recCount) = formatCurrency(SalesRtnVch, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesRtnVch, 2)

                            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                                PrdctArr(recCount) = formatCurrency(SalesVch, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesVch, 2)
                                recCount = recCount + 1

                                PrdctArr(recCount) = formatCurrency(SalesRtnVch, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesRtnVch, 2)

                            ElseIf ReportFilters(5) = "Purchase Only" Then
                                PrdctArr(recCount) = formatCurrency(SalesVch, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesVch, 2)

                            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                                PrdctArr(recCount) = formatCurrency(SalesRtnVch, 2)
                                If Len(Trim(Throw_Total_Footer(recCount))) = 0 Then Throw_Total_Footer(recCount) = 0
                                Throw_Total_Footer(recCount) = formatCurrency(Throw_Total_Footer(recCount) + SalesRtnVch, 2)

                            End If
                        End If

                        Item = New ListViewItem(PrdctArr)
                        Item.Tag = "PurchaseOnePartyGroupofItems;" & Rs.Fields("Groupname").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
                        MastList.Items.Add(Item)
                    End If
                End If
                ' Reached for listed and skipped groups alike, so every group is visited once.
                Rs.MoveNext()
            End While
        End If
        ' Runs after both branches: reportAbort is left True, the progress bar is hidden, and
        ' DoEvents lets the form repaint before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
