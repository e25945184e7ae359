' Builds a salesman-wise item report in a ListView, with one group of rows per item and one row
' per salesman slot, commission basis and voucher type found in that item's tran2 rows for the
' chosen period. The method first lays out the columns from the filter list. It then runs one
' grouped query over tran2 for item totals and, for each item, a second query that unions the
' three salesman slots of each tran2 row into report rows. Each numeric cell is also added into
' Throw_Total_Footer at the same index, so the footer array and the ListView columns must stay in
' step. The shared StockValuationReport.ReportOptions flags tmpentercnt and reportAbort are set
' when the method finishes normally, and reportAbort is checked between items so a run can stop
' early.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by position. 0 set to "ONE" limits the report to the salesman named in
    ''' 1. 2 and 3 are the from and to dates. 4 set to "Y" widens SALE and PURCHASE to two voucher
    ''' types each. 5 set to "Y" adds quantity and unit columns. 6 picks Main, Sub or the other
    ''' unit. 7 is the voucher type (ALL, SALE, PURCHASE, RECEIPT, PAYMENT). 8 is ALL or one
    ''' salesman slot. 9 set to "Y" prints the item columns only on an item's first row.
    ''' ReportReload is ByRef so the caller keeps this toggle between calls.
    ''' </summary>
    Public Sub loadsalesmanitemwisedetails(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                              ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                                ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                                                ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                                ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                                ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                                ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                                                ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                                ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' With the refresh box checked, a call made after an earlier build (ReportReload already
        ' True) rebuilds nothing. It only resets the shared flags and hides the progress bar,
        ' leaving the current rows on screen. Otherwise the report is rebuilt from scratch.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' The item loop below checks reportAbort, so setting it here also tells that loop to
            ' stop.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint, so the hidden progress bar disappears before control
            ' returns to the caller.
            Application.DoEvents()
        Else
            ' ReportReload is set before any query runs, so it stays True even if reportAbort cuts
            ' the build short. The next call with the refresh box checked then takes the short
            ' path above.
            ReportReload = True
            Dim StrSqlQuery As String
            Dim Salesmantranstring As String
            Dim tmprsSaleman As ADODB.Recordset
            LableHading.Text = "SalesMan Itemwise Details"
            ' Both items and columns are cleared because the column set depends on filters 5 and 7
            ' and can change between runs.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer totals array are prepared before any row
            ' is added, because each row adds into the Throw_Total_Footer entries by index.
            StockValuationReport.SetReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The column order here fixes the StrArr index each value must land at: 0 item, 1 bill
            ' amount, 2 taxable amount, 3 total commission, 4 salesman name, 5 profile and 6
            ' salesman sale or purchase amount. After these come the optional quantity and unit,
            ' then the basis percent and the commission amounts.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Commision", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("SalesMan Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Profile", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)

            ' When quantities are shown, Qty and Unit take indices 7 and 8, which pushes the basis
            ' percent to 9 and the commission amounts to 10 and 11. Without them those columns sit
            ' at 7, 8 and 9.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

            End If

            MastList.Columns.Add("Comm. Basis %", 150, HorizontalAlignment.Right)
            ' SALE gives only a Sales commission column and PURCHASE only a Purchase one. ALL,
            ' RECEIPT, PAYMENT or any other value gives both, with Sales first; the row code
            ' relies on that order when it skips a cell for purchase rows.
            If ReportFilters.Item(7) = "SALE" Then
                MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)

            End If


            Dim i As Integer
            Dim itemvoucher As String
            Dim adjVchRs As ADODB.Recordset

            Dim itemindex As Integer

            Dim itemvchstring As String
            Dim tmpcode As Object
            Dim tmpcode1 As Object
            Dim curmastercode As Object
            Dim tmpcode3 As String
            Dim printsaleaman1 As Double


            Dim salemanlevelapp1 As Boolean
            Dim salemanlevelapp2 As Boolean
            Dim salemanlevelapp3 As Boolean

            Dim StrArr() As String

            ' StrArr holds one row's cell texts. ReDim 20 gives indices 0 to 20, more than a row
            ' fills: index 11 is the furthest write, reached with quantities shown and a purchase
            ' amount in the two-column layout.
            ReDim StrArr(20)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Column widths are applied under this report's key only after every column has been
            ' added.
            StockValuationReport.fillcolumnwidth("salesmanitemwisedetails", MastList)

            ' The period header uses the shared display formatter when the company date type
            ' matches DateFormatTag, and a fixed dd-MM-yyyy pattern otherwise. Both read the same
            ' from and to filter values that the queries use.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header4.Text = "From : " & StockValuationReport.getDateForDisplay(ReportFilters.Item(2)) & " To : " & StockValuationReport.getDateForDisplay(ReportFilters.Item(3))
            Else
                Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If


            ' Salesmantranstring becomes the total commission expression. It ends in a comma
            ' because it is spliced into the select list just before billamt. With ALL, the
            ' configured salesman count decides how many of v93, v94 and v95 are added:
            ' NumberOfSaleman = 2 gives sum(v93+v94), and any count other than 1 or 2 sums all
            ' three. A single slot sums only its own column.
            If ReportFilters.Item(8) = "ALL" Then
                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                    Salesmantranstring = "sum(v93) as totalcomm,"
                ElseIf AppGlobals.AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                    Salesmantranstring = "sum(v93+v94) as totalcomm,"
                Else
                    Salesmantranstring = "sum(v93+v94+v95) as totalcomm,"
                End If
            ElseIf ReportFilters.Item(8) = "SaleMan 1" Then
                Salesmantranstring = "sum(v93) as totalcomm,"
            ElseIf ReportFilters.Item(8) = "SaleMan 2" Then
                Salesmantranstring = "sum(v94) as totalcomm,"
            ElseIf ReportFilters.Item(8) = "SaleMan 3" Then
                Salesmantranstring = "sum(v95) as totalcomm,"
            End If

            printsaleaman1 = 0

            salemanlevelapp1 = False
            salemanlevelapp2 = False
            salemanlevelapp3 = False

            ' Each slot's commission setting is read once here. "Voucher Level" later makes that
            ' slot's rows show vchamt instead of itemamt as the salesman amount.
            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp1 = "Voucher Level" Then
                salemanlevelapp1 = True
            End If

            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp2 = "Voucher Level" Then
                salemanlevelapp2 = True
            End If

            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp3 = "Voucher Level" Then
                salemanlevelapp3 = True
            End If

            ' itemvchstring collects voucher codes to leave out of the item query. It starts with
            ' -999 so the NOT IN list is never empty; if codes 101 and 102 come back, it becomes
            ' "-999,101,102". Null codes are skipped.
            itemvchstring = "-999"
            ' tran1 vouchers with adjrectype 25 or 8 and vchtype 2 or 9 are excluded only from the
            ' item totals query; the per-item salesman queries below do not apply this exclusion.
            StrSqlQuery = "  select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9) "
            adjVchRs = New ADODB.Recordset
            ' The query text is run with argument 1, and the result is walked to EOF, appending
            ' each non-null vchcode after a comma.
            adjVchRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSqlQuery, 1)
            If adjVchRs.RecordCount > 0 Then
                Do While adjVchRs.EOF = False
                    If Not IsDBNull(adjVchRs.Fields("vchcode").Value) Then
                        itemvchstring = itemvchstring & "," & adjVchRs.Fields("vchcode").Value
                    End If
                    adjVchRs.MoveNext()
                Loop
            End If

            ' When quantities are shown, a unit name is added to the item query. It is the name of
            ' the master1 row of mastertype 8 whose code is stored in the item's v1 (Main), v4
            ' (Sub) or v8 (any other value). The row loop reads it back as tmpRs "unit".
            If ReportFilters.Item(5) = "Y" Then
                If ReportFilters.Item(6) = "Main" Then
                    Salesmantranstring = Salesmantranstring & "(select name from master1 as m where m.mastertype=8 and m.code in(select v1 from master1 as t where t.code=tran2.mastercode1)) as unit,"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Salesmantranstring = Salesmantranstring & "(select name from master1 as m where m.mastertype=8 and m.code in(select v4 from master1 as t where t.code=tran2.mastercode1)) as unit,"

                Else
                    Salesmantranstring = Salesmantranstring & "(select name from master1 as m where m.mastertype=8 and m.code in(select v8 from master1 as t where t.code=tran2.mastercode1)) as unit,"
                End If
            End If

            ' The item query groups tran2 rows with trantype 1 by mastercode1. For each item it
            ' gives the total commission, the bill amount (sum of v151), the taxable value (sum of
            ' v61), the item name from mastertype 6 and, optionally, the unit. Each resulting row
            ' drives one pass of the outer loop.
            StrSqlQuery = " select mastercode1," & Salesmantranstring & "sum(v151) as billamt,sum(v61) as taxableval,(select m.name from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6) as iname from tran2 where trantype=1 and vchcode not in(" & itemvchstring & ")"

            ' Both date bounds are inclusive, so rows dated on the from or to date are counted.
            StrSqlQuery = StrSqlQuery & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & ""


            ' With ALL, the voucher-type filter only drops types 12, 13, 26, 27, 31 and 32. With
            ' filter 4 set to "Y", SALE matches 3 or 9 and PURCHASE matches 10 or 2; otherwise
            ' SALE is 9 alone and PURCHASE is 2 alone. RECEIPT (14) and PAYMENT (19) are the same
            ' either way. A filter 7 value not listed adds no voucher-type condition at all. This
            ' block is repeated in every salesman query and must be changed in all of them
            ' together.
            If ReportFilters.Item(7) = "ALL" Then
                StrSqlQuery = StrSqlQuery & " and vchtype not in (12,13,26,27,31,32)"
            ElseIf ReportFilters.Item(4) = "Y" Then
                If ReportFilters.Item(7) = "SALE" Then
                    StrSqlQuery = StrSqlQuery & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                    StrSqlQuery = StrSqlQuery & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                    StrSqlQuery = StrSqlQuery & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                    StrSqlQuery = StrSqlQuery & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                End If
            Else
                If ReportFilters.Item(7) = "SALE" Then
                    StrSqlQuery = StrSqlQuery & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                    StrSqlQuery = StrSqlQuery & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                    StrSqlQuery = StrSqlQuery & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                    StrSqlQuery = StrSqlQuery & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                End If
            End If


            ' For one salesman, the name is turned into a code with MasterName2Code(name, 19, 0).
            ' A tran2 row qualifies if that code is in any of its three salesman slots, v84, v85
            ' or v86.
            If ReportFilters.Item(0) = "ONE" Then
                StrSqlQuery = StrSqlQuery & " and (v84= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & " or v85= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & " or v86= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & ") "
            End If

            StrSqlQuery = StrSqlQuery & " group by mastercode1"

            Dim tmpRs As ADODB.Recordset

            tmpRs = New ADODB.Recordset
            tmpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSqlQuery, 1)
            ' ProgressCounter starts at 1 and is increased after each update, so the bar shows the
            ' position of the item being processed. For example, item 3 of 12 gives (3 / 12) * 100
            ' = 25, and the last item gives 100.
            ProgressCounter = 1
            i = 0
            itemindex = 0
            ' An item query with no rows skips the loop, leaving only the columns and headers on
            ' screen.
            If tmpRs.RecordCount > 0 Then
                Do While Not tmpRs.EOF
                    ' reportAbort is checked once per item. When it is set, the method returns at
                    ' once, keeping the rows already added and not running the closing block
                    ' below.
                    If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub
                    PrgressBar.Value = (ProgressCounter / tmpRs.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1
                    curmastercode = tmpRs.Fields("mastercode1").Value

                    ' tmpcode3 is emptied for each item because the single-slot branches build it
                    ' by appending rather than by a fresh assignment.
                    tmpcode = 0
                    tmpcode3 = ""
                    ' With ALL slots, one select per slot is combined with UNION ALL. Each part
                    ' takes this item's tran2 rows where that slot's salesman code (v84, v85 or
                    ' v86) is nonzero and labels them sm 1, 2 or 3. It names the salesman from
                    ' master1 and takes that slot's basis value (v90, v91, v92) and amount (v93,
                    ' v94, v95). A tran2 row with two salesmen therefore feeds two report rows.
                    If ReportFilters.Item(8) = "ALL" Then
                        ' In this branch itemamt and vchamt are both sum(v99), so the Voucher
                        ' Level setting picks the same figure; the single-slot branches sum v61
                        ' into itemamt. In every branch sqty is the same sum of v145 as mqty.
                        tmpcode3 = "  select sname,sm,vchtype,value1 as value3,sum(v145) as mqty,sum(v146) as aqty,sum(v145) as sqty,sum(amt) as amt1 ,sum(v99) as itemamt,sum(v99) as vchamt from(select vchtype,dated,1 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v84) as sname,v145,v146,v147,v87,v90 as value1,v93 as amt,v96,v61,v99  from tran2 "
                        ' The item code, dates and voucher filter are repeated inside each union
                        ' part because each part reads tran2 on its own.
                        tmpcode3 = tmpcode3 & " where v84<>0 and mastercode1=" & tmpRs.Fields("mastercode1").Value & " and trantype=1 "

                        tmpcode3 = tmpcode3 & "  and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & ""


                        If ReportFilters.Item(7) = "ALL" Then
                            tmpcode3 = tmpcode3 & " and vchtype not in (12,13,26,27,31,32)"
                        ElseIf ReportFilters.Item(4) = "Y" Then
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If
                        Else
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If

                        End If

                        ' With one salesman chosen, each part is tied to its own slot holding that
                        ' code, so a part only yields rows where that salesman sits in that slot.
                        If ReportFilters.Item(0) = "ONE" Then
                            tmpcode3 = tmpcode3 & " and v84= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & ""
                        End If
                        ' UNION ALL keeps rows from different slots apart. The outer grouping
                        ' never merges them because sm is one of its keys.
                        tmpcode3 = tmpcode3 & " union all "
                        tmpcode3 = tmpcode3 & " select vchtype,dated,2 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v85) as sname,v145,v146,v147,v88,v91 as value1,v94 as amt,v97,v61,v99  from tran2 "
                        tmpcode3 = tmpcode3 & " where v85<>0 and mastercode1=" & tmpRs.Fields("mastercode1").Value & " and trantype=1 "

                        tmpcode3 = tmpcode3 & "  and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & ""


                        If ReportFilters.Item(7) = "ALL" Then
                            tmpcode3 = tmpcode3 & " and vchtype not in (12,13,26,27,31,32)"
                        ElseIf ReportFilters.Item(4) = "Y" Then
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If
                        Else
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If
                        End If

                        If ReportFilters.Item(0) = "ONE" Then
                            tmpcode3 = tmpcode3 & " and v85= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & ""
                        End If


                        tmpcode3 = tmpcode3 & " union all "
                        tmpcode3 = tmpcode3 & " select vchtype,dated,3 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v86) as sname,v145,v146,v147,v89,v92 as value1,v95 as amt,v98,v61,v99  from tran2 "
                        tmpcode3 = tmpcode3 & " where v86<>0 and mastercode1=" & tmpRs.Fields("mastercode1").Value & " and trantype=1 "

                        tmpcode3 = tmpcode3 & "  and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & ""


                        If ReportFilters.Item(7) = "ALL" Then
                            tmpcode3 = tmpcode3 & " and vchtype not in (12,13,26,27,31,32)"
                        ElseIf ReportFilters.Item(4) = "Y" Then
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"

                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If
                        Else
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If

                        End If


                        If ReportFilters.Item(0) = "ONE" Then
                            tmpcode3 = tmpcode3 & " and v86= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & ""
                        End If

                        ' The union is wrapped as derived table v and grouped by basis value,
                        ' salesman name, slot and voucher type. One salesman therefore gets
                        ' separate rows for each distinct basis value and each voucher type,
                        ' ordered by salesman name.
                        tmpcode3 = tmpcode3 & " ) as v group by value1,sname,sm,vchtype order by sname"

                    ElseIf ReportFilters.Item(8) = "SaleMan 1" Then
                        ' A single slot uses the same shape with only that slot's columns. The
                        ' select-list order differs between branches, but every field is later
                        ' read by name.
                        tmpcode3 = "  select sname,sm,value1 as value3,vchtype,sum(v145) as mqty,sum(v146) as aqty,sum(v145) as sqty,sum(amt) as amt1 ,sum(v61) as itemamt,sum(v99) as vchamt from(select dated,1 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v84) as sname,v145,v146,v147,v87,v90 as value1,v93 as amt,v96,vchtype,v61,v99  from tran2 "
                        tmpcode3 = tmpcode3 & " where v84<>0 and mastercode1=" & tmpRs.Fields("mastercode1").Value & " and trantype=1 "

                        tmpcode3 = tmpcode3 & "  and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & ""


                        If ReportFilters.Item(7) = "ALL" Then
                            tmpcode3 = tmpcode3 & " and vchtype not in (12,13,26,27,31,32)"
                        ElseIf ReportFilters.Item(4) = "Y" Then
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If
                        Else
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If

                        End If


                        If ReportFilters.Item(0) = "ONE" Then
                            tmpcode3 = tmpcode3 & " and v84= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & ""
                        End If
                        tmpcode3 = tmpcode3 & " ) as v group by value1,sname,sm,vchtype order by sname"
                    ElseIf ReportFilters.Item(8) = "SaleMan 2" Then

                        ' Appending to the emptied tmpcode3 acts as a fresh assignment, here and
                        ' in the slot 3 branch.
                        tmpcode3 = tmpcode3 & " select sname,vchtype,sm,value1 as value3,sum(v145) as mqty,sum(v146) as aqty,sum(v145) as sqty,sum(amt) as amt1 ,sum(v61) as itemamt,sum(v99) as vchamt from(select dated,2 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v85) as sname,v145,v146,v147,v88,v91 as value1,v94 as amt,v97,vchtype,v61,v99  from tran2 "
                        tmpcode3 = tmpcode3 & " where v85<>0 and mastercode1=" & tmpRs.Fields("mastercode1").Value & " and trantype=1 "

                        tmpcode3 = tmpcode3 & "  and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & ""


                        If ReportFilters.Item(7) = "ALL" Then
                            tmpcode3 = tmpcode3 & " and vchtype not in (12,13,26,27,31,32)"
                        ElseIf ReportFilters.Item(4) = "Y" Then
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If
                        Else
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If


                        End If


                        If ReportFilters.Item(0) = "ONE" Then
                            tmpcode3 = tmpcode3 & " and v85= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & ""
                        End If
                        tmpcode3 = tmpcode3 & " ) as v group by value1,sname,sm,vchtype order by sname"
                    ElseIf ReportFilters.Item(8) = "SaleMan 3" Then
                        tmpcode3 = tmpcode3 & " select vchtype,sname,sm,value1 as value3,sum(v145) as mqty,sum(v146) as aqty,sum(v145) as sqty,sum(amt) as amt1 ,sum(v61) as itemamt,sum(v99) as vchamt from(select dated,3 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v86) as sname,v145,v146,v147,v89,v92 as value1,v95 as amt,v98,vchtype,v61,v99  from tran2 "
                        tmpcode3 = tmpcode3 & " where v86<>0 and mastercode1=" & tmpRs.Fields("mastercode1").Value & " and trantype=1 "

                        tmpcode3 = tmpcode3 & "  and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & ""


                        If ReportFilters.Item(7) = "ALL" Then
                            tmpcode3 = tmpcode3 & " and vchtype not in (12,13,26,27,31,32)"
                        ElseIf ReportFilters.Item(4) = "Y" Then
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If
                        Else
                            If ReportFilters.Item(7) = "SALE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                                tmpcode3 = tmpcode3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                            End If
                        End If


                        If ReportFilters.Item(0) = "ONE" Then
                            tmpcode3 = tmpcode3 & " and v86= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & ""
                        End If
                        tmpcode3 = tmpcode3 & " ) as v group by value1,sname,sm,vchtype order by sname"
                    End If
                    tmprsSaleman = New ADODB.Recordset
                    ' Each row of this result becomes one ListView row under the current item.
                    tmprsSaleman = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpcode3, 1)

                    Do While Not tmprsSaleman.EOF
                        ' printsaleaman1 and itemindex restart for each row. itemindex is both the
                        ' write position in StrArr and the index into the footer totals.
                        printsaleaman1 = 0
                        itemindex = 0

                        ' Clearing 0 to 11 covers every cell a row can write. Nothing from the
                        ' previous row survives in a cell this row leaves unset, such as a null
                        ' unit or the sales commission cell of a purchase row.
                        StrArr(0) = ""
                        StrArr(1) = ""
                        StrArr(2) = ""
                        StrArr(3) = ""
                        StrArr(4) = ""
                        StrArr(5) = ""
                        StrArr(6) = ""
                        StrArr(7) = ""
                        StrArr(8) = ""
                        StrArr(9) = ""
                        StrArr(10) = ""
                        StrArr(11) = ""

                        ' tmpcode1 is assigned only when filter 9 is "Y". In that case the second
                        ' and later salesman rows of the same item get blank first four cells and
                        ' add nothing to those footer totals, so each item's bill, taxable and
                        ' commission totals count once. Either way four cells are used, which
                        ' keeps the later columns aligned.
                        If tmpcode1 <> tmpRs.Fields("mastercode1").Value Then
                            StrArr(itemindex) = tmpRs.Fields("iname").Value
                            itemindex = itemindex + 1
                            StrArr(itemindex) = NumberToWords.FormatAmount(tmpRs.Fields("billamt").Value, 2)
                            ' A blank footer entry is seeded with 0 so CDbl can read it. Each
                            ' total is kept as text, reformatted to 2 decimals by
                            ' NumberToWords.FormatAmount after every addition; a stored 150 plus a
                            ' bill amount of 25.5 gives 175.5 before formatting.
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmpRs.Fields("billamt").Value), 2)
                            itemindex = itemindex + 1
                            StrArr(itemindex) = NumberToWords.FormatAmount(tmpRs.Fields("taxableval").Value, 2)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmpRs.Fields("taxableval").Value), 2)

                            itemindex = itemindex + 1
                            ' totalcomm comes from the item query's expression, which was built
                            ' from filter 8 and the configured salesman count.
                            StrArr(itemindex) = NumberToWords.FormatAmount(tmpRs.Fields("totalcomm").Value, 2)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmpRs.Fields("totalcomm").Value), 2)

                            itemindex = itemindex + 1

                        Else
                            StrArr(itemindex) = ""
                            itemindex = itemindex + 1
                            StrArr(itemindex) = ""
                            itemindex = itemindex + 1
                            StrArr(itemindex) = ""
                            itemindex = itemindex + 1
                            StrArr(itemindex) = ""
                            itemindex = itemindex + 1
                        End If

                        ' A null salesman name, which occurs when the slot code has no master1
                        ' match, leaves the cell blank but still uses index 4.
                        If IsDBNull(tmprsSaleman.Fields("sname").Value) = True Then
                            StrArr(itemindex) = ""
                            itemindex = itemindex + 1
                        Else
                            StrArr(itemindex) = tmprsSaleman.Fields("sname").Value
                            itemindex = itemindex + 1

                        End If

                        ' Profile shows the slot number, for example "Saleman2" for the second
                        ' slot.
                        StrArr(itemindex) = "Saleman" & tmprsSaleman.Fields("sm").Value
                        itemindex = itemindex + 1

                        ' The salesman amount at index 6 is the row's vchamt when that slot is set
                        ' to Voucher Level, and itemamt otherwise. A null sum, or an sm outside 1
                        ' to 3, leaves it at 0.
                        If tmprsSaleman.Fields("sm").Value = 1 Then
                            If salemanlevelapp1 = True Then
                                If Not IsDBNull(tmprsSaleman.Fields("vchamt").Value) = True Then
                                    printsaleaman1 = tmprsSaleman.Fields("vchamt").Value
                                End If
                            Else
                                If Not IsDBNull(tmprsSaleman.Fields("itemamt").Value) = True Then
                                    printsaleaman1 = tmprsSaleman.Fields("itemamt").Value
                                End If
                            End If

                        ElseIf tmprsSaleman.Fields("sm").Value = 2 Then
                            If salemanlevelapp2 = True Then
                                If Not IsDBNull(tmprsSaleman.Fields("vchamt").Value) = True Then
                                    printsaleaman1 = tmprsSaleman.Fields("vchamt").Value
                                End If
                            Else
                                If Not IsDBNull(tmprsSaleman.Fields("itemamt").Value) = True Then
                                    printsaleaman1 = tmprsSaleman.Fields("itemamt").Value
                                End If
                            End If


                        ElseIf tmprsSaleman.Fields("sm").Value = 3 Then
                            If salemanlevelapp3 = True Then
                                If Not IsDBNull(tmprsSaleman.Fields("vchamt").Value) = True Then
                                    printsaleaman1 = tmprsSaleman.Fields("vchamt").Value
                                End If
                            Else
                                If Not IsDBNull(tmprsSaleman.Fields("itemamt").Value) = True Then
                                    printsaleaman1 = tmprsSaleman.Fields("itemamt").Value
                                End If
                            End If

                        End If
                        ' Like the item cells, this amount is added into the footer total at the
                        ' same index, 6.
                        StrArr(itemindex) = NumberToWords.FormatAmount(printsaleaman1, 2)
                        If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                        Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(itemindex)) + printsaleaman1, 2)
                        itemindex = itemindex + 1

                        ' Quantity and unit use indices 7 and 8. The sign test uses mqty for every
                        ' unit kind, and a negative mqty flips whichever quantity is shown: an
                        ' mqty of -5 with Main prints 5 and adds 5 to the total. Main uses mqty
                        ' with QtyDecimal, Sub uses sqty with SubUnitDecimal, and any other value
                        ' uses aqty with AltQtyDecimal.
                        If ReportFilters.Item(5) = "Y" Then
                            If tmprsSaleman.Fields("mqty").Value < 0 Then
                                If ReportFilters.Item(6) = "Main" Then
                                    StrArr(itemindex) = StockValuationReport.getStringFromNumber(tmprsSaleman.Fields("mqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)

                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    ' The cell uses the unit's own decimal setting, but the footer
                                    ' total is always kept to 2 decimals.
                                    Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("mqty").Value * -1)), 2)

                                    itemindex = itemindex + 1
                                    ' The unit comes from the item row, so every salesman row of
                                    ' an item shows the same unit. A null unit leaves the cleared
                                    ' cell empty, and the index still advances.
                                    If Not IsDBNull(tmpRs.Fields("unit").Value) Then
                                        StrArr(itemindex) = tmpRs.Fields("unit").Value
                                    End If
                                    itemindex = itemindex + 1

                                ElseIf ReportFilters.Item(6) = "Sub" Then
                                    StrArr(itemindex) = StockValuationReport.getStringFromNumber(tmprsSaleman.Fields("sqty").Value * -1, AppGlobals.InventorySettings.SubUnitDecimal)

                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("sqty").Value * -1)), 2)

                                    itemindex = itemindex + 1
                                    If Not IsDBNull(tmpRs.Fields("unit").Value) Then
                                        StrArr(itemindex) = tmpRs.Fields("unit").Value
                                    End If

                                    itemindex = itemindex + 1
                                Else
                                    StrArr(itemindex) = StockValuationReport.getStringFromNumber(tmprsSaleman.Fields("aqty").Value * -1, AppGlobals.InventorySettings.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("aqty").Value * -1)), 2)
                                    itemindex = itemindex + 1
                                    If Not IsDBNull(tmpRs.Fields("unit").Value) Then
                                        StrArr(itemindex) = tmpRs.Fields("unit").Value
                                    End If
                                    itemindex = itemindex + 1
                                End If
                            Else
                                ' When mqty is zero or positive, the same three unit choices apply
                                ' without a sign change.
                                If ReportFilters.Item(6) = "Main" Then
                                    StrArr(itemindex) = StockValuationReport.getStringFromNumber(tmprsSaleman.Fields("mqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("mqty").Value)), 2)
                                    itemindex = itemindex + 1
                                    If Not IsDBNull(tmpRs.Fields("unit").Value) Then
                                        StrArr(itemindex) = tmpRs.Fields("unit").Value
                                    End If
                                    itemindex = itemindex + 1

                                ElseIf ReportFilters.Item(6) = "Sub" Then
                                    StrArr(itemindex) = StockValuationReport.getStringFromNumber(tmprsSaleman.Fields("sqty").Value, AppGlobals.InventorySettings.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("sqty").Value)), 2)
                                    itemindex = itemindex + 1
                                    If Not IsDBNull(tmpRs.Fields("unit").Value) Then
                                        StrArr(itemindex) = tmpRs.Fields("unit").Value
                                    End If
                                    itemindex = itemindex + 1
                                Else
                                    StrArr(itemindex) = StockValuationReport.getStringFromNumber(tmprsSaleman.Fields("aqty").Value, AppGlobals.InventorySettings.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                    Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("aqty").Value)), 2)
                                    itemindex = itemindex + 1
                                    If Not IsDBNull(tmpRs.Fields("unit").Value) Then
                                        StrArr(itemindex) = tmpRs.Fields("unit").Value
                                    End If
                                    itemindex = itemindex + 1
                                End If


                            End If

                        End If

                        ' The grouped basis value goes to index 7, or 9 when quantities are shown,
                        ' and is summed into that column's footer.
                        StrArr(itemindex) = NumberToWords.FormatAmount(tmprsSaleman.Fields("value3").Value, 2)
                        If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                        Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("value3").Value)), 2)
                        itemindex = itemindex + 1

                        ' Commission amounts follow the columns built earlier. With SALE or
                        ' PURCHASE there is one amount column, filled only when the row's voucher
                        ' type is 9 or 2 respectively. Otherwise a type 9 row fills the Sales
                        ' column, and a type 2 row first skips it so its value lands under
                        ' Purchase. Without quantities, for example, the basis is at 7, Sales at 8
                        ' and Purchase at 9. Rows of any other type leave both cells blank.
                        If ReportFilters.Item(7) = "SALE" And tmprsSaleman.Fields("vchtype").Value = 9 Then
                            ' The cell is formatted with the currency decimal setting, while its
                            ' footer total is kept to 2 decimals.
                            StrArr(itemindex) = NumberToWords.FormatAmount(tmprsSaleman.Fields("amt1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("amt1").Value)), 2)
                            itemindex = itemindex + 1
                        ElseIf ReportFilters.Item(7) = "PURCHASE" And tmprsSaleman.Fields("vchtype").Value = 2 Then
                            StrArr(itemindex) = NumberToWords.FormatAmount(tmprsSaleman.Fields("amt1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                            Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("amt1").Value)), 2)
                            itemindex = itemindex + 1

                        Else
                            If tmprsSaleman.Fields("vchtype").Value = 9 Then
                                StrArr(itemindex) = NumberToWords.FormatAmount(tmprsSaleman.Fields("amt1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("amt1").Value)), 2)
                                itemindex = itemindex + 1
                            End If
                            If tmprsSaleman.Fields("vchtype").Value = 2 Then
                                itemindex = itemindex + 1
                                StrArr(itemindex) = NumberToWords.FormatAmount(tmprsSaleman.Fields("amt1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(itemindex))) = 0 Then Throw_Total_Footer(itemindex) = 0
                                Throw_Total_Footer(itemindex) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(itemindex)) + CDbl(tmprsSaleman.Fields("amt1").Value)), 2)
                                itemindex = itemindex + 1

                            End If

                        End If

                        ' Remembering the item code here is what makes the next row of the same
                        ' item blank its item cells.
                        If ReportFilters.Item(9) = "Y" Then
                            tmpcode1 = tmpRs.Fields("mastercode1").Value
                        End If

                        ' All 21 StrArr entries become the row's text and subitems; entries beyond
                        ' the last column are not displayed in Details view.
                        Dim SubRepItem As New Windows.Forms.ListViewItem(StrArr)

                        ' The tag holds, separated by semicolons and ending with one, the name
                        ' "OnEntersalesmanitemwisedetails", "ONE", the salesman name, the two
                        ' dates, filters 4, 5 and 6, the item code, and filters 7 and 8.
                        SubRepItem.Tag = "OnEntersalesmanitemwisedetails;ONE;" & tmprsSaleman.Fields("sname").Value & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & tmpRs.Fields("mastercode1").Value & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";"

                        MastList.Items.Add(SubRepItem)
                        tmprsSaleman.MoveNext()
                    Loop

                    ' Move to the next item only after all of its salesman rows have been added.
                    tmpRs.MoveNext()
                Loop

            End If
            ' The closing block mirrors the short path: it sets both shared flags, hides the
            ' progress bar and lets the form repaint. An empty item query comes straight here with
            ' no rows added.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
