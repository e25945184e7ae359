' Fills a ListView with the line items of voucher type 11 in series 1291 dated inside a chosen
' range, plus one row for each cancelled voucher of that type, and hands column totals back
' through Throw_Total_Footer. The caller passes the ListView, progress bar, labels and a
' positional ReportFilters list: indices 0 and 1 hold the date range, 2 and 3 the master1 columns
' used for party and item names, and 4 to 11 are Y/N switches for optional columns and detail
' blocks. Columns are built first, then a count query fixes the voucher total stored in each row's
' Tag, and the main query's rows are walked in date, number, code and serial order. Each line
' becomes one row whose date, number and party cells are filled only on a voucher's first line,
' and it may be followed by green header rows and chocolate detail rows for serials, batches,
' parameters and MRP. Flags shared on CompanyInfo let a refresh or an abort stop the work, and
' ReportReload records that the report has already been built once.
Imports ADODB
Imports System.Data.SQLite

Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ByRef controls and arrays are filled in place. ReportFilters is read by position, so callers
    ''' must keep indices 0 to 11 in the order this method expects. Throw_Total_Footer is indexed by
    ''' ListView column number and receives running totals for Qty, Price and Amount.
    ''' </summary>
    Public Sub loadMatIssueListOpen(ByRef LableHading As Label, _
                             ByRef PrgressBar As ProgressBar, _
                             ByRef MastList As ListView, _
                             ByRef ReportFilters As ArrayList, _
                             ByRef Throw_Total_Footer() As String, _
                             ByRef Lbl_Header2 As Label, _
                             ByRef Lbl_Header3 As Label, _
                             ByRef Lbl_Header4 As Label, _
                             ByRef Lbl_Header5 As Label, _
                             ByRef Lbl_Footer1 As Label, _
                             ByRef Lbl_Footer2 As Label, _
                             ByRef Lbl_Footer3 As Label, _
                             ByRef Lbl_Footer4 As Label, _
                             ByRef SelectedMaster() As String, _
                             ByRef RefreshReport As CheckBox, _
                             ByRef ReportReload As Boolean)
        ' ConfigMaster supplies item-group parameter settings, DecimalConfig the quantity and
        ' price decimal places, and bo the user rights flags checked just below.
        Dim ConfigMaster As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim bo As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim DecimalConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Row counter for the progress bar. It starts at 1, so the bar reaches 100 on the last row
        ' rather than one step later.
        Dim arrayIndex As Long


        ' When refresh is ticked and the report has already been built once (ReportReload was set
        ' by an earlier call), the rebuild is skipped. The abort flags are raised and control
        ' jumps straight to the cleanup block at AllReadyCancelled.
        If RefreshReport.Checked = True And ReportReload = True Then
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages so the hidden progress bar repaints before
            ' the method returns.
            Application.DoEvents()
            GoTo AllReadyCancelled
        End If


        Dim ItemClosingGodownGroup As String = -1
        If bo.GeneralDetails.EnableTagSeriesGroup Then
            Dim ItemClosingGodownGroupRS As New ADODB.Recordset
            ItemClosingGodownGroupRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim GroupSql As String = "select top 1 p1 from master1  where mastertype=51 and code =" & bo.GeneralDetails.TagSeriesGroup & " "
            ItemClosingGodownGroupRS = QueryExecutor.RunSqlQueryReturn(GroupSql, 1)
            If ItemClosingGodownGroupRS.RecordCount > 0 Then
                ItemClosingGodownGroup = ItemClosingGodownGroupRS.Fields("p1").Value

            End If
        End If


        ' Set before any rows are loaded, so the next call made with refresh ticked takes the
        ' early exit above.
        ReportReload = True

        LableHading.Text = "List of Delivery Note Vouchers Open"


        ' Old columns and rows are cleared first, because the set of columns depends on the
        ' current filters and may differ from the previous run.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        Dim CurrentVchCode As Double
        Dim TmpCnt As Double
        ' The string converts to a Double sentinel. The first row's vchcode differs from it, so
        ' that row is treated as the start of a voucher and gets its header cells.
        CurrentVchCode = "99999999999.99"

        ' Column order here must match the order in which ListItem slots are filled in the loop,
        ' since each row is built positionally. With all options on, the indices are Date 0, Vch
        ' No 1, W.O. No 2, Process Group 3, Party 4, tax no 5, Material Centre 6, Item 7, Qty 8,
        ' Unit 9, Price 10 and Amount 11.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        ' Filter 11 adds the work-order and process-group columns, which are filled from the
        ' vchitemref lookup inside the loop.
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("W.O. No", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Process Group", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

        ' Filter 6 adds a tax-number column. Both labels show the same master1 t10 value (gstno in
        ' the main query); only the heading depends on whether the company country is exactly
        ' "India".
        If ReportFilters(6) = "Y" Then
            If CompanyInfo.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If


        ' Filter 4 adds the material centre column, filled from the name of the master referenced
        ' by mastercode2 (tran2) or v2 (tran1).
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If

        If ReportFilters(7) = "N" And ReportFilters(8) = "N" And ReportFilters(9) = "N" And ReportFilters(10) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If

        ' Qty and Unit are always present. Their positions shift right by two, one or one when
        ' filters 11, 6 and 4 add columns. With none of them on, Qty is column 4 and Unit column
        ' 5.
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

        ' Filter 5 adds Price and Amount, and it also widens every detail row by two blank cells
        ' so detail rows match the main row's width.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Called only after every column for this run exists, passing the report key
        ' MatIssueListOpen with the finished ListView.
        LoadListViewFromDB("MatIssueListOpen", MastList)

        ' One 131-slot buffer is reused for every row. The ListViewItem constructor reads its
        ' current contents, so each row's writes below must cover every visible column from index
        ' 0 upward.
        Dim ListItem(130) As String


        ' TotalRecords comes from the count query. VoucherCount is the running number of the
        ' voucher being written. Both end up in each main row's Tag.
        Dim TotalRecords As Long = 0
        Dim VoucherCount As Long = 0

        Dim SqlTotalRecords As String

        ' Counts vouchers, not lines. Tran2 lines are grouped by vchcode so each voucher counts
        ' once, and UNION ALL adds one row per cancelled tran1 voucher code in the same range
        ' before the outer COUNT.
        SqlTotalRecords = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1 " & _
        " and vchtype=" & 11 & " "
        SqlTotalRecords &= " and seriescode = 1291  "
        ' ReportFilters(0) and (1) are converted with CDate and formatted with FormatDateTime's
        ' general-date style before they are spliced into the SQL text. The same bounds are used
        ' in every query in this method.
        SqlTotalRecords &= " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & " "
        SqlTotalRecords &= "  group by vchcode "
        SqlTotalRecords &= " union all "
        SqlTotalRecords &= " select vchcode from tran1 where vchtype=" & 11 & " and cancelled<>0"
        SqlTotalRecords &= " and seriescode = 1291  "
        SqlTotalRecords &= " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & " "
        SqlTotalRecords &= "  group by vchcode ) as v  "


        Dim tmprs As New ADODB.Recordset
        ' If the count query returns no row, TotalRecords stays 0. The Tag then carries 0 as the
        ' total.
        tmprs = QueryExecutor.RunSqlQueryReturn(SqlTotalRecords, 1)
        If tmprs.RecordCount > 0 Then
            TotalRecords = tmprs.Fields("entryno").Value
        End If

        Dim Sql As String

        ' The first half of the union yields one row per tran2 line. Correlated subqueries look up
        ' the voucher's cancelled flag, the party from v80, the item from mastercode1, the unit
        ' code from the item's v1 and the material centre from mastercode2.
        Sql = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        ' ReportFilters(2) and (3) are inserted as the master1 column to read for party and item
        ' names, so they must be valid column expressions for that table.
        Sql &= " (select " & ReportFilters(2) & " from master1 where code in (tran2.v80)) as partyName,"
        Sql &= " (select " & ReportFilters(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        Sql &= " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        Sql &= "  (select t10 from master1 where code = tran2.v80) as gstno,"
        Sql &= " v1  as qty , v43 as price,V151  as amount"


        Sql &= " from tran2 "
        Sql &= " where trantype=1 " & " and vchtype = " & 11 & ""
        Sql &= " and seriescode = 1291  "
        Sql &= " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & " "

        Sql &= " union all "
        ' The second half adds one header-only row per cancelled tran1 voucher. It uses srno 0,
        ' mastercode1 0, item text '0' and zero qty, price and amount, so such a voucher shows as
        ' a single line whose party comes from tran1.v1.
        Sql &= " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,cancelled as cancel,   "
        Sql &= " (select " & ReportFilters(2) & " from master1 where code=tran1.v1) as partyName,"
        Sql &= " '0' as itemName ,0 as unit,"
        Sql &= " (select name from master1 where code=tran1.v2) as MC,"
        Sql &= "   (select t10 from master1 where code = tran1.v1) as gstno,"
        Sql &= " 0 as qty , 0 as price,0  as amount"


        Sql &= " from tran1 "
        Sql &= " where vchtype=" & 11 & " and cancelled<>0 "
        Sql &= " and seriescode = 1291  "
        Sql &= " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & " "

        ' Ordering by dated, vchno, vchcode and then srno keeps each voucher's lines adjacent and
        ' in line order. The first-line test on CurrentVchCode depends on this, because a voucher
        ' split by another would get its header cells twice.
        Sql &= "  ) as v order by dated,vchno,vchcode,srno "

        Dim rs As New ADODB.Recordset
        Dim rsTmp As New ADODB.Recordset
        rs = QueryExecutor.RunSqlQueryReturn(Sql, 1)
        Dim Processgroup As String = ""

        ' Called before the loop starts adding to Throw_Total_Footer, so whatever it does to the
        ' footer array happens before any totals are summed.
        ClearReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Header 5 shows the filter range, using the company's alternate date conversion when its
        ' date type equals EngDateType and dd-MM-yyyy otherwise. The Date column below follows the
        ' same rule.
        If CompanyInfo.Comp_CompanyDateType = EngDateType Then
            Lbl_Header5.Text = "From : " & ChangeDateforDiffFormat(CDate(ReportFilters(0))) & " To : " & ChangeDateforDiffFormat(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        arrayIndex = 1

        Dim ProcessGRParty As String = ""
        Dim ProcessGRItemGrp As String = ""

        ' Each pass writes one main row and then, depending on filters 7 to 10, any detail rows
        ' for that line before moving to the next record.
        While Not rs.EOF

            ' Checked once per record so a user abort takes effect between rows. This leaves
            ' through Exit Sub, so the cleanup at AllReadyCancelled does not run on this path.
            If CompanyInfo.reportAbort Then
                Exit Sub
            End If

            ' Percentage of records visited. With 4 records the bar shows 25, 50, 75 and then 100.
            PrgressBar.Value = (arrayIndex / rs.RecordCount) * 100
            arrayIndex = arrayIndex + 1


            ' Reset for every record, including continuation lines whose work-order cells are
            ' written blank, so values from a previous voucher never carry over.
            ProcessGRParty = ""
            ProcessGRItemGrp = ""


            If ReportFilters(11) = "Y" Then
                ' Finds vchitemref rows with method 1 that share a refcode with this voucher's
                ' method 2 rows. For each distinct vchno it also fetches the parent group of the
                ' mastertype 206 master named by v4. The query runs for every line, although only
                ' a voucher's first line displays the result.
                rsTmp = QueryExecutor.RunSqlQueryReturn("select  distinct  vchno,(select parentgrp from master1 as m where m.mastertype=206 and m.code= v.v4) as processgrp from vchitemref as v where v.method=1 and v.refcode in(Select refcode from vchitemref where method=2 and vchtype=" & 11 & " and vchcode=" & rs.Fields("vchcode").Value & ")", 1)
                If rsTmp.RecordCount > 0 Then
                    While Not rsTmp.EOF
                        ' Each hit adds a space, the trimmed number and " ; ". Two hits W1 and W2
                        ' give " W1 ;  W2 ; ", which is trimmed to "W1 ;  W2 ;" when it is
                        ' displayed.
                        ProcessGRParty = ProcessGRParty & " " & Trim(rsTmp.Fields("vchno").Value) & " ; "
                        ProcessGRItemGrp = ProcessGRItemGrp & " " & MasterData.MasterCode2Name(rsTmp.Fields("processgrp").Value) & " ; "
                        rsTmp.MoveNext()
                    End While
                End If
            End If




            ' Slots 0 to 9 are blanked. The writes below then assign each visible column in order,
            ' with TmpCnt as the next column index.
            ListItem(0) = ""
            ListItem(1) = ""
            ListItem(2) = ""
            ListItem(3) = ""
            ListItem(4) = ""
            ListItem(5) = ""
            ListItem(6) = ""
            ListItem(7) = ""
            ListItem(8) = ""
            ListItem(9) = ""


            TmpCnt = 0

            ' A new vchcode marks a voucher's first line. It gets date, number, optional
            ' work-order cells, party, optional tax number and optional material centre, and
            ' VoucherCount goes up by one. Later lines of the same voucher get blanks in these
            ' cells so the voucher reads as one block.
            If CurrentVchCode <> rs.Fields("vchcode").Value Then
                VoucherCount = VoucherCount + 1

                If CompanyInfo.Comp_CompanyDateType = EngDateType Then
                    ListItem(TmpCnt) = ChangeDateforDiffFormat(CDate(rs.Fields("dated").Value))
                Else
                    ListItem(TmpCnt) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If

                TmpCnt = TmpCnt + 1
                ListItem(TmpCnt) = Trim(rs.Fields("vchno").Value)
                TmpCnt = TmpCnt + 1

                If ReportFilters(11) = "Y" Then
                    If IsDBNull(Trim(ProcessGRParty)) = False Then
                        ' An empty lookup still writes two blank cells, so Party Name stays in its
                        ' column whether or not work-order data was found.
                        If Len(Trim(ProcessGRParty)) = 0 Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        Else
                            ListItem(TmpCnt) = Trim(ProcessGRParty)
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = Trim(ProcessGRItemGrp)
                            TmpCnt = TmpCnt + 1
                        End If

                    Else
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                    End If

                End If

                ' A null party name becomes an empty cell rather than failing the string
                ' assignment.
                If IsDBNull(rs.Fields("partyName").Value) = False Then
                    ListItem(TmpCnt) = rs.Fields("partyName").Value
                    TmpCnt = TmpCnt + 1
                Else
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                End If

                If ReportFilters(6) = "Y" Then
                    If IsDBNull(rs.Fields("gstno").Value) = True Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                    Else
                        ListItem(TmpCnt) = rs.Fields("gstno").Value
                        TmpCnt = TmpCnt + 1
                    End If

                End If
                If ReportFilters(4) = "Y" Then
                    ' Appending "" turns a null MC into an empty string.
                    ListItem(TmpCnt) = rs.Fields("MC").Value & ""
                    TmpCnt = TmpCnt + 1
                End If

            Else
                ' Continuation lines write the same number of leading cells as a first line, so
                ' Item Name, Qty and the later columns stay aligned. Party, tax number and
                ' material centre get a single space rather than an empty string.
                ListItem(TmpCnt) = ""
                TmpCnt = TmpCnt + 1
                ListItem(TmpCnt) = ""
                TmpCnt = TmpCnt + 1
                If ReportFilters(11) = "Y" Then
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                End If
                ListItem(TmpCnt) = " "
                TmpCnt = TmpCnt + 1
                If ReportFilters(6) = "Y" Then
                    ListItem(TmpCnt) = " "
                    TmpCnt = TmpCnt + 1
                End If
                If ReportFilters(4) = "Y" Then
                    ListItem(TmpCnt) = " "
                    TmpCnt = TmpCnt + 1
                End If
            End If

            ' Updated after the first-line test, so the next record is compared against this
            ' voucher's code.
            CurrentVchCode = rs.Fields("vchcode").Value

            ' From here on the cells are per line and are written for every row: item, qty, unit
            ' and optionally price and amount.
            ListItem(TmpCnt) = rs.Fields("itemName").Value
            TmpCnt = TmpCnt + 1


            ' The quantity is shown and totalled as its absolute value. A qty of -5 displays as 5
            ' and adds 5 to the footer, and zero takes the second branch, giving 0.
            If rs.Fields("qty").Value > 0 Then

                ListItem(TmpCnt) = FormatQuantity(CStr(rs.Fields("qty").Value), DecimalConfig.QtyDecimal)

                ' An empty footer slot is set to 0 first so CDbl does not fail on the first row.
                ' The sum is rounded to 2 places on every addition: 1.005 plus 2 gives
                ' RoundNumBer(3.005, 2).
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = RoundNumBer(CDbl(Throw_Total_Footer(TmpCnt)) + CDbl(rs.Fields("qty").Value), 2)

                TmpCnt = TmpCnt + 1
            Else
                ' Same formatting and totalling as the positive branch, applied to the negated
                ' value.
                ListItem(TmpCnt) = FormatQuantity(CStr(rs.Fields("qty").Value * -1), DecimalConfig.QtyDecimal)

                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = RoundNumBer(CDbl(Throw_Total_Footer(TmpCnt)) + CDbl(rs.Fields("qty").Value * -1), 2)

                TmpCnt = TmpCnt + 1
            End If

            ' The unit column holds a master code from the query. MasterCode2Name turns it into a
            ' display name, and cancelled-voucher rows pass 0.
            ListItem(TmpCnt) = MasterData.MasterCode2Name(rs.Fields("unit").Value)
            TmpCnt = TmpCnt + 1

            If ReportFilters(5) = "Y" Then
                ' Price is rounded to the item-price decimals for display. Its footer total uses
                ' Val, which reads an empty slot as 0, so no initialisation is needed and no
                ' rounding is applied.
                ListItem(TmpCnt) = RoundNumBer(rs.Fields("price").Value, DecimalConfig.ItemPriceDecimal)
                Throw_Total_Footer(TmpCnt) = Val(Throw_Total_Footer(TmpCnt)) + CDbl(rs.Fields("price").Value)
                TmpCnt = TmpCnt + 1
                ' Amount is shown with the currency decimals, while its footer total is kept to 2
                ' places, like quantity.
                ListItem(TmpCnt) = RoundNumBer(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = RoundNumBer(CDbl(Throw_Total_Footer(TmpCnt)) + CDbl(rs.Fields("amount").Value), 2)
                TmpCnt = TmpCnt + 1
            End If

            Dim lvi As ListViewItem

            lvi = New ListViewItem(ListItem)

            ' The Tag packs the voucher code, series code, type 11, this voucher's running ordinal
            ' and the total voucher count, each followed by a semicolon. For example, the third of
            ' 40 vouchers with code 1502 gives "1502;1291;11;3;40;".
            lvi.Tag = (rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & 11 & ";" & VoucherCount & ";" & TotalRecords & ";")

            MastList.Items.Add(lvi)

            ' Serial details match VchItemSN against the line's srno, while batch, parameter
            ' and MRP details match itemsrno. All four limit their rows to vchtype 11,
            ' this vchcode and the report's date range.
            If ReportFilters(7) = "Y" Then
                Dim SqlRs As String

                ' Serial rows are matched on item code and on this line's srno through VchItemSN.
                ' For a cancelled-voucher row both values are 0.
                SqlRs = "select serialno,vchtype,mainqty,v3"
                SqlRs &= " from itemserialnumer where itemcode=" & rs.Fields("mastercode1").Value & ""
                SqlRs &= " and VchItemSN=" & rs.Fields("srno").Value & " and vchtype=" & 11 & " and vchcode=" & rs.Fields("vchcode").Value & ""
                SqlRs &= " and dated>= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(1)), 0, False) & ""

                Dim Snrs As New ADODB.Recordset
                Snrs = QueryExecutor.RunSqlQueryReturn(SqlRs, 1)
                TmpCnt = 0
                ' The green header row is added only when serials exist. Its leading cells mirror
                ' the main row's optional columns so the caption lands in the Item Name column.
                If Snrs.RecordCount > 0 Then
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    If ReportFilters(11) = "Y" Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                    End If
                    ListItem(TmpCnt) = " "
                    TmpCnt = TmpCnt + 1
                    If ReportFilters(6) = "Y" Then
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                    End If

                    ListItem(TmpCnt) = "***** serial no. wise details *****"
                    TmpCnt = TmpCnt + 1
                    ' The two cells after the caption fill Qty and Unit. Filter 5 adds two more
                    ' for Price and Amount, so every detail row has the same width as the main
                    ' row.
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1

                    If ReportFilters(5) = "Y" Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                    End If

                    lvi = New ListViewItem(ListItem)
                    lvi.ForeColor = Color.Green
                    MastList.Items.Add(lvi)
                End If

                ' One chocolate row per serial. All text goes into the Item Name column, and the
                ' later cells are left blank.
                While Not Snrs.EOF
                    TmpCnt = 0
                    If Snrs.Fields("vchtype").Value <> 0 Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        If ReportFilters(11) = "Y" Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        End If
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                        If ReportFilters(6) = "Y" Then
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                        End If

                        ' A negative mainqty is shown negated, and when prices are on, so is v3,
                        ' matching how the main row shows quantity. Serial A1 with mainqty -2 and
                        ' v3 -150 shows A1, seven spaces, 2, seven spaces, 150.
                        If Snrs.Fields("mainqty").Value >= 0 Then
                            If ReportFilters(5) = "Y" Then
                                ListItem(TmpCnt) = (Snrs.Fields("serialno").Value & " " & Space(5) & " " & RoundNumBer(Snrs.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundNumBer(Snrs.Fields("v3").Value, 2))
                                TmpCnt = TmpCnt + 1
                            Else
                                ListItem(TmpCnt) = (Snrs.Fields("serialno").Value & " " & Space(5) & " " & RoundNumBer(Snrs.Fields("mainqty").Value, 2))
                                TmpCnt = TmpCnt + 1
                            End If
                        Else
                            If ReportFilters(5) = "Y" Then
                                ListItem(TmpCnt) = (Snrs.Fields("serialno").Value & " " & Space(5) & " " & RoundNumBer(Snrs.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundNumBer(Snrs.Fields("v3").Value * -1, 2))
                                TmpCnt = TmpCnt + 1
                            Else
                                ListItem(TmpCnt) = (Snrs.Fields("serialno").Value & " " & Space(5) & " " & RoundNumBer(Snrs.Fields("mainqty").Value * -1, 2))
                                TmpCnt = TmpCnt + 1
                            End If
                        End If

                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1

                        If ReportFilters(5) = "Y" Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        End If

                        lvi = New ListViewItem(ListItem)
                        lvi.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvi)
                    End If
                    Snrs.MoveNext()
                End While

            End If

            If ReportFilters(8) = "Y" Then
                Dim Strs As String

                ' Batch rows are matched on mastercode2 equal to the line's item code and on
                ' itemsrno equal to the line's srno, with the same type, voucher and date limits
                ' as the serial query.
                Strs = "select batchno,vchtype,mainqty,v3"
                Strs &= " from batchdetails where mastercode2=" & rs.Fields("mastercode1").Value & ""
                Strs &= " and itemsrno=" & rs.Fields("srno").Value & " and vchtype=" & 11 & " and vchcode=" & rs.Fields("vchcode").Value & " "
                Strs &= "and dated>= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(1)), 0, False) & ""

                Dim Strns As New ADODB.Recordset
                Strns = QueryExecutor.RunSqlQueryReturn(Strs, 1)
                ' Batch header and detail rows use the same alignment and sign rules as the serial
                ' block above.
                If Strns.RecordCount > 0 Then
                    TmpCnt = 0
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    If ReportFilters(11) = "Y" Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                    End If
                    ListItem(TmpCnt) = " "
                    TmpCnt = TmpCnt + 1
                    If ReportFilters(6) = "Y" Then
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                    End If

                    ListItem(TmpCnt) = "***** Batch no. wise details *****"
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1

                    If ReportFilters(5) = "Y" Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                    End If

                    lvi = New ListViewItem(ListItem)
                    lvi.ForeColor = Color.Green
                    MastList.Items.Add(lvi)
                End If
                While Not Strns.EOF
                    TmpCnt = 0
                    If Strns.Fields("vchtype").Value <> 0 Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        If ReportFilters(11) = "Y" Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        End If
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                        If ReportFilters(6) = "Y" Then
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                        End If

                        ' The displayed values are rounded to 2 places and never added to
                        ' Throw_Total_Footer. Detail rows do not change the column totals.
                        If Strns.Fields("mainqty").Value >= 0 Then
                            If ReportFilters(5) = "Y" Then
                                ListItem(TmpCnt) = (Strns.Fields("batchno").Value & " " & Space(5) & " " & RoundNumBer(Strns.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundNumBer(Strns.Fields("v3").Value, 2))
                                TmpCnt = TmpCnt + 1
                            Else
                                ListItem(TmpCnt) = (Strns.Fields("batchno").Value & " " & Space(5) & " " & RoundNumBer(Strns.Fields("mainqty").Value, 2))
                                TmpCnt = TmpCnt + 1
                            End If
                        Else
                            If ReportFilters(5) = "Y" Then
                                ListItem(TmpCnt) = (Strns.Fields("batchno").Value & " " & Space(5) & " " & RoundNumBer(Strns.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundNumBer(Strns.Fields("v3").Value * -1, 2))
                                TmpCnt = TmpCnt + 1
                            Else
                                ListItem(TmpCnt) = (Strns.Fields("batchno").Value & " " & Space(5) & " " & RoundNumBer(Strns.Fields("mainqty").Value * -1, 2))
                                TmpCnt = TmpCnt + 1
                            End If

                        End If

                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1

                        If ReportFilters(5) = "Y" Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        End If

                        lvi = New ListViewItem(ListItem)
                        lvi.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvi)
                    End If
                    Strns.MoveNext()
                End While

            End If


            ' Parameter details need the item group's configuration to label each parameter, so a
            ' parameter config is loaded before the detail rows are read.
            If ReportFilters(9) = "Y" Then

                Dim RsParameter As New ADODB.Recordset
                Dim Sql1 As String
                Dim NumberOfParameter
                Dim ParameterConfig As MasterConfig.udtMasterItemGrp = Nothing

                ' The item's parent group code is resolved first, and its settings decide which
                ' parameterconfig rows apply.
                ParameterConfig = ConfigMaster.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rs.Fields("mastercode1").Value))
                ' ParameterConfigType 0 selects the configuration stored under itemgrpcode -1. Any
                ' other value selects the configuration for the item's own parent group in
                ' master1.
                If ParameterConfig.ParameterConfigType = 0 Then
                    Sql1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    Sql1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")"
                End If


                RsParameter = QueryExecutor.RunSqlQueryReturn(Sql1, 1)

                ' For each configuration row, the parameter details for this line are fetched
                ' again and shown under their own green caption. Two matching configuration rows
                ' would therefore list the details twice.
                While Not RsParameter.EOF
                    ListItem(0) = ""
                    ListItem(1) = ""
                    ListItem(2) = ""
                    ListItem(3) = ""
                    ListItem(4) = ""
                    ListItem(5) = ""
                    ListItem(6) = ""
                    ListItem(7) = ""
                    ListItem(8) = ""

                    ' NumberOfParameter decides how many of the P1 to P5 labels and para1 to para5
                    ' values appear in each detail row.
                    NumberOfParameter = RsParameter.Fields("numberofparameter").Value
                    ' munit is the name of the master referenced by the item's v1 field, the same
                    ' field the main query returns as unit. It is appended in brackets after each
                    ' quantity.
                    Sql1 = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rs.Fields("mastercode1").Value & ""
                    Sql1 &= " and itemsrno=" & rs.Fields("srno").Value & " and vchcode=" & rs.Fields("Vchcode").Value & " and vchtype=" & 11 & ""
                    Sql1 &= " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & " "

                    Dim rsPara As New ADODB.Recordset
                    rsPara = QueryExecutor.RunSqlQueryReturn(Sql1, 1)
                    ' The caption row is added only when details exist. Its leading cells follow
                    ' the same alignment as the other detail blocks.
                    If rsPara.RecordCount > 0 Then
                        TmpCnt = 0
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        If ReportFilters(11) = "Y" Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        End If
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                        If ReportFilters(6) = "Y" Then
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                        End If

                        ListItem(TmpCnt) = "***** Parameters wise details *****"
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1

                        If ReportFilters(5) = "Y" Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        End If
                        lvi = New ListViewItem(ListItem)
                        lvi.ForeColor = Color.Green
                        MastList.Items.Add(lvi)

                        While Not rsPara.EOF

                            TmpCnt = 0
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1

                            If ReportFilters(11) = "Y" Then
                                ListItem(TmpCnt) = ""
                                TmpCnt = TmpCnt + 1
                                ListItem(TmpCnt) = ""
                                TmpCnt = TmpCnt + 1
                            End If
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                            If ReportFilters(6) = "Y" Then
                                ListItem(TmpCnt) = " "
                                TmpCnt = TmpCnt + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                ListItem(TmpCnt) = " "
                                TmpCnt = TmpCnt + 1
                            End If

                            ' Each label comes from the configuration row and each value from
                            ' MasterParameterCode2Name. Two parameters with quantity 3 give text
                            ' of the form "P1(x) : a , P2(y) : b , Qty : 3(unit)".
                            If rsPara.Fields("mainqty").Value >= 0 Then
                                If NumberOfParameter = 1 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                ElseIf NumberOfParameter = 2 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , P2(" & RsParameter.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para2").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                ElseIf NumberOfParameter = 3 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , P2(" & RsParameter.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para2").Value) & " , P3(" & RsParameter.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para3").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                ElseIf NumberOfParameter = 4 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , P2(" & RsParameter.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para2").Value) & " , P3(" & RsParameter.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para3").Value) & " , P4(" & RsParameter.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para4").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                ElseIf NumberOfParameter = 5 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , P2(" & RsParameter.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para2").Value) & " , P3(" & RsParameter.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para3").Value) & " , P4(" & RsParameter.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para4").Value) & " , P5(" & RsParameter.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para5").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                End If

                            Else

                                ' Negative quantities are shown negated; the labels and values are
                                ' built exactly as in the branch above.
                                If NumberOfParameter = 1 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value * -1, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                ElseIf NumberOfParameter = 2 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , P2(" & RsParameter.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para2").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value * -1, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                ElseIf NumberOfParameter = 3 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , P2(" & RsParameter.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para2").Value) & " , P3(" & RsParameter.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para3").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value * -1, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                ElseIf NumberOfParameter = 4 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , P2(" & RsParameter.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para2").Value) & " , P3(" & RsParameter.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para3").Value) & " , P4(" & RsParameter.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para4").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value * -1, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                ElseIf NumberOfParameter = 5 Then
                                    ListItem(TmpCnt) = ("P1(" & RsParameter.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para1").Value) & " , P2(" & RsParameter.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para2").Value) & " , P3(" & RsParameter.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para3").Value) & " , P4(" & RsParameter.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para4").Value) & " , P5(" & RsParameter.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsPara.Fields("para5").Value) & " , Qty : " & RoundNumBer(rsPara.Fields("mainqty").Value * -1, 2) & "(" & rsPara.Fields("munit").Value & ")")
                                    TmpCnt = TmpCnt + 1
                                End If

                            End If

                            ' Blank Qty and Unit cells, plus Price and Amount when filter 5 is on,
                            ' keep the parameter row as wide as the main row.
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1

                            If ReportFilters(5) = "Y" Then
                                ListItem(TmpCnt) = ""
                                TmpCnt = TmpCnt + 1
                                ListItem(TmpCnt) = ""
                                TmpCnt = TmpCnt + 1
                            End If

                            lvi = New ListViewItem(ListItem)
                            lvi.ForeColor = Color.Chocolate

                            MastList.Items.Add(lvi)
                            rsPara.MoveNext()
                        End While

                    End If

                    ' Moves to the next configuration row, and with it the next caption and set of
                    ' detail rows, if any.
                    RsParameter.MoveNext()
                End While



            End If

            ' MRP details are matched on item code and itemsrno equal to this line's srno, with
            ' the same type, voucher and date limits as the other detail queries.
            If ReportFilters(10) = "Y" Then

                Dim Sql3 As String
                Sql3 = "select mrp,vchtype,mainqty,v3"
                Sql3 &= " from itemmrpwisedetails where itemcode=" & rs.Fields("mastercode1").Value & ""
                Sql3 &= " and itemsrno=" & rs.Fields("srno").Value & " and vchtype=" & 11 & " and vchcode=" & rs.Fields("vchcode").Value & ""
                Sql3 &= " and dated>= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(1)), 0, False) & ""


                Dim Strns3 As New ADODB.Recordset
                Strns3 = QueryExecutor.RunSqlQueryReturn(Sql3, 1)
                ' The caption is added only when MRP rows exist, aligned under Item Name like the
                ' other blocks.
                If Strns3.RecordCount > 0 Then
                    TmpCnt = 0
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    If ReportFilters(11) = "Y" Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                    End If
                    ListItem(TmpCnt) = " "
                    TmpCnt = TmpCnt + 1
                    If ReportFilters(6) = "Y" Then
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                    End If

                    ListItem(TmpCnt) = "***** MRP wise details *****"
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1
                    ListItem(TmpCnt) = ""
                    TmpCnt = TmpCnt + 1

                    If ReportFilters(5) = "Y" Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                    End If

                    lvi = New ListViewItem(ListItem)
                    lvi.ForeColor = Color.Green
                    MastList.Items.Add(lvi)
                End If

                While Not Strns3.EOF
                    TmpCnt = 0
                    If Strns3.Fields("vchtype").Value <> 0 Then
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        If ReportFilters(11) = "Y" Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        End If
                        ListItem(TmpCnt) = " "
                        TmpCnt = TmpCnt + 1
                        If ReportFilters(6) = "Y" Then
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            ListItem(TmpCnt) = " "
                            TmpCnt = TmpCnt + 1
                        End If

                        ' The MRP value is prefixed with "MRP:". Quantity and, when prices are on,
                        ' v3 are rounded to 2 places and negated when mainqty is negative, so MRP
                        ' 99 with mainqty -4 shows MRP:99, seven spaces, 4.
                        If Strns3.Fields("mainqty").Value >= 0 Then
                            If ReportFilters(5) = "Y" Then
                                ListItem(TmpCnt) = ("MRP:" & Strns3.Fields("mrp").Value & " " & Space(5) & " " & RoundNumBer(Strns3.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundNumBer(Strns3.Fields("v3").Value, 2))
                                TmpCnt = TmpCnt + 1
                            Else
                                ListItem(TmpCnt) = ("MRP:" & Strns3.Fields("mrp").Value & " " & Space(5) & " " & RoundNumBer(Strns3.Fields("mainqty").Value, 2))
                                TmpCnt = TmpCnt + 1
                            End If
                        Else
                            If ReportFilters(5) = "Y" Then
                                ListItem(TmpCnt) = ("MRP:" & Strns3.Fields("mrp").Value & " " & Space(5) & " " & RoundNumBer(Strns3.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundNumBer(Strns3.Fields("v3").Value * -1, 2))
                                TmpCnt = TmpCnt + 1
                            Else
                                ListItem(TmpCnt) = ("MRP:" & Strns3.Fields("mrp").Value & " " & Space(5) & " " & RoundNumBer(Strns3.Fields("mainqty").Value * -1, 2))
                                TmpCnt = TmpCnt + 1
                            End If

                        End If

                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1
                        ListItem(TmpCnt) = ""
                        TmpCnt = TmpCnt + 1

                        If ReportFilters(5) = "Y" Then
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                            ListItem(TmpCnt) = ""
                            TmpCnt = TmpCnt + 1
                        End If

                        lvi = New ListViewItem(ListItem)
                        lvi.ForeColor = Color.Chocolate

                        MastList.Items.Add(lvi)
                    End If
                    Strns3.MoveNext()
                End While

            End If

            ' Advances to the next line only after all of its detail rows have been added, so
            ' detail rows always follow the line they belong to.
            rs.MoveNext()

        End While

' Reached both after the early refresh exit and after the last record. It raises both CompanyInfo
' flags, hides the progress bar and lets the form repaint. The abort path inside the loop leaves
' without reaching it.
AllReadyCancelled:
        CompanyInfo.tmpentercnt = True
        CompanyInfo.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub
End Class
