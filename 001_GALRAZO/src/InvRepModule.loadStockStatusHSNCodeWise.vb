' Builds an HSN code-wise stock status list. One SQL statement totals opening, in and out quantity
' and value per item, then per master1.t5 code. Each returned row becomes a ListView row while
' footer totals build up in Throw_Total_Footer. ReportFilters(15) picks tran2 alone or tran2 plus
' masterbundle, and ReportFilters(10) picks whether to start from item masters or from transaction
' rows. ReportFilters(3) and (0) add material-center and item filters. Columns and cells match by
' position, so the flag checks in the column setup and the row fill must agree, and ReportReload,
' RefreshReport and AppGlobals.reportAbort gate repeat loads and the row loop.
Imports ADODB
Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is read by fixed index: 0 item mode, 1 item group text, 2 item or category
    ''' name, 3 material-center mode, 4 its group text, 5 its name, 6 and 7 the inclusive date
    ''' range, 10 row mode, 11 and 12 column flags, 13 tax filter flag, 14 tax value, 15 source
    ''' mode. Indices 8 and 9 only go into each row's Tag. Throw_Total_Footer needs slots 1 to 10,
    ''' because a row with both price flags on writes up to index 10.
    ''' </summary>
    Public Sub loadStockStatusHSNCodeWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' tmpj counts rows fetched so far, starting at 1, and only feeds the progress bar
        ' percentage.
        Dim tmpj As Long

        Dim monthclstk As Long
        Dim sSql, guidfield As String
        Dim rsMonthcls As ADODB.Recordset
        Dim stkvaluemethod As Integer
        Dim sJobCon As String
        Dim arr(), temp_header, TempDate, ClientRd As String
        Dim lvItem As ListViewItem
        ' These doubles hold one HSN row's figures. PurcQty and SaleQty are set before the
        ' row-mode test, while amounts and prices are set only inside whichever branch lists the
        ' row.
        Dim StkQty, StkAmt, OpQty, OpAmt, PurcQty, PurcAmt, SaleQty, SaleAmt As Double
        Dim PurcPrice, SalePrice As Double
        Dim ClsQty, ClsAmt As Double
        Dim sItemName, sMcName As String

        ' A repeat call is skipped when RefreshReport is ticked and an earlier call already set
        ' ReportReload. The method then jumps straight to the closing label and leaves the list,
        ' columns and footers as they were. For example, a first call with ReportReload False
        ' builds the list and sets it True, and a second call with the box still ticked returns
        ' without querying.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending messages so the hidden progress bar is
            ' repainted before the method leaves.
            Call System.Windows.Forms.Application.DoEvents()
            GoTo APISStockStatusHSNCodeNew
        End If

        ' ReportReload is set before any other work, so a load that stops partway still leaves it
        ' True, and the next call with RefreshReport ticked takes the early exit.
        ReportReload = True
        LableHading.Text = "Stock Status HSN Code-Wise"
        ' Items and columns are both cleared because the column set depends on ReportFilters(11)
        ' and (12) and can differ from one run to the next.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Throw_Total_Footer_empty receives every header and footer label together with the totals
        ' array. It is called here and again right after the report query runs, both times before
        ' the first row adds to any total.
        Throw_Total_Footer_empty(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Reads v10 of the config row with mastercode 1 into monthclstk. When no row comes back,
        ' monthclstk keeps its default 0, and a NULL v10 would make CLng throw.
        sSql = "Select v10 from config where mastercode=1"
        rsMonthcls = New ADODB.Recordset
        rsMonthcls = QueryExecutor.RunSqlQueryReturn(sSql, 1)
        If rsMonthcls.RecordCount > 0 Then
            monthclstk = CLng(rsMonthcls.Fields("v10").Value)
        End If

        stkvaluemethod = 0
        stkvaluemethod = InventorySettings.StkValueMethod

        ' The two exclusion lists differ only in vchtype 39: when EnableJobWorkOut_JobTranfQty is
        ' True, rows of vchtype 39 are counted, otherwise they are left out. The text starts with
        ' the bare column name vchtype, so it works both unqualified and after a 't.' prefix in
        ' the correlated subqueries further down.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            sJobCon = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            sJobCon = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        ' Column order must match the order in which the row loop fills arr. With
        ' ReportFilters(11) 'Y' and ReportFilters(12) 'Y' there are thirteen headers: HSN Code,
        ' Op. Qty, Avg. Price, Op. Amt., Purc., Avg. Price, Amt. In, Sale, Avg. Price, Amt. Out,
        ' Cl. Qty, Avg. Price, Cl. Amt. When ReportFilters(12) is anything else, only five remain:
        ' HSN Code, Op. Qty, Purc. or Qty. In, Sale or Qty. Out, and Cl. Qty.
        MastList.Columns.Add("HSN Code", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Op. Qty", 100, HorizontalAlignment.Right)
        ' Price and amount pairs appear only when ReportFilters(12) is exactly 'Y'. The same test
        ' in the row loop decides whether arr gets the matching two cells.
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Avg. Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Op. Amt.", 100, HorizontalAlignment.Right)
        End If

        ' ReportFilters(11) only changes the header text: 'Y' gives Purc. and Sale, and 'N' gives
        ' Qty. In and Qty. Out over the same figures. Any other value adds neither column, and the
        ' row loop then writes no in or out quantity, so cells and headers stay aligned.
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Purc.", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(11) = "N" Then
            MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Avg. Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
        End If


        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Sale", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(11) = "N" Then
            MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Avg. Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
        End If
        ' Cl. Qty is added unconditionally, matching the ClsQty cell that every listed row gets.
        MastList.Columns.Add("Cl. Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Avg. Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cl. Amt.", 100, HorizontalAlignment.Right)
        End If

        ' Details view is needed for the columns and subitems to be shown at all. GridLines and
        ' FullRowSelect only affect appearance and selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' ReportCriteriaCheckStockAll is given the report key and the list after every column
        ' exists and before any row is added.
        Call ReportCriteriaCheckStockAll("StockStatusHSNCode-Wise", MastList)


        ' arr holds one string per cell, indices 0 to 16. It is reused for every row, and slots a
        ' row does not write stay as the empty strings set at the top of the loop.
        ReDim arr(16)
        ' sSql starts as a single space. If ReportFilters(10) matches none of 'ALL',
        ' 'MOVED/CLOSING BAL' or 'MOVED ONLY', no branch replaces it, and that single space is
        ' what gets executed.
        sSql = " "

        ' Names are embedded inside quoted SQL literals, so each single quote is doubled first: an
        ' item named A'B becomes A''B inside the quotes. The material-center name from
        ' ReportFilters(5) gets the same treatment on the next line. Appending an empty string
        ' first turns a Nothing entry into an empty name.
        sItemName = Replace(ReportFilters(2) & "", "'", "''")
        sMcName = Replace(ReportFilters(5) & "", "'", "''")
        ' The tax value goes into SQL as a bare number. Val reads the text with a period as the
        ' decimal separator and stops at the first character it cannot parse. ToString with
        ' InvariantCulture writes it back with a period whatever the machine's locale. So '12.5'
        ' stays 12.5, and empty or non-numeric text becomes 0.
        Dim sTaxValue As String = Val(ReportFilters(14) & "").ToString(System.Globalization.CultureInfo.InvariantCulture)

        ' ReportFilters(15) 'N' reads movements from tran2 only. Any other value adds a second
        ' part per item from masterbundle through UNION ALL and also requires v45<>4 on the item
        ' masters.
        If ReportFilters(15) = "N" Then
            ' 'ALL' and 'MOVED/CLOSING BAL' build identical SQL, with one row per qualifying item
            ' master whether or not it moved. They differ only in the row loop, where
            ' 'MOVED/CLOSING BAL' drops HSN rows whose opening, in and out quantities are all
            ' zero.
            If ReportFilters(10) = "ALL" Or ReportFilters(10) = "MOVED/CLOSING BAL" Then
                ' The inner derived table yields one row per item: its HSN code (t5), opening
                ' quantity and amount, and four period sums. The outer query adds these per
                ' hsncode, so two items sharing a t5 value with openings 10 and 5 give one list
                ' row with opening 15. No ORDER BY is applied, so rows arrive in whatever order
                ' the database returns them.
                sSql = "select hsncode,sum(openingStock1) as openingStock,sum(openingAmt1) as openingAmt,sum(PurcQty1) as PurcQty,sum(PurcAmt1) as PurcAmt,sum(SaleQty1) as SaleQty,sum(SaleAmt1) as SaleAmt from (select code,t5 as hsncode,"
                If ReportFilters(3) = "ALL" Then

                    ' With all material centers, the opening quantity and amount come straight
                    ' from the item master's v2 and v3 and do not depend on the date range.
                    sSql = sSql & " v2 as openingStock1 , "
                    sSql = sSql & " v3 as openingAmt1 ,"
                    ' Each period figure is a correlated scalar subquery tied to the outer item by
                    ' mastercode1=master1.code. It skips type 4 rows and the vchtype values in
                    ' sJobCon. It also skips every voucher (vchcode) that has any tran2 row with
                    ' adjrectype 25 or 8 and vchtype 9 or 2, so one such row removes the whole
                    ' voucher. GROUP BY mastercode1 returns no row when nothing matches, so an
                    ' item without movement gets NULL here, not 0.
                    sSql = sSql & " (select sum(v145) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  "
                    ' Both date bounds are inclusive. funDateConvert turns each CDate-parsed
                    ' filter value into the text placed after the comparison, and this pair of
                    ' bounds repeats in every period subquery.
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    ' Rows with positive v145 count as quantity in. A row with v145 of 0 falls
                    ' into neither the in sums nor the out sums.
                    sSql = sSql & " and trantype=1 and mastercode1=master1.code and v145>0 group by mastercode1) as PurcQty1, "
                    ' The in amount sums v151 over the same rows, which are chosen by the sign of
                    ' v145, not the sign of v151.
                    sSql = sSql & " (select sum(v151) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and trantype=1 and mastercode1=master1.code and v145>0 group by mastercode1) as PurcAmt1,"
                    ' Out rows are those with negative v145, and both out sums are negated so they
                    ' come back positive. Example: rows with v145 of 6, -4 and -1 and v151 of 300,
                    ' -200 and -50 give PurcQty1 6, PurcAmt1 300, SaleQty1 5 and SaleAmt1 250.
                    sSql = sSql & " (select sum(v145 * -1 ) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and trantype=1 and mastercode1=master1.code and v145<0 group by mastercode1) as SaleQty1 ,"
                    sSql = sSql & " (select sum(v151 * -1 ) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and trantype=1 and mastercode1=master1.code and v145<0 group by mastercode1) as SaleAmt1 "

                ElseIf ReportFilters(3) = "ONE" Then
                    ' For one material center, the opening still comes from the item master, but
                    ' only when the item's v36 is the code of a mastertype 11 record whose name or
                    ' alias equals the given name. For any other item the subquery finds no row,
                    ' and its opening is NULL.
                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and  v36 in (select code from master1 where mastertype=11 and (name = '" & sMcName & "' or alias = '" & sMcName & "'))) as openingStock1,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and (name = '" & sMcName & "' or alias = '" & sMcName & "'))) as openingAmt1 ,"
                    ' Here the period sums are also limited to tran2 rows whose mastercode2 is a
                    ' master1 code with that name or alias.
                    sSql = sSql & " (select sum(v145) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by mastercode1) as PurcQty1, "
                    sSql = sSql & " (select sum(v151) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by mastercode1) as PurcAmt1 , "
                    sSql = sSql & " (select sum(v145 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by mastercode1) as SaleQty1, "
                    sSql = sSql & " (select sum(v151 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by mastercode1) as SaleAmt1 "

                ElseIf ReportFilters(3) = "SELECTED" Then
                    ' AppGlobals.TempSelectedMC is spliced as-is into IN lists here and below. It
                    ' must hold a non-empty comma-separated list of codes, or the SQL has an empty
                    ' "in ()".
                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and  v36 in (" & AppGlobals.TempSelectedMC & ")) as openingStock1 ,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingAmt1 ,"
                    ' In SELECTED mode, the opening columns test v36 and the period sums test
                    ' mastercode2 against the same selected list.
                    sSql = sSql & " (select sum(v145) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by mastercode1) as PurcQty1, "
                    sSql = sSql & " (select sum(v151) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by mastercode1) as PurcAmt1 , "
                    sSql = sSql & " (select sum(v145 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by mastercode1) as SaleQty1, "
                    sSql = sSql & " (select sum(v151 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by mastercode1) as SaleAmt1 "

                ElseIf ReportFilters(3) = "GROUP" Then
                    ' MultipleGroupFiltering's text is placed directly before '-1' inside the IN
                    ' list, so it must be empty or end with a comma. '5,7,' gives parentgrp in
                    ' (5,7,-1), and an empty result gives parentgrp in (-1). It is fetched once
                    ' here and reused for all six columns of this branch.
                    Dim sRetStr As String = MultipleGroupFiltering(ReportFilters(4))
                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1))) as openingStock1 ,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1))) as openingAmt1 ,"
                    ' Group mode matches mastercode2 against every mastertype 11 record whose
                    ' parentgrp is in that list. v36 is matched the same way for the opening
                    ' columns.
                    sSql = sSql & " (select sum(v145) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145>0 group by mastercode1) as PurcQty1 , "
                    sSql = sSql & " (select sum(v151) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145>0 group by mastercode1) as PurcAmt1 ,"
                    sSql = sSql & " (select sum(v145 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145<0 group by mastercode1) as SaleQty1 ,"
                    sSql = sSql & " (select sum(v151 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by mastercode1) as SaleAmt1 "
                End If

                ' The derived table starts from item masters of mastertype 6 with b18=-1, one row
                ' each. Items with no movement in the period therefore still appear with their
                ' opening.
                sSql = sSql & " from master1  "
                sSql = sSql & " where mastertype=6 and b18=-1 "

                ' The item filter narrows which item masters feed the derived table. ONE compares
                ' the quote-doubled name against both name and alias. ALL adds no condition here,
                ' so every mastertype 6 item with b18=-1 qualifies.
                If ReportFilters(0) = "ONE" Then
                    sSql = sSql & "  and (name='" & sItemName & "' or alias='" & sItemName & "')"
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' MultipleItemGroupFiltering's text goes before '-1' in the same way as the
                    ' material-center group list, so it too must be empty or end with a comma.
                    sSql = sSql & "  and parentgrp in (" & MultipleItemGroupFiltering(ReportFilters(1)) & "-1)"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' AppGlobals.TempSelectedItem follows the same rule: a non-empty
                    ' comma-separated list of codes.
                    sSql = sSql & "  and code in (" & AppGlobals.TempSelectedItem & ")"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' The category name is turned into a code by MasterData.MasterName2Code and
                    ' matched through mastercategory.
                    sSql = sSql & "  and code in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If

                ' With ReportFilters(13) 'Y', only items whose v40 points at a mastertype 25
                ' record with v2 equal to sTaxValue are kept.
                If ReportFilters(13) = "Y" Then
                    sSql = sSql & "  and v40 in ( select code from master1 where mastertype=25 and v2= " & sTaxValue & ")"
                End If
                ' The derived table is closed and aliased v, and the outer GROUP BY hsncode sums
                ' each column. SUM skips NULLs, so an HSN group comes back NULL in a column only
                ' when none of its items has a value there.
                sSql = sSql & "   ) as v group by hsncode"

            ElseIf ReportFilters(10) = "MOVED ONLY" Then
                ' 'MOVED ONLY' starts from tran2 instead of the item masters, so only items with
                ' at least one tran2 row passing the outer WHERE appear. The outer shape and
                ' column names match the master-based query, so the row loop reads either one.
                sSql = " select hsncode,sum(openingStock1) as openingStock,sum(openingAmt1) as openingAmt,sum(PurcQty1) as PurcQty,sum(PurcAmt1) as PurcAmt,sum(SaleQty1) as SaleQty,sum(SaleAmt1) as SaleAmt from (select  "
                ' The HSN code and openings are looked up from master1 per tran2.mastercode1. The
                ' inner query groups by mastercode1, so each item gives one row and its opening is
                ' counted once however many transactions it has.
                sSql = sSql & "mastercode1 as code,(select t5 from master1 where mastertype=6  and code = tran2.mastercode1) as hsncode "

                If ReportFilters(3) = "ALL" Then

                    ' With all material centers, the openings are the item's v2 and v3 without any
                    ' further condition.
                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = tran2.mastercode1) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = tran2.mastercode1) as openingAmt1"

                    ' 't.' & sJobCon works because sJobCon begins with the column name: it yields
                    ' 't.vchtype not in(12,13,...)' and so targets the inner alias t. These sums
                    ' do not apply the voucher exclusion on adjrectype that the master-based shape
                    ' uses.
                    sSql = sSql & " ,(select sum(v145) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1"
                    ' dated carries no alias here. An unqualified column resolves to the nearest
                    ' table in scope that has it, which is t, so the range limits the summed rows.
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    ' No GROUP BY is needed: the subquery is already tied to one item through
                    ' t.mastercode1=tran2.mastercode1, and with no matching row SUM returns NULL.
                    sSql = sSql & " ) as PurcQty1"
                    sSql = sSql & " , (select sum(v151) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1 "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as PurcAmt1"
                    sSql = sSql & " , (select sum(v145 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as SaleQty1"

                    sSql = sSql & " , (select sum(v151 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as SaleAmt1 "


                ElseIf ReportFilters(3) = "ONE" Then

                    ' For one material center, the openings come back only when the item's v36
                    ' belongs to a mastertype 11 record with the given name or alias. Otherwise
                    ' they are NULL for that item.
                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as openingAmt1"

                    sSql = sSql & " ,(select sum(v145) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    ' mastercode2 is unqualified and resolves to the inner t, so the in quantity
                    ' counts only t rows booked to the named center.
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as PurcQty1"
                    sSql = sSql & " , (select sum(v151) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1 "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as PurcAmt1"
                    sSql = sSql & " , (select sum(v145 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as SaleQty1"

                    sSql = sSql & " , (select sum(v151 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as SaleAmt1 "

                ElseIf ReportFilters(3) = "SELECTED" Then

                    ' Selected material centers limit both the v36 test on the openings and the
                    ' mastercode2 test on each of the four sums.
                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingAmt1"
                    sSql = sSql & " ,(select sum(v145) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as PurcQty1"
                    sSql = sSql & " , (select sum(v151) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1 "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as PurcAmt1"
                    sSql = sSql & " , (select sum(v145 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as SaleQty1"
                    sSql = sSql & " , (select sum(v151 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as SaleAmt1 "
                ElseIf ReportFilters(3) = "GROUP" Then
                    Dim sRetStr As String = MultipleGroupFiltering(ReportFilters(4))
                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as openingAmt1"
                    sSql = sSql & " ,(select sum(v145) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as PurcQty1"
                    sSql = sSql & " , (select sum(v151) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1 "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as PurcAmt1"
                    sSql = sSql & " , (select sum(v145 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as SaleQty1"
                    sSql = sSql & " , (select sum(v151 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as SaleAmt1 "
                End If

                ' The outer WHERE decides which items are listed. It keeps tran2 rows passing
                ' sJobCon with trantype 1 and has no date limit, so an item whose only movements
                ' fall outside the range still gets a row, with its opening and NULL period sums.
                sSql = sSql & " from tran2"
                sSql = sSql & " where " & sJobCon & " and trantype=1 "

                ' The material-center filter is repeated on the outer rows, so an item appears
                ' only if it has a tran2 row at one of the chosen centers.
                If ReportFilters(3) = "ONE" Then
                    sSql = sSql & "  and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' )) "
                ElseIf ReportFilters(3) = "GROUP" Then
                    ' MultipleGroupFiltering is called again here because sRetStr was declared
                    ' inside the GROUP branch of the select list and is out of scope at this
                    ' point.
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MultipleGroupFiltering(ReportFilters(4)) & "-1))"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
                End If

                ' Item filters here go through mastercode1 IN a master1 subquery, and each repeats
                ' mastertype 6 and b18=-1. ALL needs that explicit clause too, since tran2 carries
                ' no item-master condition of its own.
                If ReportFilters(0) = "ONE" Then
                    sSql = sSql & " and mastercode1 in (select code from master1 where mastertype=6 and b18=-1 and (name= '" & sItemName & "' or alias = '" & sItemName & "')) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    sSql = sSql & " and mastercode1 in (select code from master1 where mastertype=6 and b18=-1 and parentgrp in (" & MultipleItemGroupFiltering(ReportFilters(1)) & "-1)" & ")"
                ElseIf ReportFilters(0) = "ALL" Then
                    sSql = sSql & " and mastercode1 in (select code from master1 where mastertype=6 and b18=-1)"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    sSql = sSql & " and mastercode1 in (select code from master1 where mastertype=6 and b18=-1 and code in (" & AppGlobals.TempSelectedItem & "))"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' CATEGORY resolves ReportFilters(2) to a code with MasterName2Code, passing
                    ' 121 and 0, and keeps mastercode1 values linked to that code in
                    ' mastercategory. No mastertype or b18 condition is added in this case.
                    sSql = sSql & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If

                ' The tax filter reaches the item master through mastercode1 and then follows v40
                ' to the mastertype 25 record, as in the master-based shape.
                If ReportFilters(13) = "Y" Then
                    sSql = sSql & "  and  mastercode1 in (select code from master1 where mastertype=6 and v40 in " & " (select code from master1 where mastertype=25 and v2 = " & sTaxValue & "))"
                End If
                ' GROUP BY mastercode1 collapses each item's transactions into one inner row. The
                ' outer GROUP BY hsncode then adds the items together.
                sSql = sSql & " group by mastercode1 ) as v group by hsncode"

            End If

        Else
            'Else part below begins
            If ReportFilters(10) = "ALL" Or ReportFilters(10) = "MOVED/CLOSING BAL" Then
                ' This shape adds a masterbundle part per item through UNION ALL. The first part
                ' matches the tran2-only version, except that item masters must also have v45<>4.
                sSql = "select hsncode,sum(openingStock1) as openingStock,sum(openingAmt1) as openingAmt,sum(PurcQty1) as PurcQty,sum(PurcAmt1) as PurcAmt,sum(SaleQty1) as SaleQty,sum(SaleAmt1) as SaleAmt from (select code,t5 as hsncode,"
                If ReportFilters(3) = "ALL" Then

                    sSql = sSql & " v2 as openingStock1 , "
                    sSql = sSql & " v3 as openingAmt1 ,"
                    sSql = sSql & " (select sum(v145) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and trantype=1 and mastercode1=master1.code and v145>0 group by mastercode1) as PurcQty1, "
                    sSql = sSql & " (select sum(v151) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and trantype=1 and mastercode1=master1.code and v145>0 group by mastercode1) as PurcAmt1,"
                    sSql = sSql & " (select sum(v145 * -1 ) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and trantype=1 and mastercode1=master1.code and v145<0 group by mastercode1) as SaleQty1 ,"
                    sSql = sSql & " (select sum(v151 * -1 ) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and trantype=1 and mastercode1=master1.code and v145<0 group by mastercode1) as SaleAmt1 "

                ElseIf ReportFilters(3) = "ONE" Then
                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and  v36 in (select code from master1 where mastertype=11 and (name = '" & sMcName & "' or alias = '" & sMcName & "'))) as openingStock1,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and (name = '" & sMcName & "' or alias = '" & sMcName & "'))) as openingAmt1 ,"
                    sSql = sSql & " (select sum(v145) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by mastercode1) as PurcQty1, "
                    sSql = sSql & " (select sum(v151) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145>0 group by mastercode1) as PurcAmt1 , "
                    sSql = sSql & " (select sum(v145 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by mastercode1) as SaleQty1, "
                    sSql = sSql & " (select sum(v151 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145<0 group by mastercode1) as SaleAmt1 "

                ElseIf ReportFilters(3) = "SELECTED" Then
                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and  v36 in (" & AppGlobals.TempSelectedMC & ")) as openingStock1 ,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingAmt1 ,"
                    sSql = sSql & " (select sum(v145) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by mastercode1) as PurcQty1, "
                    sSql = sSql & " (select sum(v151) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by mastercode1) as PurcAmt1 , "
                    sSql = sSql & " (select sum(v145 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145<0 group by mastercode1) as SaleQty1, "
                    sSql = sSql & " (select sum(v151 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and trantype=1 and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by mastercode1) as SaleAmt1 "

                ElseIf ReportFilters(3) = "GROUP" Then
                    Dim sRetStr As String = MultipleGroupFiltering(ReportFilters(4))
                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1))) as openingStock1 ,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1))) as openingAmt1 ,"
                    sSql = sSql & " (select sum(v145) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145>0 group by mastercode1) as PurcQty1 , "
                    sSql = sSql & " (select sum(v151) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "   and v145>0 group by mastercode1) as PurcAmt1 ,"
                    sSql = sSql & " (select sum(v145 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by mastercode1) as SaleQty1 ,"
                    sSql = sSql & " (select sum(v151 * -1) from tran2 where " & sJobCon & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and  mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145<0 group by mastercode1) as SaleAmt1 "
                End If

                sSql = sSql & " from master1  "
                ' v45<>4 is required on item masters in both parts of this union, alongside
                ' mastertype 6 and b18=-1.
                sSql = sSql & " where mastertype=6 and v45<>4 and b18=-1"

                If ReportFilters(0) = "ONE" Then
                    sSql = sSql & "  and (name='" & sItemName & "' or alias='" & sItemName & "')"
                ElseIf ReportFilters(0) = "GROUP" Then
                    sSql = sSql & "  and parentgrp in (" & MultipleItemGroupFiltering(ReportFilters(1)) & "-1)"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    sSql = sSql & " and code in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    sSql = sSql & "  and code in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If

                If ReportFilters(13) = "Y" Then
                    sSql = sSql & "  and v40 in ( select code from master1 where mastertype=25 and v2= " & sTaxValue & ")"
                End If

                ' UNION ALL keeps duplicates, so each qualifying item contributes one row from the
                ' tran2 part and one from the masterbundle part. The outer GROUP BY hsncode sums
                ' the rows of both parts.
                sSql = sSql & "  union all "
                sSql = sSql & " select code,t5 as hsncode,"
                If ReportFilters(3) = "ALL" Then

                    sSql = sSql & " v2 as openingStock1 , "
                    sSql = sSql & " v3 as openingAmt1 ,"
                    ' The masterbundle part sums mainqty for quantities and GrdTag_GrdAmount for
                    ' amounts, matched to the item by griditemcode. The in/out split is again
                    ' decided by the sign of v145. Only sJobCon and the date range limit these
                    ' rows; the type, trantype and voucher exclusions used for tran2 do not
                    ' appear.
                    sSql = sSql & " (select sum(mainqty) from masterbundle where " & sJobCon & " "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and griditemcode=master1.code and v145>0 group by griditemcode) as PurcQty1, "
                    sSql = sSql & " (select sum(GrdTag_GrdAmount) from masterbundle where " & sJobCon
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and griditemcode=master1.code and v145>0 group by griditemcode) as PurcAmt1,"
                    ' Negating both out sums makes quantity and amount positive, as in the tran2
                    ' part, so the two parts add consistently.
                    sSql = sSql & " (select sum(mainqty * -1 ) from masterbundle where " & sJobCon
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and griditemcode=master1.code and v145<0 group by griditemcode) as SaleQty1 ,"
                    sSql = sSql & " (select sum(GrdTag_GrdAmount * -1 ) from masterbundle where " & sJobCon & " "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and griditemcode=master1.code and v145<0 group by griditemcode) as SaleAmt1 "

                ElseIf ReportFilters(3) = "ONE" Then

                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and  v36 in (select code from master1 where mastertype=11 and (name = '" & sMcName & "' or alias = '" & sMcName & "'))) as openingStock1,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and (name = '" & sMcName & "' or alias = '" & sMcName & "'))) as openingAmt1 ,"
                    ' Material centers in masterbundle are matched through mccode instead of
                    ' mastercode2, while the openings still go through the item's v36.
                    sSql = sSql & " (select sum(mainqty) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145>0 group by griditemcode) as PurcQty1, "
                    sSql = sSql & " (select sum(GrdTag_GrdAmount) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145>0 group by griditemcode) as PurcAmt1 , "
                    sSql = sSql & " (select sum(mainqty * -1) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145<0 group by griditemcode) as SaleQty1, "
                    sSql = sSql & " (select sum(GrdTag_GrdAmount * -1) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (select code from master1 where (name= '" & sMcName & "' or  alias = '" & sMcName & "')) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145<0 group by griditemcode) as SaleAmt1 "

                ElseIf ReportFilters(3) = "SELECTED" Then
                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and  v36 in (" & AppGlobals.TempSelectedMC & ")) as openingStock1 ,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingAmt1 ,"
                    ' Selected centers are matched against mccode for the masterbundle sums.
                    sSql = sSql & " (select sum(mainqty) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by griditemcode) as PurcQty1, "
                    sSql = sSql & " (select sum(GrdTag_GrdAmount) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145>0 group by griditemcode) as PurcAmt1 , "
                    sSql = sSql & " (select sum(mainqty * -1) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145<0 group by griditemcode) as SaleQty1, "
                    sSql = sSql & " (select sum(GrdTag_GrdAmount * -1) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (" & AppGlobals.TempSelectedMC & ") "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by griditemcode) as SaleAmt1 "

                ElseIf ReportFilters(3) = "GROUP" Then
                    Dim sRetStr As String = MultipleGroupFiltering(ReportFilters(4))
                    sSql = sSql & " (select m.v2 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1))) as openingStock1 ,"
                    sSql = sSql & " (select m.v3 from master1 as m where m.code= master1.code and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1))) as openingAmt1 ,"
                    ' Group mode matches mccode against mastertype 11 records whose parentgrp is
                    ' in sRetStr, with the same '-1' closing the list.
                    sSql = sSql & " (select sum(mainqty) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145>0 group by griditemcode) as PurcQty1 , "
                    sSql = sSql & " (select sum(GrdTag_GrdAmount) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  and v145>0 group by griditemcode) as PurcAmt1 ,"
                    sSql = sSql & " (select sum(mainqty * -1) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by griditemcode) as SaleQty1 ,"
                    sSql = sSql & " (select sum(GrdTag_GrdAmount * -1) from masterbundle where " & sJobCon & " and  griditemcode=master1.code and mccode in (select code from master1 where mastertype=11 and parentgrp in(" & sRetStr & "-1)) "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and v145<0 group by griditemcode) as SaleAmt1 "
                End If

                ' The masterbundle part uses the same item-master base and item filters as the
                ' first part. Every qualifying item therefore yields a row here too, with NULL
                ' sums when it has no masterbundle rows in range.
                sSql = sSql & " from master1  "
                sSql = sSql & " where mastertype=6 and v45<>4 and b18=-1 "

                If ReportFilters(0) = "ONE" Then
                    sSql = sSql & "  and (name='" & sItemName & "' or alias='" & sItemName & "')"
                ElseIf ReportFilters(0) = "GROUP" Then
                    sSql = sSql & "  and parentgrp in (" & MultipleItemGroupFiltering(ReportFilters(1)) & "-1)"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    sSql = sSql & " and code in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    sSql = sSql & "  and code in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If

                If ReportFilters(13) = "Y" Then
                    sSql = sSql & "  and v40 in ( select code from master1 where mastertype=25 and v45<>4 and v2= " & sTaxValue & ")"
                End If


                ' Both parts feed the single derived table v, which is grouped by hsncode.
                sSql = sSql & ") as v group by hsncode"

            ElseIf ReportFilters(10) = "MOVED ONLY" Then
                ' 'MOVED ONLY' with masterbundle has two parts. The first is the tran2-driven
                ' query with v45<>4 added to its item conditions. The second is driven by
                ' masterbundle rows and joined by UNION ALL.
                sSql = " select hsncode,sum(openingStock1) as openingStock,sum(openingAmt1) as openingAmt,sum(PurcQty1) as PurcQty,sum(PurcAmt1) as PurcAmt,sum(SaleQty1) as SaleQty,sum(SaleAmt1) as SaleAmt from (select  "
                sSql = sSql & "mastercode1 as code,(select t5 from master1 where mastertype=6  and code = tran2.mastercode1) as hsncode "

                If ReportFilters(3) = "ALL" Then

                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = tran2.mastercode1) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = tran2.mastercode1) as openingAmt1"

                    ' As in the tran2-only shape, these correlated sums aim sJobCon at alias t and
                    ' take dated from t.
                    sSql = sSql & " ,(select sum(v145) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  ) as PurcQty1"
                    sSql = sSql & " , (select sum(v151) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1 "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & "  ) as PurcAmt1"
                    sSql = sSql & " , (select sum(v145 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as SaleQty1"

                    sSql = sSql & " , (select sum(v151 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as SaleAmt1 "


                ElseIf ReportFilters(3) = "ONE" Then

                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as openingAmt1"

                    sSql = sSql & " ,(select sum(v145) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as PurcQty1"
                    sSql = sSql & " , (select sum(v151) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1 "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as PurcAmt1"
                    sSql = sSql & " , (select sum(v145 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as SaleQty1"

                    sSql = sSql & " , (select sum(v151 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as SaleAmt1 "

                ElseIf ReportFilters(3) = "SELECTED" Then

                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingAmt1"
                    sSql = sSql & " ,(select sum(v145) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as PurcQty1"
                    sSql = sSql & " , (select sum(v151) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1 "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as PurcAmt1"
                    sSql = sSql & " , (select sum(v145 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as SaleQty1"
                    sSql = sSql & " , (select sum(v151 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as SaleAmt1 "
                ElseIf ReportFilters(3) = "GROUP" Then
                    Dim sRetStr As String = MultipleGroupFiltering(ReportFilters(4))
                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = tran2.mastercode1"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as openingAmt1"
                    sSql = sSql & " ,(select sum(v145) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as PurcQty1"
                    sSql = sSql & " , (select sum(v151) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145>0 and t.mastercode1=tran2.mastercode1 "
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as PurcAmt1"
                    sSql = sSql & " , (select sum(v145 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as SaleQty1"
                    sSql = sSql & " , (select sum(v151 * -1 ) from tran2 as t where t." & sJobCon & " and t.type<>4 and t.trantype=1 and t.v145<0 and t.mastercode1=tran2.mastercode1"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as SaleAmt1 "
                End If

                sSql = sSql & " from tran2"
                ' This outer tran2 WHERE has no date range, while the masterbundle part's outer
                ' WHERE does. An item is listed from the tran2 side whenever it has any qualifying
                ' tran2 row, whatever its date.
                sSql = sSql & " where " & sJobCon & " and trantype=1 "

                If ReportFilters(3) = "ONE" Then
                    sSql = sSql & "  and mastercode2 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' )) "
                ElseIf ReportFilters(3) = "GROUP" Then
                    ' This call is separate from the sRetStr fetched in the GROUP branch, because
                    ' that variable is out of scope here.
                    sSql = sSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MultipleGroupFiltering(ReportFilters(4)) & "-1))"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    sSql = sSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
                End If

                If ReportFilters(0) = "ONE" Then
                    ' Item conditions on the tran2 side add v45<>4 to mastertype 6 and b18=-1.
                    sSql = sSql & " and mastercode1 in (select code from master1 where mastertype=6 and v45<>4 and b18=-1 and (name= '" & sItemName & "' or alias = '" & sItemName & "')) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    sSql = sSql & " and mastercode1 in (select code from master1 where mastertype=6 and v45<>4 and b18=-1 and parentgrp in (" & MultipleItemGroupFiltering(ReportFilters(1)) & "-1))"
                ElseIf ReportFilters(0) = "ALL" Then
                    sSql = sSql & " and mastercode1 in (select code from master1 where mastertype=6 and v45<>4 and b18=-1)"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    sSql = sSql & " and mastercode1 in (select code from master1 where mastertype=6 and v45<>4 and b18=-1 and code in (" & AppGlobals.TempSelectedItem & "))"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    sSql = sSql & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If

                If ReportFilters(13) = "Y" Then
                    sSql = sSql & "  and  mastercode1 in (select code from master1 where mastertype=6 and v45<>4 and v40 in " & " (select code from master1 where mastertype=25 and v2 = " & sTaxValue & "))"
                End If
                ' GROUP BY mastercode1 ends the tran2 part. The UNION ALL that follows supplies
                ' rows keyed by griditemcode, so an item present in both sources gives two inner
                ' rows, which the outer grouping adds.
                sSql = sSql & " group by mastercode1"
                sSql = sSql & " union all "
                ' The masterbundle part looks up the HSN code and openings from master1 per
                ' griditemcode and ends with one row per item after its GROUP BY.
                sSql = sSql & " select griditemcode as code,(select t5 from master1 where mastertype=6  and code = masterbundle.griditemcode) as hsncode "

                If ReportFilters(3) = "ALL" Then

                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = masterbundle.griditemcode) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = masterbundle.griditemcode) as openingAmt1"

                    ' Sums are tied to the outer row by t.griditemcode=masterbundle.griditemcode.
                    ' The 't.' before sJobCon targets the inner alias, as in the tran2 part.
                    sSql = sSql & " ,(select sum(mainqty) from masterbundle as t where t." & sJobCon & " and t.v145>0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as PurcQty1"
                    sSql = sSql & " , (select sum(GrdTag_GrdAmount) from masterbundle as t where t." & sJobCon & " and t.v145>0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as PurcAmt1"
                    sSql = sSql & " , (select sum(mainqty * -1 ) from masterbundle as t where t." & sJobCon & " and t.v145<0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as SaleQty1"

                    sSql = sSql & " , (select sum(GrdTag_GrdAmount * -1 ) from masterbundle as t where t." & sJobCon & " and t.v145<0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " ) as SaleAmt1 "

                ElseIf ReportFilters(3) = "ONE" Then

                    ' For one material center, the openings need the item's v36 to be the named
                    ' center, and each sum is limited through mccode.
                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = masterbundle.griditemcode"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code =masterbundle.griditemcode"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as openingAmt1"

                    sSql = sSql & " ,(select sum(mainqty) from masterbundle as t where t." & sJobCon & " and t.v145>0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as PurcQty1"
                    sSql = sSql & " , (select sum(GrdTag_GrdAmount) from masterbundle as t where t." & sJobCon & " and t.v145>0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as PurcAmt1"
                    sSql = sSql & " , (select sum(mainqty * -1 ) from masterbundle as t where t." & sJobCon & " and t.v145<0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as SaleQty1"

                    sSql = sSql & " , (select sum(GrdTag_GrdAmount * -1 ) from masterbundle as t where t." & sJobCon & " and t.v145<0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' ))) as SaleAmt1 "

                ElseIf ReportFilters(3) = "SELECTED" Then

                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = masterbundle.griditemcode"
                    sSql = sSql & " and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = masterbundle.griditemcode"
                    sSql = sSql & " and v36 in (" & AppGlobals.TempSelectedMC & ")) as openingAmt1"
                    sSql = sSql & " ,(select sum(mainqty) from masterbundle as t where t." & sJobCon & " and t.v145>0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (" & AppGlobals.TempSelectedMC & ")) as PurcQty1"
                    sSql = sSql & " , (select sum(GrdTag_GrdAmount) from masterbundle as t where t." & sJobCon & " and t.v145>0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (" & AppGlobals.TempSelectedMC & ")) as PurcAmt1"
                    sSql = sSql & " , (select sum(mainqty * -1 ) from masterbundle as t where t." & sJobCon & " and t.v145<0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (" & AppGlobals.TempSelectedMC & ")) as SaleQty1"
                    sSql = sSql & " , (select sum(GrdTag_GrdAmount * -1 ) from masterbundle as t where t." & sJobCon & " and t.v145<0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (" & AppGlobals.TempSelectedMC & ")) as SaleAmt1 "
                ElseIf ReportFilters(3) = "GROUP" Then
                    Dim sRetStr As String = MultipleGroupFiltering(ReportFilters(4))
                    sSql = sSql & " ,(select v2 from master1 where mastertype=6  and code = masterbundle.griditemcode"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as openingStock1"
                    sSql = sSql & " ,(select v3 from master1 where mastertype=6  and code = masterbundle.griditemcode"
                    sSql = sSql & " and v36 in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as openingAmt1"
                    sSql = sSql & " ,(select sum(mainqty) from masterbundle as t where t." & sJobCon & " and t.v145>0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as PurcQty1"
                    sSql = sSql & " , (select sum(GrdTag_GrdAmount) from masterbundle as t where t." & sJobCon & " and t.v145>0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as PurcAmt1"
                    sSql = sSql & " , (select sum(mainqty * -1 ) from masterbundle as t where t." & sJobCon & " and t.v145<0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as SaleQty1"
                    sSql = sSql & " , (select sum(GrdTag_GrdAmount * -1 ) from masterbundle as t where t." & sJobCon & " and t.v145<0 and t.griditemcode=masterbundle.griditemcode"
                    sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False)
                    sSql = sSql & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & sRetStr & "-1 ))) as SaleAmt1 "
                End If

                sSql = sSql & " from masterbundle"
                sSql = sSql & " where " & sJobCon & " "
                ' The outer masterbundle rows must pass sJobCon and fall inside the date range.
                ' Only items with masterbundle rows dated in the period get a row from this part.
                sSql = sSql & " and  dated >= " & funDateConvert(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & funDateConvert(CDate(ReportFilters(7)), 0, False)

                ' The material-center filter is applied to the outer masterbundle rows through
                ' mccode.
                If ReportFilters(3) = "ONE" Then
                    sSql = sSql & "  and mccode in (select code from master1 where mastertype=11 and (name='" & sMcName & "' or alias= '" & sMcName & "' )) "
                ElseIf ReportFilters(3) = "GROUP" Then
                    sSql = sSql & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & MultipleGroupFiltering(ReportFilters(4)) & "-1))"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    sSql = sSql & " and mccode in (" & AppGlobals.TempSelectedMC & ")"
                End If

                ' Item filters run through griditemcode with the same master conditions as the
                ' tran2 part, including v45<>4. CATEGORY adds none of them.
                If ReportFilters(0) = "ONE" Then
                    sSql = sSql & " and griditemcode in (select code from master1 where mastertype=6 and v45<>4 and b18=-1 and (name= '" & sItemName & "' or alias = '" & sItemName & "')) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    sSql = sSql & " and griditemcode in (select code from master1 where mastertype=6 and v45<>4 and b18=-1 and parentgrp in (" & MultipleItemGroupFiltering(ReportFilters(1)) & "-1))"
                ElseIf ReportFilters(0) = "ALL" Then
                    sSql = sSql & " and griditemcode in (select code from master1 where mastertype=6 and v45<>4 and b18=-1)"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    sSql = sSql & " and griditemcode in (select code from master1 where mastertype=6 and v45<>4 and b18=-1 and code in (" & AppGlobals.TempSelectedItem & "))"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    sSql = sSql & " and griditemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If

                If ReportFilters(13) = "Y" Then
                    sSql = sSql & "  and  griditemcode in (select code from master1 where mastertype=6 and v45<>4 and v40 in " & " (select code from master1 where mastertype=25 and v2 = " & sTaxValue & "))"
                End If
                ' Grouping by griditemcode gives one inner row per item from this part, and the
                ' outer GROUP BY hsncode then combines both parts.
                sSql = sSql & " group by griditemcode ) as v group by hsncode"


            End If

        End If

        'Else part Above ends

        rsMonthcls = New ADODB.Recordset
        ' The finished statement runs through QueryExecutor.RunSqlQueryReturn with 1 as the second
        ' argument. The returned recordset replaces the one created just before.
        rsMonthcls = QueryExecutor.RunSqlQueryReturn(sSql, 1)

        guidfield = ""
        ' The footer helper runs a second time now that the query is done. This happens before the
        ' header labels are written and before the first row adds to Throw_Total_Footer.
        Call Throw_Total_Footer_empty(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header 2 shows the date range. When AppGlobals.Comp_CompanyDateType equals
        ' MonthEndDateType, both ends go through MonthEndDate_Text; otherwise each is formatted as
        ' day, month and four-digit year separated by dashes.
        If AppGlobals.Comp_CompanyDateType = MonthEndDateType Then
            Lbl_Header2.Text = "From : " & MonthEndDate_Text(CDate(ReportFilters(6))) & " To : " & MonthEndDate_Text(CDate(ReportFilters(7)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If

        ' Header 4 names the item filter from ReportFilters(0). It uses the raw ReportFilters(2)
        ' or (1) text, not the quote-doubled copy used in SQL. An unrecognised mode leaves the
        ' label as the footer helper left it.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Item Name   :  All Items"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Item Group Name" & "  : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Item Name   :  Selected Items"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If

        ' Header 5 does the same for the material-center mode in ReportFilters(3), showing
        ' ReportFilters(5) or (4).
        If ReportFilters(3) = "ONE" Then
            Lbl_Header5.Text = "Material Center : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header5.Text = "Material Center : All MC"
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header5.Text = "Material Center Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header5.Text = "Material Center : Selected MC"
        End If

        tmpj = 1


        ' Rows are read until EOF. An empty result skips the loop and leaves the list with only
        ' its columns.
        Do While rsMonthcls.EOF <> True

            ' The loop stops at the first row whenever AppGlobals.reportAbort is True. This method
            ' only ever sets that flag to True, in the early exit and at the end label, and never
            ' back to False. A caller must clear it before a fresh load; otherwise the query still
            ' runs but the list gets no rows.
            If AppGlobals.reportAbort Then
                Exit Do
            End If

            ' Progress is the share of rows reached so far. With 3 rows, tmpj goes 1, 2, 3 and the
            ' value is 33.3, 66.7 and 100, which the conversion to the Integer Value property
            ' rounds to 33, 67 and 100.
            PrgressBar.Value = (tmpj / rsMonthcls.RecordCount) * 100
            tmpj = tmpj + 1
            ' Every cell slot is reset, so no text from the previous row survives in a column this
            ' row does not write.
            arr(0) = ""
            arr(1) = ""
            arr(2) = ""
            arr(3) = ""
            arr(4) = ""
            arr(5) = ""
            arr(6) = ""
            arr(7) = ""
            arr(8) = ""
            arr(9) = ""
            arr(10) = ""
            arr(11) = ""
            arr(12) = ""
            arr(13) = ""
            arr(14) = ""
            arr(15) = ""
            arr(16) = ""

            ' counter_arr indexes both arr and Throw_Total_Footer from 1 (index 0 is the HSN
            ' code), so footer slot n totals column n. It is declared inside the loop and starts
            ' again at 1 for each row.
            Dim counter_arr = 1

            ' The opening values have no NULL check here. They pass through
            ' getBundleCommaValueDoubleNew before CDbl, and what a NULL opening becomes depends on
            ' that helper.
            OpQty = CDbl(getBundleCommaValueDoubleNew(rsMonthcls.Fields("openingStock").Value))
            OpAmt = CDbl(getBundleCommaValueDoubleNew(rsMonthcls.Fields("openingAmt").Value))

            If Not IsDBNull(rsMonthcls.Fields("PurcQty").Value) Then
                ' A NULL inward sum becomes 0. Otherwise the sum is rounded to
                ' InventorySettings.QtyDecimal before any use, so prices and the closing quantity use
                ' the rounded figure.
                PurcQty = CDbl(GetDoubleRoundDB(CStr(rsMonthcls.Fields("PurcQty").Value), InventorySettings.QtyDecimal))
            Else
                PurcQty = 0
            End If

            ' SaleQty is already positive because the SQL negated the out sums, so it can be
            ' subtracted directly when the closing quantity is computed.
            If Not IsDBNull(rsMonthcls.Fields("SaleQty").Value) Then
                SaleQty = CDbl(GetDoubleRoundDB(CStr(rsMonthcls.Fields("SaleQty").Value), InventorySettings.QtyDecimal))
            Else
                SaleQty = 0
            End If

            ' A NULL hsncode, from items with no t5, forms its own group in the SQL. It shows as
            ' an empty first cell, because VB's & turns DBNull into an empty string.
            arr(0) = rsMonthcls.Fields("hsncode").Value & ""

            ' In 'MOVED/CLOSING BAL' mode, an HSN row is listed only if its opening, in or out
            ' quantity is non-zero. Opening 10 with no movement is shown, while opening 0 with no
            ' movement is skipped and adds nothing to the footers. The in and out figures tested
            ' here are the rounded ones.
            If ReportFilters(10) = "MOVED/CLOSING BAL" Then
                If OpQty <> 0 Or SaleQty <> 0 Or PurcQty <> 0 Then

                    arr(counter_arr) = GetDoubleRoundDB(CStr(OpQty), InventorySettings.QtyDecimal)
                    ' An empty footer slot is seeded with '0' first, because CDbl on an empty
                    ' string throws. After the first row the slot already holds a number as text.
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    ' Each footer total is re-rounded to 2 places on every addition, whatever
                    ' InventorySettings.QtyDecimal is, and is stored back as text.
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + OpQty, 2)
                    counter_arr = counter_arr + 1
                    ' PPrice is the average opening value per unit, or 0 when there is no opening
                    ' quantity. An opening amount of 1500 over 12 units gives 125.
                    Dim PPrice As Object = 0.0
                    If OpQty <> 0 Then
                        PPrice = OpAmt / OpQty
                    ElseIf OpQty = 0 Then
                        PPrice = 0.0
                    End If
                    If ReportFilters(12) = "Y" Then
                        ' Average price cells use 2 decimals, while amount cells use
                        ' AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace. The footer of a
                        ' price column is the sum of the row averages.
                        arr(counter_arr) = GetDoubleRound(CDbl(PPrice), 2)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + CDbl(PPrice), 2)
                        counter_arr = counter_arr + 1

                        arr(counter_arr) = GetDoubleRound(OpAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + OpAmt, 2)
                        counter_arr = counter_arr + 1
                    End If

                    ' A NULL in-amount becomes 0. Otherwise it goes through GetDoubleRound with
                    ' the currency places before the price is derived from it.
                    If Not IsDBNull(rsMonthcls.Fields("PurcAmt").Value) Then
                        PurcAmt = CDbl(GetDoubleRound(CDbl(rsMonthcls.Fields("PurcAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                    Else
                        PurcAmt = 0
                    End If

                    ' Dividing Doubles by zero would not throw but would give Infinity or NaN, so
                    ' zero quantity gives a price of 0 instead. An amount of 600 over 25 units
                    ' gives 24.
                    If PurcQty <> 0 Then
                        PurcPrice = PurcAmt / PurcQty
                    Else
                        PurcPrice = 0
                    End If

                    If Not IsDBNull(rsMonthcls.Fields("SaleAmt").Value) Then
                        SaleAmt = CDbl(GetDoubleRound(CDbl(rsMonthcls.Fields("SaleAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                    Else
                        SaleAmt = 0
                    End If

                    ' The same rule applies to out: 250 over 5 units gives 50, and no out quantity
                    ' gives a price of 0 even when SaleAmt is non-zero.
                    If SaleQty <> 0 Then
                        SalePrice = SaleAmt / SaleQty
                    Else
                        SalePrice = 0
                    End If

                    ' 'Y' and 'N' write the same in quantity and differ only in the header text.
                    ' If ReportFilters(11) is neither, no in quantity is written, matching the
                    ' missing column.
                    If ReportFilters(11) = "Y" Then
                        arr(counter_arr) = GetDoubleRoundDB(CStr(PurcQty), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + PurcQty, 2)
                        counter_arr = counter_arr + 1
                    ElseIf ReportFilters(11) = "N" Then
                        arr(counter_arr) = GetDoubleRoundDB(CStr(PurcQty), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + PurcQty, 2)
                        counter_arr = counter_arr + 1
                    End If

                    ' With price columns on, the in price and amount follow the in quantity, in
                    ' the same order as the Avg. Price and Amt. In headers.
                    If ReportFilters(12) = "Y" Then
                        arr(counter_arr) = GetDoubleRound(PurcPrice, 2)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + PurcPrice, 2)
                        counter_arr = counter_arr + 1

                        arr(counter_arr) = GetDoubleRound(PurcAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + PurcAmt, 2)
                        counter_arr = counter_arr + 1
                    End If

                    ' The out quantity follows, after the in price pair when those columns exist.
                    If ReportFilters(11) = "Y" Then
                        arr(counter_arr) = GetDoubleRoundDB((CStr(SaleQty)), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + SaleQty, 2)
                        counter_arr = counter_arr + 1
                    ElseIf ReportFilters(11) = "N" Then
                        arr(counter_arr) = GetDoubleRoundDB(CStr(SaleQty), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + SaleQty, 2)
                        counter_arr = counter_arr + 1
                    End If

                    ' The out price and amount come last before the closing quantity, matching the
                    ' Avg. Price and Amt. Out headers.
                    If ReportFilters(12) = "Y" Then
                        arr(counter_arr) = GetDoubleRound(SalePrice, 2)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + SalePrice, 2)
                        counter_arr = counter_arr + 1

                        arr(counter_arr) = GetDoubleRound(SaleAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                        Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + SaleAmt, 2)
                        counter_arr = counter_arr + 1
                    End If
                    ' The closing quantity is opening plus in minus out, using the values already
                    ' rounded: 10 + 25 - 8 gives 27. It goes negative when out exceeds opening
                    ' plus in.
                    ClsQty = OpQty + PurcQty - SaleQty
                    arr(counter_arr) = GetDoubleRoundDB((CStr(ClsQty)), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + ClsQty, 2)
                    counter_arr = counter_arr + 1

                    ' ListViewItem(arr) makes arr(0) the item text and the other slots its
                    ' subitems. The list shows only as many cells as it has columns.
                    lvItem = New ListViewItem(arr)

                    ' The Tag packs the report context into one ';'-separated string: the prefix,
                    ' ReportFilters(0) to (12), the HSN code, then ReportFilters(13) to (15) and a
                    ' trailing ';'. Split on ';', this gives 19 parts with the HSN code at index
                    ' 14. A ';' inside any filter value or HSN code would shift every later part.
                    lvItem.Tag = "StockStatusItemWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & rsMonthcls.Fields("hsncode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";"


                    ' Rows are added one at a time while the recordset is read.
                    MastList.Items.Add(lvItem)
                End If
            Else

                ' 'ALL' and 'MOVED ONLY' list every HSN row, even one with zero opening, in and
                ' out. This branch fills the same cells in the same order as the filtered branch.
                arr(0) = rsMonthcls.Fields("hsncode").Value & ""

                arr(counter_arr) = GetDoubleRoundDB(CStr(OpQty), InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + OpQty, 2)
                counter_arr = counter_arr + 1
                ' PPrice is recomputed here in the same way, so an opening quantity of 0 gives 0
                ' instead of a division.
                Dim PPrice As Object = 0.0
                If OpQty <> 0 Then
                    PPrice = OpAmt / OpQty
                ElseIf OpQty = 0 Then
                    PPrice = 0.0
                End If
                If ReportFilters(12) = "Y" Then
                    arr(counter_arr) = GetDoubleRound(CDbl(PPrice), 2)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + CDbl(PPrice), 2)
                    counter_arr = counter_arr + 1

                    arr(counter_arr) = GetDoubleRound(OpAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + OpAmt, 2)
                    counter_arr = counter_arr + 1
                End If

                ' The in and out amounts are read separately in each branch, and each must be set
                ' before the prices that depend on it.
                If Not IsDBNull(rsMonthcls.Fields("PurcAmt").Value) Then
                    PurcAmt = CDbl(GetDoubleRound(CDbl(rsMonthcls.Fields("PurcAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                Else
                    PurcAmt = 0
                End If

                If PurcQty <> 0 Then
                    PurcPrice = PurcAmt / PurcQty
                Else
                    PurcPrice = 0
                End If

                If Not IsDBNull(rsMonthcls.Fields("SaleAmt").Value) Then
                    SaleAmt = CDbl(GetDoubleRound(CDbl(rsMonthcls.Fields("SaleAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                Else
                    SaleAmt = 0
                End If

                If SaleQty <> 0 Then
                    SalePrice = SaleAmt / SaleQty
                Else
                    SalePrice = 0
                End If

                ' ReportFilters(11) again only decides whether the quantity cell exists; 'Y' and
                ' 'N' write identical values.
                If ReportFilters(11) = "Y" Then
                    arr(counter_arr) = GetDoubleRoundDB(CStr(PurcQty), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + PurcQty, 2)
                    counter_arr = counter_arr + 1
                ElseIf ReportFilters(11) = "N" Then
                    arr(counter_arr) = GetDoubleRoundDB(CStr(PurcQty), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + PurcQty, 2)
                    counter_arr = counter_arr + 1
                End If

                If ReportFilters(12) = "Y" Then
                    arr(counter_arr) = GetDoubleRound(PurcPrice, 2)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + PurcPrice, 2)
                    counter_arr = counter_arr + 1

                    arr(counter_arr) = GetDoubleRound(PurcAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + PurcAmt, 2)
                    counter_arr = counter_arr + 1
                End If

                If ReportFilters(11) = "Y" Then
                    arr(counter_arr) = GetDoubleRoundDB((CStr(SaleQty)), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + SaleQty, 2)
                    counter_arr = counter_arr + 1
                ElseIf ReportFilters(11) = "N" Then
                    arr(counter_arr) = GetDoubleRoundDB(CStr(SaleQty), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + SaleQty, 2)
                    counter_arr = counter_arr + 1
                End If

                If ReportFilters(12) = "Y" Then
                    arr(counter_arr) = GetDoubleRound(SalePrice, 2)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + SalePrice, 2)
                    counter_arr = counter_arr + 1

                    arr(counter_arr) = GetDoubleRound(SaleAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                    Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + SaleAmt, 2)
                    counter_arr = counter_arr + 1
                End If
                ' Every listed row gets a closing quantity. For example, opening 0, in 4 and out 6
                ' gives -2, which is shown and added to the Cl. Qty footer as it is.
                ClsQty = OpQty + PurcQty - SaleQty
                arr(counter_arr) = GetDoubleRoundDB((CStr(ClsQty)), InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(counter_arr))) = 0 Then Throw_Total_Footer(counter_arr) = CStr(0)
                Throw_Total_Footer(counter_arr) = GetDoubleRound(CDbl(Throw_Total_Footer(counter_arr)) + ClsQty, 2)
                counter_arr = counter_arr + 1

                lvItem = New ListViewItem(arr)

                ' The Tag has the same layout as in the filtered branch, so it has one format
                ' whatever the row mode.
                lvItem.Tag = "StockStatusItemWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & rsMonthcls.Fields("hsncode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";"


                MastList.Items.Add(lvItem)
            End If

            ' MoveNext must stay the last step of the loop body. Both branches fall through to it,
            ' including rows dropped by the zero test.
            rsMonthcls.MoveNext()
        Loop

' Reached by the early-exit GoTo and after the loop ends or is stopped. The steps below run on
' every path that does not throw.
APISStockStatusHSNCodeNew:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The progress bar is hidden here, and nothing in this method makes it visible again.
        PrgressBar.Visible = False
        ' DoEvents lets the hidden bar and the new list rows paint before control returns to the
        ' caller.
        Call System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
