' Builds a sale analysis for one item across all parties and shows it in a ListView. For the
' chosen item and date range, it gives each party that appears on type 9 or 3 vouchers in tran1
' its quantities, amounts, average price, GST and voucher counts, as the filter flags select.
' Column headers are added first from the filters. Each party's figures then come from one SQL
' statement made of scalar subqueries, and the row cells are filled in the same column order while
' running totals per column go into the footer array. After all parties, the footer's
' average-price cell is recomputed from the footer totals. A call made while a report is loaded
' and the refresh box is ticked only stops the run and hides the progress bar, and both paths end
' by raising the shared abort flags.
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item name, 1 a "Y"/"N" material-center switch
    ''' with 2 the center's name, 3 and 4 the date range, 5 the mode, 6 the master1 column shown as
    ''' party name, 7 address, 8 GSTIN, 9 show every party, 10 GST columns, 11 voucher counts, 14
    ''' amount columns and 15 the amount basis; 12 and 13 are only copied into each row's tag.
    ''' Throw_Total_Footer collects one running total per column index, and ReportReload tells the
    ''' caller whether a report is loaded.
    ''' </summary>
    Public Sub loadOneItem_AllParties(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' DateType_SA is CompanyDateTypeAD under another name; the company's date type is compared
        ' with it to choose getDateForReport over the fixed dd-MM-yyyy format for the date header.
        Const DateType_SA As String = CompanyDateTypeAD
        ' The active model chooses how the address is concatenated in the party query: "Acc_Model"
        ' uses the & operator and any other value uses concat().
        Dim AccountingMode As String = DatabaseHandles.ActiveModel
        Dim ReportRowCounter As Long
        Dim SalesQrymast As ADODB.Recordset
        Dim SalesQrytran As ADODB.Recordset
        ' When ReportReload is already True and RefreshReport is ticked, nothing is rebuilt:
        ' reportAbort is raised and the bar hidden, and the closing lines after End If then repeat
        ' the same steps. Only the Else branch clears and refills the list.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages run, so the hidden progress bar is repainted
            ' at once.
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Set before any work, so the caller's flag already marks a loaded report; the next
            ' call with RefreshReport ticked takes the abort branch above.
            ReportReload = True
            LableHading.Text = "One Item - All Parties Sale Analysis"

            ' Both items and columns are cleared because the column set depends on the filters,
            ' and cells are later filled by column index; leftover columns would not line up with
            ' them.
            MastList.Items.Clear()
            MastList.Columns.Clear()

            ' Repaints the emptied list before the slow queries start.
            MastList.Refresh()

            ' Runs before the header texts below are set, so Lbl_Header2 and Lbl_Header3 end with
            ' the texts written here, and so does Lbl_Header4 when filtering by material center.
            ' Footer totals are later added onto whatever this array holds, with a blank cell read
            ' as zero.
            Basic_Filters_OIAP(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Item Name  : " & ReportFilters(0)
            ' The same "Y" flag also adds a mastercode2 condition to every subquery and to the
            ' outer filter below.
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "Material Center : " & ReportFilters(2)
            End If
            If AppGlobals.Comp_CompanyDateType = DateType_SA Then
                Lbl_Header3.Text = "Date From : " & getDateForReport(CDate(ReportFilters(3))) & " To : " & getDateForReport(CDate(ReportFilters(4)))
            Else
                ' Both dates are stored as text and go through CDate, so they must parse under the
                ' current culture; the same CDate calls feed funcCnvDate in every subquery.
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' The order in which columns are added fixes the cell index of every value: name,
            ' optional GSTIN, quantity columns, optional amount and average columns, optional GST
            ' columns, then optional voucher counts. The row code advances Itmcd in exactly this
            ' order, and the footer array uses the same indexes. A column added or moved here must
            ' therefore be matched in both row branches and in the average recalculation after the
            ' loop.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Party Name & Address", 240, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            End If

            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
            End If

            ' The mode picks one to three quantity columns. A value other than the four listed
            ' adds none, and the row code then writes no quantity cells either.
            If ReportFilters(5) = "Nett Sale" Then
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales Only" Then
                MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales Return Only" Then
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            End If

            ' With amounts on, every mode ends its amount group with an Avg Price column right
            ' after the amounts; the recalculation after the loop finds that column by this
            ' position.
            If ReportFilters(14) = "Y" Then
                If ReportFilters(5) = "Nett Sale" Then
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                    MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If
            End If

            ' For GST, and for voucher counts below, "Nett Sale" and "Sales And Sales Return" both
            ' fall to the Else case and get one column for type 9 and one for type 3. The row code
            ' splits the modes the same way.
            If ReportFilters(10) = "Y" Then
                If ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Voucher counts are the last columns, so the row code does not advance Itmcd after
            ' the final count cell.
            If ReportFilters(11) = "Y" Then
                If ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
                End If
            End If

            ' Details view is needed for the columns and subitems to appear as a grid.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Per-party accumulators, reset at the start of each party. SalAmt1 holds the type 9
            ' amount and sumSleAmt the type 3 amount, on whichever basis ReportFilters(15) picks.
            Dim SumSalVch, SumSrtnVch, SumSalQty, srtnqty, sumNSQty, SalAmt1, sumSleAmt, sumNSAmt, GSTSalAmt, GSTSrtnAmt As Double
            Dim SumVal As Double
            Dim item As ListViewItem
            ' Fourteen cells, indexes 0 to 13. The largest column set (name, GSTIN, three
            ' quantities, four amounts, two GST and two counts) uses 13 of them, indexes 0 to 12.
            ' The same array is reused for every party.
            Dim Itm(13) As String
            ' Itmcd is the column cursor: it starts at 0 for each party and moves on after each
            ' cell, so it always equals the header index of the value being written.
            Dim Itmcd As Integer
            ' flag is a String that holds the Boolean text "True" or "False"; CBool turns it back
            ' when deciding whether to add the row.
            Dim flag As String
            SumVal = 0
            ' SalesQryand receives the report key and the list before the party query runs.
            Call SalesQryand("SalesOneItemAllParties", MastList)

            Dim SQLStr As String
            ' Parties come from tran1 rows of voucher types 9 and 3, grouped by v1 so each party
            ' appears once whatever item or date its vouchers carry; item and date filters apply
            ' only in the per-party query. ReportFilters(6) is spliced in as a column name of
            ' master1, read as pname, and the list is ordered by it.
            SQLStr = "select v1,pname,adress,gstin from (select v1,(select " & ReportFilters(6) & " from master1 where code=tran1.v1) as pname,"
            ' The address is T2 to T5 of the party's master1 row, joined with single spaces.
            If AccountingMode = "Acc_Model" Then
                SQLStr = SQLStr & "(select T2 & ' ' & T3 & ' ' & T4 & ' ' & T5 from master1 where code=tran1.v1) as adress,"
            Else
                SQLStr = SQLStr & "(select concat(T2 , ' ' , T3 , ' ' , T4 , ' ' , T5 ) from master1 where code=tran1.v1) as adress,"
            End If

            ' T10 of master1 comes back as gstin and is shown only when ReportFilters(8) is "Y".
            SQLStr = SQLStr & "(select T10 from master1 where code=tran1.v1) as gstin"

            SQLStr = SQLStr & " from tran1 where vchtype in (9,3) group by v1) as v order by pname"
            SalesQrymast = New ADODB.Recordset
            SalesQrymast = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLStr, 1)
            ' Starts at 1 so the first party already moves the bar.
            ReportRowCounter = 1
            Do Until SalesQrymast.EOF = True
                ' Checked once per party, so raising reportAbort stops the run between parties and
                ' keeps the rows and footer totals built so far. The average recalculation after
                ' the loop still runs on those totals.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Shows the share of parties handled: with 3 parties the bar reads 33, 67 and then
                ' 100. This relies on RecordCount giving the real row count for this recordset.
                PrgressBar.Value = CInt((ReportRowCounter / SalesQrymast.RecordCount) * 100)
                ReportRowCounter = ReportRowCounter + 1
                ' Every accumulator returns to zero because a party with no matching lines gets no
                ' rows from the query below, and the previous party's figures must not carry over.
                SumSalVch = 0
                SumSrtnVch = 0
                SumSalQty = 0
                srtnqty = 0
                sumNSQty = 0

                SalAmt1 = 0
                sumSleAmt = 0
                sumNSAmt = 0

                GSTSalAmt = 0

                GSTSrtnAmt = 0


                Itmcd = 0
                SQLStr = ""


                ' One statement per party: every figure is a scalar subquery, and the outer SELECT
                ' DISTINCT mastercode1 from tran2 only decides how many rows come back. The
                ' subqueries do not refer to the outer table, so each returned row carries the
                ' same values. The outer filter does not mention the party, so rows come back
                ' whenever the item has type 9 or 3 lines in the period, and none otherwise.
                SQLStr = "select DISTINCT mastercode1 "

                ' salevch counts the distinct vchcode values in tran2 for the item on type 9
                ' vouchers whose tran1 header belongs to this party and lies within the dates. The
                ' inner DISTINCT counts a voucher with several lines of the item once. Unlike the
                ' sums below, the counts have no trantype condition.
                SQLStr = SQLStr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in ("


                ' MasterName2Code turns the item name into the code text placed inside in(...).
                ' The same call is repeated for every subquery and for the outer filter.
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in ("

                ' The current party's v1 goes straight into the SQL text.
                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                ' Inside each subquery the date range is tested on tran1.dated of the voucher
                ' header; tran2.dated is tested only in the outer filter.
                SQLStr = SQLStr & ") and  vchtype in (9) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ") "

                ' ReportFilters(1) must be "Y" or "N", because each branch appends the closing
                ' parentheses and the alias for this subquery. With "Y", the mastercode2 condition
                ' on the tran2 lines is closed by "))"; with "N", a single ")" closes the inner
                ' SELECT.
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as m ) as salevch"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as m ) as salevch"
                End If

                ' srtnvch is the same distinct-voucher count for voucher type 3.
                SQLStr = SQLStr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (3)  and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)

                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ") "
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as v ) as srtnvch"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as v ) as srtnvch"
                End If


                ' saleqty sums v145 over the item's trantype 1 lines on this party's type 9
                ' vouchers in the period. SUM over no lines is NULL, which the reading loop leaves
                ' at zero.
                SQLStr = SQLStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=9 " _
                     & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (9)  and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleqty"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as saleqty"
                End If

                ' srtnqty is the same v145 sum for type 3 vouchers.
                SQLStr = SQLStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=3" _
                     & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (3) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ") "
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnqty"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as srtnqty"
                End If

                ' nettsaleqty sums v145 across types 9 and 3 in one pass, so it is whatever the
                ' stored signs add up to; no subtraction is done here.
                SQLStr = SQLStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1" _
                     & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (9,3) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleqty"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as nettsaleqty"
                End If

                ' saleamt sums v3 and the next subquery, saleamt1, sums v11, both for type 9.
                ' ReportFilters(15) later picks v11 for "Item Basic Amount" and v3 for "Item Cost
                ' Amount". The same pair is fetched for type 3 (srtnamt, srtnamt1) and for both
                ' types together (nettsaleamt, nettsaleamt1).
                SQLStr = SQLStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=9" _
                    & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (9) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleamt"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as saleamt"
                End If

                SQLStr = SQLStr & ",(select sum(v11) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=9" _
                    & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (9) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleamt1"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as saleamt1"
                End If

                SQLStr = SQLStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=3" _
                    & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (3) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnamt"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as srtnamt"
                End If


                SQLStr = SQLStr & ",(select sum(v11) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=3" _
                    & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (3) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnamt1"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as srtnamt1"
                End If

                SQLStr = SQLStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1" _
                    & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (9,3) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleamt"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as nettsaleamt"
                End If

                SQLStr = SQLStr & ",(select sum(v11) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1" _
                    & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (9,3) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleamt1"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as nettsaleamt1"
                End If

                ' GST is v15 + v16 + v17 summed over the lines: for type 9 here, and for type 3 in
                ' the next subquery.
                SQLStr = SQLStr & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=9" _
                    & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (9) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as salegstamt"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as salegstamt"
                End If

                SQLStr = SQLStr & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in ("
                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=3" _
                     & " and vchcode in (select vchcode from tran1 where v1 in ("

                SQLStr = SQLStr & SalesQrymast.Fields.Item("v1").Value
                SQLStr = SQLStr & ") and  vchtype in (3) and dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)
                SQLStr = SQLStr & "  and dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtngstamt"
                ElseIf ReportFilters(1) = "N" Then
                    SQLStr = SQLStr & ") as srtngstamt"
                End If

                ' The outer table t keeps only the item's trantype 1 lines of type 9 or 3 in the
                ' period, optionally for one material center. SELECT DISTINCT mastercode1 gives
                ' one row per distinct item code found, so when the item name maps to several
                ' codes the reading loop sees repeated copies of the same totals.
                SQLStr = SQLStr & " FROM tran2 as t " _
                    & " WHERE t.mastercode1 in ("

                SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and t.trantype=1 and t.vchtype in (9,3) " _
                    & " and t.dated >= " & funcCnvDate(CDate(ReportFilters(3)), 0, False)

                SQLStr = SQLStr & "  and t.dated <= " & funcCnvDate(CDate(ReportFilters(4)), 0, False) & "" & ""
                If ReportFilters(1) = "Y" Then
                    SQLStr = SQLStr & " and t.mastercode2 in ("
                    SQLStr = SQLStr & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")"
                End If

                SalesQrytran = New ADODB.Recordset
                SalesQrytran = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLStr, 1)
                ' Each row carries identical totals, so the loop only assigns them again; if no
                ' row returns, the zeros set above stand.
                Do Until SalesQrytran.EOF = True

                    SumVal = 0

                    ' The NULL checks keep the zero from the reset when a subquery finds no lines.
                    If IsDBNull(SalesQrytran.Fields.Item("salevch").Value) = False Then SumSalVch = SalesQrytran.Fields.Item("salevch").Value

                    If IsDBNull(SalesQrytran.Fields.Item("srtnvch").Value) = False Then SumSrtnVch = SalesQrytran.Fields.Item("srtnvch").Value

                    ' Quantities are shown as magnitudes, so a stored total of -12 becomes 12.
                    ' Amounts and GST keep their stored sign.
                    If IsDBNull(SalesQrytran.Fields.Item("saleqty").Value) = False Then
                        If SalesQrytran.Fields.Item("saleqty").Value < 0 Then
                            SumSalQty = SalesQrytran.Fields.Item("saleqty").Value * (-1)
                        Else
                            SumSalQty = SalesQrytran.Fields.Item("saleqty").Value
                        End If
                    End If

                    If IsDBNull(SalesQrytran.Fields.Item("srtnqty").Value) = False Then
                        If SalesQrytran.Fields.Item("srtnqty").Value < 0 Then
                            srtnqty = SalesQrytran.Fields.Item("srtnqty").Value * (-1)
                        Else
                            srtnqty = SalesQrytran.Fields.Item("srtnqty").Value
                        End If
                    End If

                    If IsDBNull(SalesQrytran.Fields.Item("nettsaleqty").Value) = False Then
                        If SalesQrytran.Fields.Item("nettsaleqty").Value < 0 Then
                            sumNSQty = SalesQrytran.Fields.Item("nettsaleqty").Value * (-1)
                        Else
                            sumNSQty = SalesQrytran.Fields.Item("nettsaleqty").Value
                        End If
                    End If

                    ' A basis other than the two listed leaves all three amounts at zero.
                    If ReportFilters(15) = "Item Basic Amount" Then
                        If IsDBNull(SalesQrytran.Fields.Item("saleamt1").Value) = False Then SalAmt1 = SalesQrytran.Fields.Item("saleamt1").Value
                    ElseIf ReportFilters(15) = "Item Cost Amount" Then
                        If IsDBNull(SalesQrytran.Fields.Item("saleamt").Value) = False Then SalAmt1 = SalesQrytran.Fields.Item("saleamt").Value
                    End If

                    ' sumSleAmt receives the type 3 amount: srtnamt1 on the basic basis or srtnamt
                    ' on the cost basis.
                    If ReportFilters(15) = "Item Basic Amount" Then
                        If IsDBNull(SalesQrytran.Fields.Item("srtnamt1").Value) = False Then sumSleAmt = SalesQrytran.Fields.Item("srtnamt1").Value
                    ElseIf ReportFilters(15) = "Item Cost Amount" Then
                        If IsDBNull(SalesQrytran.Fields.Item("srtnamt").Value) = False Then sumSleAmt = SalesQrytran.Fields.Item("srtnamt").Value
                    End If

                    ' sumNSAmt is the combined type 9 and type 3 amount on the chosen basis.
                    If ReportFilters(15) = "Item Basic Amount" Then
                        If IsDBNull(SalesQrytran.Fields.Item("nettsaleamt1").Value) = False Then sumNSAmt = SalesQrytran.Fields.Item("nettsaleamt1").Value
                    ElseIf ReportFilters(15) = "Item Cost Amount" Then
                        If IsDBNull(SalesQrytran.Fields.Item("nettsaleamt").Value) = False Then sumNSAmt = SalesQrytran.Fields.Item("nettsaleamt").Value
                    End If

                    If IsDBNull(SalesQrytran.Fields.Item("salegstamt").Value) = False Then GSTSalAmt = SalesQrytran.Fields.Item("salegstamt").Value

                    If IsDBNull(SalesQrytran.Fields.Item("srtngstamt").Value) = False Then GSTSrtnAmt = SalesQrytran.Fields.Item("srtngstamt").Value

                    SalesQrytran.MoveNext()
                Loop
                ' Closed here because a new recordset is opened for each party.
                SalesQrytran.Close()

                Itm(0) = ""
                Itm(1) = ""
                Itm(2) = ""
                Itm(3) = ""
                Itm(4) = ""
                Itm(5) = ""
                Itm(6) = ""
                Itm(7) = ""
                Itm(8) = ""
                Itm(9) = ""
                Itm(10) = ""
                Itm(11) = ""
                Itm(12) = ""
                Itm(13) = ""

                ' With ReportFilters(9) set to "Y", every listed party gets a row, even when all
                ' its figures are zero. Otherwise the Else branch adds a row only when the
                ' quantities that matter for the mode are not all zero. Both branches fill the
                ' cells identically and must stay in step with each other and with the headers.
                If ReportFilters(9) = "Y" Then
                    If ReportFilters(7) = "Y" Then
                        ' With the address option, the name cell holds "pname;adress", with the
                        ' address after a semicolon.
                        Itm(Itmcd) = SalesQrymast.Fields.Item("pname").Value & ";" & SalesQrymast.Fields.Item("adress").Value
                        Itmcd = Itmcd + 1
                    Else
                        Itm(Itmcd) = SalesQrymast.Fields.Item("pname").Value
                        Itmcd = Itmcd + 1
                    End If

                    If ReportFilters(8) = "Y" Then
                        ' Convert.ToString gives an empty string for a NULL gstin instead of
                        ' failing.
                        Itm(Itmcd) = Convert.ToString(SalesQrymast.Fields.Item("gstin").Value)
                        Itmcd = Itmcd + 1
                    End If

                    ' Each figure is written as text with two decimals and added to the footer
                    ' cell of the same index. A blank footer cell is first set to the text of
                    ' Double zero so CDbl can read it. For example, footer "10.00" plus 2.5 gives
                    ' "12.50".
                    If ReportFilters(5) = "Nett Sale" Then
                        Itm(Itmcd) = FormatValue(sumNSQty, 2)
                        If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                        Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSQty, 2)
                        Itmcd = Itmcd + 1
                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        Itm(Itmcd) = FormatValue(SumSalQty, 2)
                        If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                        Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSalQty, 2)
                        Itmcd = Itmcd + 1
                        Itm(Itmcd) = FormatValue(srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                        Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + srtnqty, 2)
                        Itmcd = Itmcd + 1
                        Itm(Itmcd) = FormatValue(sumNSQty, 2)
                        If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                        Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSQty, 2)
                        Itmcd = Itmcd + 1
                    ElseIf ReportFilters(5) = "Sales Only" Then
                        Itm(Itmcd) = FormatValue(SumSalQty, 2)
                        If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                        Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSalQty, 2)
                        Itmcd = Itmcd + 1
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        Itm(Itmcd) = FormatValue(srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                        Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + srtnqty, 2)
                        Itmcd = Itmcd + 1
                    End If

                    ' The row's average price is amount over quantity, and a zero quantity writes
                    ' 0.00 instead of dividing. For example, a nett amount of 2500 over a nett
                    ' quantity of 20 gives 125.00.
                    If ReportFilters(14) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            Itm(Itmcd) = FormatValue(sumNSAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSAmt, 2)
                            Itmcd = Itmcd + 1
                            If sumNSQty <> 0 Then
                                Itm(Itmcd) = FormatValue(sumNSAmt / sumNSQty, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                ' The footer's average is set again after the loop, as the total
                                ' amount over the total quantity (100/10 and 50/1 give 150/11, about
                                ' 13.64).
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSAmt / sumNSQty, 2)
                                Itmcd = Itmcd + 1
                            Else
                                Itm(Itmcd) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + 0, 2)
                                Itmcd = Itmcd + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            ' In "Sales And Sales Return", the four amount cells are the type 9
                            ' amount, the type 3 amount, the combined amount, and the average of
                            ' the combined amount over the combined quantity.
                            Itm(Itmcd) = FormatValue(SalAmt1, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SalAmt1, 2)
                            Itmcd = Itmcd + 1

                            Itm(Itmcd) = FormatValue(sumSleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumSleAmt, 2)
                            Itmcd = Itmcd + 1
                            Itm(Itmcd) = FormatValue(sumNSAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSAmt, 2)
                            Itmcd = Itmcd + 1
                            If sumNSQty <> 0 Then
                                Itm(Itmcd) = FormatValue(sumNSAmt / sumNSQty, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                ' As in the Nett Sale case, this footer cell collects a sum of
                                ' averages until it is replaced after the loop.
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSAmt / sumNSQty, 2)
                                Itmcd = Itmcd + 1
                            Else
                                Itm(Itmcd) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + 0, 2)
                                Itmcd = Itmcd + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            Itm(Itmcd) = FormatValue(SalAmt1, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SalAmt1, 2)
                            Itmcd = Itmcd + 1
                            ' In "Sales Only", the average is the type 9 amount over the type 9
                            ' quantity; for example, 900 over 30 gives 30.00.
                            If SumSalQty <> 0 Then
                                Itm(Itmcd) = FormatValue(SalAmt1 / SumSalQty, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SalAmt1 / SumSalQty, 2)
                                Itmcd = Itmcd + 1
                            Else
                                Itm(Itmcd) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + 0, 2)
                                Itmcd = Itmcd + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            Itm(Itmcd) = FormatValue(sumSleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumSleAmt, 2)
                            Itmcd = Itmcd + 1
                            ' In "Sales Return Only", the average is the type 3 amount over the
                            ' type 3 quantity.
                            If srtnqty <> 0 Then
                                Itm(Itmcd) = FormatValue(sumSleAmt / srtnqty, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumSleAmt / srtnqty, 2)
                                Itmcd = Itmcd + 1
                            Else
                                Itm(Itmcd) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + 0, 2)
                                Itmcd = Itmcd + 1
                            End If
                        End If
                    End If
                    ' This split matches the GST headers: the two single modes get one column and
                    ' the other modes get both.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Sales Only" Then
                            Itm(Itmcd) = FormatValue(GSTSalAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + GSTSalAmt, 2)
                            Itmcd = Itmcd + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            Itm(Itmcd) = FormatValue(GSTSrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + GSTSrtnAmt, 2)
                            Itmcd = Itmcd + 1
                        Else
                            Itm(Itmcd) = FormatValue(GSTSalAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + GSTSalAmt, 2)
                            Itmcd = Itmcd + 1
                            Itm(Itmcd) = FormatValue(GSTSrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + GSTSrtnAmt, 2)
                            Itmcd = Itmcd + 1
                        End If
                    End If

                    ' Counts are formatted with two decimals like every other figure; Itmcd moves
                    ' only between the two count cells.
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(5) = "Sales Only" Then
                            Itm(Itmcd) = FormatValue(SumSalVch, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSalVch, 2)
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            Itm(Itmcd) = FormatValue(SumSrtnVch, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSrtnVch, 2)
                        Else
                            Itm(Itmcd) = FormatValue(SumSalVch, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSalVch, 2)
                            Itmcd = Itmcd + 1
                            Itm(Itmcd) = FormatValue(SumSrtnVch, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSrtnVch, 2)
                        End If
                    End If

                    ' ListViewItem(Itm) makes one subitem per array entry, so the slots past the
                    ' last column hold empty text that no column shows.
                    item = New ListViewItem(Itm)
                    ' The tag packs a marker, the party name (without the address) and filters 0
                    ' to 5, 10 and 12 to 15 into one semicolon-separated string. Field positions
                    ' hold only while the party name and these filters contain no semicolon.
                    item.Tag = "OnClickSalesAnalysis;" & SalesQrymast.Fields.Item("pname").Value & ";" & ReportFilters(0) & ";" _
                        & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) _
                        & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(10) & ";" _
                        & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";"
                    MastList.Items.Add(item)

                Else
                    ' "Sales Only" needs a nonzero type 9 quantity and "Sales Return Only" a
                    ' nonzero type 3 quantity; the other modes need either one. A "Nett Sale" row
                    ' can therefore show with a zero combined quantity when its sales or return
                    ' quantity is nonzero.
                    If ReportFilters(5) = "Sales Only" Then
                        flag = SumSalQty <> 0
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        flag = srtnqty <> 0
                    Else
                        ' The Boolean result is stored in the String flag as "True" or "False".
                        flag = SumSalQty <> 0 Or srtnqty <> 0
                    End If

                    ' CBool reads the stored text back as a Boolean.
                    If CBool(flag) = True Then

                        If ReportFilters(7) = "Y" Then
                            Itm(Itmcd) = SalesQrymast.Fields.Item("pname").Value & ";" & SalesQrymast.Fields.Item("adress").Value
                            Itmcd = Itmcd + 1
                        Else
                            Itm(Itmcd) = SalesQrymast.Fields.Item("pname").Value
                            Itmcd = Itmcd + 1
                        End If

                        If ReportFilters(8) = "Y" Then
                            Itm(Itmcd) = Convert.ToString(SalesQrymast.Fields.Item("gstin").Value)
                            Itmcd = Itmcd + 1
                        End If


                        ' From here the cells repeat the ReportFilters(9) = "Y" branch exactly, so
                        ' a column change must be made in both places.
                        If ReportFilters(5) = "Nett Sale" Then
                            Itm(Itmcd) = FormatValue(sumNSQty, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSQty, 2)
                            Itmcd = Itmcd + 1
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            Itm(Itmcd) = FormatValue(SumSalQty, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSalQty, 2)
                            Itmcd = Itmcd + 1
                            Itm(Itmcd) = FormatValue(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + srtnqty, 2)
                            Itmcd = Itmcd + 1
                            Itm(Itmcd) = FormatValue(sumNSQty, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSQty, 2)
                            Itmcd = Itmcd + 1
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            Itm(Itmcd) = FormatValue(SumSalQty, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSalQty, 2)
                            Itmcd = Itmcd + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            Itm(Itmcd) = FormatValue(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                            Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + srtnqty, 2)
                            Itmcd = Itmcd + 1
                        End If

                        If ReportFilters(14) = "Y" Then
                            If ReportFilters(5) = "Nett Sale" Then
                                Itm(Itmcd) = FormatValue(sumNSAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSAmt, 2)
                                Itmcd = Itmcd + 1
                                If sumNSQty <> 0 Then
                                    Itm(Itmcd) = FormatValue(sumNSAmt / sumNSQty, 2)
                                    If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                    ' The same sum-of-averages footer as above, replaced after the
                                    ' loop.
                                    Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSAmt / sumNSQty, 2)
                                    Itmcd = Itmcd + 1
                                Else
                                    Itm(Itmcd) = FormatValue(0, 2)
                                    If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                    Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + 0, 2)
                                    Itmcd = Itmcd + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                Itm(Itmcd) = FormatValue(SalAmt1, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SalAmt1, 2)
                                Itmcd = Itmcd + 1

                                Itm(Itmcd) = FormatValue(sumSleAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumSleAmt, 2)
                                Itmcd = Itmcd + 1
                                Itm(Itmcd) = FormatValue(sumNSAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSAmt, 2)
                                Itmcd = Itmcd + 1
                                If sumNSQty <> 0 Then
                                    Itm(Itmcd) = FormatValue(sumNSAmt / sumNSQty, 2)
                                    If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                    Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumNSAmt / sumNSQty, 2)
                                    Itmcd = Itmcd + 1
                                Else
                                    Itm(Itmcd) = FormatValue(0, 2)
                                    If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                    Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + 0, 2)
                                    Itmcd = Itmcd + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales Only" Then
                                Itm(Itmcd) = FormatValue(SalAmt1, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SalAmt1, 2)
                                Itmcd = Itmcd + 1
                                If SumSalQty <> 0 Then
                                    Itm(Itmcd) = FormatValue(SalAmt1 / SumSalQty, 2)
                                    If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                    Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SalAmt1 / SumSalQty, 2)
                                    Itmcd = Itmcd + 1
                                Else
                                    Itm(Itmcd) = FormatValue(0, 2)
                                    If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                    Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + 0, 2)
                                    Itmcd = Itmcd + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                Itm(Itmcd) = FormatValue(sumSleAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumSleAmt, 2)
                                Itmcd = Itmcd + 1
                                If srtnqty <> 0 Then
                                    Itm(Itmcd) = FormatValue(sumSleAmt / srtnqty, 2)
                                    If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                    Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + sumSleAmt / srtnqty, 2)
                                    Itmcd = Itmcd + 1
                                Else
                                    Itm(Itmcd) = FormatValue(0, 2)
                                    If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                    Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + 0, 2)
                                    Itmcd = Itmcd + 1
                                End If
                            End If
                        End If
                        If ReportFilters(10) = "Y" Then
                            If ReportFilters(5) = "Sales Only" Then
                                Itm(Itmcd) = FormatValue(GSTSalAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + GSTSalAmt, 2)
                                Itmcd = Itmcd + 1
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                Itm(Itmcd) = FormatValue(GSTSrtnAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + GSTSrtnAmt, 2)
                                Itmcd = Itmcd + 1
                            Else
                                Itm(Itmcd) = FormatValue(GSTSalAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + GSTSalAmt, 2)
                                Itmcd = Itmcd + 1
                                Itm(Itmcd) = FormatValue(GSTSrtnAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + GSTSrtnAmt, 2)
                                Itmcd = Itmcd + 1
                            End If
                        End If

                        If ReportFilters(11) = "Y" Then
                            If ReportFilters(5) = "Sales Only" Then
                                Itm(Itmcd) = FormatValue(SumSalVch, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSalVch, 2)
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                Itm(Itmcd) = FormatValue(SumSrtnVch, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSrtnVch, 2)
                            Else
                                Itm(Itmcd) = FormatValue(SumSalVch, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSalVch, 2)
                                Itmcd = Itmcd + 1
                                Itm(Itmcd) = FormatValue(SumSrtnVch, 2)
                                If Len(Trim(Throw_Total_Footer(Itmcd))) = 0 Then Throw_Total_Footer(Itmcd) = 0#
                                Throw_Total_Footer(Itmcd) = FormatValue(CDbl(Throw_Total_Footer(Itmcd)) + SumSrtnVch, 2)
                            End If
                        End If

                        ' The same item and tag layout as in the show-every-party branch.
                        item = New ListViewItem(Itm)
                        item.Tag = "OnClickSalesAnalysis;" & SalesQrymast.Fields.Item("pname").Value & ";" & ReportFilters(0) & ";" _
                            & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) _
                            & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(10) & ";" _
                            & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";"
                        MastList.Items.Add(item)
                    End If
                End If
                ' An abort leaves the loop at its top before this party's row work, so the last
                ' party read is not processed.
                SalesQrymast.MoveNext()
            Loop
            SalesQrymast.Close()

            ' The footer average is recomputed only when amount columns exist. qtycol starts at 1,
            ' the first column after the name, or at 2 with GSTIN. For "Sales And Sales Return" it
            ' moves two further to the nett quantity, and the average sits four past it after the
            ' three amounts. For the single-quantity modes, the average sits two past the
            ' quantity, after one amount. In every case avgcol - 1 is the amount total that pairs
            ' with qtycol.
            If ReportFilters(14) = "Y" Then
                Dim qtycol As Integer = 1, avgcol As Integer = 0
                If ReportFilters(8) = "Y" Then qtycol = 2
                ' Without GSTIN, quantities sit at 1, 2 and 3, amounts at 4, 5 and 6, and the
                ' average at 7. qtycol becomes 3 and avgcol 7, so the footer average is column 6
                ' over column 3. With GSTIN everything moves one to the right and avgcol is 8.
                If ReportFilters(5) = "Sales And Sales Return" Then
                    qtycol = qtycol + 2 : avgcol = qtycol + 4
                ElseIf ReportFilters(5) = "Nett Sale" Or ReportFilters(5) = "Sales Only" Or ReportFilters(5) = "Sales Return Only" Then
                    avgcol = qtycol + 2
                End If
                ' The average cell is recomputed only when it holds some text. A zero quantity
                ' total writes 0.00 instead of dividing.
                If avgcol > 0 AndAlso Len(Trim(Throw_Total_Footer(avgcol))) > 0 Then
                    If CDbl(Throw_Total_Footer(qtycol)) = 0 Then
                        Throw_Total_Footer(avgcol) = FormatValue(0, 2)
                    Else
                        ' For example, in "Sales Only" a total amount of 1350.00 over a total
                        ' quantity of 45.00 gives 30.00.
                        Throw_Total_Footer(avgcol) = FormatValue(CDbl(Throw_Total_Footer(avgcol - 1)) / CDbl(Throw_Total_Footer(qtycol)), 2)
                    End If
                End If
            End If
        End If
        ' These lines run on both paths: they raise tmpentercnt and reportAbort, hide the bar and
        ' let the window repaint. reportAbort is still True when a completed build returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
