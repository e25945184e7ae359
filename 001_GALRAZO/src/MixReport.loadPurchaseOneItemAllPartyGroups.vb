' Builds a one-item purchase analysis in a ListView, with one row per parent account group and
' columns chosen by the report filters. Column headers are added first from ReportFilters(5),
' (12), (8) and (9), and the row-filling code later walks the same flags in the same order, so the
' Rnoc counter puts each value under its header. For each group found in tran1, it queries the
' group's accounts. For each account it runs one SQL statement of scalar subqueries over tran2 and
' adds the results into per-group totals. Each written cell is also added into Throw_Total_Footer
' at the same index, so the caller receives column totals, and the shared AppGlobals flags
' reportAbort and tmpentercnt are set True on both exit paths.
Partial Public Class MixReport

    Public Sub loadPurchaseOneItemAllPartyGroups(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When the refresh box is checked and a load has already run (ReportReload True from an
        ' earlier call), the method only resets the shared flags, hides the progress bar and
        ' returns, leaving the current list contents untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending messages so the hidden progress bar repaints
            ' before the early return.
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks that a load has happened. Because the flag is ByRef, the caller's variable keeps
        ' it, and a later call with RefreshReport checked takes the early exit above.
        ReportReload = True
        Dim myitem As ListViewItem


        LableHading.Text = "One Item - All Parties Purchase Analysis"
        ' Items and columns are both rebuilt on every run, since the column set depends on the
        ' current filters.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Editlblabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' ReportFilters(0) is the item name, shown here and looked up by
        ' MasterData.MasterName2Code in every query. ReportFilters(1) is the Y/N material-centre
        ' switch and ReportFilters(2) its name, shown only when the switch is Y.
        Lbl_Header2.Text = "Item Name  : " & ReportFilters(0)
        If ReportFilters(1) = "Y" Then
            Lbl_Header4.Text = "Material Center : " & ReportFilters(2)
        End If

        ' ReportFilters(3) and (4) are the from and to dates and must convert with CDate. The
        ' company's date type picks cvtdate for the special type and a fixed dd-MM-yyyy layout
        ' otherwise.
        If AppGlobals.Comp_CompanyDateType = AppGlobals.SpecialDateType Then
            Lbl_Header3.Text = "Date From : " & cvtdate(CDate(ReportFilters(3))) & " To : " & cvtdate(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If


        ' Column 0 is always the group name. The order of the column blocks below (quantity,
        ' amount with average, GST, voucher count) is the order in which the row code fills
        ' myitemarray, so a change in one place needs the same change in the other.
        MastList.Columns.Add("Group", 240, HorizontalAlignment.Left)

        ' ReportFilters(5) selects one of four modes by exact text. Any other text adds no
        ' quantity or amount columns here, and the GST and voucher blocks then fall to their
        ' two-column Else branches.
        If ReportFilters(5) = "Nett Purchase" Then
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
        ' ReportFilters(12) = Y adds amount columns followed by an Avg Price column; with Purchase
        ' And Purchase Return that is four columns.
        If ReportFilters(12) = "Y" Then
            If ReportFilters(5) = "Nett Purchase" Then
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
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
        ' ReportFilters(8) = Y adds GST columns: one for the two single-direction modes, two
        ' (purchase, then return) for every other mode.
        If ReportFilters(8) = "Y" Then
            If ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
            End If
        End If
        ' ReportFilters(9) = Y adds voucher-count columns, 60 wide, with the same one-or-two split
        ' as the GST block.
        If ReportFilters(9) = "Y" Then
            If ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            End If
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        reportComapny_Heading("PurchaseOneItemAllPartyGroups", MastList)
        ' Fourteen slots, 0 to 13. The widest layout, Purchase And Purchase Return with every
        ' option on, needs 1 + 3 + 4 + 2 + 2 = 12 cells, so the array has room for any
        ' combination.
        Dim myitemarray(13) As String
        ' Lists the parent group, as code and name, of every account v1 that appears on a tran1
        ' voucher of type 2 or 10, one row per group, sorted by name. The item filter is not
        ' applied here, so a group whose accounts never bought the item still appears, with
        ' all-zero totals.
        Dim SqlStr As String = "select pgrpode,pgrp from (select (select parentgrp from master1 where code in (tran1.v1) ) as pgrpode,(select name from master1 where code in (select parentgrp from master1 where code in (tran1.v1))) as pgrp from tran1 where vchtype in (2,10) ) as v group by pgrpode,pgrp order by pgrp"
        Dim rowPgroups As New ADODB.Recordset
        Dim Rnoc As Integer

        ' The returned RecordCount drives the progress percentage in the loop below.
        rowPgroups = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        ' Per-group accumulators. The Sale and Srtn names hold figures for voucher type 2 and type
        ' 10 respectively, which the columns label Purchase and Return.
        Dim Salevch, SrtnVch, SaleQty, Srtnqty, NettSaleQty, saleamt, salegstamt, srtngstamt, SrtnAmt, NettPurAmt As Double
        Dim Recoeditable As Boolean
        ' Starts at 1 so that the first group already shows a non-zero share of the bar.
        AppGlobals.ProgressCounter = 1
        Do While rowPgroups.EOF = False
            ' reportAbort is a shared flag. When it is True the group loop stops, and the rows
            ' added so far stay in the list.
            If AppGlobals.reportAbort Then Exit Do
            ' Percentage of groups reached: with 4 groups the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = (AppGlobals.ProgressCounter / rowPgroups.RecordCount) * 100
            AppGlobals.ProgressCounter += 1
            ' Totals restart for each group because each list row covers one group only;
            ' Throw_Total_Footer is what carries totals across groups.
            Salevch = 0 : SrtnVch = 0 : SaleQty = 0 : Srtnqty = 0 : NettSaleQty = 0 : saleamt = 0 : salegstamt = 0 : srtngstamt = 0 : SrtnAmt = 0 : NettPurAmt = 0
            ' Rnoc is the next cell to fill in myitemarray and also the matching index in
            ' Throw_Total_Footer.
            Rnoc = 0
            ' Distinct accounts on type 2 or 10 vouchers whose master record has this group as
            ' parent. The group code is concatenated directly into the IN list.
            Dim sql As String = "select v1 from tran1 where vchtype in (2,10) and v1 in (select code from master1 where parentgrp in (" & rowPgroups.Fields("pgrpode").Value & ")) group by v1"
            Dim rowaccounts As New ADODB.Recordset
            ' Each account returned here gets its own query below, so the number of statements
            ' grows with the number of accounts in the group.
            rowaccounts = QueryExecutor.RunSqlQueryReturn(sql, 1)
            Do Until rowaccounts.EOF = True

                ' One statement per account. Each selected column is a scalar subquery with its
                ' own filters on item code, voucher type, this account's vouchers and the date
                ' range, so the outer FROM only decides how many rows come back.
                Dim PartySql = ""
                PartySql = "select DISTINCT mastercode1 "
                PartySql &= ",(select count(vchcode) FROM (SELECT DISTINCT vchcode "
                ' Counts distinct type 2 voucher codes that carry the item and belong to this
                ' account within the date range. COUNT gives 0, not NULL, when none match.
                PartySql &= " FROM tran2 " &
                " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                        " vchtype in (2)" &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ") "

                ' ReportFilters(1) is expected to be Y or N, because each fragment's closing
                ' parentheses and alias are appended only in those two branches. With Y, the tran2
                ' lines are further limited to the chosen material centre's code.
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as m ) as salevch")
                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as m ) as salevch")
                End If
                ' The same distinct voucher count for type 10 vouchers.
                PartySql &= ",(select count(vchcode) FROM (SELECT DISTINCT vchcode "
                PartySql &= " FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (10) " &
                                       " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ") "


                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as v ) as srtnvch")
                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as v ) as srtnvch")

                End If

                ' Sums quantity field v145 over trantype 1 lines of type 2 vouchers. SUM gives
                ' NULL when nothing matches, which the reading loop skips.
                PartySql &= ",(select sum(v145) FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=2 " &
                " and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (2) " &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleqty")
                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as saleqty")

                End If

                ' The same quantity sum for type 10 vouchers.
                PartySql &= ",(select sum(v145) FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=10" &
                " and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (10)" &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ") "
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnqty")

                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as srtnqty")
                End If

                '*************** net sale Qty

                PartySql &= ",(select sum(v145) FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1" &
                " and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (2,10)" &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ")"
                ' The nett quantity is one sum across both voucher types. It is whatever the
                ' stored v145 values add up to, not Purchase minus Return computed here.
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleqty")
                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as nettsaleqty")
                End If

                '*******sale Amt
                PartySql &= ",(select sum(v3) FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=2" &
                " and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (2)" &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ")"
                ' Amount field v3 for type 2 lines. The next fragments give the type 10 amount and
                ' the combined amount in the same way.
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleamt")
                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as saleamt")
                End If

                '********** Srtn Amt
                PartySql &= ",(select sum(v3) FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=10" &
                " and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (10)" &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnamt")

                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as srtnamt")
                End If

                '****net sale Amt
                PartySql &= ",(select sum(v3) FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1" &
                " and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (2,10)" &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ")"
                ' The combined v3 over types 2 and 10 feeds the Nett Purchase Amt column and the
                ' nett average price.
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleamt")
                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as nettsaleamt")
                End If


                '*****GST Amt
                PartySql &= ",(select sum(v15+v16+v17) FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=2" &
                " and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (2)" &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ")"
                ' GST is the per-line sum v15+v16+v17 for type 2 lines; the next fragment repeats
                ' it for type 10.
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as salegstamt")
                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as salegstamt")
                End If

                PartySql &= ",(select sum(v15+v16+v17) FROM tran2 " &
               " WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=10" &
                " and vchcode in (select vchcode from tran1 where v1 in (" & rowaccounts.Fields("v1").Value & ") and " &
                                       " vchtype in (10)" &
                                        " and dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    PartySql &= (" and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtngstamt")

                ElseIf ReportFilters(1) = "N" Then
                    PartySql &= (") as srtngstamt")
                End If

                ' The outer rows are tran2 lines of the item in the date range (type 2 or 10,
                ' trantype 1); the account is not part of this filter. DISTINCT mastercode1
                ' collapses them to one row per item code. Because the subqueries do not refer to
                ' t, each such row repeats the same figures. If the item has no lines in the range
                ' at all, no row returns and nothing is added.
                PartySql = PartySql & " FROM tran2 as t " &
                    " WHERE t.mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and t.trantype=1 and t.vchtype in (2,10) " &
                    " and t.dated >= " & Cdctf(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & Cdctf(CDate(ReportFilters(4)), 0, False) & ""

                ' Applies the material-centre limit to the outer rows too, so with Y and no lines
                ' at that centre no row returns for the account.
                If ReportFilters(1) = "Y" Then
                    PartySql &= " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")"
                End If


                Dim rowParty As New ADODB.Recordset
                rowParty = QueryExecutor.RunSqlQueryReturn(PartySql, 1)
                ' Each returned row is added into the group totals, and NULL sums are skipped so
                ' they count as zero.
                Do Until rowParty.EOF = True
                    If Not IsDBNull(rowParty.Fields("salevch").Value) Then Salevch = Salevch + rowParty.Fields("salevch").Value
                    If Not IsDBNull(rowParty.Fields("srtnvch").Value) Then SrtnVch = SrtnVch + rowParty.Fields("srtnvch").Value
                    ' Quantities are added as absolute values: a row with saleqty -5 adds 5, and
                    ' one with 5 also adds 5, so the quantity totals never go negative.
                    If Not IsDBNull(rowParty.Fields("saleqty").Value) Then
                        If rowParty.Fields("saleqty").Value < 0 Then
                            SaleQty = SaleQty + (rowParty.Fields("saleqty").Value * -1)
                        Else
                            SaleQty = SaleQty + rowParty.Fields("saleqty").Value
                        End If
                    End If
                    If Not IsDBNull(rowParty.Fields("srtnqty").Value) Then
                        If rowParty.Fields("srtnqty").Value < 0 Then
                            Srtnqty = Srtnqty + (rowParty.Fields("srtnqty").Value * -1)
                        Else
                            Srtnqty = Srtnqty + rowParty.Fields("srtnqty").Value
                        End If
                    End If
                    ' The nett quantity is made absolute in the same way, so a combined sum of -12
                    ' adds 12. The average prices later divide by these absolute quantities.
                    If Not IsDBNull(rowParty.Fields("nettsaleqty").Value) Then
                        If rowParty.Fields("nettsaleqty").Value < 0 Then
                            NettSaleQty = NettSaleQty + (rowParty.Fields("nettsaleqty").Value * -1)
                        Else
                            NettSaleQty = NettSaleQty + rowParty.Fields("nettsaleqty").Value
                        End If
                    End If
                    ' Amounts and GST keep their sign as stored, unlike the quantities above.
                    If Not IsDBNull(rowParty.Fields("saleamt").Value) Then saleamt = saleamt + rowParty.Fields("saleamt").Value
                    If Not IsDBNull(rowParty.Fields("srtnamt").Value) Then SrtnAmt = SrtnAmt + rowParty.Fields("srtnamt").Value
                    If Not IsDBNull(rowParty.Fields("nettsaleamt").Value) Then NettPurAmt = NettPurAmt + rowParty.Fields("nettsaleamt").Value
                    If Not IsDBNull(rowParty.Fields("salegstamt").Value) Then salegstamt = salegstamt + rowParty.Fields("salegstamt").Value
                    If Not IsDBNull(rowParty.Fields("srtngstamt").Value) Then srtngstamt = srtngstamt + rowParty.Fields("srtngstamt").Value

                    rowParty.MoveNext()
                Loop
                ' Moves to the next account; the group totals keep growing until every account of
                ' the group has been read.
                rowaccounts.MoveNext()
            Loop


            ' All 14 slots become empty strings, so the cells beyond the current layout are blank
            ' in the ListViewItem built from the whole array.
            myitemarray(0) = ""
            myitemarray(1) = ""
            myitemarray(2) = ""
            myitemarray(3) = ""
            myitemarray(4) = ""
            myitemarray(5) = ""
            myitemarray(6) = ""
            myitemarray(7) = ""
            myitemarray(8) = ""
            myitemarray(9) = ""
            myitemarray(10) = ""
            myitemarray(11) = ""
            myitemarray(12) = ""
            myitemarray(13) = ""

            ' ReportFilters(7) = Y lists every group, even one with all-zero figures. The Else
            ' branch lists a group only when its relevant quantity is non-zero.
            If ReportFilters(7) = "Y" Then ' with NOT entered quantity

                ' The group name goes in cell 0. The following blocks must write in the same order
                ' in which the column blocks above added headers.
                myitemarray(Rnoc) = rowPgroups.Fields("pgrp").Value
                Rnoc += 1
                ' Writes the quantity cells for the chosen mode, and adds each one into the footer
                ' total at the same index.
                If ReportFilters(5) = "Nett Purchase" Then
                    myitemarray(Rnoc) = FormatAmount(NettSaleQty, 2)
                    ' A blank footer slot is first set to 0 so that CDbl can read it. The slot is
                    ' then replaced by the formatted running sum: a slot holding 40 and a group
                    ' quantity of 12 becomes FormatAmount(52, 2).
                    If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                    Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettSaleQty, 2)
                    Rnoc += 1
                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    myitemarray(Rnoc) = FormatAmount(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                    Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SaleQty, 2)
                    Rnoc += 1
                    myitemarray(Rnoc) = FormatAmount(Srtnqty, 2)
                    If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                    Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + Srtnqty, 2)
                    Rnoc += 1
                    myitemarray(Rnoc) = FormatAmount(NettSaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                    Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettSaleQty, 2)
                    Rnoc += 1
                ElseIf ReportFilters(5) = "Purchase Only" Then
                    myitemarray(Rnoc) = FormatAmount(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                    Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SaleQty, 2)
                    Rnoc += 1
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    myitemarray(Rnoc) = FormatAmount(Srtnqty, 2)
                    If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                    Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + Srtnqty, 2)
                    Rnoc += 1
                End If


                ' Amount cells, in header order: the amounts first, then Avg Price.
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(5) = "Nett Purchase" Then
                        myitemarray(Rnoc) = FormatAmount(NettPurAmt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettPurAmt, 2)
                        Rnoc += 1
                        'average
                        If NettSaleQty <> 0 Then
                            ' The average price is amount divided by quantity: 1500 over 12 gives
                            ' 125. The footer for this cell adds up the per-group averages, one
                            ' addition per listed group.
                            myitemarray(Rnoc) = FormatAmount(NettPurAmt / NettSaleQty, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettPurAmt / NettSaleQty, 2)
                            Rnoc += 1
                        Else
                            ' With zero quantity, the cell shows FormatAmount(0, 2) and the footer
                            ' gets 0 added. This avoids a division by zero while still advancing
                            ' Rnoc, which keeps the later cells aligned.
                            myitemarray(Rnoc) = FormatAmount(0, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + 0, 2)
                            Rnoc += 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        ' Writes both direction amounts, then the combined amount, then the
                        ' average of the combined amount over the absolute nett quantity.
                        myitemarray(Rnoc) = FormatAmount(saleamt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + saleamt, 2)
                        Rnoc += 1
                        myitemarray(Rnoc) = FormatAmount(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnAmt, 2)
                        Rnoc += 1
                        myitemarray(Rnoc) = FormatAmount(NettPurAmt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettPurAmt, 2)
                        Rnoc += 1
                        'average
                        If NettSaleQty <> 0 Then
                            myitemarray(Rnoc) = FormatAmount(NettPurAmt / NettSaleQty, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettPurAmt / NettSaleQty, 2)
                            Rnoc += 1
                        Else
                            myitemarray(Rnoc) = FormatAmount(0, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + 0, 2)
                            Rnoc += 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        ' Purchase Only averages the type 2 amount over the type 2 quantity.
                        myitemarray(Rnoc) = FormatAmount(saleamt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + saleamt, 2)
                        Rnoc += 1
                        'average
                        If SaleQty <> 0 Then
                            myitemarray(Rnoc) = FormatAmount(saleamt / SaleQty, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + saleamt / SaleQty, 2)
                            Rnoc += 1
                        Else
                            myitemarray(Rnoc) = FormatAmount(0, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + 0, 2)
                            Rnoc += 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        ' Return Only averages the type 10 amount over the type 10 quantity.
                        myitemarray(Rnoc) = FormatAmount(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnAmt, 2)
                        Rnoc += 1
                        'average
                        If Srtnqty <> 0 Then
                            myitemarray(Rnoc) = FormatAmount(SrtnAmt / Srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnAmt / Srtnqty, 2)
                            Rnoc += 1
                        Else
                            myitemarray(Rnoc) = FormatAmount(0, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + 0, 2)
                            Rnoc += 1
                        End If

                    End If

                End If

                ' GST cells follow the amount block, matching the header order.
                If ReportFilters(8) = "Y" Then
                    If ReportFilters(5) = "Purchase Only" Then
                        myitemarray(Rnoc) = FormatAmount(salegstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + salegstamt, 2)
                        Rnoc += 1
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        myitemarray(Rnoc) = FormatAmount(srtngstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + srtngstamt, 2)
                        Rnoc += 1
                    Else
                        myitemarray(Rnoc) = FormatAmount(salegstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + salegstamt, 2)
                        Rnoc += 1
                        myitemarray(Rnoc) = FormatAmount(srtngstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + srtngstamt, 2)
                        Rnoc += 1
                    End If
                End If
                ' Voucher counts are the last cells. The single-column branches therefore do not
                ' advance Rnoc afterwards, and the two-column branch advances it once, between its
                ' two cells.
                If ReportFilters(9) = "Y" Then
                    If ReportFilters(5) = "Purchase Only" Then
                        myitemarray(Rnoc) = FormatAmount(Salevch, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + Salevch, 2)
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        myitemarray(Rnoc) = FormatAmount(SrtnVch, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnVch, 2)
                    Else
                        myitemarray(Rnoc) = FormatAmount(Salevch, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + Salevch, 2)
                        Rnoc += 1
                        myitemarray(Rnoc) = FormatAmount(SrtnVch, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnVch, 2)
                    End If

                End If
                ' Cells beyond the layout are the empty strings set by the clearing above.
                myitem = New ListViewItem(myitemarray)
                ' The tag is a semicolon-separated string: a fixed report key, the group name,
                ' ReportFilters(0) to (6), two literal N values, then ReportFilters(7) to (12),
                ' with a trailing semicolon. The fields are positional, so inserting or reordering
                ' a filter shifts every later field.
                myitem.Tag = "PurchaseOneItemGroupofParties" & ";" & rowPgroups.Fields("pgrp").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";"
                MastList.Items.Add(myitem)

            Else
                ' Decides whether the group has something to show in the chosen mode: Purchase
                ' Only needs a non-zero type 2 quantity, and Return Only needs a non-zero type 10
                ' quantity.
                If ReportFilters(5) = "Purchase Only" Then
                    Recoeditable = Not (SaleQty = 0)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    Recoeditable = Not (Srtnqty = 0)
                Else
                    ' Every other mode shows the group if either quantity is non-zero. With
                    ' SaleQty 0 and Srtnqty 4 the group is shown here, but it would be skipped
                    ' under Purchase Only.
                    Recoeditable = Not (SaleQty = 0) Or Not (Srtnqty = 0)
                End If
                ' The cell and footer code below repeats the ReportFilters(7) = Y branch line for
                ' line. A column change has to be made in both branches and in the header blocks.
                If Recoeditable Then
                    myitemarray(Rnoc) = rowPgroups.Fields("pgrp").Value
                    Rnoc += 1
                    If ReportFilters(5) = "Nett Purchase" Then
                        myitemarray(Rnoc) = FormatAmount(NettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettSaleQty, 2)
                        Rnoc += 1
                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        myitemarray(Rnoc) = FormatAmount(SaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SaleQty, 2)
                        Rnoc += 1
                        myitemarray(Rnoc) = FormatAmount(Srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + Srtnqty, 2)
                        Rnoc += 1
                        myitemarray(Rnoc) = FormatAmount(NettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettSaleQty, 2)
                        Rnoc += 1
                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        myitemarray(Rnoc) = FormatAmount(SaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SaleQty, 2)
                        Rnoc += 1
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        myitemarray(Rnoc) = FormatAmount(Srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                        Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + Srtnqty, 2)
                        Rnoc += 1
                    End If

                    ' Uses the same amount and average rules as the Y branch, including the
                    ' zero-quantity fallback that keeps Rnoc aligned.
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            myitemarray(Rnoc) = FormatAmount(NettPurAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettPurAmt, 2)
                            Rnoc += 1
                            'average
                            If NettSaleQty <> 0 Then
                                myitemarray(Rnoc) = FormatAmount(NettPurAmt / NettSaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                                Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettPurAmt / NettSaleQty, 2)
                                Rnoc += 1
                            Else
                                myitemarray(Rnoc) = FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                                Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + 0, 2)
                                Rnoc += 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            myitemarray(Rnoc) = FormatAmount(saleamt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + saleamt, 2)
                            Rnoc += 1
                            myitemarray(Rnoc) = FormatAmount(SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnAmt, 2)
                            Rnoc += 1
                            myitemarray(Rnoc) = FormatAmount(NettPurAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettPurAmt, 2)
                            Rnoc += 1
                            If NettSaleQty <> 0 Then
                                myitemarray(Rnoc) = FormatAmount(NettPurAmt / NettSaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                                Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + NettPurAmt / NettSaleQty, 2)
                                Rnoc += 1
                            Else
                                myitemarray(Rnoc) = FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                                Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + 0, 2)
                                Rnoc += 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            myitemarray(Rnoc) = FormatAmount(saleamt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + saleamt, 2)
                            Rnoc += 1
                            If SaleQty <> 0 Then
                                myitemarray(Rnoc) = FormatAmount(saleamt / SaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                                Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + saleamt / SaleQty, 2)
                                Rnoc += 1
                            Else
                                myitemarray(Rnoc) = FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                                Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + 0, 2)
                                Rnoc += 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            myitemarray(Rnoc) = FormatAmount(SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnAmt, 2)
                            Rnoc += 1
                            If Srtnqty <> 0 Then
                                myitemarray(Rnoc) = FormatAmount(SrtnAmt / Srtnqty, 2)
                                If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                                Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnAmt / Srtnqty, 2)
                                Rnoc += 1
                            Else
                                myitemarray(Rnoc) = FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                                Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + 0, 2)
                                Rnoc += 1
                            End If
                        End If

                    End If

                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(5) = "Purchase Only" Then
                            myitemarray(Rnoc) = FormatAmount(salegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + salegstamt, 2)
                            Rnoc += 1
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            myitemarray(Rnoc) = FormatAmount(srtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + srtngstamt, 2)
                            Rnoc += 1
                        Else
                            myitemarray(Rnoc) = FormatAmount(salegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + salegstamt, 2)
                            Rnoc += 1
                            myitemarray(Rnoc) = FormatAmount(srtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + srtngstamt, 2)
                            Rnoc += 1
                        End If
                    End If
                    ' As above, the voucher count is the last block, so Rnoc is not advanced after
                    ' its final cell.
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(5) = "Purchase Only" Then
                            myitemarray(Rnoc) = FormatAmount(Salevch, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + Salevch, 2)
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            myitemarray(Rnoc) = FormatAmount(SrtnVch, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnVch, 2)
                        Else
                            myitemarray(Rnoc) = FormatAmount(Salevch, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + Salevch, 2)
                            Rnoc += 1
                            myitemarray(Rnoc) = FormatAmount(SrtnVch, 2)
                            If Len(Trim(Throw_Total_Footer(Rnoc))) = 0 Then Throw_Total_Footer(Rnoc) = 0
                            Throw_Total_Footer(Rnoc) = FormatAmount(CDbl(Throw_Total_Footer(Rnoc)) + SrtnVch, 2)
                        End If

                    End If
                    myitem = New ListViewItem(myitemarray)
                    ' Uses the same positional tag layout as the Y branch.
                    myitem.Tag = "PurchaseOneItemGroupofParties" & ";" & rowPgroups.Fields("pgrp").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";"
                    MastList.Items.Add(myitem)
                End If

            End If

            ' Moves to the next group; rows reach the list in the group-name order of the first
            ' query.
            rowPgroups.MoveNext()
        Loop ' pgrps

        ' Leaves the same flag values as the early exit, both on completion and after an abort, so
        ' reportAbort reads True after every run.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form process pending messages so the hidden progress bar and the new rows are
        ' painted before returning.
        Application.DoEvents()

    End Sub

End Class
