' Builds the party-wise last-sale report in a ListView, one row per party with sale quantity, sale
' amount, voucher count, last sale date and days since that sale. ReportFilters drives everything:
' indexes 0 and 1 are the from and to dates, 2 picks the party scope (ONE, ALL, GROUP, SELECTED),
' 3 and 4 give the group and party name, 5 turns the mobile column on, 6 chooses whether GST is
' added, and 7 picks the data source. With "Party Master" it lists parties from tran2 and then
' runs one aggregate query per party; with "Separate Billing Details" a single grouped query over
' BillSettlement supplies every row. Both paths fill a shared StockGroup row buffer in column
' order and add into the Throw_Total_Footer totals by the same index. AppGlobals.reportAbort is
' shared with the caller: the loops exit when it is True, and the method sets it True both when
' asked to stop and when it finishes.
Partial Public Class SalePurchaseModule

#Region "Sale/Purchase Reports"

    Public Sub loadPartyWiseSalesDetails(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The company's date type is compared with this constant to choose how the From/To header
        ' dates are formatted.
        Const newdate As String = CompanyDateTypeAD
        ' Row counter for the progress bar; it is reset to 1 before each result set is walked.
        Dim tmpcnt As Long

        ' A call with Refresh checked after a load has already started does not rebuild anything;
        ' it raises reportAbort so any loop still running exits at its next row check, and it
        ' hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending events so the hidden bar repaints and the abort flag
            ' is seen by a running load.
            Application.DoEvents()
        Else

            ' Marking the report as loaded means the next call with Refresh checked takes the stop
            ' branch above instead of reloading.
            ReportReload = True
            LableHading.Text = "Party Wise Last Visit"
            ' Rows and columns are both cleared because the column set changes with the
            ' mobile-number filter.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Called before any row is built, because the per-column footer totals are added into
            ' Throw_Total_Footer below.
            ResetReportTotals(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            'Defining Columns
            MastList.Columns.Add("Account Name", 150, HorizontalAlignment.Left)
            ' The mobile column exists only when filter 5 is "Y", and the row-building code
            ' advances its column index only under the same test, so cell positions and footer
            ' positions stay aligned with these headers.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Mobile Number", 150, HorizontalAlignment.Right)
            End If


            ' Column order here must match the order cells are written into StockGroup: name,
            ' optional mobile, quantity, amount, voucher count, last date, days.
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("No. Of Vch", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Last Sale Date", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Last Sale Days", 150, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Runs only after every column has been added, passing the report key and the list.
            Call LoadReportColumnchoice("PartyWiseSalesDetails", MastList)

            ' Row buffer of 151 slots; each row uses at most seven (name, mobile, quantity,
            ' amount, vouchers, date, days), and only slots 0 to 15 are blanked between rows.
            Dim StockGroup(150) As String
            Dim litem As ListViewItem
            Dim cnt As Integer = 0
            Dim PartyName As String = ""
            Dim TotalGSTAmount As Double = 0
            Dim TotalSaleQty As Double = 0
            Dim TotalSaleAmt As Double = 0
            Dim TotalVch As Double = 0
            Dim MobNo As String = ""

            ' Days between the last sale and the range end, written into the last cell of each
            ' row.
            Dim LastDays As Double = 0
            Dim gtempstr As Double = -9.9999
            ' Single quotes are doubled so the name fits inside the quoted SQL literals below; a
            ' name O'Neil becomes O''Neil.
            Dim SafePartyName As String = Replace(ReportFilters(4) & "", "'", "''")


            ' Header text follows the same scope value that later chooses the SQL party filter.
            If ReportFilters(2) = "ONE" Then
                Lbl_Header2.Text = "Party Name : " & ReportFilters(4)
            ElseIf ReportFilters(2) = "ALL" Then
                Lbl_Header2.Text = "Party Name : " & "All "
            ElseIf ReportFilters(2) = "GROUP" Then
                Lbl_Header2.Text = "Party Group- " & ReportFilters(3)
            ElseIf ReportFilters(2) = "SELECTED" Then
                Lbl_Header2.Text = "Party Name : " & "Selected "
            End If

            '2.Header 2 Date
            If AppGlobals.Comp_CompanyDateType = newdate Then
                ' Both dates come from ReportFilters as text and are converted with CDate before
                ' formatting.
                Lbl_Header3.Text = "From : " & FormatDisplayDate(CDate(ReportFilters(0))) & " To : " & FormatDisplayDate(CDate(ReportFilters(1)))
            Else
                ' Any company date type other than the constant falls back to a fixed
                ' day-month-year layout.
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If


            ' Party Master path: first collect each distinct party code that has trantype=1,
            ' vchtype=9 rows in tran2, then query that party's figures one by one.
            If ReportFilters(7) = "Party Master" Then
                Dim tmpQuery9 As String
                ' The party name is looked up in master1 by matching its code to tran2.v80; a code
                ' with no master1 row yields a null name.
                tmpQuery9 = " select  v80,(select name from master1 as m where m.code=tran2.v80) as pname"
                If ReportFilters(5) = "Y" Then
                    ' The mobileno column is added only under the same filter that later reads it,
                    ' so reading it elsewhere would fail.
                    tmpQuery9 = tmpQuery9 & " ,(select t9 from master1 as m where m.code=tran2.v80) as mobileno"
                End If
                ' This outer list has no date condition; the date range is applied in the
                ' per-party query, which returns nothing for parties without rows in range.
                tmpQuery9 = tmpQuery9 & " from tran2 where trantype=1 and vchtype=9 "

                If ReportFilters(2) = "ALL" Then
                    tmpQuery9 &= "  "
                ElseIf ReportFilters(2) = "ONE" Then
                    ' Matches the chosen party by either its name or its alias among mastertype 2
                    ' records.
                    tmpQuery9 &= "  and v80 in  (select code from master1 where mastertype=2 and  (name='" & SafePartyName & "' or alias='" & SafePartyName & "'))  "
                ElseIf ReportFilters(2) = "GROUP" Then
                    ' The text returned by GetStockGroupCodes is placed directly before -1, so a
                    ' list such as 4,7, becomes in (4,7,-1), and an empty result leaves in (-1).
                    tmpQuery9 &= "   and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & GetStockGroupCodes(ReportFilters(3), False) & "-1))"
                ElseIf ReportFilters(2) = "SELECTED" Then
                    ' The selected account codes are inserted as they stand, so the global must
                    ' already hold a comma-separated list of codes.
                    tmpQuery9 &= "  and v80 in (" & AppGlobals.TempSelectedAccount & ")"
                End If

                ' Grouping by v80 gives one row per party code.
                tmpQuery9 &= "   group by v80"

                Dim gDataset8 As New ADODB.Recordset
                gDataset8 = gDatabase.RunSqlQueryReturn(tmpQuery9, 1)
                tmpcnt = 1

                ' Per party the body blanks the buffer, reads the name, builds a detail query, and
                ' adds a list row only when that party's totals qualify.
                While gDataset8.EOF = False

                    ' Checked at the top of every party so a stop request ends the report between
                    ' rows; exiting here skips the final cleanup lines, so the bar stays visible.
                    If AppGlobals.reportAbort = True Then
                        Exit Sub
                    End If
                    ' Percentage of parties handled, for example the 3rd of 4 rows gives 3 / 4 *
                    ' 100 = 75.
                    PrgressBar.Value = CInt(tmpcnt / gDataset8.RecordCount * 100)
                    tmpcnt += 1

                    StockGroup(0) = ""
                    StockGroup(1) = ""
                    StockGroup(2) = ""
                    StockGroup(3) = ""
                    StockGroup(4) = ""
                    StockGroup(5) = ""
                    StockGroup(6) = ""
                    StockGroup(7) = ""
                    StockGroup(8) = ""
                    StockGroup(9) = ""
                    StockGroup(10) = ""
                    StockGroup(11) = ""
                    StockGroup(12) = ""
                    StockGroup(13) = ""
                    StockGroup(14) = ""
                    StockGroup(15) = ""
                    PartyName = ""
                    MobNo = ""



                    cnt = 0
                    ' A null name leaves PartyName empty rather than failing the assignment.
                    If IsDBNull(gDataset8!pname.Value) = False Then
                        PartyName = gDataset8!pname.Value
                    End If

                    Dim tmpQuery As String
                    ' With scope ALL each aggregate is limited only by this party's code; the
                    ' other scopes also repeat the party filter inside every subquery.
                    If ReportFilters(2) = "ALL" Then
                        tmpQuery = "  select  "
                        ' date1 has no date bounds, so it is the latest sale ever, even one after
                        ' the range end.
                        tmpQuery &= "   (select max(dated) from tran2 where trantype=1 and v80=" & gDataset8!v80.Value & " and vchtype=9 ) as date1"
                        tmpQuery &= "  ,(select  sum(v145) from tran2 where   v80=" & gDataset8!v80.Value & " and vchtype=9" & _
                        "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as saleqty"
                        tmpQuery &= "  ,(select  sum(v151) from tran2 where   v80=" & gDataset8!v80.Value & " and vchtype=9" & _
                             "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as saleAmt"
                        ' The voucher count is correlated to the outer row through t.v1 =
                        ' tran2.v80, counting tran1 vouchers of type 9 inside the range.
                        tmpQuery &= "  ,(select  count(vchcode) from tran1 as t where t.v1=tran2.v80 and v80=" & gDataset8!v80.Value & " and vchtype=9" & _
                           "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as SaleVch"
                        ' GST is summed from GSTSummary rows whose partycode matches the outer
                        ' party code.
                        tmpQuery &= "  ,(select  sum(igstamt+cgstamt+sgstamt) from GSTSummary as g where g.partycode=tran2.v80 and v80=" & gDataset8!v80.Value & "  and vchtype=9" & _
                           "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & " ) as Salegst1"
                        ' Grouping the outer tran2 rows by v80 gives at most one row, and none
                        ' when the party has no trantype=1 rows in the range.
                        tmpQuery &= "  from tran2 where trantype=1 and v80=" & gDataset8!v80.Value & ""
                        tmpQuery &= "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  group by v80"
                    Else
                        tmpQuery = "  select  "
                        ' Same five figures as the ALL branch, each subquery carrying the scope
                        ' filter built from the same ReportFilters values.
                        tmpQuery = tmpQuery & "   (select max( dated) from tran2 where trantype=1 and vchtype=9 and v80=" & gDataset8!v80.Value & " "

                        If ReportFilters(2) = "ONE" Then
                            tmpQuery &= "  and v80 in  (select code from master1 where mastertype=2 and  (name='" & SafePartyName & "' or alias='" & SafePartyName & "'))  "
                        ElseIf ReportFilters(2) = "GROUP" Then
                            tmpQuery &= "  and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & GetStockGroupCodes(ReportFilters(3), False) & "-1))"
                        ElseIf ReportFilters(2) = "SELECTED" Then
                            tmpQuery &= "  and v80 in (" & AppGlobals.TempSelectedAccount & ")"
                        End If

                        tmpQuery &= "  ) as date1"


                        tmpQuery = tmpQuery & "  ,(select  sum(v145) from tran2 where vchtype=9 and v80=" & gDataset8!v80.Value & ""

                        If ReportFilters(2) = "ONE" Then
                            tmpQuery &= "  and v80 in  (select code from master1 where mastertype=2 and  (name='" & SafePartyName & "' or alias='" & SafePartyName & "'))  "
                        ElseIf ReportFilters(2) = "GROUP" Then
                            tmpQuery &= "  and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & GetStockGroupCodes(ReportFilters(3), False) & "-1))"
                        ElseIf ReportFilters(2) = "SELECTED" Then
                            tmpQuery &= "  and v80 in (" & AppGlobals.TempSelectedAccount & ")"
                        End If

                        tmpQuery &= "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as saleqty"

                        tmpQuery = tmpQuery & "  ,(select  sum(v151) from tran2 where  vchtype=9 and v80=" & gDataset8!v80.Value & ""

                        If ReportFilters(2) = "ONE" Then
                            tmpQuery &= "  and v80 in  (select code from master1 where mastertype=2 and  (name='" & SafePartyName & "' or alias='" & SafePartyName & "'))  "
                        ElseIf ReportFilters(2) = "GROUP" Then
                            tmpQuery &= "  and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & GetStockGroupCodes(ReportFilters(3), False) & "-1))"
                        ElseIf ReportFilters(2) = "SELECTED" Then
                            tmpQuery &= "  and v80 in (" & AppGlobals.TempSelectedAccount & ")"
                        End If

                        tmpQuery &= "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as saleAmt"

                        tmpQuery &= "  ,(select  count(vchcode) from tran1 as t where t.v1=tran2.v80 and vchtype=9"

                        If ReportFilters(2) = "ONE" Then
                            tmpQuery &= "  and v80 in  (select code from master1 where mastertype=2 and  (name='" & SafePartyName & "' or alias='" & SafePartyName & "'))  "
                        ElseIf ReportFilters(2) = "GROUP" Then
                            tmpQuery &= "  and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & GetStockGroupCodes(ReportFilters(3), False) & "-1))"
                        ElseIf ReportFilters(2) = "SELECTED" Then
                            tmpQuery &= "  and v80 in (" & AppGlobals.TempSelectedAccount & ")"
                        End If

                        tmpQuery &= "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as SaleVch"

                        tmpQuery &= "  ,(select  sum(igstamt+cgstamt+sgstamt) from GSTSummary as g where g.partycode=tran2.v80  and vchtype=9"

                        If ReportFilters(2) = "ONE" Then
                            tmpQuery &= "  and v80 in  (select code from master1 where mastertype=2 and  (name='" & SafePartyName & "' or alias='" & SafePartyName & "'))  "
                        ElseIf ReportFilters(2) = "GROUP" Then
                            tmpQuery &= "  and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & GetStockGroupCodes(ReportFilters(3), False) & "-1))"
                        ElseIf ReportFilters(2) = "SELECTED" Then
                            tmpQuery &= "  and v80 in (" & AppGlobals.TempSelectedAccount & ")"
                        End If


                        tmpQuery &= "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & " ) as Salegst1"


                        tmpQuery &= "  from tran2 where trantype=1 and v80=" & gDataset8!v80.Value & ""
                        tmpQuery &= "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  group by v80"
                    End If

                    Dim gDataset3 As New ADODB.Recordset
                    ' The detail result normally has at most one row, since it is grouped by the
                    ' single party code.
                    gDataset3 = gDatabase.RunSqlQueryReturn(tmpQuery, 1)

                    While gDataset3.EOF = False

                        ' Checked again so a stop request during a party's detail rows also ends
                        ' the report.
                        If AppGlobals.reportAbort = True Then
                            Exit Sub
                        End If

                        StockGroup(0) = ""
                        StockGroup(1) = ""
                        StockGroup(2) = ""
                        StockGroup(3) = ""
                        StockGroup(4) = ""
                        StockGroup(5) = ""
                        StockGroup(6) = ""
                        StockGroup(7) = ""
                        StockGroup(8) = ""
                        StockGroup(9) = ""
                        StockGroup(10) = ""
                        StockGroup(11) = ""
                        StockGroup(12) = ""
                        StockGroup(13) = ""
                        StockGroup(14) = ""
                        StockGroup(15) = ""

                        ' Totals are reset per detail row so a null aggregate counts as zero
                        ' instead of keeping the previous party's value.
                        cnt = 0
                        TotalSaleQty = 0
                        TotalSaleAmt = 0
                        TotalVch = 0
                        TotalGSTAmount = 0
                        LastDays = 0

                        If IsDBNull(gDataset3!saleqty.Value) = False Then
                            TotalSaleQty = gDataset3!saleqty.Value
                        End If


                        If IsDBNull(gDataset3!saleAmt.Value) = False Then
                            TotalSaleAmt = gDataset3!saleAmt.Value
                        End If

                        If IsDBNull(gDataset3!SaleVch.Value) = False Then
                            TotalVch = gDataset3!SaleVch.Value
                        End If

                        If IsDBNull(gDataset3!Salegst1.Value) = False Then
                            ' The GST sum is sign-flipped before use, so a stored -180 becomes 180
                            ' here.
                            TotalGSTAmount = gDataset3!Salegst1.Value * -1
                        End If

                        ' Parties whose in-range quantity or amount is zero are left out of the
                        ' list and out of the footer totals.
                        If TotalSaleQty <> 0 And TotalSaleAmt <> 0 Then

                            'Party Name
                            StockGroup(cnt) = PartyName
                            cnt = cnt + 1

                            If ReportFilters(5) = "Y" Then
                                ' Only present when filter 5 is "Y", matching the condition that
                                ' added mobileno to the party query; a null number leaves the cell
                                ' blank but the index still advances.
                                If IsDBNull(gDataset8!mobileno.Value) = False Then
                                    StockGroup(cnt) = gDataset8!mobileno.Value
                                End If
                                cnt = cnt + 1
                            End If

                            'Sale Qty
                            StockGroup(cnt) = ToStringFormat(TotalSaleQty * (-1), 2)
                            ' A blank footer cell is seeded with 0 because CDbl of an empty string
                            ' throws; for example a footer of 10.00 plus a row quantity of 2.5
                            ' becomes 12.50.
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = ToStringFormat(CDbl(Throw_Total_Footer(cnt)) + TotalSaleQty * (-1), 2)
                            cnt = cnt + 1

                            ' Filter 6 "N" shows the amount without GST; any other value adds the
                            ' sign-flipped GST, so amount 1000 with GST -180 shows 1180.00.
                            If ReportFilters(6) = "N" Then
                                'Sale Amount
                                StockGroup(cnt) = ToStringFormat(TotalSaleAmt, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = ToStringFormat(CDbl(Throw_Total_Footer(cnt)) + TotalSaleAmt, 2)
                                cnt = cnt + 1
                            Else
                                'Sale Amount

                                StockGroup(cnt) = ToStringFormat(TotalSaleAmt + TotalGSTAmount, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = ToStringFormat(CDbl(Throw_Total_Footer(cnt)) + (TotalSaleAmt + TotalGSTAmount), 2)
                                cnt = cnt + 1
                            End If

                            'No of Vch
                            StockGroup(cnt) = TotalVch
                            cnt = cnt + 1

                            '1. Bill Date
                            StockGroup(cnt) = Format(gDataset3!date1.Value, "dd-MM-yyyy")
                            cnt = cnt + 1

                            'adding last sale days
                            LastDays = DateDiff("d", CDate(gDataset3!date1.Value), CDate(ReportFilters(1)))
                            '3. last days
                            StockGroup(cnt) = LastDays
                            cnt = cnt + 1

                            'Adding all To List
                            litem = New ListViewItem(StockGroup)
                            ' The tag is a semicolon list of a report key, from date, to date, GST
                            ' flag, party code and data source, with a trailing semicolon;
                            ' whatever reads it splits on ';'.
                            litem.Tag = "PartyWiseSalesDetails2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(6) & ";" & gDataset8!v80.Value & ";" & ReportFilters(7) & ";"
                            MastList.Items.Add(litem)

                        End If
                        ' Advances the detail result; leaving this out would repeat the same row
                        ' forever.
                        gDataset3.MoveNext()
                    End While

                    gDataset8.MoveNext()
                End While

            End If

            ' Separate Billing Details path: one query returns a row per party built from
            ' BillSettlement records tied to type 9 vouchers.
            If ReportFilters(7) = "Separate Billing Details" Then

                Dim tmpQuery10 As String

                ' The two settings differ in how the party code is found and filtered: this branch
                ' joins tran1 and filters its v1 inside the inner query, the other looks v1 up per
                ' voucher and filters the derived table's partycode1.
                If Comp_BillWiseSuffix = "Acc_Model" Then
                    tmpQuery10 = "   select  Partycode1,PartyName,mb,sum(SaleVch_1) as SaleVch,max(lastdated_1) as lastdated ,sum(saleAmt_1) as saleAmt,sum(saleqty_1) as saleqty,sum(Salegst_1) as Salegst1,vchcode1  "
                    tmpQuery10 &= " from ("
                    ' The mobile number is the top 1 from any settlement row with the same party
                    ' name; with no ORDER BY, which row supplies it is not fixed.
                    tmpQuery10 &= " select partyname,(select top 1 MobileNo from BillSettlement as b where b.PartyName=BillSettlement.PartyName ) as mb,"
                    ' The last date per voucher has no range limit, so lastdated can fall outside
                    ' the report range.
                    tmpQuery10 &= "  (select max(dated) from tran1 as t where t.vchcode in (BillSettlement.vchcode ) ) as lastdated_1 ,"
                    tmpQuery10 &= "   tran1.v1 as partycode1 , "
                    ' Quantity, amount, GST and voucher count are each limited to the date range
                    ' and matched on the settlement voucher code.
                    tmpQuery10 &= " (select sum(v145) from tran2 as t where t.vchcode in (BillSettlement.vchcode ) " & _
                          "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "   ) as saleqty_1,"

                    tmpQuery10 &= "  (select sum(v151) from tran2 as t where t.vchcode in (BillSettlement.vchcode )" & _
                        "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as saleAmt_1,"

                    tmpQuery10 &= " (select sum(igstamt+cgstamt+sgstamt) from GSTSummary as t where t.vchcode in (BillSettlement.vchcode )" & _
                      "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as Salegst_1,"

                    ' vchcode1 is the highest voucher code for the party name; it is also an outer
                    ' group key, so it does not split a party into several rows.
                    tmpQuery10 &= "  (select max(vchcode) from BillSettlement as b where b.PartyName=BillSettlement.PartyName ) as vchcode1,"


                    tmpQuery10 &= "  (select count(vchcode) from tran1 as t where t.vchcode in (BillSettlement.vchcode ) " & _
                        "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as SaleVch_1"

                    ' Only settlement rows whose voucher is type 9 and whose dealertype is not 0
                    ' are included.
                    tmpQuery10 &= " from BillSettlement left join tran1 On    tran1.vchcode = BillSettlement.vchcode  where BillSettlement.vchcode in (select vchcode from tran1 as t where t.vchtype=9)  and BillSettlement.dealertype <> 0 "

                    If ReportFilters(2) = "ALL" Then
                        tmpQuery10 &= "  "
                    ElseIf ReportFilters(2) = "ONE" Then
                        tmpQuery10 &= " and  tran1.v1 in  (select code from master1 where mastertype=2 and  (name='" & SafePartyName & "' or alias='" & SafePartyName & "'))  "
                    ElseIf ReportFilters(2) = "GROUP" Then
                        tmpQuery10 &= "  and  tran1.v1 in (select code from master1 where mastertype=2 and parentgrp in (" & GetStockGroupCodes(ReportFilters(3), False) & "-1))"
                    ElseIf ReportFilters(2) = "SELECTED" Then
                        tmpQuery10 &= " and  tran1.v1 in (" & AppGlobals.TempSelectedAccount & ")"
                    End If

                    ' The inner level gives one row per party name and voucher; the outer level
                    ' sums those into one row per party.
                    tmpQuery10 &= " group by partyname,BillSettlement.vchcode,Tran1.V1 ) as v  "

                    ' Rows come out ordered by the oldest last-sale date first, then by name.
                    tmpQuery10 &= "  group by  Partycode1,PartyName,mb,vchcode1 order by  max(lastdated_1),partyName"
                Else

                    tmpQuery10 = "   select  Partycode1,PartyName,mb,sum(SaleVch_1) as SaleVch,max(lastdated_1) as lastdated ,sum(saleAmt_1) as saleAmt,sum(saleqty_1) as saleqty,sum(Salegst_1) as Salegst1,vchcode1  "
                    tmpQuery10 &= " from ("
                    tmpQuery10 &= " select partyname,(select top 1 MobileNo from BillSettlement as b where b.PartyName=BillSettlement.PartyName ) as mb,"
                    tmpQuery10 &= "  (select max(dated) from tran1 as t where t.vchcode in (BillSettlement.vchcode ) ) as lastdated_1 ,"
                    ' Here the party code is the top 1 v1 from tran1 for that voucher, rather than
                    ' a join column.
                    tmpQuery10 &= "  (select top 1 v1 from tran1 as t where t.vchcode in (BillSettlement.vchcode )  ) as partycode1 ,"
                    tmpQuery10 &= " (select sum(v145) from tran2 as t where t.vchcode in (BillSettlement.vchcode ) " & _
                          "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "   ) as saleqty_1,"

                    tmpQuery10 &= "  (select sum(v151) from tran2 as t where t.vchcode in (BillSettlement.vchcode )" & _
                        "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as saleAmt_1,"

                    tmpQuery10 &= " (select sum(igstamt+cgstamt+sgstamt) from GSTSummary as t where t.vchcode in (BillSettlement.vchcode )" & _
                      "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as Salegst_1,"

                    tmpQuery10 &= "  (select max(vchcode) from BillSettlement as b where b.PartyName=BillSettlement.PartyName ) as vchcode1,"


                    tmpQuery10 &= "  (select count(vchcode) from tran1 as t where t.vchcode in (BillSettlement.vchcode ) " & _
                        "   and dated >= " & PivotDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & PivotDate(CDate(ReportFilters(1)), 0, False) & "  ) as SaleVch_1"

                    ' In this branch the party filter cannot sit in the inner WHERE, so it is
                    ' appended after the derived table alias v.
                    tmpQuery10 &= " from BillSettlement where vchcode in (select vchcode from tran1 as t where t.vchtype=9) and dealertype <> 0 group by partyname,vchcode ) as v  "

                    If ReportFilters(2) = "ALL" Then
                        tmpQuery10 &= "  "
                    ElseIf ReportFilters(2) = "ONE" Then
                        ' Filters on the derived partycode1 with the same name-or-alias lookup
                        ' used in the other branch.
                        tmpQuery10 &= " where  v.partycode1 in  (select code from master1 where mastertype=2 and  (name='" & SafePartyName & "' or alias='" & SafePartyName & "'))  "
                    ElseIf ReportFilters(2) = "GROUP" Then
                        tmpQuery10 &= "  where  v.partycode1 in (select code from master1 where mastertype=2 and parentgrp in (" & GetStockGroupCodes(ReportFilters(3), False) & "-1))"
                    ElseIf ReportFilters(2) = "SELECTED" Then
                        tmpQuery10 &= " where  v.partycode1 in (" & AppGlobals.TempSelectedAccount & ")"
                    End If

                    ' Same outer grouping and ordering as the other branch.
                    tmpQuery10 &= "  group by  Partycode1,PartyName,mb,vchcode1 order by  max(lastdated_1),partyName"
                End If

                Dim gDataset12 As New ADODB.Recordset
                gDataset12 = gDatabase.RunSqlQueryReturn(tmpQuery10, 1)
                tmpcnt = 1

                ' Each result row is one party; the body mirrors the Party Master row building
                ' with figures read straight from the grouped query.
                While gDataset12.EOF = False

                    If AppGlobals.reportAbort = True Then
                        Exit Sub
                    End If
                    ' Same percentage progress as the party loop, for example the 1st of 10 rows
                    ' gives 10.
                    PrgressBar.Value = CInt(tmpcnt / gDataset12.RecordCount * 100)
                    tmpcnt += 1
                    StockGroup(0) = ""
                    StockGroup(1) = ""
                    StockGroup(2) = ""
                    StockGroup(3) = ""
                    StockGroup(4) = ""
                    StockGroup(5) = ""
                    StockGroup(6) = ""
                    StockGroup(7) = ""
                    StockGroup(8) = ""
                    StockGroup(9) = ""
                    StockGroup(10) = ""
                    StockGroup(11) = ""
                    StockGroup(12) = ""
                    StockGroup(13) = ""
                    StockGroup(14) = ""
                    StockGroup(15) = ""
                    PartyName = ""
                    MobNo = ""


                    cnt = 0
                    TotalSaleQty = 0
                    TotalSaleAmt = 0
                    TotalVch = 0
                    LastDays = 0
                    TotalGSTAmount = 0

                    If IsDBNull(gDataset12!partyname.Value) = False Then
                        ' The settlement party name is trimmed because it becomes both the first
                        ' cell and part of the row tag.
                        PartyName = Trim(gDataset12!PartyName.Value)
                    End If

                    ' Unlike the Party Master path, the mobile number comes from the query's mb
                    ' column, which is always selected here.
                    If IsDBNull(gDataset12!mb.Value) = False Then
                        MobNo = gDataset12!mb.Value
                    End If

                    If IsDBNull(gDataset12!saleqty.Value) = False Then
                        TotalSaleQty = gDataset12!saleqty.Value
                    End If

                    If IsDBNull(gDataset12!saleAmt.Value) = False Then
                        TotalSaleAmt = gDataset12!saleAmt.Value
                    End If

                    If IsDBNull(gDataset12!SaleVch.Value) = False Then
                        TotalVch = gDataset12!SaleVch.Value
                    End If

                    If IsDBNull(gDataset12!Salegst1.Value) = False Then
                        ' Sign-flipped the same way as in the Party Master path before being added
                        ' to the amount.
                        TotalGSTAmount = gDataset12!Salegst1.Value * -1
                    End If

                    ' Same rule as the other path: both quantity and amount must be non-zero for
                    ' the party to appear.
                    If TotalSaleQty <> 0 And TotalSaleAmt <> 0 Then
                        'Party Name
                        StockGroup(cnt) = PartyName
                        cnt = cnt + 1

                        If ReportFilters(5) = "Y" Then
                            StockGroup(cnt) = MobNo
                            cnt = cnt + 1
                        End If
                        'Sale Qty
                        StockGroup(cnt) = ToStringFormat(TotalSaleQty * (-1), 2)
                        ' Footer cells are indexed by column position, so totals from both paths
                        ' fall under the matching headers.
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = ToStringFormat(CDbl(Throw_Total_Footer(cnt)) + TotalSaleQty * (-1), 2)
                        cnt = cnt + 1

                        If ReportFilters(6) = "N" Then
                            'Sale Amount
                            StockGroup(cnt) = ToStringFormat(TotalSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = ToStringFormat(CDbl(Throw_Total_Footer(cnt)) + TotalSaleAmt, 2)
                            cnt = cnt + 1
                        Else
                            'Sale Amount


                            StockGroup(cnt) = ToStringFormat(TotalSaleAmt + TotalGSTAmount, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = ToStringFormat(CDbl(Throw_Total_Footer(cnt)) + (TotalSaleAmt + TotalGSTAmount), 2)
                            cnt = cnt + 1
                        End If

                        'No of Vch
                        StockGroup(cnt) = TotalVch
                        cnt = cnt + 1

                        '1. Bill Date
                        StockGroup(cnt) = Format(gDataset12!lastdated.Value, "dd-MM-yyyy")
                        cnt = cnt + 1

                        'adding last sale days
                        LastDays = DateDiff("d", CDate(gDataset12!lastdated.Value), CDate(ReportFilters(1)))
                        '3. last days
                        StockGroup(cnt) = LastDays
                        cnt = cnt + 1

                        'Adding all To List
                        litem = New ListViewItem(StockGroup)
                        ' This tag carries the party name instead of the party code, so code
                        ' reading the fifth field has to check the data source field after it.
                        litem.Tag = "PartyWiseSalesDetails2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(6) & ";" & PartyName & ";" & ReportFilters(7) & ";"
                        MastList.Items.Add(litem)

                    End If

                    ' Moves to the next party row; the loop ends when the recordset reaches EOF.
                    gDataset12.MoveNext()
                End While
            End If

            ' On completion both flags are left True just as on the stop branch; this method never
            ' clears reportAbort, so it must be False before another load or the loops exit at
            ' their first row.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If
    End Sub

#End Region

End Class
