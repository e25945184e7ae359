' Fills a ListView with a bundle-wise stock ledger for one item over a date range. Voucher rows
' come from masterbundle, and opening and movement figures come from masteropnitem and tran2, all
' through one SQL string built from the filter list. The code picks one of many near-identical
' subquery sets by MC scope, by bin scope (only when bins are enabled) and by unit mode. Rows
' arrive in date and voucher order, and each row extends running balances. The caller's footer
' array gathers column totals, and the opening and closing figures of the last row go into the
' header and footer labels.
Partial Public Class MixReport


    ''' <summary>
    ''' Every argument is ByRef, so the caller sees what the method writes to ReportReload,
    ''' Throw_Total_Footer and the label texts. ReportFilters is read by fixed position: 0 item
    ''' name, 1 MC scope (ALL, GROUP, ONE, SELECTED), 2 group name, 3 single MC name, 4 bin scope
    ''' (ALL, Under MC, ONE), 5 MC name for Under MC, 6 bin name, 7 and 8 the date range, 9 a
    ''' master1 column name, 10 unit mode (All, Main, Alternate, Sub) and 11 "Y" to add rate and
    ''' amount columns. With SELECTED scope the MC codes come from AppGlobals.TempSelectedMC instead
    ''' of ReportFilters.
    ''' </summary>
    Public Sub loadBundlingItemsStockLedgerbundle_15062024(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts rows for the progress bar. It is set to 1 just before the loop, so the first row
        ' already reports its share and the last row reaches the full bar.
        Dim Comp_TempEnterCnt As Long

        ' When Refresh is ticked and a load has already been started through this method, the call
        ' cancels instead of loading. It raises AppGlobals.reportAbort, which the row loop checks before
        ' each record, and hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here also sets the caller's flag. Nothing in
            ' this method sets it back to False. While it stays True, a later call with Refresh
            ' ticked takes the cancel branch above instead of loading.
            ReportReload = True
            LableHading.Text = "Bundle wise Stock Ledger"
            ' Both items and columns are removed because the column set changes with the unit mode
            ' and with the amount setting. Old columns left in place would shift every cell that
            ' the row loop writes by index.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' FrmHeaderFooter runs before any label text is set here. The texts this method writes
            ' later to Lbl_Header2 through Lbl_Header5 and to Lbl_Footer4 therefore replace
            ' whatever those labels held after that call.
            Call FrmHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' These three fixed columns match ITM(0) to ITM(2) in the row loop: the formatted
            ' date, the voucher type alias and the trimmed voucher number. Every later cell index,
            ' and every Throw_Total_Footer index, assumes these three come first.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            ' In All mode each of the three units gets an In, an Out and a Daily Balance column.
            ' With ReportFilters(11) = "Y", each In and each Out is followed by an average and an
            ' amount column. That gives 3 + 3 × 7 = 24 columns (indices 0 to 23), or 3 + 3 × 3 =
            ' 12 without amounts. The row loop advances its index in exactly this order, so any
            ' change here must be matched there.
            If ReportFilters(10) = "All" Then
                MastList.Columns.Add("Main Qty. In", 100, HorizontalAlignment.Right)
                ' The ReportFilters(11) test appears once per In and once per Out. The loop makes
                ' the same test in the same places, so the cell positions line up with these
                ' headers.
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Main Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Amt. In", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Qty. Out", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Main Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Amt. Out", 100, HorizontalAlignment.Right)
                End If
                ' The Daily Main Balance column holds the running main-unit balance after each
                ' voucher, not that voucher's movement alone.
                MastList.Columns.Add("Daily Main Balance", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Qty. In", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Alt. Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Amt. In", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Alt. Qty. Out", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Alt. Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Amt. Out", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Daily Alt. Balance", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Qty. In", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Sub Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Amt. In", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Sub Qty. Out", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Sub Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Amt. Out", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Daily Sub Balance", 100, HorizontalAlignment.Right)
            Else
                ' Single-unit mode (Main, Alternate or Sub) uses one set of headers, because the
                ' query returns the chosen unit's figures under the shared aliases qty, opqty and
                ' unit. That gives 10 columns with amounts and 6 without.
                MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Daily Balance", 100, HorizontalAlignment.Right)
            End If
            ' Details view is what makes the added columns and subitems visible. Grid lines and
            ' full-row selection only change how rows look and how they are selected.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' The date range follows the company date setting. When
            ' AppGlobals.Comp_CompanyDateType equals BindingDate the dates go through
            ' BRLLDateFormat; otherwise they are written day-month-year with dashes. The row loop
            ' makes the same choice for each row date, so the header and the rows share one style.
            ' ReportFilters(7) and (8) must convert with CDate, or the method throws here before
            ' any query runs.
            If AppGlobals.Comp_CompanyDateType = BindingDate Then
                Lbl_Header4.Text = "Date From : " & BRLLDateFormat(CDate(ReportFilters(7))) & " To : " & BRLLDateFormat(CDate(ReportFilters(8)))
            Else
                Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
            End If
            Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
            ' Lbl_Header5 describes the MC scope. Any value of ReportFilters(1) other than ALL or
            ' GROUP, SELECTED included, gives the "MC Name" text built from ReportFilters(3).
            If ReportFilters(1) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(2)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(3)
            End If

            ' ITM holds the cell texts of one row and is reused for every row. Its 41 slots are
            ' more than the widest layout needs, which is 24 columns, indices 0 to 23.
            Dim ITM(40) As String
            ' Single-unit figures: the opening quantity read from the current row, plus the
            ' opening and closing quantity and amount that end up in Lbl_Header3 and Lbl_Footer4.
            ' Some of these Doubles are later assigned the result of GetRoundNumericString, which
            ' relies on VB converting that result back to a number.
            Dim lbl_opn_balance As Double = 0
            Dim lbl_closing_qty As Double = 0
            Dim lbl_closing_amt As Double = 0
            Dim lbl_opening_qty As Double = 0
            Dim lbl_opening_amt As Double = 0

            ' The _FG, _AS and _SS groups play the same role for the main, alternate and sub units
            ' in All mode, where one result row carries all three quantities.
            Dim lbl_opn_balance_FG As Double = 0
            Dim lbl_closing_qty_FG As Double = 0
            Dim lbl_closing_amt_FG As Double = 0
            Dim lbl_opening_qty_FG As Double = 0
            Dim lbl_opening_amt_FG As Double = 0

            Dim lbl_opn_balance_AS As Double = 0
            Dim lbl_closing_qty_AS As Double = 0
            Dim lbl_closing_amt_AS As Double = 0
            Dim lbl_opening_qty_AS As Double = 0
            Dim lbl_opening_amt_AS As Double = 0

            Dim lbl_opn_balance_SS As Double = 0
            Dim lbl_closing_qty_SS As Double = 0
            Dim lbl_closing_amt_SS As Double = 0
            Dim lbl_opening_qty_SS As Double = 0
            Dim lbl_opening_amt_SS As Double = 0

            ' Opening amounts per unit, read from the opamt column. In All mode all three read the
            ' same opamt value.
            Dim lbl_opn_amt As Double
            Dim lbl_opn_amt_FG As Double
            Dim lbl_opn_amt_AS As Double
            Dim lbl_opn_amt_SS As Double

            ' Unit names come from each row read, so the last row's names remain. unit serves
            ' single-unit mode; Unit1 to Unit3 serve main, alternate and sub in All mode. With no
            ' rows they stay unset, and the balance labels print empty brackets after the
            ' quantities.
            Dim unit As String
            Dim Unit1 As String
            Dim Unit2 As String
            Dim Unit3 As String

            ' Running-balance state for one unit. tempTotalqty is the balance shown in the Daily
            ' Balance cell, tempSubtotQty is the step sum, and TempStockinqty is a 0/1 flag that
            ' records whether the opening quantity has been added yet. The _main, _alt and _sub
            ' sets do the same in All mode. All of them are locals, so every load starts from
            ' zero.
            Dim tempTotalqty As Double = 0
            Dim TempStockinqty As Integer = 0
            Dim tempSubtotQty As Double = 0

            Dim tempTotalqty_main As Double = 0
            Dim TempStockinqty_main As Integer = 0
            Dim tempSubtotQty_main As Double = 0

            Dim tempTotalqty_alt As Double = 0
            Dim TempStockinqty_alt As Integer = 0
            Dim tempSubtotQty_alt As Double = 0

            Dim tempTotalqty_sub As Double = 0
            Dim TempStockinqty_sub As Integer = 0
            Dim tempSubtotQty_sub As Double = 0

            ' Same scheme for amounts: tempOpeningRateAmt carries the opening amount plus every
            ' row's amt, and TempSTAmt is its first-row flag. These sums are not shown in any row
            ' cell. They only produce the closing amounts after the loop.
            Dim tempOpeningRateAmt As Double = 0
            Dim TempSTAmt As Integer = 0
            Dim TempSTAmt_Sum As Double = 0

            Dim tempOpeningRateAmt_main As Double = 0
            Dim TempSTAmt_main As Integer = 0
            Dim TempSTAmt_Sum_main As Double = 0

            Dim tempOpeningRateAmt_alt As Double = 0
            Dim TempSTAmt_alt As Integer = 0
            Dim TempSTAmt_Sum_alt As Double = 0

            Dim tempOpeningRateAmt_sub As Double = 0
            Dim TempSTAmt_sub As Integer = 0
            Dim TempSTAmt_Sum_sub As Double = 0

            ' The statement is assembled in three parts: the fixed masterbundle columns, then one
            ' branch of correlated scalar subqueries, then FROM, WHERE, GROUP BY and ORDER BY.
            ' Each subquery refers to the current grouped masterbundle row, so every result row
            ' carries its own voucher's totals. Filter names are turned into codes with
            ' MasterData.MasterName2Code and joined into the text.
            Dim SQLstring As String
            ' ReportFilters(9) is inserted as a column name of master1, not as a value. It must
            ' name an existing master1 column, or the query fails.
            SQLstring = "select vchtype,vchcode,vchno,dated,itemcode,(select " & ReportFilters(9) & " from master1 as m where m.code=masterbundle.itemcode) as bname,"
            ' The Type column text: the alias of the master1 row with mastertype 21 whose v1
            ' equals this voucher type.
            SQLstring = SQLstring & "mccode,bincode,(select alias from master1 where v1=masterbundle.vchtype and mastertype=21) as vchtypeshortname,"
            ' seriescode is the series of the voucher in tran1. It is not shown in a column but
            ' travels in the row Tag together with vchcode and vchtype.
            SQLstring = SQLstring & "(select seriescode from tran1 where  vchcode = masterbundle.vchcode) as seriescode,"
            ' ONE scope: every opening and movement subquery is tied to the code of the single MC
            ' named in ReportFilters(3). The unit-name column that closes each unit branch has no
            ' trailing comma, and the opamt and amt pieces after it start with one. That way the
            ' pieces join into a valid select list whichever unit mode ran.
            If ReportFilters(1) = "ONE" Then
                ' With bins enabled, ReportFilters(4) selects one of three subquery sets. Without
                ' bins, the Else branch below ignores ReportFilters(4) entirely.
                If InventorySettings.EnableBin Then
                    If ReportFilters(4) = "ALL" Then
                        ' In All mode the three units use the prefixes m, a and s (mopqty, mqty,
                        ' munit and so on). The row loop reads exactly these names, so renaming
                        ' any alias here breaks the field reads there.
                        If ReportFilters(10) = "All" Then
                            ' Main-unit opening quantity: v1 of masteropnitem for this item and
                            ' MC. The alternate and sub openings below use v2 and v3 of the same
                            ' row.
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as mopqty,"
                            ' Main-unit movement in this voucher: the sum of tran2.v145 over lines
                            ' with the same item, voucher type and voucher code. Lines with
                            ' rectype 16, vchtype 0 or a voucher type in the excluded list are
                            ' left out. When no line matches, the SUM gives NULL.
                            SQLstring = SQLstring & "(select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as mqty,"
                            ' The item's own master1 row holds a code in v1 (v4 for alternate, v8
                            ' for sub), and the name of the master1 row with that code is returned
                            ' as the unit name.
                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as aopqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as aqty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as aunit, "
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as sqty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            ' Single-unit modes return the chosen unit's opening, movement and
                            ' unit name under opqty, qty and unit. This is why the column setup
                            ' and the row loop can treat Main, Alternate and Sub alike.
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as opqty,"
                            SQLstring = SQLstring & "(select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as opqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as opqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        ' Opening amount (v4) and voucher amount (the sum of tran2.v151) are added
                        ' after the unit branch in every unit mode. They are shared by all three
                        ' units in All mode.
                        SQLstring = SQLstring & ",(select v4  from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as opamt"
                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as amt"

                    ElseIf ReportFilters(4) = "Under MC" Then
                        ' Under MC: the opening subqueries add a second mastercode2 condition with
                        ' the ReportFilters(5) code. The movement subqueries filter tran2 on
                        ' mccode instead of mastercode2. The outer WHERE below also limits
                        ' masterbundle.mccode to the ReportFilters(5) code.
                        If ReportFilters(10) = "All" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as mopqty,"
                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as aopqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as aunit, "
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"
                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & ",(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opamt"
                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"

                    ElseIf ReportFilters(4) = "ONE" Then
                        ' ONE bin: the opening subqueries keep MCs found in masterbundle rows of
                        ' the bin named in ReportFilters(6). The movement subqueries filter tran2
                        ' directly on that bincode, and the outer WHERE limits
                        ' masterbundle.Bincode to it.
                        If ReportFilters(10) = "All" Then
                            ' In these subqueries masteropnitem is keyed only by mastercode1 and
                            ' mastercode2. The bin therefore reaches the opening figure only
                            ' through the list of MCs seen in that bin's bundles.
                            SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "))as mopqty,"
                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "
                            SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as aopqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as aunit, "
                            SQLstring = SQLstring & "  (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "))as opqty,"
                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "  (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & " ,(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opamt"
                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"

                    End If
                Else
                    ' Without bins, movement is matched on tran2.mccode, while the opening is
                    ' still matched on masteropnitem.mastercode2.
                    If ReportFilters(10) = "All" Then
                        SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as mopqty,"
                        SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"
                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "
                        SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ") as aopqty,"
                        SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"
                        SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as aunit, "
                        SQLstring = SQLstring & " (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ") as sopqty,"
                        SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"
                        SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                    ElseIf ReportFilters(10) = "Main" Then
                        SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")as opqty,"
                        SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    ElseIf ReportFilters(10) = "Alternate" Then
                        SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ") as opqty,"
                        SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                        SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    ElseIf ReportFilters(10) = "Sub" Then
                        SQLstring = SQLstring & " (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ") as opqty,"
                        SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"
                        SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    End If
                    SQLstring = SQLstring & " ,(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ") as opamt"
                    SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"
                End If
            ElseIf ReportFilters(1) = "GROUP" Then
                ' GROUP scope: the MC set is every master1 row with mastertype 11 whose parentgrp
                ' is in a list made of WOIRSPG(ReportFilters(2)) followed directly by "-1". That
                ' text goes inside IN ( ... ) unchanged. WOIRSPG must return text that forms a
                ' valid list together with the trailing -1, for example 5,7, which gives IN
                ' (5,7,-1).
                If InventorySettings.EnableBin Then
                    If ReportFilters(4) = "ALL" Then
                        If ReportFilters(10) = "All" Then
                            ' The same group condition is repeated in each opening and movement
                            ' subquery and again in the outer WHERE. Any change to it has to be
                            ' made in all of those places to keep rows and figures consistent.
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as mopqty,"
                            SQLstring = SQLstring & "(select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as aopqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as opqty,"
                            SQLstring = SQLstring & "(select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as opqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as opqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & ",(select v4  from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as opamt"

                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as amt"
                    ElseIf ReportFilters(4) = "Under MC" Then
                        ' Under MC inside a group: the MC has to be in the group and also equal
                        ' the ReportFilters(5) code. tran2 is matched on mccode for both
                        ' conditions.
                        If ReportFilters(10) = "All" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as mopqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as aopqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as sopqty,"

                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & ",(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opamt"

                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"
                    ElseIf ReportFilters(4) = "ONE" Then
                        ' ONE bin inside a group: the opening is limited to group MCs that appear
                        ' in that bin's bundles, and the movement to group MCs on tran2 lines
                        ' carrying that bincode.
                        If ReportFilters(10) = "All" Then
                            SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "))as mopqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as aopqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v4 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "  (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v8 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "))as opqty,"
                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "  (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & " ,(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opamt"

                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"
                    End If
                Else
                    ' No bins with GROUP scope: the opening matches group MCs through mastercode2,
                    ' and the movement matches them through mccode.
                    If ReportFilters(10) = "All" Then
                        SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as mopqty,"
                        SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                        SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1))) as aopqty,"
                        SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                        SQLstring = SQLstring & " (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1))) as sopqty,"
                        SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                    ElseIf ReportFilters(10) = "Main" Then
                        SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)))as opqty,"
                        SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    ElseIf ReportFilters(10) = "Alternate" Then
                        SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1))) as opqty,"

                        SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    ElseIf ReportFilters(10) = "Sub" Then
                        SQLstring = SQLstring & " (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1))) as opqty,"

                        SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    End If
                    SQLstring = SQLstring & " ,(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1))) as opamt"

                    SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1)) and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"
                End If
            ElseIf ReportFilters(1) = "SELECTED" Then
                ' SELECTED scope: AppGlobals.TempSelectedMC serves as the MC list in every
                ' subquery and in the outer WHERE. The caller has to set it before calling this
                ' method.
                If InventorySettings.EnableBin Then
                    If ReportFilters(4) = "ALL" Then
                        If ReportFilters(10) = "All" Then
                            ' AppGlobals.TempSelectedMC is placed inside IN (...) as it stands. It must be
                            ' a non-empty comma-separated list of codes, because "in ()" is not
                            ' valid SQL.
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as mopqty,"
                            SQLstring = SQLstring & "(select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as aopqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as opqty,"
                            SQLstring = SQLstring & "(select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as opqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as opqty,"

                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & ",(select v4  from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as opamt"

                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as amt"

                    ElseIf ReportFilters(4) = "Under MC" Then
                        If ReportFilters(10) = "All" Then
                            ' Under MC with a selection: the MC has to be in the selected list and
                            ' also equal the ReportFilters(5) code. tran2 is matched on mccode for
                            ' both.
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as mopqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as aopqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as sopqty,"

                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If

                        SQLstring = SQLstring & ",(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opamt"

                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"

                    ElseIf ReportFilters(4) = "ONE" Then
                        If ReportFilters(10) = "All" Then
                            ' ONE bin with a selection: the opening covers selected MCs found in
                            ' that bin's bundles, and the movement covers selected MCs on tran2
                            ' lines with that bincode.
                            SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "))as mopqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as aopqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "  (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "))as opqty,"
                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "  (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & " ,(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ") and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opamt"
                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"

                    End If
                Else
                    If ReportFilters(10) = "All" Then
                        ' No bins with SELECTED scope: the opening matches the list through
                        ' mastercode2, and the movement through mccode.
                        SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as mopqty,"
                        SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                        SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as aopqty,"
                        SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                        SQLstring = SQLstring & " (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sopqty,"
                        SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                    ElseIf ReportFilters(10) = "Main" Then
                        SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & "))as opqty,"
                        SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    ElseIf ReportFilters(10) = "Alternate" Then
                        SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as opqty,"

                        SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    ElseIf ReportFilters(10) = "Sub" Then
                        SQLstring = SQLstring & " (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as opqty,"

                        SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    End If
                    SQLstring = SQLstring & " ,(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as opamt"

                    SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode in (" & AppGlobals.TempSelectedMC & ") and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"

                End If
            Else
                ' Any other ReportFilters(1) value, ALL included, ends up here. The subqueries
                ' correlate on masterbundle.mccode, so each row's opening and movement belong to
                ' that row's own MC. The outer WHERE adds no MC condition.
                If InventorySettings.EnableBin Then
                    If ReportFilters(4) = "ALL" Then
                        If ReportFilters(10) = "All" Then
                            ' mastercode2 = masterbundle.mccode makes the opening value depend on
                            ' the MC of the current grouped row, unlike the other scopes, where it
                            ' is fixed by the filter.
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode)as mopqty,"
                            SQLstring = SQLstring & "(select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=masterbundle.mccode)as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode)as aopqty,"
                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=masterbundle.mccode)as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode)as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=masterbundle.mccode)as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode)as opqty,"
                            SQLstring = SQLstring & "(select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=masterbundle.mccode)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode)as opqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=masterbundle.mccode)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode)as opqty,"

                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=masterbundle.mccode)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & ",(select v4  from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode)as opamt"

                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0 and mb.mastercode2=masterbundle.mccode)as amt"

                    ElseIf ReportFilters(4) = "Under MC" Then
                        If ReportFilters(10) = "All" Then
                            ' The subqueries require the MC to equal both the row's MC and the
                            ' ReportFilters(5) code. The outer WHERE already limits rows to that
                            ' code, so for listed rows the two conditions agree.
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as mopqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as aopqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as sopqty,"

                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & "(select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & "(select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "(select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opqty,"

                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & ",(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")as opamt"

                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"

                    ElseIf ReportFilters(4) = "ONE" Then
                        If ReportFilters(10) = "All" Then
                            ' ONE bin with no MC scope: tran2 is matched on the row's MC together
                            ' with the bin's code, and the opening on the row's MC among the MCs
                            ' seen in that bin.
                            SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "))as mopqty,"

                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "

                            SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as aopqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "

                            SQLstring = SQLstring & "  (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as sopqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                        ElseIf ReportFilters(10) = "Main" Then
                            SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "))as opqty,"
                            SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Alternate" Then
                            SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opqty,"

                            SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        ElseIf ReportFilters(10) = "Sub" Then
                            SQLstring = SQLstring & "  (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opqty,"
                            SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                            SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                        End If
                        SQLstring = SQLstring & " ,(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode and mb.mastercode2=masterbundle.mccode and mb.mastercode2 in(select mccode from masterbundle as m where m.bincode= " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & ")) as opamt"

                        SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.mccode=masterbundle.mccode and mb.bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"

                    End If
                Else
                    If ReportFilters(10) = "All" Then
                        ' Without bins and without MC scope, the opening is matched on the item
                        ' alone, and the movement on the item and the voucher across every MC.
                        SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode)as mopqty,"
                        SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as mqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as munit, "
                        SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode) as aopqty,"

                        SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as aqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as aunit, "
                        SQLstring = SQLstring & " (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode) as sopqty,"
                        SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as sqty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as sunit "
                    ElseIf ReportFilters(10) = "Main" Then
                        SQLstring = SQLstring & " (select v1 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode)as opqty,"
                        SQLstring = SQLstring & " (select sum(v145) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    ElseIf ReportFilters(10) = "Alternate" Then
                        SQLstring = SQLstring & " (select v2 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode) as opqty,"

                        SQLstring = SQLstring & " (select sum(v146) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    ElseIf ReportFilters(10) = "Sub" Then
                        SQLstring = SQLstring & " (select v3 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode) as opqty,"

                        SQLstring = SQLstring & " (select sum(v147) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as qty,"

                        SQLstring = SQLstring & "(select name from master1 where code in (select v1 from master1 as m where m.code =masterbundle.itemcode))as unit "
                    End If
                    SQLstring = SQLstring & " ,(select v4 from masteropnitem as mb where mb.mastercode1=masterbundle.itemcode) as opamt"

                    SQLstring = SQLstring & ",(select sum(v151) from tran2 as mb where mb.vchtype not in(12,13,26,27,30,31,32) and mb.rectype<>16 and  mb.mastercode1=masterbundle.itemcode  and mb.vchtype=masterbundle.vchtype and mb.vchcode=masterbundle.vchcode and mb.vchtype<>0)as amt"
                End If
            End If
            ' masterbundle supplies the listed rows. The GROUP BY below folds them to one row per
            ' voucher, MC and bin.
            SQLstring = SQLstring & " from masterbundle"
            ' Two exclusions apply to listed rows. Voucher types in the fixed list are dropped,
            ' and so is any voucher that has a tran2 line with rectype 16 and trantype 1. The
            ' subqueries repeat the type list and skip rectype 16 lines, so rows and summed
            ' figures follow matching rules.
            SQLstring = SQLstring & "  where vchtype not in(12,13,26,27,30,31,32) and vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) "
            ' Both bounds are inclusive. FormatDateSerach turns the two filter dates into the
            ' literal form that the comparison uses.
            SQLstring = SQLstring & " and dated>=" & FormatDateSerach(CDate(ReportFilters(7)), 0, False) & " and dated<=" & FormatDateSerach(CDate(ReportFilters(8)), 0, False) & ""
            ' The whole ledger concerns this one item code, found by name through MasterName2Code.
            ' Every correlated subquery matches on it as well, through masterbundle.itemcode.
            SQLstring = SQLstring & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
            ' The bin condition is added only when bins are enabled. ALL adds nothing, so every
            ' bin passes.
            If InventorySettings.EnableBin Then
                If ReportFilters(4) = "ALL" Then
                    SQLstring = SQLstring & ""
                ElseIf ReportFilters(4) = "Under MC" Then
                    SQLstring = SQLstring & " and mccode = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
                ElseIf ReportFilters(4) = "ONE" Then
                    SQLstring = SQLstring & " and Bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
            End If
            ' MC condition for the listed rows. ALL adds nothing. Any value other than the four
            ' named ones also adds nothing, like ALL.
            If ReportFilters(1) = "ALL" Then
                SQLstring = SQLstring & ""
            ElseIf ReportFilters(1) = "GROUP" Then
                SQLstring = SQLstring & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & WOIRSPG(ReportFilters(2)) & "-1))"
            ElseIf ReportFilters(1) = "ONE" Then
                ' Single quotes in the MC name are doubled so the name stays a single SQL literal:
                ' A'B becomes 'A''B'. The MC is matched by name or by alias here, whereas the
                ' subqueries for ONE match on the code from MasterName2Code.
                SQLstring = SQLstring & " and mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "') )"
            ElseIf ReportFilters(1) = "SELECTED" Then
                SQLstring = SQLstring & " and mccode in (" & AppGlobals.TempSelectedMC & ")"
            End If
            ' Sorting by date, then voucher number, turns the Daily Balance cells into a running
            ' balance, because rows are summed in exactly this order. Every masterbundle column
            ' that the select list and the correlated subqueries use is in the GROUP BY, which
            ' keeps those references valid on grouped rows.
            SQLstring = SQLstring & " group by vchtype,vchcode,vchno,dated,itemcode,mccode,bincode order by dated,vchno"
            Dim I_Records As New ADODB.Recordset
            ' The loop later divides by I_Records.RecordCount for the progress bar, so the
            ' recordset has to report a real row count.
            I_Records = QueryExecutor.RunSqlQueryReturn(SQLstring, 1)
            Comp_TempEnterCnt = 1
            Do While Not I_Records.EOF
                ' An abort stops the load between rows and keeps the rows already added. The exit
                ' path at ResetProgress sets AppGlobals.reportAbort back to True on every run, including a
                ' normal finish. It must therefore be cleared before the next load, or that load
                ' stops at its first row.
                If AppGlobals.reportAbort Then
                    I_Records.Close()
                    GoTo ResetProgress
                Else
                    ' Example: with 4 rows the bar shows 25, 50, 75 and 100 as rows 1 to 4 are
                    ' added. With 3 rows, CInt turns 33.3 into 33 and 66.7 into 67. An empty
                    ' result never reaches this division, because the loop ends at EOF first.
                    PrgressBar.Value = CInt(Comp_TempEnterCnt / I_Records.RecordCount * 100)   ' Add the percentage of work completed
                    Comp_TempEnterCnt = Comp_TempEnterCnt + 1
                End If
                ' Only positions 0 to 15 are blanked here. Higher positions used by the 24-column
                ' layout are written again on every row, because each branch below advances i by
                ' the same count whether it writes a figure or a blank.
                ITM(0) = ""
                ITM(1) = ""
                ITM(2) = ""
                ITM(3) = ""
                ITM(4) = ""
                ITM(5) = ""
                ITM(6) = ""
                ITM(7) = ""
                ITM(8) = ""
                ITM(9) = ""
                ITM(10) = ""
                ITM(11) = ""
                ITM(12) = ""
                ITM(13) = ""
                ITM(14) = ""
                ITM(15) = ""

                ' i is the next cell index. It starts at 1 because ITM(0), the date, is set
                ' directly just below.
                Dim i As Integer = 1
                If AppGlobals.Comp_CompanyDateType = BindingDate Then
                    ITM(0) = BRLLDateFormat(CDate(I_Records("dated").Value))
                Else
                    ITM(0) = Format(I_Records("dated").Value, "dd-MM-yyyy")
                End If
                ' i moves forward after the Type and voucher-number cells, so the first movement
                ' cell lands at index 3, the first column after the three fixed ones.
                ITM(i) = I_Records("vchtypeshortname").Value
                i = i + 1
                ITM(i) = Trim(I_Records("vchno").Value)
                i = i + 1

                ' All mode fills In, Out and Daily Balance for the main unit, then the alternate,
                ' then the sub, in the column order set up before the query.
                If ReportFilters(10) = "All" Then
                    ' A positive mqty counts as inward and fills the In cells. A negative one
                    ' fills the Out cells with the sign flipped. Zero leaves both blank but still
                    ' passes through the balance. Example: mqty 5 gives In 5 with Out blank; mqty
                    ' -3 gives In blank with Out 3.
                    If I_Records("mqty").Value > 0 Then
                        ITM(i) = GetRoundNumericString(I_Records("mqty").Value, 2)
                        ' Throw_Total_Footer keeps each column's total as text, indexed like the
                        ' cells. A blank entry is set to 0 first, then the figure is added and
                        ' rounded on every row. Example: a blank entry followed by rows of 2.5 and
                        ' 1.25 gives 2.5, then 3.75.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("mqty").Value), 2)
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ' Average rate = voucher amount ÷ main quantity. The division runs
                            ' only inside the mqty > 0 branch, so a zero quantity never reaches
                            ' it. Example: amt 500 and mqty 4 give 125.
                            ITM(i) = GetRoundNumericString(I_Records("amt").Value / I_Records("mqty").Value, 2)
                            i = i + 1
                            ITM(i) = GetRoundNumericString(I_Records("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("amt").Value), 2)
                            i = i + 1
                        End If
                    Else
                        ' Blank cells still advance i by one, or by three with amounts. That keeps
                        ' the next figures under the right headers.
                        ITM(i) = ""
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = ""
                            i = i + 1
                            ITM(i) = ""
                            i = i + 1
                        End If
                    End If
                    ' Out side: both mqty and amt are negated before display and totals. Example:
                    ' mqty -4 and amt -500 show Out 4, average 125 and amount 500, and add 4 and
                    ' 500 to the matching column totals.
                    If I_Records("mqty").Value < 0 Then
                        ITM(i) = GetRoundNumericString(I_Records("mqty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("mqty").Value * -1), 2)
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = GetRoundNumericString((I_Records("amt").Value * -1) / (I_Records("mqty").Value * -1), 2)
                            i = i + 1
                            ITM(i) = GetRoundNumericString((I_Records("amt").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("amt").Value * -1), 2)
                            i = i + 1
                        End If
                    Else
                        ITM(i) = ""
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = ""
                            i = i + 1
                            ITM(i) = ""
                            i = i + 1
                        End If
                    End If
                    ' Main-unit opening for this row. It is 0 when masteropnitem has no matching
                    ' row and the subquery returns NULL.
                    If IsDBNull(I_Records("mopqty").Value) Then
                        lbl_opn_balance_FG = 0
                    Else
                        lbl_opn_balance_FG = I_Records("mopqty").Value
                    End If
                    ' On the first row the flag is 0, so the balance starts at opening plus that
                    ' row's movement. After that only the movement is added. Example: opening 10,
                    ' then rows of +5, -3 and 0, show balances 15, 12 and 12. Openings read on
                    ' later rows do not enter the balance.
                    If TempStockinqty_main = 0 Then
                        tempTotalqty_main = lbl_opn_balance_FG + I_Records("mqty").Value
                        TempStockinqty_main = 1
                    Else
                        tempSubtotQty_main = tempTotalqty_main + I_Records("mqty").Value
                        tempTotalqty_main = tempSubtotQty_main
                    End If
                    ' Daily Main Balance cell, right after the main Out cells.
                    ITM(i) = GetRoundNumericString(tempTotalqty_main, 2)
                    i = i + 1

                    ' The main amount balance follows the same first-row rule, using opamt and
                    ' amt. It is not shown per row and only feeds the closing amount.
                    If IsDBNull(I_Records("opamt").Value) Then
                        lbl_opn_amt_FG = 0
                    Else
                        lbl_opn_amt_FG = I_Records("opamt").Value
                    End If
                    If TempSTAmt_main = 0 Then
                        tempOpeningRateAmt_main = lbl_opn_amt_FG + I_Records("amt").Value
                        TempSTAmt_main = 1
                    Else
                        TempSTAmt_Sum_main = tempOpeningRateAmt_main + I_Records("amt").Value
                        tempOpeningRateAmt_main = TempSTAmt_Sum_main
                    End If

                    '++++++++++++++++++++++++++++++++++++++++++++++++ Alternate Qty Balance ++++++++++++++++++++++++++++++++++++++++++++++++

                    If I_Records("aqty").Value > 0 Then
                        ' Alternate unit: the same In, Out and average rules as the main unit,
                        ' using aqty. The amount cells repeat the voucher's single amt value, and
                        ' the average is that amt divided by aqty.
                        ITM(i) = GetRoundNumericString(I_Records("aqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("aqty").Value), 2)
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = GetRoundNumericString(I_Records("amt").Value / I_Records("aqty").Value, 2)
                            i = i + 1
                            ITM(i) = GetRoundNumericString(I_Records("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("amt").Value), 2)
                            i = i + 1
                        End If
                    Else
                        ITM(i) = ""
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = ""
                            i = i + 1
                            ITM(i) = ""
                            i = i + 1
                        End If
                    End If
                    If I_Records("aqty").Value < 0 Then
                        ITM(i) = GetRoundNumericString(I_Records("aqty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("aqty").Value * -1), 2)
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = GetRoundNumericString((I_Records("amt").Value * -1) / (I_Records("aqty").Value * -1), 2)
                            i = i + 1
                            ITM(i) = GetRoundNumericString((I_Records("amt").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("amt").Value * -1), 2)
                            i = i + 1
                        End If
                    Else
                        ITM(i) = ""
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = ""
                            i = i + 1
                            ITM(i) = ""
                            i = i + 1
                        End If
                    End If
                    ' Alternate opening, with 0 for a missing masteropnitem row.
                    If IsDBNull(I_Records("aopqty").Value) Then
                        lbl_opn_balance_AS = 0
                    Else
                        lbl_opn_balance_AS = I_Records("aopqty").Value
                    End If
                    ' The alternate balance has its own first-row flag, so its opening is added
                    ' once, independently of the main unit's.
                    If TempStockinqty_alt = 0 Then
                        tempTotalqty_alt = lbl_opn_balance_AS + I_Records("aqty").Value
                        TempStockinqty_alt = 1
                    Else
                        tempSubtotQty_alt = tempTotalqty_alt + I_Records("aqty").Value
                        tempTotalqty_alt = tempSubtotQty_alt
                    End If

                    ITM(i) = GetRoundNumericString(tempTotalqty_alt, 2)
                    i = i + 1

                    If IsDBNull(I_Records("opamt").Value) Then
                        lbl_opn_amt_AS = 0
                    Else
                        lbl_opn_amt_AS = I_Records("opamt").Value
                    End If
                    If TempSTAmt_alt = 0 Then
                        ' This reads the same opamt and amt as the main unit, so the alternate
                        ' amount balance always equals the main one.
                        tempOpeningRateAmt_alt = lbl_opn_amt_AS + I_Records("amt").Value
                        TempSTAmt_alt = 1
                    Else
                        TempSTAmt_Sum_alt = tempOpeningRateAmt_alt + I_Records("amt").Value
                        tempOpeningRateAmt_alt = TempSTAmt_Sum_alt
                    End If

                    '++++++++++++++++++++++++++++++++++++++++++++++++ Subsidiary Qty Balance ++++++++++++++++++++++++++++++++++++++++++++++++

                    If I_Records("sqty").Value > 0 Then
                        ' Sub unit: the same In, Out and average rules again, using sqty, with the
                        ' same amt in the amount cells.
                        ITM(i) = GetRoundNumericString(I_Records("sqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("sqty").Value), 2)
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = GetRoundNumericString(I_Records("amt").Value / I_Records("sqty").Value, 2)
                            i = i + 1
                            ITM(i) = GetRoundNumericString(I_Records("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("amt").Value), 2)
                            i = i + 1
                        End If
                    Else
                        ITM(i) = ""
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = ""
                            i = i + 1
                            ITM(i) = ""
                            i = i + 1
                        End If
                    End If
                    If I_Records("sqty").Value < 0 Then
                        ITM(i) = GetRoundNumericString(I_Records("sqty").Value * -1, 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("sqty").Value * -1), 2)
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = GetRoundNumericString((I_Records("amt").Value * -1) / (I_Records("sqty").Value * -1), 2)
                            i = i + 1
                            ITM(i) = GetRoundNumericString((I_Records("amt").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("amt").Value * -1), 2)
                            i = i + 1
                        End If
                    Else
                        ITM(i) = ""
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = ""
                            i = i + 1
                            ITM(i) = ""
                            i = i + 1
                        End If
                    End If

                    ' Sub opening, with 0 for a missing masteropnitem row.
                    If IsDBNull(I_Records("sopqty").Value) Then
                        lbl_opn_balance_SS = 0
                    Else
                        lbl_opn_balance_SS = I_Records("sopqty").Value
                    End If
                    ' Sub running balance with its own first-row flag. After the cell below is
                    ' written, i is 24 with amounts and 12 without, matching the column count.
                    If TempStockinqty_sub = 0 Then
                        tempTotalqty_sub = lbl_opn_balance_SS + I_Records("sqty").Value
                        TempStockinqty_sub = 1
                    Else
                        tempSubtotQty_sub = tempTotalqty_sub + I_Records("sqty").Value
                        tempTotalqty_sub = tempSubtotQty_sub
                    End If
                    ITM(i) = GetRoundNumericString(tempTotalqty_sub, 2)
                    i = i + 1

                    If IsDBNull(I_Records("opamt").Value) Then
                        lbl_opn_amt_SS = 0
                    Else
                        lbl_opn_amt_SS = I_Records("opamt").Value
                    End If
                    If TempSTAmt_sub = 0 Then
                        ' Third copy of the amount balance, built from the same opamt and amt, so
                        ' it reaches the same figure as the other two.
                        tempOpeningRateAmt_sub = lbl_opn_amt_SS + I_Records("amt").Value
                        TempSTAmt_sub = 1
                    Else
                        TempSTAmt_Sum_sub = tempOpeningRateAmt_sub + I_Records("amt").Value
                        tempOpeningRateAmt_sub = TempSTAmt_Sum_sub
                    End If
                Else
                    ' Single-unit mode: qty is the chosen unit's movement, so the In, Out and
                    ' average cells use it directly. With amounts, In sits at 3, Out at 6 and
                    ' Daily Balance at 9. Without amounts they sit at 3, 4 and 5.
                    If I_Records("qty").Value > 0 Then
                        ITM(i) = GetRoundNumericString(I_Records("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("qty").Value), 2)
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = GetRoundNumericString(I_Records("amt").Value / I_Records("qty").Value, 2)
                            i = i + 1
                            ITM(i) = GetRoundNumericString(I_Records("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("amt").Value), 2)
                            i = i + 1
                        End If
                    Else
                        ITM(i) = ""
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = ""
                            i = i + 1
                            ITM(i) = ""
                            i = i + 1
                        End If
                    End If
                    ' Out side for the single unit: qty and amt are negated, as in All mode, so
                    ' Out cells and their totals are positive figures.
                    If I_Records("qty").Value < 0 Then
                        ITM(i) = GetRoundNumericString(I_Records("qty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("qty").Value * -1), 2)
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ' The division is reached only when qty is negative, so the divisor
                            ' qty × -1 is never zero.
                            ITM(i) = GetRoundNumericString((I_Records("amt").Value * -1) / (I_Records("qty").Value * -1), 2)
                            i = i + 1
                            ITM(i) = GetRoundNumericString((I_Records("amt").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = GetRoundNumericString(CDbl(Throw_Total_Footer(i)) + CDbl(I_Records("amt").Value * -1), 2)
                            i = i + 1
                        End If
                    Else
                        ITM(i) = ""
                        i = i + 1
                        If ReportFilters(11) = "Y" Then
                            ITM(i) = ""
                            i = i + 1
                            ITM(i) = ""
                            i = i + 1
                        End If
                    End If
                    ' Opening for the chosen unit, with 0 when opqty is NULL.
                    If IsDBNull(I_Records("opqty").Value) Then
                        lbl_opn_balance = 0
                    Else
                        lbl_opn_balance = I_Records("opqty").Value
                    End If
                    ' Same first-row rule as in All mode: the opening is added once, then each
                    ' row's qty is added to the previous balance.
                    If TempStockinqty = 0 Then
                        tempTotalqty = lbl_opn_balance + I_Records("qty").Value
                        TempStockinqty = 1
                    Else
                        tempSubtotQty = tempTotalqty + I_Records("qty").Value
                        tempTotalqty = tempSubtotQty
                    End If
                    ' Daily Balance cell for the single unit, the last cell of the row.
                    ITM(i) = GetRoundNumericString(tempTotalqty, 2)
                    i = i + 1

                    If IsDBNull(I_Records("opamt").Value) Then
                        lbl_opn_amt = 0
                    Else
                        lbl_opn_amt = I_Records("opamt").Value
                    End If
                    ' The single-unit amount balance is used only for the closing amount in
                    ' Lbl_Footer4.
                    If TempSTAmt = 0 Then
                        tempOpeningRateAmt = lbl_opn_amt + I_Records("amt").Value
                        TempSTAmt = 1
                    Else
                        TempSTAmt_Sum = tempOpeningRateAmt + I_Records("amt").Value
                        tempOpeningRateAmt = TempSTAmt_Sum
                    End If
                End If

                ' The row is built from the whole ITM array, so the text at position k appears
                ' under column k.
                Dim ITM1 As New ListViewItem(ITM)
                ' The Tag packs vchcode, seriescode and vchtype separated by semicolons, so all
                ' three can be recovered by splitting on ';' in that order.
                ITM1.Tag = I_Records("Vchcode").Value & ";" & I_Records("seriescode").Value & ";" & I_Records("vchtype").Value
                MastList.Items.Add(ITM1)

                ' These summary values are overwritten on every row, so after the loop they hold
                ' the last row's opening and the balance after the last row, which is the closing
                ' balance. With ONE, GROUP or SELECTED scope the opening subquery does not depend
                ' on the row, so every row gives the same opening.
                If ReportFilters(10) = "All" Then
                    If IsDBNull(I_Records("mopqty").Value) Then
                        lbl_opening_qty_FG = GetRoundNumericString(0, 2)
                        lbl_closing_qty_FG = GetRoundNumericString(tempTotalqty_main, 2)
                    Else
                        lbl_opening_qty_FG = GetRoundNumericString(I_Records("mopqty").Value, 2)
                        lbl_closing_qty_FG = GetRoundNumericString(tempTotalqty_main, 2)
                    End If

                    If IsDBNull(I_Records("opamt").Value) Then
                        lbl_opening_amt_FG = GetRoundNumericString(0, 2)
                        lbl_closing_amt_FG = GetRoundNumericString(tempOpeningRateAmt_main, 2)
                    Else
                        lbl_opening_amt_FG = GetRoundNumericString(I_Records("opamt").Value, 2)
                        lbl_closing_amt_FG = GetRoundNumericString(tempOpeningRateAmt_main, 2)
                    End If
                    ' The unit names are taken from every row, so the last row's names are the
                    ' ones printed.
                    Unit1 = I_Records("munit").Value

                    If IsDBNull(I_Records("aopqty").Value) Then
                        lbl_opening_qty_AS = GetRoundNumericString(0, 2)
                        lbl_closing_qty_AS = GetRoundNumericString(tempTotalqty_alt, 2)
                    Else
                        lbl_opening_qty_AS = GetRoundNumericString(I_Records("aopqty").Value, 2)
                        lbl_closing_qty_AS = GetRoundNumericString(tempTotalqty_alt, 2)
                    End If

                    If IsDBNull(I_Records("opamt").Value) Then
                        lbl_opening_amt_AS = GetRoundNumericString(0, 2)
                        lbl_closing_amt_AS = GetRoundNumericString(tempOpeningRateAmt_alt, 2)
                    Else
                        lbl_opening_amt_AS = GetRoundNumericString(I_Records("opamt").Value, 2)
                        lbl_closing_amt_AS = GetRoundNumericString(tempOpeningRateAmt_alt, 2)
                    End If
                    Unit2 = I_Records("aunit").Value

                    If IsDBNull(I_Records("sopqty").Value) Then
                        lbl_opening_qty_SS = GetRoundNumericString(0, 2)
                        lbl_closing_qty_SS = GetRoundNumericString(tempTotalqty_sub, 2)
                    Else
                        lbl_opening_qty_SS = GetRoundNumericString(I_Records("sopqty").Value, 2)
                        lbl_closing_qty_SS = GetRoundNumericString(tempTotalqty_sub, 2)
                    End If
                    If IsDBNull(I_Records("opamt").Value) Then
                        lbl_opening_amt_SS = GetRoundNumericString(0, 2)
                        lbl_closing_amt_SS = GetRoundNumericString(tempOpeningRateAmt_sub, 2)
                    Else
                        lbl_opening_amt_SS = GetRoundNumericString(I_Records("opamt").Value, 2)
                        lbl_closing_amt_SS = GetRoundNumericString(tempOpeningRateAmt_sub, 2)
                    End If
                    Unit3 = I_Records("sunit").Value
                Else
                    ' Single-unit summary: the opening from opqty and opamt, and the closing from
                    ' the running sums tempTotalqty and tempOpeningRateAmt, again overwritten on
                    ' each row.
                    If IsDBNull(I_Records("opqty").Value) Then
                        lbl_opening_qty = GetRoundNumericString(0, 2)
                        lbl_closing_qty = GetRoundNumericString(tempTotalqty, 2)
                    Else
                        lbl_opening_qty = GetRoundNumericString(I_Records("opqty").Value, 2)
                        lbl_closing_qty = GetRoundNumericString(tempTotalqty, 2)
                    End If
                    If IsDBNull(I_Records("opamt").Value) Then
                        lbl_opening_amt = GetRoundNumericString(0, 2)
                        lbl_closing_amt = GetRoundNumericString(tempOpeningRateAmt, 2)
                    Else
                        lbl_opening_amt = GetRoundNumericString(I_Records("opamt").Value, 2)
                        lbl_closing_amt = GetRoundNumericString(tempOpeningRateAmt, 2)
                    End If
                    unit = I_Records("unit").Value
                End If
                ' Advances the recordset so that the next pass reads a new row and the loop can
                ' reach EOF.
                I_Records.MoveNext()
            Loop
            ' This Close runs after a normal finish. The abort path inside the loop closes the
            ' recordset itself before jumping to ResetProgress.
            I_Records.Close()
            ' The Lbl_Header3 text depends on ReportFilters(4) even when bins are disabled. Any
            ' value other than ALL or Under MC prints the "Bin Name" text with ReportFilters(6).
            ' In All mode the line lists quantity, unit in brackets and amount for each of the
            ' three units in turn.
            If ReportFilters(10) = "All" Then
                If ReportFilters(4) = "ALL" Then
                    Lbl_Header3.Text = "All Bin , Opn. Bal. : " & GetRoundNumericString(lbl_opening_qty_FG, 2) & "(" & Unit1 & ")" & GetRoundNumericString(lbl_opening_amt_FG, 2) & "/- , " & GetRoundNumericString(lbl_opening_qty_AS, 2) & "(" & Unit2 & ")" & GetRoundNumericString(lbl_opening_amt_AS, 2) & "/-, " & GetRoundNumericString(lbl_opening_qty_SS, 2) & "(" & Unit3 & ")" & GetRoundNumericString(lbl_opening_amt_SS, 2) & "/-"
                ElseIf ReportFilters(4) = "Under MC" Then
                    Lbl_Header3.Text = "Under MC Name : " & ReportFilters(5) & " , Opn. Bal. : " & GetRoundNumericString(lbl_opening_qty_FG, 2) & "(" & Unit1 & ")" & GetRoundNumericString(lbl_opening_amt_FG, 2) & "/- , " & GetRoundNumericString(lbl_opening_qty_AS, 2) & "(" & Unit2 & ")" & GetRoundNumericString(lbl_opening_amt_AS, 2) & "/-, " & GetRoundNumericString(lbl_opening_qty_SS, 2) & "(" & Unit3 & ")" & GetRoundNumericString(lbl_opening_amt_SS, 2) & "/-"
                Else
                    Lbl_Header3.Text = "Bin Name : " & ReportFilters(6) & " , Opn. Bal. : " & GetRoundNumericString(lbl_opening_qty_FG, 2) & "(" & Unit1 & ")" & GetRoundNumericString(lbl_opening_amt_FG, 2) & "/- , " & GetRoundNumericString(lbl_opening_qty_AS, 2) & "(" & Unit2 & ")" & GetRoundNumericString(lbl_opening_amt_AS, 2) & "/-, " & GetRoundNumericString(lbl_opening_qty_SS, 2) & "(" & Unit3 & ")" & GetRoundNumericString(lbl_opening_amt_SS, 2) & "/-"
                End If
                ' Closing figures after the last row for the main, alternate and sub units. The
                ' three amounts come from sums of the same opamt and amt, so they print the same
                ' figure.
                Lbl_Footer4.Text = " Cls. Bal. : " & GetRoundNumericString(lbl_closing_qty_FG, 2) & "(" & Unit1 & ")" & GetRoundNumericString(lbl_closing_amt_FG, 2) & "/- , " & GetRoundNumericString(lbl_closing_qty_AS, 2) & "(" & Unit2 & ")" & GetRoundNumericString(lbl_closing_amt_AS, 2) & "/- , " & GetRoundNumericString(lbl_closing_qty_SS, 2) & "(" & Unit3 & ")" & GetRoundNumericString(lbl_closing_amt_SS, 2) & "/- ,"
            Else
                If ReportFilters(4) = "ALL" Then
                    Lbl_Header3.Text = "All Bin , Opening Bal. : " & GetRoundNumericString(lbl_opening_qty, 2) & "(" & unit & ")" & GetRoundNumericString(lbl_opening_amt, 2) & "/-"
                ElseIf ReportFilters(4) = "Under MC" Then
                    Lbl_Header3.Text = "Under MC Name : " & ReportFilters(5) & " , Opening Bal. : " & GetRoundNumericString(lbl_opening_qty, 2) & "(" & unit & ")" & GetRoundNumericString(lbl_opening_amt, 2) & "/-"
                Else
                    Lbl_Header3.Text = "Bin Name : " & ReportFilters(6) & "  , Opening Bal. : " & GetRoundNumericString(lbl_opening_qty, 2) & "(" & unit & ")" & GetRoundNumericString(lbl_opening_amt, 2) & "/-"
                End If
                ' Single-unit closing line: the final running quantity and amount with the chosen
                ' unit's name.
                Lbl_Footer4.Text = " Closing Bal. : " & GetRoundNumericString(lbl_closing_qty, 2) & "(" & unit & ")" & GetRoundNumericString(lbl_closing_amt, 2) & "/-"
            End If
        End If
' Reached on abort, on cancel and after a normal finish. Each of these leaves AppGlobals.reportAbort True
' and hides the progress bar.
ResetProgress:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets pending window messages run, so the hidden progress bar and the filled
        ' list are repainted before control returns to the caller.
        Application.DoEvents()
    End Sub
End Class
