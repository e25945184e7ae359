' Builds a stock ledger for one item, per material centre, into a details-view ListView. It reads
' the item's opening quantities, then each qualifying transaction row in the date range, and shows
' each row's inward and outward quantities with a running balance in main, alternate and sub
' units. The choices come from the positional ReportFilters list (item name, dates,
' material-centre mode and names, a display column, and Y/N switches for amounts, serial numbers,
' alternate unit, sub unit and bundle rows), plus the branch settings in AppGlobals. Column totals
' build up in the ByRef Throw_Total_Footer array, and the header and footer labels are filled
' after the rows. The shared AppGlobals.reportAbort flag is checked while loading and is set to
' True again on exit, so a caller must clear it before starting a run.
Imports ADODB

Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item name, 1 and 2 the from and to dates, 3 the
    ''' centre mode ("ONE", "ALL", "GROUP", "SELECTED"), 4 the centre group name, 5 a single centre
    ''' name, and 6 a master1 column name used to label the item and party. Positions 7 to 11 are
    ''' "Y"/"N" switches for amounts, serial rows, alternate unit, sub unit and bundle rows.
    ''' ReportReload and Throw_Total_Footer are written back to the caller.
    ''' </summary>
    Sub loadItemMCLedger(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label _
                        , ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' With the refresh box checked and ReportReload already True, no loading happens. The
        ' method sets the abort flags, hides the progress bar and jumps to the common exit, so the
        ' list keeps its current rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo leave1
        End If
        ' Setting the caller's flag means the next call with the refresh box checked takes the
        ' early exit above.
        ReportReload = True
        LableHading.Text = "Item MC Ledger"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearMultiLine(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ClearMultiLine(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim StrCompanyCode As String = ""
        ' Builds the branch restriction added to every transaction and bundle query. "ALL" adds
        ' nothing, "ONE" and "GROUP" pass the branch name through FormatName with False or True to
        ' build a seriescode IN list, and any other group value also adds nothing. The text begins
        ' with " and" so it can follow another condition directly.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                StrCompanyCode = StrCompanyCode & " and seriescode in (" & FormatName(AppGlobals.ReportBranchName, False) & " ) "
            Else
                If AppGlobals.ReportBranchGroup = "GROUP" Then
                    StrCompanyCode = StrCompanyCode & " and seriescode in (" & FormatName(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If
        End If
        ' Reused row buffer of 26 strings, indexes 0 to 25. Each ledger row puts date, voucher
        ' type, number and particulars in 0 to 3, then the quantity and amount cells from index 4
        ' onward, in the same order the columns are added below.
        Dim Dlyvchcode1(25) As String
        ' LVSetting is given the report key and the list before any columns are added here.
        Call LVSetting("ItemMCLedger", MastList)
        Dim lvitem As ListViewItem
        Dim munit As String
        Dim aunit As String
        Dim sunit As String
        Dim mcname As String
        Dim sum_opnqty As Double = 0
        Dim sum_aopnqty As Double = 0
        Dim sum_sopnqty As Double = 0
        Dim Sum_bfqty As Double = 0
        Dim Sum_baqty As Double = 0
        Dim Sum_bsqty As Double = 0
        Dim bfamt As Double = 0
        Dim bfqty As Double = 0
        Dim baqty As Double = 0
        Dim bsqty As Double = 0
        Dim Close_aqty As Double = 0
        Dim Close_sqty As Double = 0
        Dim i As Integer = 1
        Dim balval As Double = 0
        Dim Vch_Condition As String
        ' Voucher type 39 stays in the ledger only when the job-work-out transfer quantity setting
        ' is enabled; the other listed types are excluded either way. Every tran2 and masterbundle
        ' query below shares this condition.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            Vch_Condition = "vchtype not in(12,13,26,27,28,29,30,31,32,36)"
        Else
            Vch_Condition = "vchtype not in(12,13,26,27,28,29,30,31,32,39,36)"
        End If

        Dim opnsql As String

        ' This is an aggregate with no GROUP BY, so it yields exactly one row even when the item
        ' has no opening entries; the sums are then NULL. The item code comes from MasterName2Code
        ' on position 0, and the three scalar subqueries fetch unit fields of that item from
        ' master1.
        opnsql = "select sum(v1) as opnqty,sum(v2) as aopnqty,sum(v3) as sopnqty,sum(v4) as opnamt,(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ")as munit1,(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ") as aunit1,(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ") as sunit1 from masteropnitem where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ""
        ' Material-centre filter. "ONE" matches the code of the centre named in position 5, "ALL"
        ' adds nothing, "GROUP" uses FormatName on the group in position 4 with "- 1" appended
        ' inside the parentheses, and "SELECTED" uses the list held in AppGlobals.TempSelectedMC.
        ' The same four-way filter is repeated in each transaction query, on mastercode2 or
        ' mccode.
        If ReportFilters(3) = "ONE" Then
            opnsql = opnsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & "" & " "
        Else
            If ReportFilters(3) = "ALL" Then
                opnsql = opnsql & "" & ""
            Else
                If ReportFilters(3) = "GROUP" Then
                    opnsql = opnsql & " and mastercode2 in (" & FormatName(ReportFilters(4)) & "- 1 ) "
                Else
                    If ReportFilters(3) = "SELECTED" Then
                        opnsql = opnsql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    End If
                End If
            End If
        End If

        Dim opnrs As New Recordset
        opnrs = QueryExecutor.RunSqlQueryReturn(opnsql, 1)

        ' ProgressCounter is shared outside this method and is reset here for this run.
        ProgressCounter = 1

        ' Columns are added in the same order as the cells each row fills. Example: with amounts
        ' and both extra units on, index 4 is Qty In, 5 Amt In, 6 Qty Out, 7 Amt Out, 8 Balance, 9
        ' to 11 the alternate unit and 12 to 14 the sub unit. With amounts off, the main block is
        ' 4 to 6 and the unit blocks start at 7 and 10. A new column must be added at the matching
        ' point in both places.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch/Bill No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty. In (" & munit & ")", 100, HorizontalAlignment.Right)
        ' Amount columns appear only when position 7 is "Y". The row code tests the same flag,
        ' which keeps the cell indexes in line with the headers.
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Qty. Out (" & munit & ")", 100, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
        End If


        MastList.Columns.Add("Daily Balance (" & munit & ")", 150, HorizontalAlignment.Right)

        ' The alternate-unit block adds three columns when position 9 is "Y", matching the three
        ' cells the row code fills under the same test.
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("Qty. In (" & aunit & ")", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. Out (" & aunit & ")", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Daily Balance (" & aunit & ")", 150, HorizontalAlignment.Right)

        End If
        ' The sub-unit block works the same way under position 10, and it always follows the
        ' alternate block.
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Qty. In (" & sunit & ")", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. Out (" & sunit & ")", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Daily Balance (" & sunit & ")", 150, HorizontalAlignment.Right)

        End If
        Call lvsetheader(MastList)
        ' Repainting is suspended until EndUpdate at the common exit, which both the abort jump
        ' and normal completion reach.
        MastList.BeginUpdate()
        ' The opening query returns one aggregate row, so this outer loop makes a single pass; all
        ' ledger rows are built in the inner loop.
        While opnrs.EOF = False
            ' The abort flag is shared with the rest of the UI. When it is set, the method jumps
            ' to the exit and keeps the rows added so far, without labels or totals.
            If AppGlobals.reportAbort = True Then
                GoTo leave1
            End If
            ' Progress is the share of opening rows processed. With one row and ProgressCounter at
            ' 1, the bar reads (1 / 1) * 100 = 100.
            PrgressBar.Value = (ProgressCounter / opnrs.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1

            ' When the item has no opening entries the sums are NULL, and the opening quantities
            ' and amount stay 0. The closing alternate and sub quantities start from the opening
            ' values, so they still equal the opening when no row updates them.
            If IsDBNull(opnrs.Fields("opnqty").Value) = False Then
                bfqty = FormatQty(opnrs.Fields("opnqty").Value, InventorySettings.QtyDecimal)
                baqty = FormatQty(opnrs.Fields("aopnqty").Value, InventorySettings.AltQtyDecimal)
                bsqty = FormatQty(opnrs.Fields("sopnqty").Value, InventorySettings.SubUnitDecimal)

                Close_aqty = FormatQty(opnrs.Fields("aopnqty").Value, InventorySettings.AltQtyDecimal)
                Close_sqty = FormatQty(opnrs.Fields("sopnqty").Value, InventorySettings.SubUnitDecimal)

                bfamt = FormatValue(CDbl(opnrs.Fields("opnamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
            End If

            Dim sql As String

            ' Position 11 chooses the source. "N" reads tran2 rows only, sorted by date. Any other
            ' value joins tran2 rows to masterbundle rows for the same item with UNION ALL; that
            ' query has no ORDER BY, so the running balance follows the order the database
            ' returns.
            If ReportFilters(11) = "N" Then
                ' ReportFilters(6) is placed into the SQL text as a master1 column name, so it
                ' must be a valid column of that table.
                sql = "select seriescode,dated,vchtype,vchcode,vchno,mastercode2,(select name from master1 as m where m.code=tran2.mastercode2) as mcname,"
                sql = sql & " (select " & ReportFilters(6) & " from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") as Iname,"
                sql = sql & "  (select " & ReportFilters(6) & " from master1 as m where m.code=tran2.v80)as party,"

                sql = sql & " (select name from master1 where code=tran2.v4) as munit, (select name from master1 where code=tran2.v7) as aunit,(select name from master1 where code=tran2.v10) as sunit,"
                ' The row logic reads these signed quantities: a positive mqty, aqty or sqty is
                ' inward and a negative one is outward, and amount is shown beside whichever side
                ' applies.
                sql = sql & "v145 as mqty,v146 as aqty, v147 as sqty,v151 as amount"

                ' In each tran1 subquery AND binds tighter than OR. A voucher is therefore dropped
                ' when it has adjrectype 25 or 8 together with vchtype 9 or 2, or when its series
                ' is in the listed set. Rows of type 4 are dropped, and only vouchers whose tran1
                ' row has a nonzero v40 are kept.
                sql = sql & " from tran2 where " & Vch_Condition & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) " & "  and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and vchcode in (select vchcode from tran1 where v40 <> 0)  "
                ' Both date bounds are inclusive. Positions 1 and 2 must convert with CDate, or
                ' the call throws before any query runs.
                sql = sql & " and dated>= " & FormatSqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & ""
                sql = sql & StrCompanyCode

                If ReportFilters(3) = "ONE" Then
                    sql = sql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & "" & " "
                Else
                    If ReportFilters(3) = "ALL" Then
                        sql = sql & "" & ""
                    Else
                        If ReportFilters(3) = "GROUP" Then
                            sql = sql & " and mastercode2 in (" & FormatName(ReportFilters(4)) & "- 1 ) "
                        Else
                            If ReportFilters(3) = "SELECTED" Then
                                sql = sql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                            End If
                        End If
                    End If
                End If

                ' The item is matched on mastercode1 last. Ordering by date makes the running
                ' balance build in date order.
                sql = sql & "and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & " order by Dated"

            Else

                ' Same columns as the bundle SELECT below, in the same order, including opnqty and
                ' opnamt from master1. UNION ALL requires both SELECT lists to match in count and
                ' order, so a column added here must be added there too.
                sql = "select dated,seriescode,vchtype,vchcode,vchno,mastercode2,(select name from master1 as m where m.code=tran2.mastercode2) as mcname,"
                sql = sql & " (select " & ReportFilters(6) & " from master1 as m where m.code=tran2.mastercode1) as Iname,"


                sql = sql & "(select v2 from master1 as m  where m.code=tran2.mastercode1) as opnqty,"
                sql = sql & "(select v3 from master1 as m  where m.code=tran2.mastercode1) as opnamt,"

                sql = sql & "  (select " & ReportFilters(6) & " from master1 as m where m.code=tran2.v80)as party,"

                sql = sql & " (select name from master1 where code=tran2.v4) as munit, (select name from master1 where code=tran2.v7) as aunit,(select name from master1 where code=tran2.v10) as sunit,"
                sql = sql & "v145 as mqty,v146 as aqty, v147 as sqty,v151 as amount"

                sql = sql & " from tran2 where " & Vch_Condition & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and vchcode in (select vchcode from tran1 where v40 <> 0)  "
                sql = sql & " and dated>= " & FormatSqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & ""
                sql = sql & StrCompanyCode

                If ReportFilters(3) = "ONE" Then
                    sql = sql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & "" & " "
                Else
                    If ReportFilters(3) = "ALL" Then
                        sql = sql & "" & ""
                    Else
                        If ReportFilters(3) = "GROUP" Then
                            sql = sql & " and mastercode2 in (" & FormatName(ReportFilters(4)) & "- 1 ) "
                        Else
                            If ReportFilters(3) = "SELECTED" Then
                                sql = sql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                            End If
                        End If
                    End If
                End If
                sql = sql & "and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & "  "

                sql = sql & " union all "

                ' In a UNION ALL the result columns take the names of the first SELECT, so mccode
                ' is read back as mastercode2. The bundle's seriescode is taken from the tran2
                ' line for the same voucher and item.
                sql = sql & "select dated,(select seriescode from tran2 where tran2.vchcode=masterbundle.vchcode and tran2.mastercode1=masterbundle.itemcode)as seriescode,vchtype,vchcode,vchno,mccode,(select name from master1 as m where m.code=masterbundle.mccode) as mcname,"
                sql = sql & " (select " & ReportFilters(6) & " from master1 as m where m.code=masterbundle.griditemcode) as Iname,"

                sql = sql & "(select v2 from master1 as m  where m.code=masterbundle.griditemcode) as opnqty,"
                sql = sql & "(select v3 from master1 as m  where m.code=masterbundle.griditemcode) as opnamt,"

                ' A bundle row's party is the master referenced by v1 on that voucher's tran1 row,
                ' labelled through the same display column.
                sql = sql & " (select " & ReportFilters(6) & " from master1 where code=(select v1 from tran1 where vchcode=masterbundle.vchcode)) as party,"

                sql = sql & " (select name from master1 where code=masterbundle.mainunit) as munit, (select name from master1 where code=masterbundle.altunit) as aunit,(select name from master1 where code=masterbundle.subunit) as sunit,"
                sql = sql & "mainqty as mqty,altqty as aqty, subqty as sqty,GrdTag_GrdAmount as amount"

                ' Bundle rows get the voucher-type and adjustment exclusions but not the type 4 or
                ' v40 checks. They count only when PostApprovalStatus is nonzero.
                sql = sql & " from masterbundle where " & Vch_Condition & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and PostApprovalStatus <> 0"

                sql = sql & " and dated>= " & FormatSqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & ""
                sql = sql & StrCompanyCode

                If ReportFilters(3) = "ONE" Then
                    ' Bundle rows hold the material centre in mccode, so the four-way centre
                    ' filter is applied to that column.
                    sql = sql & " and mccode=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & "" & " "
                Else
                    If ReportFilters(3) = "ALL" Then
                        sql = sql & "" & ""
                    Else
                        If ReportFilters(3) = "GROUP" Then
                            sql = sql & " and mccode in (" & FormatName(ReportFilters(4)) & "- 1 ) "
                        Else
                            If ReportFilters(3) = "SELECTED" Then
                                sql = sql & " and mccode in (" & AppGlobals.TempSelectedMC & ") "
                            End If
                        End If
                    End If
                End If
                ' griditemcode is the item column for bundle rows, matched against the same item
                ' code as mastercode1 above.
                sql = sql & "and griditemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ""

            End If

            Dim RS As New Recordset
            RS = QueryExecutor.RunSqlQueryReturn(sql, 1)

            ' Each transaction or bundle row becomes one ledger row. Cells 0 to 21 are blanked
            ' first because the same buffer is reused for every row.
            While RS.EOF = False
                Dlyvchcode1(0) = ""
                Dlyvchcode1(1) = ""
                Dlyvchcode1(2) = ""
                Dlyvchcode1(3) = ""
                Dlyvchcode1(4) = ""
                Dlyvchcode1(5) = ""
                Dlyvchcode1(6) = ""
                Dlyvchcode1(7) = ""
                Dlyvchcode1(8) = ""
                Dlyvchcode1(9) = ""
                Dlyvchcode1(10) = ""
                Dlyvchcode1(11) = ""
                Dlyvchcode1(12) = ""
                Dlyvchcode1(13) = ""
                Dlyvchcode1(14) = ""
                Dlyvchcode1(15) = ""
                Dlyvchcode1(16) = ""
                Dlyvchcode1(17) = ""
                Dlyvchcode1(18) = ""
                Dlyvchcode1(19) = ""
                Dlyvchcode1(20) = ""
                Dlyvchcode1(21) = ""
                ' Unit and centre names are read from each row, so after the loop they hold the
                ' last row's values, which the labels below use. Concatenating with "" turns a
                ' NULL field into an empty string.
                munit = RS.Fields("munit").Value & ""
                aunit = RS.Fields("aunit").Value & ""
                sunit = RS.Fields("sunit").Value & ""
                mcname = RS.Fields("mcname").Value & ""
                Dim Mysql As String
                ' Mysql sums the item's quantities and amount over tran2, the opening entries and,
                ' in this branch, masterbundle rows. Each part is one aggregate row inside a UNION
                ' ALL, wrapped by an outer SUM. Unlike the row query it also requires trantype <>
                ' 0 and applies no material-centre filter.
                If ReportFilters(11) = "Y" Then

                    Mysql = "select sum(dailymainbal) as bal1,sum(adailymainbal) as bal2,sum(sdailymainbal) as bal3, sum(dlamt) as dt from(select sum(v145) as dailymainbal,sum(v146) as adailymainbal,sum(v147) as sdailymainbal,sum(v151) as dlamt from tran2 where " & Vch_Condition & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    Mysql = Mysql & " and dated>= " & FormatSqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & " "
                    Mysql = Mysql & StrCompanyCode
                    Mysql = Mysql & "and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and vchcode in (select vchcode from tran1 where v40 <> 0)   and trantype<>0 and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ""
                    Mysql = Mysql & " union all "
                    Mysql = Mysql & "select sum(v1) as dailymainbal,sum(v2) as adailymainbal,sum(v3) as sdailymainbal,sum(v4) as dlamt from masteropnitem where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ""
                    Mysql = Mysql & " union all "
                    Mysql = Mysql & "select sum(mainqty) as dailymainbal,sum(altqty) as adailymainbal,sum(subqty) as sdailymainbal,sum(GrdTag_GrdAmount) as dlamt from masterbundle where " & Vch_Condition & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and PostApprovalStatus <> 0 "
                    Mysql = Mysql & " and dated>= " & FormatSqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & " "
                    Mysql = Mysql & StrCompanyCode
                    Mysql = Mysql & "and griditemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ""
                    Mysql = Mysql & ") as m"

                Else

                    ' Same totals without the masterbundle part, matching the tran2-only row
                    ' query.
                    Mysql = "select sum(dailymainbal) as bal1,sum(adailymainbal) as bal2,sum(sdailymainbal) as bal3, sum(dlamt) as dt from(select sum(v145) as dailymainbal,sum(v146) as adailymainbal,sum(v147) as sdailymainbal,sum(v151) as dlamt from tran2 where " & Vch_Condition & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    Mysql = Mysql & " and dated>= " & FormatSqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & " "
                    Mysql = Mysql & StrCompanyCode
                    Mysql = Mysql & "and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and vchcode in (select vchcode from tran1 where v40 <> 0) and trantype<>0 and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ""
                    Mysql = Mysql & " union all "
                    Mysql = Mysql & "select sum(v1) as dailymainbal,sum(v2) as adailymainbal,sum(v3) as sdailymainbal,sum(v4) as dlamt from masteropnitem where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & ") as m"

                End If

                Dim RS1 As New Recordset
                RS1 = QueryExecutor.RunSqlQueryReturn(Mysql, 1)
                ' The outer SUM has no GROUP BY, so this loop runs once per ledger row. It sets
                ' balval from ItemCostingValue for the item, the current row's material centre and
                ' the report's end date. The value left after the last row becomes the closing
                ' Amount.
                While RS1.EOF = False
                    balval = MasterData.ItemCostingValue(MasterData.MasterName2Code(ReportFilters(0), 6, 0), CLng(RS.Fields("mastercode2").Value), CDate(ReportFilters(2)))
                    RS1.MoveNext()
                End While

                ' Running balance. The first row starts from the opening quantities and later rows
                ' from the previous balance. Example: opening 10, then rows of +5 and -3, give
                ' balances of 15 and 12 in the main unit; the alternate and sub balances follow
                ' the same steps.
                If i = 1 Then

                    sum_opnqty = bfqty + FormatQty(RS.Fields("mqty").Value, InventorySettings.QtyDecimal)
                    sum_aopnqty = baqty + FormatQty(RS.Fields("aqty").Value, InventorySettings.AltQtyDecimal)
                    sum_sopnqty = bsqty + FormatQty(RS.Fields("sqty").Value, InventorySettings.SubUnitDecimal)

                    Sum_bfqty = bfqty + FormatQty(RS.Fields("mqty").Value, InventorySettings.QtyDecimal)
                    Sum_baqty = baqty + FormatQty(RS.Fields("aqty").Value, InventorySettings.AltQtyDecimal)
                    Sum_bsqty = bsqty + FormatQty(RS.Fields("sqty").Value, InventorySettings.SubUnitDecimal)

                    i = 2
                Else

                    sum_opnqty = Sum_bfqty + FormatQty(RS.Fields("mqty").Value, InventorySettings.QtyDecimal)
                    sum_aopnqty = Sum_baqty + FormatQty(RS.Fields("aqty").Value, InventorySettings.AltQtyDecimal)
                    sum_sopnqty = Sum_bsqty + FormatQty(RS.Fields("sqty").Value, InventorySettings.SubUnitDecimal)

                    ' The Sum_ variables carry the balance just computed into the next row.
                    Sum_bfqty = sum_opnqty
                    Sum_baqty = sum_aopnqty
                    Sum_bsqty = sum_sopnqty
                End If

                ' j walks across the cells from the first quantity column. Each block below
                ' advances it once per column it owns, so every value lands under its own header.
                Dim j As Integer = 4
                ' Dates use FormatDate when the company uses English dates; otherwise the stored
                ' date is formatted as dd-MM-yyyy.
                If AppGlobals.Comp_CompanyDateType = benglishdate Then
                    Dlyvchcode1(0) = FormatDate(CDate(RS.Fields("dated").Value))
                Else
                    Dlyvchcode1(0) = Trim(Format(RS.Fields("dated").Value, "dd-MM-yyyy"))
                End If
                Dlyvchcode1(1) = MasterData.Vchtype2ShortName(RS.Fields("vchtype").Value)
                Dlyvchcode1(2) = Trim(CStr(RS.Fields("vchno").Value))

                ' For voucher types 8, 30, 5, 31 and 6, the Particulars cell shows the
                ' material-centre name. Other types show the party. Either is blank when NULL.
                If RS.Fields("vchtype").Value = 8 Or RS.Fields("vchtype").Value = 30 Or RS.Fields("vchtype").Value = 5 Or RS.Fields("vchtype").Value = 31 Or RS.Fields("vchtype").Value = 6 Then
                    If IsDBNull(RS.Fields("mcname").Value) = True Then
                        Dlyvchcode1(3) = ""
                    Else
                        Dlyvchcode1(3) = RS.Fields("mcname").Value
                    End If
                Else
                    If IsDBNull(RS.Fields("party").Value) = True Then
                        Dlyvchcode1(3) = ""
                    Else
                        Dlyvchcode1(3) = RS.Fields("party").Value
                    End If
                End If

                ' A positive main quantity is inward. The cell shows it with QtyDecimal places,
                ' and the footer total for that column starts at 0 when blank and adds the raw
                ' quantity rounded to two places. Example: "12.00" plus 3.5 gives "15.50". A zero
                ' quantity fills neither In nor Out.
                If RS.Fields("mqty").Value > 0 Then
                    Dlyvchcode1(j) = FormatQty(RS.Fields("mqty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                        Throw_Total_Footer(j) = 0
                    End If
                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("mqty").Value), 2)
                    j = j + 1
                    If ReportFilters(7) = "Y" Then
                        Dlyvchcode1(j) = FormatValue(CDbl(RS.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("amount").Value), 2)
                        j = j + 1
                    End If
                Else
                    Dlyvchcode1(j) = ""
                    j = j + 1
                    If ReportFilters(7) = "Y" Then
                        Dlyvchcode1(j) = ""
                        j = j + 1
                    End If
                End If


                ' A negative quantity is outward; it is shown and totalled with its sign flipped,
                ' so -3 appears as 3. The amount is shown and totalled as stored.
                If RS.Fields("mqty").Value < 0 Then

                    Dlyvchcode1(j) = FormatQty(RS.Fields("mqty").Value * (-1), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                        Throw_Total_Footer(j) = 0
                    End If
                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("mqty").Value * (-1)), 2)
                    j = j + 1
                    If ReportFilters(7) = "Y" Then
                        Dlyvchcode1(j) = FormatValue(CDbl(RS.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("amount").Value), 2)
                        j = j + 1
                    End If
                Else
                    Dlyvchcode1(j) = ""
                    j = j + 1
                    If ReportFilters(7) = "Y" Then
                        Dlyvchcode1(j) = ""
                        j = j + 1
                    End If
                End If
                ' The main balance is shown with its sign, to two decimals, whatever its value.
                If sum_opnqty > 0 Then
                    Dlyvchcode1(j) = FormatValue(CDbl(sum_opnqty), 2)
                    j = j + 1
                Else
                    Dlyvchcode1(j) = FormatValue(CDbl(sum_opnqty), 2)
                    j = j + 1
                End If

                ' The alternate-unit cells are laid out like the main block but without amounts.
                ' Unlike the main balance, a balance at or below zero has its sign flipped, so -4
                ' appears as 4.
                If ReportFilters(9) = "Y" Then
                    If RS.Fields("aqty").Value > 0 Then
                        Dlyvchcode1(j) = FormatQty(RS.Fields("aqty").Value, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("aqty").Value), 2)
                        j = j + 1
                    Else
                        Dlyvchcode1(j) = ""
                        j = j + 1
                    End If

                    If RS.Fields("aqty").Value < 0 Then
                        Dlyvchcode1(j) = FormatQty(RS.Fields("aqty").Value * (-1), InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("aqty").Value * (-1)), 2)
                        j = j + 1
                    Else
                        Dlyvchcode1(j) = ""
                        j = j + 1
                    End If

                    If sum_aopnqty > 0 Then
                        Dlyvchcode1(j) = FormatValue(CDbl(sum_aopnqty), 2)
                        j = j + 1
                    Else
                        Dlyvchcode1(j) = FormatValue(CDbl(CDbl(sum_aopnqty) * (-1)), 2)
                        j = j + 1
                    End If
                    ' Close_aqty follows each row, so it ends as the last row's alternate balance
                    ' and feeds the closing label.
                    Close_aqty = sum_aopnqty
                End If

                ' The sub-unit cells follow the same rules as the alternate block, with
                ' SubUnitDecimal places. Close_sqty ends as the last row's sub balance.
                If ReportFilters(10) = "Y" Then
                    If RS.Fields("sqty").Value > 0 Then
                        Dlyvchcode1(j) = FormatQty(RS.Fields("sqty").Value, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("sqty").Value), 2)
                        j = j + 1
                    Else
                        Dlyvchcode1(j) = ""

                        j = j + 1
                    End If
                    If RS.Fields("sqty").Value < 0 Then
                        Dlyvchcode1(j) = FormatQty(RS.Fields("sqty").Value * (-1), InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("sqty").Value * (-1)), 2)
                        j = j + 1
                    Else
                        Dlyvchcode1(j) = ""
                        j = j + 1
                    End If
                    If sum_sopnqty > 0 Then
                        Dlyvchcode1(j) = FormatValue(CDbl(sum_sopnqty), 2)
                        j = j + 1
                    Else
                        Dlyvchcode1(j) = FormatValue(CDbl(CDbl(sum_sopnqty) * (-1)), 2)
                        j = j + 1
                    End If
                    Close_sqty = sum_sopnqty
                End If

                ' AddListViewItems receives the row, the voucher code and fixed flags. The row is
                ' then also built as a ListViewItem whose Tag packs voucher code, voucher type and
                ' series code, each followed by a semicolon, for example "1200;8;45;".
                Call AddListViewItems(MastList, Dlyvchcode1, RS.Fields("Vchcode").Value, 1, 1, 1, 0)

                lvitem = New ListViewItem(Dlyvchcode1)
                lvitem.Tag = RS.Fields("VchCode").Value & ";" & RS.Fields("VchType").Value & ";" & RS.Fields("seriescode").Value & ";"

                MastList.Items.Add(lvitem)

                '*********showing the serial Number according to vchtype & vchcode
                If ReportFilters(8) = "Y" Then
                    Dim rssr As New Recordset
                    Dim str As String = "select serialno,vchtype,mrp,saleprice1 from itemserialnumer where itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and vchtype=" & RS.Fields("vchtype").Value & " and vchcode=" & RS.Fields("vchcode").Value & " and PostApprovalStatus <> 0 "
                    str = str & "  and dated>= " & FormatSqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & ""
                    rssr = QueryExecutor.RunSqlQueryReturn(str, 1)

                    While rssr.EOF = False
                        ' Serial rows with vchtype 0 are skipped. The rest fill only the
                        ' Particulars cell with serial number, MRP and sale price separated by
                        ' spaces, are coloured chocolate, and carry no Tag.
                        If rssr.Fields("vchtype").Value <> 0 Then

                            Dlyvchcode1(0) = ""
                            Dlyvchcode1(1) = ""
                            Dlyvchcode1(2) = ""
                            Dlyvchcode1(3) = CStr(rssr.Fields("serialno").Value & " " & Space(5) & " " & rssr.Fields("mrp").Value & " " & Space(5) & " " & rssr.Fields("saleprice1").Value)
                            Dlyvchcode1(4) = ""
                            Dlyvchcode1(5) = ""
                            Dlyvchcode1(6) = ""
                            Dlyvchcode1(7) = ""
                            Dlyvchcode1(8) = ""
                            Dlyvchcode1(9) = ""
                            Dlyvchcode1(10) = ""
                            Dlyvchcode1(11) = ""
                            Dlyvchcode1(12) = ""
                            Dlyvchcode1(13) = ""
                            Dlyvchcode1(14) = ""
                            Dlyvchcode1(15) = ""
                            Dlyvchcode1(16) = ""
                            Dlyvchcode1(17) = ""
                            Dlyvchcode1(18) = ""
                            Dlyvchcode1(19) = ""
                            Dlyvchcode1(20) = ""
                            Dlyvchcode1(21) = ""

                            lvitem = New ListViewItem(Dlyvchcode1)
                            lvitem.ForeColor = Color.Chocolate

                            MastList.Items.Add(lvitem)
                        End If
                        rssr.MoveNext()

                    End While
                End If
                '*********showing the serial Number according to vchtype & vchcode
                RS.MoveNext()
            End While
            ' The single opening row is consumed here, which ends the outer loop.
            opnrs.MoveNext()
        End While

        ' The labels are written only after a full load; an abort jumps past them to the exit.
        Lbl_Header2.Text = "Item Name : " & ReportFilters(0) & ""

        If AppGlobals.Comp_CompanyDateType = benglishdate Then
            Lbl_Header3.Text = "From : " & FormatDate(CDate(ReportFilters(1))) & " To : " & FormatDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If


        ' For "ONE" and "GROUP", the centre label shows the last loaded row's centre name, which
        ' is empty when no rows were loaded. "ALL" and "SELECTED" show the mode word itself.
        If ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Material Centre : " & ReportFilters(3) & ""
        ElseIf ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Material Centre : " & mcname & ""
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Material Centre : " & ReportFilters(3) & ""
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Material Centre : " & mcname & ""
        End If
        ' The opening and closing labels depend on the alternate and sub unit switches. Opening
        ' uses the opening quantities and amount; closing uses the last balances and balval. When
        ' both switches are "N", no branch matches and these two labels are not set here.
        If ReportFilters(9) = "Y" And ReportFilters(10) = "Y" Then
            Lbl_Header5.Text = "Opening Balance :" & FormatValue(CDbl(baqty), 2) & "" & "(" & aunit & ")" & " ," & FormatValue(CDbl(bsqty), 2) & "" & "(" & sunit & ")" & " , Amount : " & FormatValue(CDbl(bfamt), 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & FormatValue(CDbl(Close_aqty), 2) & "" & "(" & aunit & ")" & " ," & FormatValue(CDbl(Close_sqty), 2) & "" & "(" & sunit & ")" & " , Amount : " & FormatValue(CDbl(balval), 2) & ""
        ElseIf ReportFilters(9) = "Y" And ReportFilters(10) = "N" Then
            Lbl_Header5.Text = "Opening Balance :" & FormatValue(CDbl(baqty), 2) & "" & "(" & aunit & ")" & "  , Amount : " & FormatValue(CDbl(bfamt), 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & FormatValue(CDbl(Close_aqty), 2) & "" & "(" & aunit & ")" & " , Amount : " & FormatValue(CDbl(balval), 2) & ""
        ElseIf ReportFilters(9) = "N" And ReportFilters(10) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & FormatValue(CDbl(bsqty), 2) & "" & "(" & sunit & ")" & " , Amount : " & FormatValue(CDbl(bfamt), 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & FormatValue(CDbl(Close_sqty), 2) & "" & "(" & sunit & ")" & " , Amount : " & FormatValue(CDbl(balval), 2) & ""
        ElseIf ReportFilters(9) = "Y" And ReportFilters(10) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & FormatValue(CDbl(baqty), 2) & "" & "(" & aunit & ")" & " ," & FormatValue(CDbl(bsqty), 2) & "" & "(" & sunit & ")" & " , Amount : " & FormatValue(CDbl(bfamt), 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & FormatValue(CDbl(Close_aqty), 2) & "" & "(" & aunit & ")" & " ," & FormatValue(CDbl(Close_sqty), 2) & "" & "(" & sunit & ")" & " , Amount : " & FormatValue(CDbl(balval), 2) & ""
        ElseIf ReportFilters(10) = "N" And ReportFilters(9) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & FormatValue(CDbl(baqty), 2) & "" & "(" & aunit & ")" & " , Amount : " & FormatValue(CDbl(bfamt), 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & FormatValue(CDbl(Close_aqty), 2) & "" & "(" & aunit & ")" & " , Amount : " & FormatValue(CDbl(balval), 2) & ""
        ElseIf ReportFilters(9) = "N" And ReportFilters(10) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & FormatValue(CDbl(bsqty), 2) & "" & "(" & sunit & ")" & " , Amount : " & FormatValue(CDbl(bfamt), 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & FormatValue(CDbl(Close_sqty), 2) & "" & "(" & sunit & ")" & " , Amount : " & FormatValue(CDbl(balval), 2) & ""
        End If

        ' CaluculateTotal receives the list and the footer array, and its result replaces the
        ' ByRef array, so the caller gets the returned totals.
        Throw_Total_Footer = CaluculateTotal(MastList, Throw_Total_Footer)
' Common exit for normal completion, abort and the early refresh exit. It ends the list update,
' sets tmpentercnt and reportAbort to True, hides the progress bar and lets pending UI messages
' run.
leave1:
        MastList.EndUpdate()


        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
