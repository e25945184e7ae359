' Builds a grouped closing-stock report into a ListView in two passes. The first pass walks item
' groups from master1 and runs one wide query per group. Its correlated subqueries total opening
' stock, period movements and amounts for each item, and each item becomes one row in the scratch
' table ReportLoadData. The second pass sums that table by item name and parent code, writes each
' result as a ListView row and accumulates per-column totals into the footer array. The
' by-reference ReportReload flag and the shared AppGlobals.reportAbort flag decide whether a run
' happens or stops early.
Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters is read by position. Index 0 picks the item scope (ALL or GROUP) and 1 holds
    ''' the group name. Index 2 picks the material-center mode (ONE, ALL, GROUP, SELECTED), with 3
    ''' and 4 as its group and single names. Indexes 5 and 6 are the from and to dates, 7 = "Y" adds
    ''' amount columns, 8 is the parent code every listed item must have, and 9 = "Y" keeps
    ''' zero-closing rows. Throw_Total_Footer is indexed by column position and returns the running
    ''' totals.
    ''' </summary>
    Public Sub loadClosingStockGroupedDetail1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim ReportSql As String

        ' Cell texts for one ListView row, indexed by the same column position k that indexes
        ' Throw_Total_Footer.
        Dim Report_Col(100) As String
        Dim lvi As System.Windows.Forms.ListViewItem

        Dim opnqty As Double
        Dim opnamt As Double
        Dim qtyin As Double
        Dim amtin As Double
        Dim qtyout As Double
        Dim amtout As Double
        Dim clqty As Double
        Dim clamt As Double
        Dim costinrate As Double
        Dim k As Double
        Dim itemcode As String
        Dim itemname As String
        Dim rowCounter As Boolean
        Dim Closingvalue As Double
        Dim opnval1 As Double
        Dim opnval2 As Double
        Dim opnval3 As Double
        Dim clval1 As Double
        Dim clval2 As Double
        Dim clval3 As Double
        Dim costamt As Double
        Dim openamt As Double
        Dim closingrate As Double
        Dim opningrate As Double
        Dim SqlItemName As String


        ' With refresh checked, a call made while ReportReload is already True does no work: it
        ' raises the abort flags, hides the progress bar and jumps to the shared exit. Otherwise
        ' ReportReload is set True, so the next call with refresh checked takes the early exit
        ' unless the caller resets the flag first.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo label1
        Else
            ReportReload = True
        End If

        LableHading.Text = "Stock Status Grouped Detail"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The header texts assigned further down come after this call, so they take precedence
        ' over any text it puts on those labels.
        Call FillReportData(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        k = 0
        rowCounter = False
        ' Column order here fixes the meaning of each index k in the fill loop. With filter 7 =
        ' "Y" the nine columns are name, opening qty, opening amount, qty in, amount in, qty out,
        ' amount out, closing qty and closing amount. Without it only the five quantity columns
        ' remain, at indexes 0 to 4.
        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Opn. Qty.", 90, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Opn. Amt", 90, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Qty. In", 70, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Amt. In", 70, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Qty. Out", 90, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Amt. Out", 90, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Cl. Qty.", 90, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Cl. Amt.", 90, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call IniReportLoadData("ClosingStockGroupedDetail1", MastList)

        opnqty = 0
        opnamt = 0
        qtyin = 0
        amtin = 0
        qtyout = 0
        amtout = 0
        clqty = 0
        clamt = 0
        costinrate = 0
        Closingvalue = 0
        opnval1 = 0
        opnval2 = 0
        opnval3 = 0
        clval1 = 0
        clval2 = 0
        clval3 = 0
        costamt = 0
        openamt = 0
        itemname = ""
        closingrate = 0
        opningrate = 0
        itemcode = ""

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim FirstPurchaseRate As Double

        FirstPurchaseRate = -999999999999

        ' This text is always replaced by one of the two branches below, which format the same
        ' filter 5 and 6 dates either with the alternate-calendar formatter or as dd-MM-yyyy.
        Lbl_Header2.Text = "From : " & ReportFilters(5) & " To : " & ReportFilters(6)

        If AppGlobals.Comp_CompanyDateType = AltDateType Then
            Lbl_Header2.Text = "From : " & FormatAltDate(CDate(ReportFilters(5))) & " To : " & FormatAltDate(CDate(ReportFilters(6)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If

        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Group : All Groups"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        End If

        ' The four tests are separate Ifs, but the values are distinct, so at most one matches; an
        ' unknown mode leaves Lbl_Header5 as it was.
        If ReportFilters(2) = "ONE" Then
            Lbl_Header5.Text = "Material Center : " & ReportFilters(4)
        End If
        If ReportFilters(2) = "ALL" Then
            Lbl_Header5.Text = "All MC"
        End If
        If ReportFilters(2) = "GROUP" Then
            Lbl_Header5.Text = "Material Center Group : " & ReportFilters(3)
        End If
        If ReportFilters(2) = "SELECTED" Then
            Lbl_Header5.Text = "Selected MC"
        End If

        ' The to-date is the date at which ItemCostingValue values stock further down; it is taken
        ' from the ArrayList element by implicit conversion.
        Dim TmpClosingDate As DateTime
        TmpClosingDate = ReportFilters(6)


        Dim Rs_ReportLoadData As New ADODB.Recordset
        ' Outer row source. ALL takes every item group with parentgrp 0 (mastertype 5). GROUP
        ' takes the group whose name equals filter 1, with single quotes doubled so the name can
        ' sit inside a SQL literal; for example, Men's Wear becomes Men''s Wear.
        If ReportFilters(0) = "ALL" Then
            SqlItemName = " select code , name from master1 where mastertype=5 and parentgrp=0  "
        ElseIf ReportFilters(0) = "GROUP" Then
            SqlItemName = " select code , name from master1 where mastertype=5 and name ='" & Replace(Convert.ToString(ReportFilters(1)), "'", "''") & "'"
        End If

        ' tmpParentCode is a SQL fragment appended to every subquery of the per-item query. It
        ' restricts both opening rows and transactions to the chosen material centers through
        ' mastercode2; ALL leaves it empty, so no restriction applies.
        Dim tmpParentCode As String = ""
        If ReportFilters(2) = "ALL" Then
            tmpParentCode = ""
        ElseIf ReportFilters(2) = "GROUP" Then
            ' GROUP matches centers whose parent is among the codes returned by GetMasterCodes;
            ' the literal -1 is concatenated directly after that text inside the IN list.
            tmpParentCode = "  and mastercode2 in (select code from master1 where parentgrp in (" & GetMasterCodes(ReportFilters(3)) & "-1))"
        ElseIf ReportFilters(2) = "ONE" Then
            ' ONE resolves the center name in filter 4 to its code with master type 11. SELECTED
            ' inserts AppGlobals.TempSelectedMC verbatim, so that value must already be a
            ' comma-separated code list for the IN clause to parse.
            tmpParentCode = " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(4)), 11, 0) & ")"
        ElseIf ReportFilters(2) = "SELECTED" Then
            tmpParentCode = "   and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
        End If

        Dim Rs_SelectedMaterials As New ADODB.Recordset
        Rs_SelectedMaterials = QueryExecutor.RunSqlQueryReturn(SqlItemName, 1)
        Dim tmpTranAND As String = ""
        ' ProgressCounter is not local to this method. It counts outer rows from 1 and is
        ' incremented after use, so the bar reaches 100 on the last group.
        ProgressCounter = 1

        Dim Select_Col As String
        ' Every transaction subquery gets this clause, which keeps only vouchers whose tran1
        ' header has a non-zero v40.
        Select_Col = " and vchcode in (select vchcode from tran1 where v40 <> 0) "

        If Rs_SelectedMaterials.EOF = False Then itemcode = Rs_SelectedMaterials.Fields("code").Value

        ' One pass per item group. The abort flag is checked once per group, so a stop request
        ' takes effect between groups, not partway through one.
        While Rs_SelectedMaterials.EOF = False
            If AppGlobals.reportAbort = True Then
                GoTo label1
            End If
            ' For example, with 4 groups the bar shows 25, 50, 75 and then 100.
            PrgressBar.Value = CInt(ProgressCounter / Rs_SelectedMaterials.RecordCount * 100)
            ProgressCounter += 1

            ' Returns one row per item (mastertype 6, b18 = -1). Every column after the identity
            ' fields is a correlated subquery keyed on master1.code. Each transaction subquery
            ' also carries Select_Col, tmpParentCode and the inclusive date range from filters 5
            ' and 6. A subquery with no matching rows yields NULL, which the reading code turns
            ' into 0.
            SqlItemName = "   select t5 as hsncode,code,name as itemname,parentgrp,(select m.name from master1 as m where m.code= master1.parentgrp ) as ParentGrp1,"
            ' Opening figures come from masteropnitem: v1, v2 and v3 are totalled as three stock
            ' measures and v4 as the opening value. All four are filtered by material center but
            ' not by date.
            SqlItemName = SqlItemName & " (select sum(v1) from masteropnitem where mastercode1 = master1.code  " & tmpParentCode & ") as MainOpeningStock ,"
            SqlItemName = SqlItemName & " (select sum(v2) from masteropnitem where mastercode1 = master1.code " & tmpParentCode & " ) as AltOpeningStock ,"
            SqlItemName = SqlItemName & " (select sum(v3) from masteropnitem where mastercode1 = master1.code " & tmpParentCode & " ) as SubOpeningStock ,"
            SqlItemName = SqlItemName & " (select sum(v4) from masteropnitem where mastercode1 = master1.code " & tmpParentCode & " ) as OpeningValue ,"

            ' Quantity in is purchaseqty (types 2 and 4) plus the positive v145 rows of types 5
            ' and 8. Quantity out is saleqty (types 9 and 11) plus the negative v145 rows of types
            ' 5 and 8, so types 5 and 8 are split by sign.
            SqlItemName = SqlItemName & " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(2,4) " & Select_Col & tmpParentCode & " and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & " ) as purchaseqty, "
            SqlItemName = SqlItemName & " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v145>0  " & Select_Col & tmpParentCode & " and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & " ) as purchaseqty1,"
            SqlItemName = SqlItemName & " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(9,11) " & Select_Col & tmpParentCode & " and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "   ) as saleqty, "
            SqlItemName = SqlItemName & " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v145<0 " & Select_Col & tmpParentCode & "  and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & " ) as saleqty1, "

            ' First movement set: totals of v145, v146 and v147 for trantype 1 over types 2, 10, 9
            ' and 3, excluding AdjRecType 25 and 8. Each measure is later added to its opening
            ' figure to give closing stock.
            SqlItemName = SqlItemName & " (select sum(v145) from tran2 where mastercode1 = master1.code and trantype=1 " & Select_Col & tmpParentCode & "  and "
            SqlItemName = SqlItemName & " vchtype  in (2,10,9,3) and AdjRecType not in (25,8)  and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "  ) as MainTranStock ,"
            SqlItemName = SqlItemName & " (select sum(v146) from tran2 where mastercode1 = master1.code and trantype=1 " & Select_Col & tmpParentCode & "  and "
            SqlItemName = SqlItemName & " vchtype  in (2,10,9,3) and AdjRecType not in (25,8)  and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "  ) as AltTranStock ,"
            SqlItemName = SqlItemName & " (select sum(v147) from tran2 where mastercode1 = master1.code and trantype=1 " & Select_Col & tmpParentCode & "  and  "
            SqlItemName = SqlItemName & " vchtype  in (2,10,9,3) and AdjRecType not in (25,8) and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "  ) as SubTranStock ,"

            ' Second movement set, over types 11, 4, 8, 5, 6, 7, 40, 41 and 35. The reader adds it
            ' to the first set, so a voucher type listed in neither set never changes the closing
            ' quantity.
            SqlItemName = SqlItemName & " (select sum(v145) from tran2 where mastercode1 = master1.code and trantype=1 " & Select_Col & tmpParentCode & "  "
            SqlItemName = SqlItemName & " and  vchtype  in (11,4,8,5,6,7,40,41,35)   and  dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "  ) as MainTranStock1 ,"
            SqlItemName = SqlItemName & " (select sum(v146) from tran2 where mastercode1 = master1.code and trantype=1 " & Select_Col & tmpParentCode & "  and "
            SqlItemName = SqlItemName & " vchtype  in (11,4,8,5,6,7,40,41,35)  and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "  ) as AltTranStock1 ,"
            SqlItemName = SqlItemName & " (select sum(v147) from tran2 where mastercode1 = master1.code and trantype=1 " & Select_Col & tmpParentCode & "  and  "
            SqlItemName = SqlItemName & " vchtype  in (11,4,8,5,6,7,40,41,35) and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & " ) as SubTranStock1, "

            ' Value columns total v151. inamt and outamt cover every voucher type outside the
            ' excluded list, split by the sign of v145, and outamt also drops the listed series
            ' codes. inamt1 and outamt1 add types 2 and 9 back under the AdjRecType exclusion,
            ' because the first list leaves them out.
            SqlItemName = SqlItemName & "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code " & Select_Col & tmpParentCode & "  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and [type]<>4  and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "  ) as inamt,"
            SqlItemName = SqlItemName & " (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code " & Select_Col & tmpParentCode & " and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4 and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "   ) as inamt1,"
            SqlItemName = SqlItemName & " (select sum(v151) from tran2 where v145<0 and mastercode1=master1.code " & Select_Col & tmpParentCode & " and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and   SeriesCode not in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  and [type]<>4  and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "  ) as outamt,"
            SqlItemName = SqlItemName & "  (select sum(v151) from tran2 where v145<0 and mastercode1=master1.code " & Select_Col & tmpParentCode & " and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4  and dated >=  " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "     and dated <=  " & funSqlDate(CDate(ReportFilters(6)), 0, False) & "  ) as outamt1,"

            SqlItemName = SqlItemName & "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code " & Select_Col & tmpParentCode & " and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and  SeriesCode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  and [type]<>4  and dated < " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "    ) as Opninamt,"
            SqlItemName = SqlItemName & "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code " & Select_Col & tmpParentCode & " and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4  and dated < " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "   ) as Opninamt1,"
            SqlItemName = SqlItemName & " (select sum(v151*-1) from tran2 where v145<0 and mastercode1=master1.code " & Select_Col & tmpParentCode & " and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and   SeriesCode not in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and [type]<>4  and dated < " & funSqlDate(CDate(ReportFilters(5)), 0, False) & "   ) as Opnoutamt"

            ' Items must sit directly under the parent code in filter 8. In GROUP mode the current
            ' outer group's code is added as a second condition on the same parentgrp column.
            SqlItemName = SqlItemName & " from master1  where mastertype=6 and  b18=-1 and parentgrp= " & ReportFilters(8) & ""

            If ReportFilters(0) = "ALL" Then
                SqlItemName = SqlItemName & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                SqlItemName = SqlItemName & " and parentgrp = " & Rs_SelectedMaterials.Fields("code").Value & ""
            End If

            SqlItemName = SqlItemName & " order by name"

            ' The item query goes through RunSqlQueryReturn. The delete, the inserts and the final
            ' aggregation go through the Tmp methods, so the scratch table is used only through
            ' those.
            Rs_ReportLoadData = QueryExecutor.RunSqlQueryReturn(SqlItemName, 1)
            QueryExecutor.RunTmpSqlQueryExecute("delete from ReportLoadData", 1)

            ' One pass per item. Every accumulator is zeroed first, because qtyin, qtyout, amtin,
            ' amtout and the clval sums are built with += and would otherwise carry the previous
            ' item's totals.
            Do While Rs_ReportLoadData.EOF = False
                k = 0
                opnqty = 0
                opnamt = 0
                qtyin = 0
                amtin = 0
                qtyout = 0
                amtout = 0
                clqty = 0
                clamt = 0
                costinrate = 0
                opnval1 = 0
                opnval2 = 0
                opnval3 = 0
                clval1 = 0
                clval2 = 0
                clval3 = 0
                closingrate = 0
                costamt = 0
                openamt = 0
                Closingvalue = 0
                itemname = ""
                rowCounter = False

                ' A NULL aggregate leaves its variable at the 0 set above; the checks are needed
                ' because converting DBNull to Double throws.
                If Not IsDBNull(Rs_ReportLoadData.Fields("MainOpeningStock").Value) Then
                    opnval1 = Rs_ReportLoadData.Fields("MainOpeningStock").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("AltOpeningStock").Value) Then
                    opnval2 = Rs_ReportLoadData.Fields("AltOpeningStock").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("SubOpeningStock").Value) Then
                    opnval3 = Rs_ReportLoadData.Fields("SubOpeningStock").Value
                End If

                If Not IsDBNull(Rs_ReportLoadData.Fields("MainTranStock").Value) Then
                    clval1 = Rs_ReportLoadData.Fields("MainTranStock").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("AltTranStock").Value) Then
                    clval2 = Rs_ReportLoadData.Fields("AltTranStock").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("SubTranStock").Value) Then
                    clval3 = Rs_ReportLoadData.Fields("SubTranStock").Value
                End If

                ' The second movement set is added to the first to give the whole period movement
                ' per measure. For example, 40 from the first set and -25 from the second give
                ' clval1 = 15.
                If Not IsDBNull(Rs_ReportLoadData.Fields("MainTranStock1").Value) Then
                    clval1 += Rs_ReportLoadData.Fields("MainTranStock1").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("AltTranStock1").Value) Then
                    clval2 += Rs_ReportLoadData.Fields("AltTranStock1").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("SubTranStock1").Value) Then
                    clval3 += Rs_ReportLoadData.Fields("SubTranStock1").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("purchaseqty").Value) Then
                    qtyin += Rs_ReportLoadData.Fields("purchaseqty").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("purchaseqty1").Value) Then
                    qtyin += Rs_ReportLoadData.Fields("purchaseqty1").Value
                End If
                ' Multiplying by -1 turns negative v145 totals into a positive outflow. For
                ' example, saleqty -10 and saleqty1 -2 give qtyout 12.
                If Not IsDBNull(Rs_ReportLoadData.Fields("saleqty").Value) Then
                    qtyout += Rs_ReportLoadData.Fields("saleqty").Value * -1
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("saleqty1").Value) Then
                    qtyout += Rs_ReportLoadData.Fields("saleqty1").Value * -1
                End If

                If Not IsDBNull(Rs_ReportLoadData.Fields("inamt").Value) Then
                    amtin += Rs_ReportLoadData.Fields("inamt").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("inamt1").Value) Then
                    amtin += Rs_ReportLoadData.Fields("inamt1").Value
                End If
                ' Out amounts are added as summed, with no sign change, unlike the out quantities
                ' above.
                If Not IsDBNull(Rs_ReportLoadData.Fields("outamt").Value) Then
                    amtout += Rs_ReportLoadData.Fields("outamt").Value
                End If
                If Not IsDBNull(Rs_ReportLoadData.Fields("outamt1").Value) Then
                    amtout += Rs_ReportLoadData.Fields("outamt1").Value
                End If
                ' Closingvalue holds the masteropnitem v4 opening value. It is stored as V11,
                ' which the aggregation reads back as opnamt.
                If Not IsDBNull(Rs_ReportLoadData.Fields("OpeningValue").Value) Then
                    Closingvalue = Rs_ReportLoadData.Fields("OpeningValue").Value
                End If
                ' Despite their names, opnqty, clqty and costamt here are closing figures for the
                ' three measures: opening plus period movement. For example, opnval1 100 and
                ' clval1 -30 give opnqty 70. They feed only the rate divisions below; the stored
                ' row keeps the opening and movement parts separately.
                opnqty = opnval1 + clval1
                clqty = opnval2 + clval2
                costamt = opnval3 + clval3
                openamt = 0
                clamt = 0
                ' Amount work runs only when amount columns are shown. openamt sums
                ' MasterData.ItemCostingValue for this item across every master type 11 record
                ' with b1 = -1, valued at the to-date.
                If ReportFilters(7) = "Y" Then
                    SqlItemName = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                    Dim Rs_Col As New ADODB.Recordset
                    Rs_Col = QueryExecutor.RunSqlQueryReturn(SqlItemName, 1)
                    openamt = 0
                    clamt = 0
                    If Rs_Col.RecordCount > 0 Then
                        While Rs_Col.EOF = False
                            openamt = openamt + MasterData.ItemCostingValue(CLng(Rs_ReportLoadData.Fields("code").Value), CLng(Rs_Col.Fields("code").Value), TmpClosingDate)
                            Rs_Col.MoveNext()
                        End While
                    End If

                    ' The empty Then makes each division run only when the divisor is non-zero, so
                    ' a zero quantity leaves its rate at 0 instead of dividing by zero.
                    If opnqty = 0 Then Else opnamt = openamt / opnqty
                    If clqty = 0 Then Else closingrate = openamt / clqty
                    If costamt = 0 Then Else costinrate = openamt / costamt

                    ' A negative rate is flipped positive and rounded to the item price decimals,
                    ' while a non-negative rate keeps full precision. For example, openamt 500
                    ' over opnqty -50 gives -10, which is stored as 10.
                    If opnamt < 0 Then
                        opnamt = Numberdecimal(opnamt * -1, InventorySettings.ItemPriceDecimal)
                    End If
                    If closingrate < 0 Then
                        closingrate = Numberdecimal(closingrate * -1, InventorySettings.ItemPriceDecimal)
                    End If
                    If costinrate < 0 Then
                        costinrate = Numberdecimal(costinrate * -1, InventorySettings.ItemPriceDecimal)
                    End If
                End If

                ' The keys are the ReportLoadData column names. V1 to V3 hold opening stock, V4 to
                ' V6 movement, V7 and V8 quantity in and out, V9 and V10 amounts in and out, V11
                ' the opening value and V12 the costing amount. T1 to T4 hold the HSN code, item
                ' name, parent name and parent code, passed through encodetext.
                Dim ReportRow As New List(Of keyvaluepair)
                ReportRow.Add(New keyvaluepair("V1", opnval1))
                ReportRow.Add(New keyvaluepair("V2", opnval2))
                ReportRow.Add(New keyvaluepair("V3", opnval3))
                ReportRow.Add(New keyvaluepair("V4", clval1))
                ReportRow.Add(New keyvaluepair("V5", clval2))
                ReportRow.Add(New keyvaluepair("V6", clval3))
                ReportRow.Add(New keyvaluepair("V7", qtyin))
                ReportRow.Add(New keyvaluepair("V8", qtyout))
                ReportRow.Add(New keyvaluepair("V9", amtin))
                ReportRow.Add(New keyvaluepair("V10", amtout))
                ReportRow.Add(New keyvaluepair("V11", Closingvalue))
                ReportRow.Add(New keyvaluepair("V12", openamt))

                ReportRow.Add(New keyvaluepair("T1", encodetext(Rs_ReportLoadData.Fields("hsncode").Value)))
                ReportRow.Add(New keyvaluepair("T2", encodetext(Rs_ReportLoadData.Fields("itemname").Value)))
                ReportRow.Add(New keyvaluepair("T3", encodetext(Rs_ReportLoadData.Fields("ParentGrp1").Value)))
                ReportRow.Add(New keyvaluepair("T4", encodetext(Rs_ReportLoadData.Fields("parentgrp").Value)))

                SqlItemName = ""
                ' The INSERT is built in two passes over the same list, keys first and values
                ' second, so list order pairs each column with its value. With the 16 entries
                ' above it reads INSERT INTO ReportLoadData (V1,...,T4) values (...).
                SqlItemName = " INSERT INTO ReportLoadData ("
                For i As Integer = 0 To ReportRow.Count - 1
                    Dim pp As keyvaluepair = ReportRow(i)
                    If i > 0 Then SqlItemName += ","
                    SqlItemName += pp.key
                    pp = Nothing
                Next
                SqlItemName += ") values ( "
                For i As Integer = 0 To ReportRow.Count - 1
                    Dim pp As keyvaluepair = ReportRow(i)
                    If i > 0 Then SqlItemName += ","
                    SqlItemName += pp.value
                    pp = Nothing
                Next
                SqlItemName += " )"

                QueryExecutor.RunTmpSqlQueryExecute(SqlItemName, 1)

                Rs_ReportLoadData.MoveNext()
            Loop
            Rs_SelectedMaterials.MoveNext()
        End While

        ' Second pass: sums the scratch rows by item name and parent code. The aliases reuse local
        ' names with other meanings: opnqty is V1 (opening stock), clqty is V4 (first-measure
        ' movement), opnamt is V11 (opening value) and costingamt is V12. Closing quantity is
        ' therefore formed later as opnqty + clqty.
        SqlItemName = "select t2 as itemname, t4 as parentgrp,sum(v1 ) as opnqty, sum(v11) as opnamt, sum(v7) as qtyin, sum(v9 )as amtin, sum(v8) as qtyout,"
        SqlItemName = SqlItemName & "sum(v10) as amtout, sum(v4) as clqty,sum(v12) as costingamt from reportloaddata group by t2,t4 "
        Rs_ReportLoadData = QueryExecutor.RunTmpSqlQueryReturn(SqlItemName, 1)

        ' Entries 0 to 13 are blanked for each row, so a NULL amount leaves its cell empty instead
        ' of showing the previous row's text.
        While Rs_ReportLoadData.EOF = False
            Report_Col(0) = ""
            Report_Col(1) = ""
            Report_Col(2) = ""
            Report_Col(3) = ""
            Report_Col(4) = ""
            Report_Col(5) = ""
            Report_Col(6) = ""
            Report_Col(7) = ""
            Report_Col(8) = ""
            Report_Col(9) = ""
            Report_Col(10) = ""
            Report_Col(11) = ""
            Report_Col(12) = ""
            Report_Col(13) = ""

            ' Filter 9 = "Y" lists every item. Otherwise rows whose closing quantity opnqty +
            ' clqty is exactly 0 are skipped. Both branches build the cells the same way.
            If ReportFilters(9) = "Y" Then
                ' k advances once per column actually added to the header, so Report_Col(k) and
                ' Throw_Total_Footer(k) always refer to the matching column. Amount slots are
                ' skipped entirely when filter 7 is not "Y".
                k = 0
                If Not IsDBNull(Rs_ReportLoadData.Fields("itemname").Value) Then
                    Report_Col(k) = Rs_ReportLoadData.Fields("itemname").Value
                End If
                k = k + 1
                Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("opnqty").Value, 2)
                ' A blank footer slot is seeded with 0, and the total is re-rounded to 2 places
                ' after each addition. For example, "" becomes 0, then 0 + 12.5 = 12.5, then 12.5
                ' + 7.25 = 19.75.
                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("opnqty").Value), 2)
                k = k + 1

                If ReportFilters(7) = "Y" Then
                    ' A NULL amount leaves the cell blank and the footer untouched, but k still
                    ' advances so later columns stay aligned.
                    If Not IsDBNull(Rs_ReportLoadData.Fields("opnamt").Value) Then
                        Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("opnamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("opnamt").Value), 2)
                    End If
                    k = k + 1
                End If

                If Not IsDBNull(Rs_ReportLoadData.Fields("qtyin").Value) Then
                    Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("qtyin").Value, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("qtyin").Value), 2)
                End If
                k = k + 1

                If ReportFilters(7) = "Y" Then
                    If Not IsDBNull(Rs_ReportLoadData.Fields("amtin").Value) Then
                        Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("amtin").Value, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("amtin").Value), 2)
                    End If
                    k = k + 1
                End If

                If Not IsDBNull(Rs_ReportLoadData.Fields("qtyout").Value) Then
                    Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("qtyout").Value, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("qtyout").Value), 2)
                End If
                k = k + 1

                If ReportFilters(7) = "Y" Then
                    If Not IsDBNull(Rs_ReportLoadData.Fields("amtout").Value) Then
                        Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("amtout").Value, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("amtout").Value), 2)
                    End If
                    k = k + 1
                End If
                ' Closing quantity is opening V1 plus movement V4; for example, opnqty 70 and
                ' clqty -20 show 50.
                Report_Col(k) = Numberdecimal((Rs_ReportLoadData.Fields("opnqty").Value + Rs_ReportLoadData.Fields("clqty").Value), 2)
                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("opnqty").Value + Rs_ReportLoadData.Fields("clqty").Value), 2)
                k = k + 1

                If ReportFilters(7) = "Y" Then
                    ' When closing quantity is negative, the costing amount is shown with its sign
                    ' flipped and rounded to the currency decimals. The footer adds the displayed
                    ' cell rather than the raw field, so the flip is included in the total. For
                    ' example, costingamt -250 with closing -5 shows and adds 250.
                    If (Rs_ReportLoadData.Fields("opnqty").Value + Rs_ReportLoadData.Fields("clqty").Value) < 0 Then
                        Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("costingamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Report_Col(k)), DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("costingamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Report_Col(k)), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    k = k + 1
                End If

                lvi = New ListViewItem(Report_Col)
                ' The Tag packs a drill-down request into one semicolon-separated string: report
                ' key, item name, filters 2 to 6, fixed flags, filter 7 and more fixed flags, with
                ' a trailing semicolon. Only the ONE and ALL material-center modes set a Tag, so
                ' GROUP and SELECTED rows have none.
                If ReportFilters(2) = "ONE" Then
                    lvi.Tag = "StockLedgerItemWise;" & Rs_ReportLoadData.Fields("itemname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                ElseIf ReportFilters(2) = "ALL" Then
                    lvi.Tag = "StockLedgerItemWise;" & Rs_ReportLoadData.Fields("itemname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                End If
                MastList.Items.Add(lvi)

            Else
                ' Zero-closing items fall into the empty Then and are dropped; every other row is
                ' built the same way as in the branch above.
                If (Rs_ReportLoadData.Fields("opnqty").Value + Rs_ReportLoadData.Fields("clqty").Value) = 0 Then

                Else
                    k = 0
                    If Not IsDBNull(Rs_ReportLoadData.Fields("itemname").Value) Then
                        Report_Col(k) = Rs_ReportLoadData.Fields("itemname").Value
                    End If
                    k = k + 1
                    Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("opnqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("opnqty").Value), 2)
                    k = k + 1

                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(Rs_ReportLoadData.Fields("opnamt").Value) Then
                            Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("opnamt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("opnamt").Value), 2)
                        End If
                        k = k + 1
                    End If

                    If Not IsDBNull(Rs_ReportLoadData.Fields("qtyin").Value) Then
                        Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("qtyin").Value, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("qtyin").Value), 2)
                    End If
                    k = k + 1

                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(Rs_ReportLoadData.Fields("amtin").Value) Then
                            Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("amtin").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("amtin").Value), 2)
                        End If
                        k = k + 1
                    End If

                    If Not IsDBNull(Rs_ReportLoadData.Fields("qtyout").Value) Then
                        Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("qtyout").Value, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("qtyout").Value), 2)
                    End If
                    k = k + 1

                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(Rs_ReportLoadData.Fields("amtout").Value) Then
                            Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("amtout").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("amtout").Value), 2)
                        End If
                        k = k + 1
                    End If

                    Report_Col(k) = Numberdecimal((Rs_ReportLoadData.Fields("opnqty").Value + Rs_ReportLoadData.Fields("clqty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Rs_ReportLoadData.Fields("opnqty").Value + Rs_ReportLoadData.Fields("clqty").Value), 2)
                    k = k + 1

                    If ReportFilters(7) = "Y" Then
                        If (Rs_ReportLoadData.Fields("opnqty").Value + Rs_ReportLoadData.Fields("clqty").Value) < 0 Then
                            Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("costingamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Report_Col(k)), DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            Report_Col(k) = Numberdecimal(Rs_ReportLoadData.Fields("costingamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = Numberdecimal(CDbl(Throw_Total_Footer(k)) + CDbl(Report_Col(k)), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        k = k + 1
                    End If

                    lvi = New ListViewItem(Report_Col)
                    If ReportFilters(2) = "ONE" Then
                        lvi.Tag = "StockLedgerItemWise;" & Rs_ReportLoadData.Fields("itemname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    ElseIf ReportFilters(2) = "ALL" Then
                        lvi.Tag = "StockLedgerItemWise;" & Rs_ReportLoadData.Fields("itemname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    End If
                    MastList.Items.Add(lvi)
                End If
            End If
            Rs_ReportLoadData.MoveNext()
        End While


' Shared exit for the early refresh exit, an abort between groups and normal completion. Every
' path leaves tmpentercnt and reportAbort True and hides the progress bar, so reportAbort stays
' True after a full run.
label1:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
