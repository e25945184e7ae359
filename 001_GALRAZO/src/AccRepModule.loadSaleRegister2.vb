' Builds a sales register in a ListView from vouchers of type 9, with the column set and the query
' both shaped by "Y" flags and values held at fixed indexes of ReportFilters. The method first
' lays out the columns and writes a summary of the filters into the header labels. It then runs
' one voucher query that carries party lookups and summed GST figures, and for each voucher runs
' further queries for ledger splits, item lines and optional fields. Every grid row is assembled
' in the shared Throw_row buffer by stepping a column cursor in header order, while
' Throw_Total_Footer keeps running column totals as formatted strings. The flags in
' StockValuationReport.ReportOptions let a caller stop the run between vouchers.
Partial Public Class AccRepModule
    ''' <summary>
    ''' When RefreshReport is ticked and ReportReload is already True, the call loads nothing: it
    ''' only raises the two ReportOptions flags and hides the progress bar. Any other call rebuilds
    ''' the grid and, through the ByRef parameter, leaves ReportReload True, so the next call with
    ''' the box ticked takes the stopping path instead. Indexes 0 to 21 of ReportFilters are read on
    ''' every load, and index 22 as well when item detail (index 12) is Y, so the list must be at
    ''' least that long or Item throws.
    ''' </summary>
    Public Sub loadSaleRegister2(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked And ReportReload Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            ' reportAbort is the flag the voucher loop below tests before each voucher. This
            ' method only ever sets it to True, here and after a finished load, so it must be
            ' False again when a load begins or the loop leaves at its first voucher.
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' Lets queued window messages run so the hidden progress bar is repainted before the
            ' method returns.
            Application.DoEvents()
        Else
            ' Set before any work is done, so the caller's variable is already True while the rows
            ' are loading.
            ReportReload = True
            Dim I As Integer
            ' The grid loses every row and column before the header is rebuilt, so a rerun with
            ' different flags starts from an empty layout rather than adding new columns after the
            ' old ones.
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            ' Paired with the End mark near the bottom of the method; the two timestamps in the
            ' debug output give the time the load took.
            Debug.Print(Now & " : -  Start")

            LableHading.Text = "Sales Register"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Throw_Total_Footer is passed here before any row is written. The row code later
            ' treats each blank cell of it as zero and builds running totals in it, so a value
            ' left in a cell would be carried into the new totals.
            StockValuationReport.ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Holds the vchcode of the last item row written, so item rows can tell the first line
            ' of a voucher from the lines after it. The string converts to the Double
            ' 99999999999.99, and the first item row of any voucher whose code differs from that
            ' value counts as new.
            Dim tmpvchcode As Double = "99999999999.99"
            Dim LineCnt As Integer = 0

            ' Column order here is the contract for every row writer below: each one fills
            ' Throw_row by stepping Col1 through the same columns under the same flags. Adding,
            ' removing or moving a column therefore means changing every writer in step, or values
            ' land under the wrong header. With every flag and setting on, the layout has 28
            ' columns.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Creation DateTime", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 320, HorizontalAlignment.Left)
            ' Each optional block is switched on by the string Y at a fixed index of
            ' ReportFilters; any other value leaves it out. City and State come as a pair, so they
            ' add two columns together.
            If ReportFilters.Item(20) = "Y" Then
                MastList.Columns.Add("City", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("State", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(21) = "Y" Then
                MastList.Columns.Add("Sales Type", 150, HorizontalAlignment.Left)
            End If

            ' Bill Amount is always present and is the last voucher-level column; in item mode the
            ' item columns follow it directly.
            MastList.Columns.Add("Bill Amount", 240, HorizontalAlignment.Right)

            ' Item Name through Rate appear only in item mode (index 12). With index 22 also set,
            ' a Material Centre column sits between the item name and the quantity.
            If ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                If ReportFilters.Item(22) = "Y" Then
                    MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                End If
                MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(18) = "Y" Then
                    MastList.Columns.Add("List Price", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(19) = "Y" Then
                    ' Each of these two columns needs both index 19 and its own inventory setting.
                    ' The row code tests the same pair, so a discount or markup cell is written
                    ' only when its header exists.
                    If AppGlobals.InventorySettings.EnableItemWiseDiscount = True Then
                        MastList.Columns.Add("Comp. Discount", 100, HorizontalAlignment.Right)
                    End If
                    If AppGlobals.InventorySettings.EnableItemWiseMarkup = True Then
                        MastList.Columns.Add("Comp. Markup", 100, HorizontalAlignment.Right)
                    End If
                End If
                MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
            End If
            ' The tax block always adds Taxable, IGST, CGST, one state-tax column and Other, plus
            ' up to two cess columns, giving five to seven columns in all.
            If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Taxable Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)

                ' Only the header text changes with Comp_UTState; the cell under it is filled from
                ' TotalSgstAmt either way.
                If StockValuationReport.ReportOptions.Comp_UTState = True Then
                    MastList.Columns.Add("UTSGST Amt", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
                End If

                ' Either the company option or the GST setting enables the cess column. The row
                ' code repeats the same Or test, so the cell is written under the same condition
                ' as the header.
                If StockValuationReport.ReportOptions.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                    MastList.Columns.Add("Cess Amt", 100, HorizontalAlignment.Right)
                End If
                If StockValuationReport.ReportOptions.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                    MastList.Columns.Add("Acess Amt", 100, HorizontalAlignment.Right)
                End If
                ' Other Amt shows GrandTotal plus the summed GST figures from the voucher query;
                ' the calculation is traced where the cell is filled below.
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
            End If
            ' The ledger block adds four columns: the sales account and its amount, then the tax
            ' account and its amount. All four are filled from per-voucher queries run near the
            ' top of the loop.
            If ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Sales Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
            End If

            ' Details view is what makes the columns visible. Full-row selection highlights a
            ' whole row, and most rows carry the voucher code in their Tag.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call StockValuationReport.LoadListSettings("SalesRegister", MastList)
            ' A single reusable row buffer of 31 cells (indexes 0 to 30), enough for the 28-column
            ' maximum. It is cleared before each row, because any cell not written for a row would
            ' otherwise keep the previous row's text.
            Dim Throw_row(30) As String
            ' Holds the current voucher's OtherAmt from the query, or 0 when that value is NULL,
            ' and feeds the Other Amt cell.
            Dim LINEAMOUNT As Double = 0
            Dim Rs_Data As ADODB.Recordset
            StockValuationReport.ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first header line names the account filter from index 0, together with the
            ' account, group or category name taken from index 2. A mode other than these five
            ' leaves the label unchanged here.
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
            End If

            ' Index 3 set to ONE means a single sales type, named at index 4; any other value is
            ' shown as All.
            If ReportFilters.Item(3) = "ONE" Then
                Lbl_Header3.Text = "Sales Type : " & ReportFilters.Item(4)
            Else
                Lbl_Header3.Text = "Sales Type : All"
            End If

            ' The series text is shown exactly as given, so the all-series choice appears in its
            ' own wording.
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)
            ' Header dates use the company date format when Comp_CompanyDateType matches
            ' DateFormatTag, and day-month-year with dashes otherwise. The date cells in the rows
            ' below make the same choice.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header5.Text = "From : " & FormatCompanyDate(CDate(ReportFilters.Item(6))) & " To : " & FormatCompanyDate(CDate(ReportFilters.Item(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
            End If
            ' CmpName holds the voucher query text, which is built up piece by piece from the
            ' filters.
            Dim CmpName As String

            ' The inner select produces one row per voucher, with its lookups and GST sums as
            ' named columns; the outer select exists so that OtherAmt can add those named sums
            ' together. In SQL, if any of the six sums is NULL, as it is for a voucher with no
            ' gstsummary rows, OtherAmt is NULL too, and the row code then uses 0.
            CmpName = "select *,(TotalTaxableAmt+TotalIgstAmt+TotalCgstAmt+TotalSgstAmt+TotalCessAmt+TotalAcessAmt) as OtherAmt from ("
            CmpName = CmpName & " select dated,vchno,vchcode,amount as GrandTotal,seriescode,Cancelled"
            ' Each name lookup is a correlated subquery with top 1, so it returns one value per
            ' voucher, or NULL when no master1 row has that code.
            CmpName = CmpName & ",(select top 1 m1.name from master1 as m1 where m1.code = tran1.seriescode) as seriescode1"
            CmpName = CmpName & ",(select top 1 m1.name from master1 as m1 where m1.code = tran1.V1) as AccountName "
            If ReportFilters.Item(20) = "Y" Then
                ' City and state take two hops: the party's master1 row supplies codes in V18 and
                ' V19, and those codes are looked up in master1 again to get their names. These
                ' columns are selected only when index 20 is Y, which is also the only case in
                ' which the row code reads CityName and StateName.
                CmpName = CmpName & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V18 from master1 as m1 where m1.code = tran1.V1)) as CityName "
                CmpName = CmpName & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V19 from master1 as m1 where m1.code = tran1.V1)) as StateName "
            End If
            If ReportFilters.Item(21) = "Y" Then
                ' SalePurType is the name of the master coded in the voucher's V3, the same field
                ' the sales-type filter matches further down.
                CmpName = CmpName & ",(select top 1 m1.name from master1 as m1 where m1.code = tran1.V3) as SalePurType "
            End If
            If ReportFilters.Item(9) = "Y" Then
                ' GstNo and MobileNo come from fields t10 and t18 of the party's own master1 row,
                ' found through the voucher's V1.
                CmpName = CmpName & ",(select top 1 m1.t10  from master1 as m1 where m1.code = tran1.V1) as GstNo"
            End If
            If ReportFilters.Item(10) = "Y" Then
                CmpName = CmpName & ",(select top 1 m1.t18  from master1 as m1 where m1.code = tran1.V1) as MobileNo"
            End If
            ' Each of the six GST sums covers every gstsummary row with the voucher's code. The
            ' row code shows them with the sign flipped, while the outer OtherAmt adds them as
            ' stored.
            CmpName = CmpName & ",(select sum(m1.taxamt) from gstsummary as m1 where m1.vchcode=tran1.vchcode) as TotalTaxableAmt"
            CmpName = CmpName & ",(select sum(m1.igstamt) from gstsummary as m1 where m1.vchcode=tran1.vchcode) as TotalIgstAmt"
            CmpName = CmpName & ",(select sum(m1.cgstamt) from gstsummary as m1 where m1.vchcode=tran1.vchcode) as TotalCgstAmt"
            CmpName = CmpName & ",(select sum(m1.sgstamt) from gstsummary as m1 where m1.vchcode=tran1.vchcode) as TotalSgstAmt"
            CmpName = CmpName & ",(select sum(m1.surchargeamt) from gstsummary as m1 where m1.vchcode=tran1.vchcode) as TotalCessAmt"
            CmpName = CmpName & ",(select sum(m1.acessamt) from gstsummary as m1 where m1.vchcode=tran1.vchcode) as TotalAcessAmt"
            ' Both branches take 12 characters, starting at the 11th, from the earliest checklist
            ' entrydate with method 1. The branch only picks the string function name, Mid or
            ' SUBSTRING, that suits the active database model.
            If DatabaseHandles.ActiveModel = "" Or DatabaseHandles.ActiveModel = "Acc_Model" Then
                CmpName = CmpName & ",(select top 1 Mid(entrydate, 11, 12) from checklist where vchcode=tran1.vchcode  and method=1 order by entrydate asc)  as AddDate"
            Else
                CmpName = CmpName & ",(select top 1 SUBSTRING(entrydate, 11, 12) from checklist where vchcode=tran1.vchcode and method=1  order by entrydate asc)  as AddDate"
            End If
            ' Only vouchers of type 9 are read; the same 9 is passed when the series name is
            ' turned into a code.
            CmpName = CmpName & "   from tran1 where vchtype=9   "

            ' Index 17 set to N drops cancelled vouchers in SQL. Any other value keeps them, and
            ' the row code then shows them as Cancelled rows.
            If ReportFilters.Item(17) = "N" Then
                CmpName = CmpName & " and Cancelled = 0 "
            End If

            ' Any series other than the all-series entry limits seriescode to the code looked up
            ' for that name.
            If ReportFilters.Item(5) = "--All Series--" Then
                CmpName = CmpName & ""
            Else
                CmpName = CmpName & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9) & "  "
            End If
            ' The account filter narrows v1, the field the party name is looked up from. ONE
            ' matches a single code, GROUP matches every master under a group, SELECTED matches a
            ' prepared list, CATEGORY matches the members of a category, and ALL adds nothing. In
            ' every mode, a ONE at index 3 also narrows v3 to the chosen sales type.
            If ReportFilters.Item(0) = "ONE" Then
                CmpName = CmpName & " and v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
                If ReportFilters.Item(3) = "ONE" Then
                    CmpName = CmpName & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 13, 0) & ")"
                End If

            ElseIf ReportFilters.Item(0) = "ALL" Then
                If ReportFilters.Item(3) = "ONE" Then
                    CmpName = CmpName & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 13, 0) & ")"
                End If
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' The returned list is followed directly by -1. An empty result therefore becomes
                ' in (-1), and a non-empty result must end with a comma for the clause to parse;
                ' for example, 12,15, gives in (12,15,-1).
                CmpName = CmpName & " and v1 in (" & StockValuationReport.GetMastersUnderMasterGroup(ReportFilters.Item(2), False) & "-1)"
                If ReportFilters.Item(3) = "ONE" Then
                    CmpName = CmpName & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 13, 0) & ")"
                End If
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' TempSelectedAccount is pasted in as it stands, so it must already hold a
                ' comma-separated list of codes.
                CmpName = CmpName & " and v1 in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ")"
                If ReportFilters.Item(3) = "ONE" Then
                    CmpName = CmpName & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 13, 0) & ")"
                End If
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                ' Keeps vouchers whose party appears in mastercategory under the code of the
                ' category named at index 2.
                CmpName = CmpName & " and v1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
                If ReportFilters.Item(3) = "ONE" Then
                    CmpName = CmpName & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 13, 0) & ")"
                End If
            End If

            ' Both ends of the date range, taken from indexes 6 and 7, are inclusive.
            CmpName = CmpName & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(7)), 0, False) & "  "
            ' Ordering by date, then number, then code keeps each voucher's rows together and in
            ' time order in the grid.
            CmpName = CmpName & " ) as m order by dated,vchno,vchcode"

            Rs_Data = New ADODB.Recordset
            ' Rs_Data carries one row per voucher, and every later query inside the loop is keyed
            ' by that row's vchcode.
            Rs_Data = AppGlobals.QueryExecutor.RunSqlQueryReturn(CmpName, 1)
            ' ProgressCounter counts vouchers from 1, so the bar shows the share of vouchers
            ' already started: with 4 vouchers it reads 25, 50, 75 and then 100 on the last one.
            ProgressCounter = 1
            If Rs_Data.RecordCount > 0 Then
                While Not (Rs_Data.EOF)
                    ' Tested once per voucher only. An exit here keeps the rows added so far and
                    ' skips the closing steps at the end of the method, including hiding the bar.
                    If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub

                    PrgressBar.Value = (ProgressCounter / Rs_Data.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1

                    ' Clearing all 31 cells matters because the voucher-mode row below writes only
                    ' the cells its flags select, and a cancelled row writes just three.
                    Throw_row(0) = ""
                    Throw_row(1) = ""
                    Throw_row(2) = ""
                    Throw_row(3) = ""
                    Throw_row(4) = ""
                    Throw_row(5) = ""
                    Throw_row(6) = ""
                    Throw_row(7) = ""
                    Throw_row(8) = ""
                    Throw_row(9) = ""
                    Throw_row(10) = ""
                    Throw_row(11) = ""
                    Throw_row(12) = ""
                    Throw_row(13) = ""
                    Throw_row(14) = ""
                    Throw_row(15) = ""
                    Throw_row(16) = ""
                    Throw_row(17) = ""
                    Throw_row(18) = ""
                    Throw_row(19) = ""
                    Throw_row(20) = ""
                    Throw_row(21) = ""
                    Throw_row(22) = ""
                    Throw_row(23) = ""
                    Throw_row(24) = ""
                    Throw_row(25) = ""
                    Throw_row(26) = ""
                    Throw_row(27) = ""
                    Throw_row(28) = ""
                    Throw_row(29) = ""
                    Throw_row(30) = ""

                    ' These are declared with initial values inside the loop, so they start empty
                    ' or at 0 again for every voucher.
                    Dim SubQuery As String = ""
                    Dim RsSale As New ADODB.Recordset
                    Dim SalesAccount As String = ""
                    Dim SalesAmt As Double = 0
                    Dim taxaccount As String = ""
                    Dim taxamt As Double = 0
                    Dim otheramt As Double = 0
                    ' When the ledger block is on, the voucher's lines are split between accounts
                    ' in parent group 123, whose amounts go to the Sales columns, and accounts in
                    ' parent group 118, whose amounts go to the Tax columns.
                    If ReportFilters.Item(13) = "Y" Then
                        ' The query is grouped by account, giving one row per account. The loop
                        ' adds every amount into SalesAmt but keeps only the last account name, so
                        ' for two accounts with 500 and 300 the cell shows 800 beside the name
                        ' from the later row.
                        SubQuery = "select mastercode1," & "(select name from master1 where code=tran2.mastercode1) as salesaccount,sum(v3)  as salesamt from tran2 where vchcode=" & Rs_Data.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =123)  group by mastercode1"
                        RsSale = AppGlobals.QueryExecutor.RunSqlQueryReturn(SubQuery, 1)
                        If RsSale.RecordCount > 0 Then
                            While Not RsSale.EOF
                                If Not IsDBNull(RsSale.Fields("salesaccount").Value) Then
                                    SalesAccount = RsSale.Fields("salesaccount").Value
                                End If
                                If Not IsDBNull(RsSale.Fields("salesamt").Value) Then
                                    SalesAmt = SalesAmt + RsSale.Fields("salesamt").Value
                                End If
                                RsSale.MoveNext()
                            End While
                        End If
                        ' Same shape as the sales query, for the tax columns: taxamt totals every
                        ' account's amount, and taxaccount keeps the last name read.
                        SubQuery = "select mastercode1," & "(select name from master1 where code=tran2.mastercode1) as taxaccount,sum(v3) as taxamount from tran2 where vchcode=" & Rs_Data.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =118) group by mastercode1"
                        RsSale = AppGlobals.QueryExecutor.RunSqlQueryReturn(SubQuery, 1)
                        If RsSale.RecordCount > 0 Then
                            While Not RsSale.EOF
                                If Not IsDBNull(RsSale.Fields("taxaccount").Value) Then
                                    taxaccount = RsSale.Fields("taxaccount").Value
                                End If
                                If Not IsDBNull(RsSale.Fields("taxamount").Value) Then
                                    taxamt = taxamt + RsSale.Fields("taxamount").Value
                                End If
                                RsSale.MoveNext()
                            End While
                        End If

                        SubQuery = " select sum(v3) as OtherAmt5 " & " from tran2 where vchcode=" & Rs_Data.Fields("vchcode").Value & "  and trantype=2 "
                        RsSale = AppGlobals.QueryExecutor.RunSqlQueryReturn(SubQuery, 1)
                        If RsSale.RecordCount > 0 Then
                            While Not RsSale.EOF
                                If Not IsDBNull(RsSale.Fields("OtherAmt5").Value) Then
                                    otheramt = otheramt + RsSale.Fields("OtherAmt5").Value
                                End If
                                RsSale.MoveNext()
                            End While
                        End If
                    End If

                    ' Item mode queries this voucher's item lines and writes one grid row per
                    ' line.
                    If ReportFilters.Item(12) = "Y" Then
                        Dim ItemQuery As String
                        ItemQuery = " "
                        ItemQuery = ItemQuery & "select vchcode,(select Name from master1 where code =tran2.mastercode2) as MaterialCentre "
                        ItemQuery = ItemQuery & ",(select name from master1 where code=tran2.mastercode1) as ItemName "
                        ' qty is the stored v145 with its sign flipped. price feeds the List Price
                        ' column, and netamount feeds the column headed Rate.
                        ItemQuery = ItemQuery & ",v145 * -1  as qty,v2 as price,v43 as netamount" & ",(select taxamt from gstsummary where vchcode=" & Rs_Data.Fields("vchcode").Value & " and srno=tran2.srno) as netamount1 "
                        ItemQuery = ItemQuery & ",v22,v23,v24,v25,v26,v27,v28,v29,v30,v31 "
                        ' disfields and markfields are field v1 of the masters coded in the line's
                        ' v82 and v83. The row code treats each one as a count from 1 to 5 of how
                        ' many parts to show, from v22 to v26 and from v27 to v31.
                        ItemQuery = ItemQuery & ",(select v1 from master1 where code = (select v82 from tran2 as t2 where vchcode=tran2.vchcode and mastercode1=tran2.mastercode1 and t2.srno=tran2.srno)) as disfields"
                        ItemQuery = ItemQuery & ",(select v1 from master1 where code = (select v83 from tran2 as t2 where vchcode=tran2.vchcode and mastercode1=tran2.mastercode1 and t2.srno=tran2.srno)) as markfields"
                        ' Only item lines (trantype 1) of voucher type 9 with mastercode2 above 0 become
                        ' item rows. A voucher with no such line produces no item rows at all.
                        ItemQuery = ItemQuery & " from tran2 where vchtype=9 and mastercode2 > 0 and trantype=1 " & " and vchcode=" & Rs_Data.Fields("vchcode").Value & " "
                        RsSale = AppGlobals.QueryExecutor.RunSqlQueryReturn(ItemQuery, 1)
                        ' Both tests are evaluated, since And does not short-circuit; Cancelled
                        ' must be 0 for any item row to be written.
                        If RsSale.RecordCount > 0 And Rs_Data.Fields("Cancelled").Value = 0 Then
                            While Not (RsSale.EOF)
                                ' The buffer is cleared again for each item line, so cells left
                                ' out of one line do not show the previous line's text.
                                Throw_row(0) = ""
                                Throw_row(1) = ""
                                Throw_row(2) = ""
                                Throw_row(3) = ""
                                Throw_row(4) = ""
                                Throw_row(5) = ""
                                Throw_row(6) = ""
                                Throw_row(7) = ""
                                Throw_row(8) = ""
                                Throw_row(9) = ""
                                Throw_row(10) = ""
                                Throw_row(11) = ""
                                Throw_row(12) = ""
                                Throw_row(13) = ""
                                Throw_row(14) = ""
                                Throw_row(15) = ""
                                Throw_row(16) = ""
                                Throw_row(17) = ""
                                Throw_row(18) = ""
                                Throw_row(19) = ""
                                Throw_row(20) = ""
                                Throw_row(21) = ""
                                Throw_row(22) = ""
                                Throw_row(23) = ""
                                Throw_row(24) = ""
                                Throw_row(25) = ""
                                Throw_row(26) = ""
                                Throw_row(27) = ""
                                Throw_row(28) = ""
                                Throw_row(29) = ""
                                Throw_row(30) = ""
                                ' Flag 16 repeats the voucher, tax and ledger columns on every
                                ' item line, but only the voucher's first item line adds its
                                ' GrandTotal, taxes and ledger amounts to the footers. The else
                                ' branch below writes them once per voucher.
                                If ReportFilters.Item(16) = "Y" Then

                                    ' Col1 restarts at 0 for each row and is the cursor that keeps
                                    ' cells aligned with the headers; each cell written or skipped
                                    ' moves it forward by one.
                                    Dim Col1 As Double = 0
                                    LINEAMOUNT = 0

                                    ' In repeating mode LINEAMOUNT is reloaded on every item row,
                                    ' because each row shows the voucher's Other Amt.
                                    If Not IsDBNull(Rs_Data.Fields("OtherAmt").Value) Then
                                        LINEAMOUNT = Rs_Data.Fields("OtherAmt").Value
                                    End If

                                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                        Throw_row(Col1) = FormatCompanyDate(Rs_Data.Fields("dated").Value)
                                    Else
                                        Throw_row(Col1) = Format(Rs_Data.Fields("dated").Value, "dd-MM-yyyy")
                                    End If

                                    Col1 = Col1 + 1

                                    ' AddDate stays blank when the voucher has no checklist entry
                                    ' with method 1.
                                    If Not IsDBNull(Rs_Data.Fields("AddDate").Value) Then Throw_row(Col1) = Rs_Data.Fields("AddDate").Value

                                    Col1 = Col1 + 1

                                    Throw_row(Col1) = Trim(Rs_Data.Fields("vchno").Value)
                                    Col1 = Col1 + 1

                                    If Not IsDBNull(Rs_Data.Fields("AccountName").Value) Then Throw_row(Col1) = Rs_Data.Fields("AccountName").Value
                                    Col1 = Col1 + 1

                                    If ReportFilters.Item(20) = "Y" Then
                                        If Not IsDBNull(Rs_Data.Fields("CityName").Value) Then Throw_row(Col1) = Rs_Data.Fields("CityName").Value
                                        Col1 = Col1 + 1

                                        If Not IsDBNull(Rs_Data.Fields("StateName").Value) Then Throw_row(Col1) = Rs_Data.Fields("StateName").Value
                                        Col1 = Col1 + 1

                                    End If

                                    If ReportFilters.Item(9) = "Y" Then
                                        If Not IsDBNull(Rs_Data.Fields("GstNo").Value) Then Throw_row(Col1) = Rs_Data.Fields("GstNo").Value
                                        Col1 = Col1 + 1
                                    End If

                                    If ReportFilters.Item(10) = "Y" Then
                                        If Not IsDBNull(Rs_Data.Fields("MobileNo").Value) Then Throw_row(Col1) = Rs_Data.Fields("MobileNo").Value
                                        Col1 = Col1 + 1
                                    End If

                                    If ReportFilters.Item(21) = "Y" Then
                                        If Not IsDBNull(Rs_Data.Fields("SalePurType").Value) Then Throw_row(Col1) = Rs_Data.Fields("SalePurType").Value
                                        Col1 = Col1 + 1
                                    End If

                                    Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("GrandTotal").Value, 2)

                                    If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                        ' A blank footer cell is seeded with 0 so the addition
                                        ' works on a number. The total is stored back as a
                                        ' formatted string and converted again on the next
                                        ' addition.
                                        If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                        Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("GrandTotal").Value), 2)
                                    End If

                                    Col1 = Col1 + 1

                                    Throw_row(Col1) = RsSale.Fields("ItemName").Value
                                    Col1 = Col1 + 1

                                    If ReportFilters.Item(22) = "Y" Then
                                        Throw_row(Col1) = RsSale.Fields("MaterialCentre").Value
                                        Col1 = Col1 + 1
                                    End If

                                    ' Quantity is added to its footer on every item line, since
                                    ' each line is its own item.
                                    Throw_row(Col1) = NumberToWords.FormatAmount(RsSale.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(RsSale.Fields("qty").Value), 2)
                                    Col1 = Col1 + 1

                                    If ReportFilters.Item(18) = "Y" Then
                                        ' List price is added to its footer line by line, in the
                                        ' same way as quantity.
                                        Throw_row(Col1) = NumberToWords.FormatAmount(RsSale.Fields("price").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                        Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(RsSale.Fields("price").Value), 2)
                                        Col1 = Col1 + 1
                                    End If

                                    If ReportFilters.Item(19) = "Y" Then
                                        If AppGlobals.InventorySettings.EnableItemWiseDiscount = True Then
                                            If Not IsDBNull(RsSale.Fields("disfields").Value) Then
                                                Throw_row(Col1) = ""
                                                ' disfields picks how many discount parts to join:
                                                ' with a value of 3 and parts 5, 2 and 1, the cell
                                                ' reads 5 + 2 + 1. A value outside 1 to 5 leaves the
                                                ' cell empty, but the column still advances so later
                                                ' cells stay aligned.
                                                If RsSale.Fields("disfields").Value = 1 Then Throw_row(Col1) = RsSale.Fields("v22").Value
                                                If RsSale.Fields("disfields").Value = 2 Then Throw_row(Col1) = RsSale.Fields("v22").Value & " + " & RsSale.Fields("v23").Value
                                                If RsSale.Fields("disfields").Value = 3 Then Throw_row(Col1) = RsSale.Fields("v22").Value & " + " & RsSale.Fields("v23").Value & " + " & RsSale.Fields("v24").Value
                                                If RsSale.Fields("disfields").Value = 4 Then Throw_row(Col1) = RsSale.Fields("v22").Value & " + " & RsSale.Fields("v23").Value & " + " & RsSale.Fields("v24").Value & " + " & RsSale.Fields("v25").Value
                                                If RsSale.Fields("disfields").Value = 5 Then Throw_row(Col1) = RsSale.Fields("v22").Value & " + " & RsSale.Fields("v23").Value & " + " & RsSale.Fields("v24").Value & " + " & RsSale.Fields("v25").Value & " + " & RsSale.Fields("v26").Value
                                                Col1 = Col1 + 1
                                            Else
                                                Throw_row(Col1) = ""
                                                Col1 = Col1 + 1
                                            End If
                                        End If
                                        If AppGlobals.InventorySettings.EnableItemWiseMarkup = True Then
                                            If Not IsDBNull(RsSale.Fields("markfields").Value) Then
                                                Throw_row(Col1) = ""
                                                ' markfields works in the same way over v27 to v31
                                                ' for the markup column.
                                                If RsSale.Fields("markfields").Value = 1 Then Throw_row(Col1) = RsSale.Fields("v27").Value
                                                If RsSale.Fields("markfields").Value = 2 Then Throw_row(Col1) = RsSale.Fields("v27").Value & " + " & RsSale.Fields("v28").Value
                                                If RsSale.Fields("markfields").Value = 3 Then Throw_row(Col1) = RsSale.Fields("v27").Value & " + " & RsSale.Fields("v28").Value & " + " & RsSale.Fields("v29").Value
                                                If RsSale.Fields("markfields").Value = 4 Then Throw_row(Col1) = RsSale.Fields("v27").Value & " + " & RsSale.Fields("v28").Value & " + " & RsSale.Fields("v29").Value & " + " & RsSale.Fields("v30").Value
                                                If RsSale.Fields("markfields").Value = 5 Then Throw_row(Col1) = RsSale.Fields("v27").Value & " + " & RsSale.Fields("v28").Value & " + " & RsSale.Fields("v29").Value & " + " & RsSale.Fields("v30").Value & " + " & RsSale.Fields("v31").Value
                                                Col1 = Col1 + 1
                                            Else
                                                Throw_row(Col1) = ""
                                                Col1 = Col1 + 1
                                            End If
                                        End If
                                    End If

                                    ' netamount lands under the Rate header and is added to its
                                    ' footer on every line.
                                    Throw_row(Col1) = NumberToWords.FormatAmount(RsSale.Fields("netamount").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(RsSale.Fields("netamount").Value), 2)
                                    Col1 = Col1 + 1

                                    If ReportFilters.Item(11) = "Y" Then
                                        Dim gtotalamt As Double = 0
                                        If Not IsDBNull(Rs_Data.Fields("TotalTaxableAmt").Value) Then
                                            ' GST figures are shown with their sign flipped. A
                                            ' NULL sum leaves the cell blank, while Col1 still
                                            ' advances past it.
                                            Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalTaxableAmt").Value * -1, 2)
                                            If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalTaxableAmt").Value * -1), 2)
                                            End If
                                        End If
                                        Col1 = Col1 + 1

                                        If Not IsDBNull(Rs_Data.Fields("TotalIgstAmt").Value) Then
                                            Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalIgstAmt").Value * -1, 2)
                                            If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalIgstAmt").Value * -1), 2)
                                            End If
                                        End If
                                        Col1 = Col1 + 1

                                        If Not IsDBNull(Rs_Data.Fields("TotalCgstAmt").Value) Then
                                            Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalCgstAmt").Value * -1, 2)
                                            If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalCgstAmt").Value * -1), 2)
                                            End If
                                        End If
                                        Col1 = Col1 + 1

                                        If Not IsDBNull(Rs_Data.Fields("TotalSgstAmt").Value) Then
                                            Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalSgstAmt").Value * -1, 2)
                                            If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalSgstAmt").Value * -1), 2)
                                            End If
                                        End If
                                        Col1 = Col1 + 1

                                        If StockValuationReport.ReportOptions.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                            If Not IsDBNull(Rs_Data.Fields("TotalCessAmt").Value) Then
                                                Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalCessAmt").Value * -1, 2)
                                                If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalCessAmt").Value * -1), 2)
                                                End If
                                            End If
                                            Col1 = Col1 + 1
                                        End If

                                        If StockValuationReport.ReportOptions.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                            If Not IsDBNull(Rs_Data.Fields("TotalAcessAmt").Value) Then
                                                Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalAcessAmt").Value * -1, 2)
                                                If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalAcessAmt").Value * -1), 2)
                                                End If
                                            End If
                                            Col1 = Col1 + 1
                                        End If

                                        ' Other Amt is GrandTotal plus the stored sums behind the
                                        ' tax cells. For instance, a GrandTotal of 1180 with
                                        ' stored sums of -1000 taxable and -180 IGST gives an
                                        ' OtherAmt of -1180, so this cell shows 0 while the
                                        ' Taxable and IGST cells show 1000 and 180.
                                        gtotalamt = CDbl(Rs_Data.Fields("GrandTotal").Value) + LINEAMOUNT
                                        If gtotalamt < 0 Then
                                            gtotalamt = gtotalamt
                                        End If
                                        Throw_row(Col1) = NumberToWords.FormatAmount(gtotalamt, 2)
                                        If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                            Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + gtotalamt, 2)
                                        End If
                                        Col1 = Col1 + 1
                                    End If

                                    ' Ledger cells use the values gathered before the item loop,
                                    ' so every item line of the voucher shows the same four
                                    ' figures.
                                    If ReportFilters.Item(13) = "Y" Then
                                        If Not IsDBNull(SalesAccount) Then
                                            Throw_row(Col1) = SalesAccount
                                            Col1 = Col1 + 1
                                        Else
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If

                                        If Not IsDBNull(SalesAmt) Then
                                            Throw_row(Col1) = NumberToWords.FormatAmount(SalesAmt, 2)
                                            If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + SalesAmt, 2)
                                            End If
                                            Col1 = Col1 + 1
                                        Else
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If

                                        If Not IsDBNull(taxaccount) Then
                                            Throw_row(Col1) = taxaccount
                                            Col1 = Col1 + 1
                                        Else
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If
                                        If Not IsDBNull(taxamt) Then
                                            Throw_row(Col1) = NumberToWords.FormatAmount(taxamt, 2)
                                            If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + taxamt, 2)
                                            End If
                                            Col1 = Col1 + 1
                                        Else
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If
                                    End If
                                    ' Recording the code after the row is built is what makes
                                    ' later lines of the same voucher skip the voucher-level
                                    ' footer additions.
                                    tmpvchcode = RsSale.Fields("vchcode").Value
                                    Dim lvlist As New ListViewItem(Throw_row)
                                    ' The Tag holds the voucher code and the series code, each
                                    ' followed by a semicolon.
                                    lvlist.Tag = Rs_Data.Fields("Vchcode").Value & ";" & Rs_Data.Fields("seriescode").Value & ";"
                                    MastList.Items.Add(lvlist)
                                    RsSale.MoveNext()
                                Else
                                    ' Without index 16, the voucher-level cells appear only on a
                                    ' voucher's first item line and later lines get blanks there.
                                    ' A voucher with 3 items thus shows its date, party and bill
                                    ' amount once, followed by two rows of item data only.
                                    Dim Col1 As Double = 0
                                    ' A voucher's first line is found by comparing the line's
                                    ' vchcode with the one recorded after the previous row.
                                    If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                        LINEAMOUNT = 0
                                        If Not IsDBNull(Rs_Data.Fields("OtherAmt").Value) Then
                                            LINEAMOUNT = Rs_Data.Fields("OtherAmt").Value
                                        End If
                                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                            Throw_row(Col1) = FormatCompanyDate(Rs_Data.Fields("dated").Value)
                                        Else
                                            Throw_row(Col1) = Format(Rs_Data.Fields("dated").Value, "dd-MM-yyyy")
                                        End If
                                        Col1 = Col1 + 1

                                        If Not IsDBNull(Rs_Data.Fields("AddDate").Value) Then Throw_row(Col1) = Rs_Data.Fields("AddDate").Value
                                        Col1 = Col1 + 1

                                        Throw_row(Col1) = Trim(Rs_Data.Fields("vchno").Value)
                                        Col1 = Col1 + 1

                                        If Not IsDBNull(Rs_Data.Fields("AccountName").Value) Then Throw_row(Col1) = Rs_Data.Fields("AccountName").Value
                                        Col1 = Col1 + 1

                                        If ReportFilters.Item(20) = "Y" Then
                                            If Not IsDBNull(Rs_Data.Fields("CityName").Value) Then Throw_row(Col1) = Rs_Data.Fields("CityName").Value
                                            Col1 = Col1 + 1

                                            If Not IsDBNull(Rs_Data.Fields("StateName").Value) Then Throw_row(Col1) = Rs_Data.Fields("StateName").Value
                                            Col1 = Col1 + 1
                                        End If

                                        If ReportFilters.Item(9) = "Y" Then
                                            If Not IsDBNull(Rs_Data.Fields("GstNo").Value) Then Throw_row(Col1) = Rs_Data.Fields("GstNo").Value
                                            Col1 = Col1 + 1
                                        End If

                                        If ReportFilters.Item(10) = "Y" Then
                                            If Not IsDBNull(Rs_Data.Fields("MobileNo").Value) Then Throw_row(Col1) = Rs_Data.Fields("MobileNo").Value
                                            Col1 = Col1 + 1
                                        End If

                                        If ReportFilters.Item(21) = "Y" Then
                                            If Not IsDBNull(Rs_Data.Fields("SalePurType").Value) Then Throw_row(Col1) = Rs_Data.Fields("SalePurType").Value
                                            Col1 = Col1 + 1
                                        End If

                                        Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("GrandTotal").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                        Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("GrandTotal").Value), 2)
                                        Col1 = Col1 + 1
                                    Else
                                        Throw_row(Col1) = ""
                                        Col1 = Col1 + 1
                                        Throw_row(Col1) = ""
                                        Col1 = Col1 + 1
                                        Throw_row(Col1) = ""
                                        Col1 = Col1 + 1
                                        Throw_row(Col1) = ""
                                        Col1 = Col1 + 1
                                        If ReportFilters.Item(20) = "Y" Then
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If
                                        If ReportFilters.Item(9) = "Y" Then
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If
                                        If ReportFilters.Item(10) = "Y" Then
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If
                                        If ReportFilters.Item(21) = "Y" Then
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If
                                        Throw_row(Col1) = ""
                                        Col1 = Col1 + 1
                                    End If

                                    ' From here on, each line writes its own item data whether or
                                    ' not it is the voucher's first line.
                                    Throw_row(Col1) = RsSale.Fields("ItemName").Value
                                    Col1 = Col1 + 1

                                    If ReportFilters.Item(22) = "Y" Then
                                        Throw_row(Col1) = RsSale.Fields("MaterialCentre").Value
                                        Col1 = Col1 + 1
                                    End If

                                    Throw_row(Col1) = NumberToWords.FormatAmount(RsSale.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(RsSale.Fields("qty").Value), 2)
                                    Col1 = Col1 + 1

                                    If ReportFilters.Item(18) = "Y" Then
                                        Throw_row(Col1) = NumberToWords.FormatAmount(RsSale.Fields("price").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                        Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(RsSale.Fields("price").Value), 2)
                                        Col1 = Col1 + 1
                                    End If

                                    If ReportFilters.Item(19) = "Y" Then
                                        If AppGlobals.InventorySettings.EnableItemWiseDiscount = True Then
                                            If Not IsDBNull(RsSale.Fields("disfields").Value) Then
                                                Throw_row(Col1) = ""
                                                If RsSale.Fields("disfields").Value = 1 Then Throw_row(Col1) = RsSale.Fields("v22").Value
                                                If RsSale.Fields("disfields").Value = 2 Then Throw_row(Col1) = RsSale.Fields("v22").Value & " + " & RsSale.Fields("v23").Value
                                                If RsSale.Fields("disfields").Value = 3 Then Throw_row(Col1) = RsSale.Fields("v22").Value & " + " & RsSale.Fields("v23").Value & " + " & RsSale.Fields("v24").Value
                                                If RsSale.Fields("disfields").Value = 4 Then Throw_row(Col1) = RsSale.Fields("v22").Value & " + " & RsSale.Fields("v23").Value & " + " & RsSale.Fields("v24").Value & " + " & RsSale.Fields("v25").Value
                                                If RsSale.Fields("disfields").Value = 5 Then Throw_row(Col1) = RsSale.Fields("v22").Value & " + " & RsSale.Fields("v23").Value & " + " & RsSale.Fields("v24").Value & " + " & RsSale.Fields("v25").Value & " + " & RsSale.Fields("v26").Value
                                                Col1 = Col1 + 1
                                            Else
                                                Throw_row(Col1) = ""
                                                Col1 = Col1 + 1
                                            End If
                                        End If
                                        If AppGlobals.InventorySettings.EnableItemWiseMarkup = True Then
                                            If Not IsDBNull(RsSale.Fields("markfields").Value) Then
                                                Throw_row(Col1) = ""
                                                If RsSale.Fields("markfields").Value = 1 Then Throw_row(Col1) = RsSale.Fields("v27").Value
                                                If RsSale.Fields("markfields").Value = 2 Then Throw_row(Col1) = RsSale.Fields("v27").Value & " + " & RsSale.Fields("v28").Value
                                                If RsSale.Fields("markfields").Value = 3 Then Throw_row(Col1) = RsSale.Fields("v27").Value & " + " & RsSale.Fields("v28").Value & " + " & RsSale.Fields("v29").Value
                                                If RsSale.Fields("markfields").Value = 4 Then Throw_row(Col1) = RsSale.Fields("v27").Value & " + " & RsSale.Fields("v28").Value & " + " & RsSale.Fields("v29").Value & " + " & RsSale.Fields("v30").Value
                                                If RsSale.Fields("markfields").Value = 5 Then Throw_row(Col1) = RsSale.Fields("v27").Value & " + " & RsSale.Fields("v28").Value & " + " & RsSale.Fields("v29").Value & " + " & RsSale.Fields("v30").Value & " + " & RsSale.Fields("v31").Value
                                                Col1 = Col1 + 1
                                            Else
                                                Throw_row(Col1) = ""
                                                Col1 = Col1 + 1
                                            End If
                                        End If
                                    End If

                                    Throw_row(Col1) = NumberToWords.FormatAmount(RsSale.Fields("netamount").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(RsSale.Fields("netamount").Value), 2)
                                    Col1 = Col1 + 1

                                    ' Tax and ledger cells, like the voucher cells, are written
                                    ' and added to their footers only on a voucher's first item
                                    ' line.
                                    If tmpvchcode <> RsSale.Fields("vchcode").Value Then
                                        If ReportFilters.Item(11) = "Y" Then
                                            Dim gtotalamt As Double = 0
                                            If Not IsDBNull(Rs_Data.Fields("TotalTaxableAmt").Value) Then
                                                Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalTaxableAmt").Value * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalTaxableAmt").Value * -1), 2)
                                            End If
                                            Col1 = Col1 + 1

                                            If Not IsDBNull(Rs_Data.Fields("TotalIgstAmt").Value) Then
                                                Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalIgstAmt").Value * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalIgstAmt").Value * -1), 2)
                                            End If
                                            Col1 = Col1 + 1

                                            If Not IsDBNull(Rs_Data.Fields("TotalCgstAmt").Value) Then
                                                Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalCgstAmt").Value * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalCgstAmt").Value * -1), 2)
                                            End If
                                            Col1 = Col1 + 1

                                            If Not IsDBNull(Rs_Data.Fields("TotalSgstAmt").Value) Then
                                                Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalSgstAmt").Value * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalSgstAmt").Value * -1), 2)
                                            End If
                                            Col1 = Col1 + 1

                                            If StockValuationReport.ReportOptions.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                                If Not IsDBNull(Rs_Data.Fields("TotalCessAmt").Value) Then
                                                    Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalCessAmt").Value * -1, 2)
                                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalCessAmt").Value * -1), 2)
                                                End If
                                                Col1 = Col1 + 1
                                            End If

                                            If StockValuationReport.ReportOptions.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                                If Not IsDBNull(Rs_Data.Fields("TotalAcessAmt").Value) Then
                                                    Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalAcessAmt").Value * -1, 2)
                                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalAcessAmt").Value * -1), 2)
                                                End If
                                                Col1 = Col1 + 1
                                            End If

                                            ' Same Other Amt calculation as in repeating mode,
                                            ' added to its footer once per voucher.
                                            gtotalamt = CDbl(Rs_Data.Fields("GrandTotal").Value) + LINEAMOUNT
                                            If gtotalamt < 0 Then
                                                gtotalamt = gtotalamt
                                            End If
                                            Throw_row(Col1) = NumberToWords.FormatAmount(gtotalamt, 2)
                                            If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                            Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + gtotalamt, 2)
                                            Col1 = Col1 + 1
                                        End If

                                        If ReportFilters.Item(13) = "Y" Then
                                            If Not IsDBNull(SalesAccount) Then
                                                Throw_row(Col1) = SalesAccount
                                                Col1 = Col1 + 1
                                            Else
                                                Throw_row(Col1) = ""
                                                Col1 = Col1 + 1
                                            End If

                                            If Not IsDBNull(SalesAmt) Then
                                                Throw_row(Col1) = NumberToWords.FormatAmount(SalesAmt, 2)
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + SalesAmt, 2)
                                                Col1 = Col1 + 1
                                            Else
                                                Throw_row(Col1) = ""
                                                Col1 = Col1 + 1
                                            End If

                                            If Not IsDBNull(taxaccount) Then
                                                Throw_row(Col1) = taxaccount
                                                Col1 = Col1 + 1
                                            Else
                                                Throw_row(Col1) = ""
                                                Col1 = Col1 + 1
                                            End If
                                            If Not IsDBNull(taxamt) Then
                                                Throw_row(Col1) = NumberToWords.FormatAmount(taxamt, 2)
                                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + taxamt, 2)
                                                Col1 = Col1 + 1
                                            Else
                                                Throw_row(Col1) = ""
                                                Col1 = Col1 + 1
                                            End If
                                        End If
                                    Else
                                        ' Continuation lines write blank tax and ledger cells in
                                        ' place of the figures.
                                        If ReportFilters.Item(11) = "Y" Then
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If
                                        If ReportFilters.Item(13) = "Y" Then
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                            Throw_row(Col1) = ""
                                            Col1 = Col1 + 1
                                        End If
                                    End If
                                    ' tmpvchcode is kept across vouchers, so the test above
                                    ' depends on item lines of one voucher arriving together,
                                    ' which the per-voucher query ensures.
                                    tmpvchcode = RsSale.Fields("vchcode").Value
                                    Dim lvlist As New ListViewItem(Throw_row)
                                    lvlist.Tag = Rs_Data.Fields("Vchcode").Value & ";" & Rs_Data.Fields("seriescode").Value & ";"
                                    MastList.Items.Add(lvlist)
                                    RsSale.MoveNext()
                                End If
                            End While
                        End If
                    Else
                        ' Voucher mode applies when index 12 is not Y: each voucher gets one row,
                        ' built from the voucher query and the ledger values alone.
                        Dim Col1 As Double = 0
                        ' A cancelled voucher gets only its date, its number and the word
                        ' Cancelled, and adds nothing to any footer.
                        If Rs_Data.Fields("Cancelled").Value <> 0 Then
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                Throw_row(0) = FormatCompanyDate(Rs_Data.Fields("dated").Value)
                            Else
                                Throw_row(0) = Format(Rs_Data.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            Throw_row(2) = Trim(Rs_Data.Fields("vchno").Value)
                            ' Column 3 is the Party Name column, so the word Cancelled appears
                            ' where the party would be.
                            Throw_row(3) = "Cancelled"
                        Else
                            ' A live voucher fills every shown column and adds each numeric cell
                            ' to its footer. Each voucher has exactly one row here, so no
                            ' first-line test is needed.
                            LINEAMOUNT = 0
                            If Not IsDBNull(Rs_Data.Fields("OtherAmt").Value) Then
                                LINEAMOUNT = Rs_Data.Fields("OtherAmt").Value
                            End If
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                Throw_row(Col1) = FormatCompanyDate(Rs_Data.Fields("dated").Value)
                            Else
                                Throw_row(Col1) = Format(Rs_Data.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            Col1 = Col1 + 1

                            If Not IsDBNull(Rs_Data.Fields("AddDate").Value) Then
                                Throw_row(Col1) = Rs_Data.Fields("AddDate").Value
                            End If

                            Col1 = Col1 + 1

                            Throw_row(Col1) = Trim(Rs_Data.Fields("vchno").Value)
                            Col1 = Col1 + 1

                            If IsDBNull(Rs_Data.Fields("AccountName").Value) Then
                                Throw_row(Col1) = ""
                            Else
                                Throw_row(Col1) = Rs_Data.Fields("AccountName").Value
                            End If

                            Col1 = Col1 + 1

                            If ReportFilters.Item(20) = "Y" Then
                                If Not IsDBNull(Rs_Data.Fields("CityName").Value) Then
                                    Throw_row(Col1) = Rs_Data.Fields("CityName").Value
                                End If
                                Col1 = Col1 + 1

                                If Not IsDBNull(Rs_Data.Fields("StateName").Value) Then
                                    Throw_row(Col1) = Rs_Data.Fields("StateName").Value
                                End If
                                Col1 = Col1 + 1

                            End If

                            If ReportFilters.Item(9) = "Y" Then
                                If Not IsDBNull(Rs_Data.Fields("GstNo").Value) Then Throw_row(Col1) = Rs_Data.Fields("GstNo").Value
                                Col1 = Col1 + 1
                            End If

                            If ReportFilters.Item(10) = "Y" Then
                                If Not IsDBNull(Rs_Data.Fields("MobileNo").Value) Then Throw_row(Col1) = Rs_Data.Fields("MobileNo").Value
                                Col1 = Col1 + 1
                            End If

                            If ReportFilters.Item(21) = "Y" Then
                                If Not IsDBNull(Rs_Data.Fields("SalePurType").Value) Then Throw_row(Col1) = Rs_Data.Fields("SalePurType").Value
                                Col1 = Col1 + 1
                            End If

                            ' Bill Amount is the voucher's own GrandTotal, not a figure from the
                            ' GST summary.
                            Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("GrandTotal").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                            Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("GrandTotal").Value), 2)
                            Col1 = Col1 + 1

                            ' The tax block mirrors the item-mode version without the first-line
                            ' test, since there is no second line to guard against.
                            If ReportFilters.Item(11) = "Y" Then
                                Dim gtotalamt As Double = 0
                                If Not IsDBNull(Rs_Data.Fields("TotalTaxableAmt").Value) Then
                                    Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalTaxableAmt").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalTaxableAmt").Value * -1), 2)
                                End If
                                Col1 = Col1 + 1

                                If Not IsDBNull(Rs_Data.Fields("TotalIgstAmt").Value) Then
                                    Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalIgstAmt").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalIgstAmt").Value * -1), 2)
                                End If
                                Col1 = Col1 + 1

                                If Not IsDBNull(Rs_Data.Fields("TotalCgstAmt").Value) Then
                                    Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalCgstAmt").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalCgstAmt").Value * -1), 2)
                                End If
                                Col1 = Col1 + 1

                                If Not IsDBNull(Rs_Data.Fields("TotalSgstAmt").Value) Then
                                    Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalSgstAmt").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalSgstAmt").Value * -1), 2)
                                End If
                                Col1 = Col1 + 1

                                If StockValuationReport.ReportOptions.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                    If Not IsDBNull(Rs_Data.Fields("TotalCessAmt").Value) Then
                                        Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalCessAmt").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                        Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalCessAmt").Value * -1), 2)
                                    End If
                                    Col1 = Col1 + 1
                                End If

                                If StockValuationReport.ReportOptions.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                    If Not IsDBNull(Rs_Data.Fields("TotalAcessAmt").Value) Then
                                        Throw_row(Col1) = NumberToWords.FormatAmount(Rs_Data.Fields("TotalAcessAmt").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                        Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + CDbl(Rs_Data.Fields("TotalAcessAmt").Value * -1), 2)
                                    End If
                                    Col1 = Col1 + 1
                                End If

                                ' Same Other Amt calculation as in item mode: GrandTotal plus the
                                ' stored GST sums, or GrandTotal alone when OtherAmt was NULL.
                                gtotalamt = CDbl(Rs_Data.Fields("GrandTotal").Value) + LINEAMOUNT
                                Throw_row(Col1) = NumberToWords.FormatAmount(gtotalamt, 2)
                                If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + gtotalamt, 2)
                                Col1 = Col1 + 1
                            End If

                            ' Ledger cells come from the per-voucher queries run near the top of
                            ' the loop, and both amounts are added to their footers.
                            If ReportFilters.Item(13) = "Y" Then
                                If Not IsDBNull(SalesAccount) Then
                                    Throw_row(Col1) = SalesAccount
                                    Col1 = Col1 + 1
                                Else
                                    Throw_row(Col1) = ""
                                    Col1 = Col1 + 1
                                End If

                                If Not IsDBNull(SalesAmt) Then
                                    Throw_row(Col1) = NumberToWords.FormatAmount(SalesAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + SalesAmt, 2)
                                    Col1 = Col1 + 1
                                Else
                                    Throw_row(Col1) = ""
                                    Col1 = Col1 + 1
                                End If

                                If Not IsDBNull(taxaccount) Then
                                    Throw_row(Col1) = taxaccount
                                    Col1 = Col1 + 1
                                Else
                                    Throw_row(Col1) = ""
                                    Col1 = Col1 + 1
                                End If
                                If Not IsDBNull(taxamt) Then
                                    Throw_row(Col1) = NumberToWords.FormatAmount(taxamt, 2)
                                    If Len(Trim(Throw_Total_Footer(Col1))) = 0 Then Throw_Total_Footer(Col1) = 0
                                    Throw_Total_Footer(Col1) = NumberToWords.FormatAmount(Throw_Total_Footer(Col1) + taxamt, 2)
                                    Col1 = Col1 + 1
                                Else
                                    Throw_row(Col1) = ""
                                    Col1 = Col1 + 1
                                End If
                            End If
                        End If
                        ' The row is added for live and cancelled vouchers alike; cancelled ones
                        ' are drawn in Chocolate so they stand apart.
                        Dim lvlist As New ListViewItem(Throw_row)
                        lvlist.Tag = Rs_Data.Fields("Vchcode").Value & ";" & Rs_Data.Fields("seriescode").Value & ";"
                        If Rs_Data.Fields("Cancelled").Value = 0 Then
                            lvlist.ForeColor = System.Drawing.Color.Black
                        Else
                            lvlist.ForeColor = System.Drawing.Color.Chocolate
                        End If
                        MastList.Items.Add(lvlist)
                    End If

                    ' In item mode a cancelled voucher gets no item lines, only a separate row
                    ' that holds the date, the voucher number and "Cancelled".
                    If ReportFilters.Item(12) = "Y" Then
                        If Rs_Data.Fields("Cancelled").Value <> 0 Then
                            ' The buffer is cleared over its whole length first, so the Cancelled
                            ' row carries no cells from an earlier row.
                            For I = 0 To Throw_row.Length - 1
                                Throw_row(I) = ""
                            Next
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                Throw_row(0) = FormatCompanyDate(Rs_Data.Fields("dated").Value)
                            Else
                                Throw_row(0) = Format(Rs_Data.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            Throw_row(2) = Trim(Rs_Data.Fields("vchno").Value)
                            Throw_row(3) = "Cancelled"

                            Dim lvlist1 As New ListViewItem(Throw_row)
                            lvlist1.Tag = Rs_Data.Fields("Vchcode").Value & ";" & Rs_Data.Fields("seriescode").Value & ";"
                            lvlist1.ForeColor = System.Drawing.Color.Chocolate

                            MastList.Items.Add(lvlist1)
                        End If
                    End If

                    ' With index 14 set to Y, a green row follows the voucher and lists the names
                    ' of its optional fields. Unlike voucher and item rows, it has no Tag.
                    If ReportFilters.Item(14) = "Y" Then
                        Dim rsd As New ADODB.Recordset
                        ' noofop is field v14 of the voucher's series master and gives how many op
                        ' columns of vchotherinfo to read. The query selects every column so that
                        ' op1, op2 and so on can be reached by name.
                        rsd = AppGlobals.QueryExecutor.RunSqlQueryReturn("select * ,(select v14 from master1 as m where m.code=" & Rs_Data.Fields("seriescode").Value & ") as noofop from vchotherinfo as m where m.vchcode=" & Rs_Data.Fields("vchcode").Value & "", 1)
                        I = 0
                        Dim temp As Integer = 0
                        Dim OPFIELD As String = ""
                        If rsd.RecordCount > 0 Then
                            While Not rsd.EOF
                                Throw_row(0) = ""
                                Throw_row(1) = ""
                                Throw_row(2) = ""
                                Throw_row(3) = ""
                                Throw_row(4) = ""
                                Throw_row(5) = ""
                                Throw_row(6) = ""
                                Throw_row(7) = ""
                                Throw_row(8) = ""
                                Throw_row(9) = ""
                                Throw_row(10) = ""
                                Throw_row(11) = ""
                                Throw_row(12) = ""
                                Throw_row(13) = ""
                                Throw_row(14) = ""
                                Throw_row(15) = ""
                                Throw_row(16) = ""
                                Throw_row(17) = ""
                                Throw_row(18) = ""
                                Throw_row(19) = ""
                                Throw_row(20) = ""
                                Throw_row(21) = ""
                                Throw_row(22) = ""
                                Throw_row(23) = ""
                                Throw_row(24) = ""
                                Throw_row(25) = ""
                                Throw_row(26) = ""
                                Throw_row(27) = ""
                                Throw_row(28) = ""
                                Throw_row(29) = ""
                                Throw_row(30) = ""
                                ' With a noofop of 0, the For loop below does not run and the
                                ' field text stays empty.
                                temp = rsd.Fields("noofop").Value
                                ' The names are joined with a comma between them: for a noofop of
                                ' 2, the text is the name for op1, then a comma, then the name for
                                ' op2. Because the first name replaces OPFIELD rather than adding
                                ' to it, only the last vchotherinfo row's names survive when a
                                ' voucher has several.
                                For I = 1 To temp
                                    If I = 1 Then
                                        OPFIELD = AppGlobals.MasterData.MasterOptFldCode2Name(rsd.Fields("op" & I & "").Value)
                                    Else
                                        OPFIELD = OPFIELD & " , " & AppGlobals.MasterData.MasterOptFldCode2Name(rsd.Fields("op" & I & "").Value)
                                    End If
                                Next
                                rsd.MoveNext()
                            End While
                            ' Only cell 2, under Vch No, carries text; the rest of the row is
                            ' blank.
                            Throw_row(2) = OPFIELD
                            Dim lvlist As New ListViewItem(Throw_row)
                            lvlist.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(lvlist)
                        End If
                    End If
                    ' Moves on to the next voucher; every inner recordset has already been read to
                    ' its end by this point.
                    Rs_Data.MoveNext()
                End While
            End If
            ' A finished load sets both flags True, just as the stopping path does, and then hides
            ' the progress bar.
            Debug.Print(Now & " : -  End")
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
