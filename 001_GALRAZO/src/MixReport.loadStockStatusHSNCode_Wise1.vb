' Builds the HSN-code-wise stock status report in a ListView for one HSN code and one date range.
' Each stock item with that code is read once, with its opening, movement, in, out and amount
' figures computed by correlated subqueries. Each item's figures are then written as one row into
' the temporary ReportLoadData table. That table is grouped by HSN code and item name and read
' back to fill the list, while running column totals build up in the caller's footer array. A
' single filter flag decides whether amount columns appear, and it must be applied the same way
' when building the columns and when filling the cells.
Imports ADODB
Imports System.Data.SQLite

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is the Y flag that
    ''' adds the amount columns, and 3 is the HSN code matched against t5. Throw_Total_Footer is
    ''' indexed by list column position and is added to here, not reset, so each entry must be blank
    ''' or numeric text on entry. ReportReload is set to True on a normal run, so a later call with
    ''' RefreshReport checked skips the rebuild.
    ''' </summary>
    Sub loadStockStatusHSNCode_Wise1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
      ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
      ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
      ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const CmpDateIND As String = CompanyDateTypeAD
        Dim i As Long
        ' When refresh is checked and a load has already happened, the current list is kept: the
        ' flags are set and control jumps straight to the shared exit without touching the columns
        ' or the data.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpEnterCnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo EndReport
        Else
            ReportReload = True
        End If
        ' Build Column Header and Footer Here
        LableHading.Text = "Stock Status(HSN Code Wise)"
        ' Both items and columns are cleared because the column set changes with the amount flag;
        ' columns left over from an earlier run would shift every cell.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The footer array is handed to SetLabelValue before any row is added, and the totals
        ' below build on whatever it leaves there.
        SetLabelValue(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim AddTotalOfColumn As Double = 0
        ' Column order here fixes the cell indexes used in the fill loop. Without amounts the
        ' layout is name, opening qty, qty in, qty out and closing qty (indexes 0 to 4). With the
        ' Y flag each quantity is followed by its amount, giving indexes 0 to 8.
        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Opn. Qty.", 90, HorizontalAlignment.Right)
        If ReportFilters(2) = "Y" Then
            MastList.Columns.Add("Opn. Amt", 90, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Qty. In", 70, HorizontalAlignment.Right)
        If ReportFilters(2) = "Y" Then
            MastList.Columns.Add("Amt. In", 70, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Qty. Out", 90, HorizontalAlignment.Right)
        If ReportFilters(2) = "Y" Then
            MastList.Columns.Add("Amt. Out", 90, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Cl. Qty.", 90, HorizontalAlignment.Right)
        If ReportFilters(2) = "Y" Then
            MastList.Columns.Add("Cl. Amt.", 90, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' This is called only after every column has been added, so it sees the final layout for
        ' this report key.
        SetListColumnProperty("StockStatusHSNCode_Wise1", MastList)
        ' Holds one row's cell texts. Only the first 14 slots are blanked per row, which covers
        ' the nine columns used at most.
        Dim LIText(100) As String
        Dim LI As ListViewItem
        Dim MainOpnQty As Double = 0
        Dim AltOpnQty As Double = 0
        Dim SubOpnQty As Double = 0
        Dim MainClsQty As Double = 0
        Dim AltClsQty As Double = 0
        Dim SubClsQty As Double = 0
        Dim MainInQty As Double = 0
        Dim AltInQty As Double = 0
        Dim SubInQty As Double = 0
        Dim InAmt As Double = 0
        Dim OutQty As Double = 0
        Dim OutAmt As Double = 0
        Dim AvgClsRate As Double = 0
        Dim AvgClsRateAlt As Double = 0
        Dim AvgClsRateSub As Double = 0
        Dim COAmt As Double = 0
        Dim ClCOAmt As Double = 0
        Dim ClsCOAmt As Double = 0
        Dim ItemHSNCode As String = ""
        Dim ItemGst As String = ""
        Dim OpnCostingValue As Double = 0
        Dim PurchaseClsQty As Double = 0
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The range label uses FormatDateControl when the company date type matches the constant
        ' above. Otherwise both dates go through CDate and are shown as day-month-year.
        If AppGlobals.Comp_CompanyDateType = CmpDateIND Then
            Lbl_Header2.Text = "From : " & FormatDateControl(ReportFilters(0)) & " To : " & FormatDateControl(ReportFilters(1))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        Lbl_Header3.Text = "HSN Code : " & ReportFilters(3) & ""
        ' The closing date is also the cut-off passed to ItemCostingValue for every item.
        Dim TillDate As Date = ReportFilters(1)
        ' Every figure is a correlated subquery on tran2 keyed by mastercode1 = master1.code, so
        ' each item row gets its own sums. A subquery with no matching rows yields NULL, which is
        ' why every field read below is guarded by IsDBNull.
        Dim SSRpt As String = "   select t5 as hsncode,code,name as itemname,(select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
        SSRpt = SSRpt + " (select sum(v1) from masteropnitem where mastercode1 = master1.code  ) as MainOpeningStock ,"
        SSRpt = SSRpt + " (select sum(v2) from masteropnitem where mastercode1 = master1.code  ) as AltOpeningStock ,"
        SSRpt = SSRpt + " (select sum(v3) from masteropnitem where mastercode1 = master1.code  ) as SubOpeningStock ,"
        SSRpt = SSRpt + " (select sum(v4) from masteropnitem where mastercode1 = master1.code  ) as OpeningValue ,"
        ' The in-range subqueries bound dated at both ends with the literals from
        ' GetDateQueryString using >= and <=, so both the from date and the to date are included.
        SSRpt = SSRpt + "  (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(2,4)  and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & " ) as purchaseqty, "
        ' The purchase and sale pairs split vchtype 5 and 8 by the sign of v145. Positive rows go
        ' to purchaseqty1 and negative rows go to saleqty1, so no row is counted in both.
        SSRpt = SSRpt + "  (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v145>0  and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & " ) as purchaseqty1,"
        SSRpt = SSRpt + " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(9,11) and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "   ) as saleqty, "
        SSRpt = SSRpt + " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v145<0   and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & " ) as saleqty1, "
        ' MainTranStock and MainTranStock1 sum v145 over two separate vchtype lists, both limited
        ' to trantype 1. The loop adds the two into one net movement. The Alt and Sub columns do
        ' the same for v146 and v147.
        SSRpt = SSRpt + " (select sum(v145) from tran2 where mastercode1 = master1.code and trantype=1   and "
        SSRpt = SSRpt + " vchtype  in (2,10,9,3) and AdjRecType not in (25,8)  and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "  ) as MainTranStock ,"
        SSRpt = SSRpt + " (select sum(v146) from tran2 where mastercode1 = master1.code and trantype=1   and "
        SSRpt = SSRpt + " vchtype  in (2,10,9,3) and AdjRecType not in (25,8)  and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "  ) as AltTranStock ,"
        SSRpt = SSRpt + " (select sum(v147) from tran2 where mastercode1 = master1.code and trantype=1   and  "
        SSRpt = SSRpt + " vchtype  in (2,10,9,3) and AdjRecType not in (25,8) and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "  ) as SubTranStock ,"
        SSRpt = SSRpt + " (select sum(v145) from tran2 where mastercode1 = master1.code and trantype=1   "
        SSRpt = SSRpt + " and  vchtype  in (11,4,8,5,6,7,40,41,35)   and  dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "  ) as MainTranStock1 ,"
        SSRpt = SSRpt + " (select sum(v146) from tran2 where mastercode1 = master1.code and trantype=1   and "
        SSRpt = SSRpt + " vchtype  in (11,4,8,5,6,7,40,41,35)  and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "  ) as AltTranStock1 ,"
        SSRpt = SSRpt + " (select sum(v147) from tran2 where mastercode1 = master1.code and trantype=1   and  "
        SSRpt = SSRpt + " vchtype  in (11,4,8,5,6,7,40,41,35) and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & " ) as SubTranStock1, "
        ' inamt excludes vchtype 2 and 9 while inamt1 takes exactly those two with the AdjRecType
        ' filter, so the two sums cover separate rows and are simply added in the loop. outamt and
        ' outamt1 follow the same split for negative v145.
        SSRpt = SSRpt + "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and [type]<>4  and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "  ) as inamt,"
        SSRpt = SSRpt + " (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4 and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "   ) as inamt1,"
        SSRpt = SSRpt + " (select sum(v151) from tran2 where v145<0 and mastercode1=master1.code  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and   SeriesCode not in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  and [type]<>4  and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "  ) as outamt,"
        SSRpt = SSRpt + "  (select sum(v151) from tran2 where v145<0 and mastercode1=master1.code  and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4  and dated >=  " & GetDateQueryString(ReportFilters(0), 0, False) & "     and dated <=  " & GetDateQueryString(ReportFilters(1), 0, False) & "  ) as outamt1,"
        SSRpt = SSRpt + "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and  SeriesCode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  and [type]<>4  and dated < " & GetDateQueryString(ReportFilters(0), 0, False) & "    ) as Opninamt,"
        SSRpt = SSRpt + "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4  and dated < " & GetDateQueryString(ReportFilters(0), 0, False) & "   ) as Opninamt1,"
        SSRpt = SSRpt + " (select sum(v151*-1) from tran2 where v145<0 and mastercode1=master1.code  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and   SeriesCode not in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and [type]<>4  and dated < " & GetDateQueryString(ReportFilters(0), 0, False) & "   ) as Opnoutamt"
        ' Single quotes in the HSN code are doubled so the value stays inside its string literal;
        ' for example, a code AB'1 becomes 'AB''1'.
        SSRpt = SSRpt + " from master1  where mastertype=6 and  b18=-1 and t5= '" & Replace(CStr(ReportFilters(3)), "'", "''") & "'"
        SSRpt = SSRpt + " order by t5"
        Dim rsSSRpt As New ADODB.Recordset
        rsSSRpt = AppGlobals.QueryExecutor.RunSqlQueryReturn(SSRpt, 1)
        i = 1
        ' ReportLoadData is emptied before the loop, so the grouping query below sees only rows
        ' staged in this run.
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("delete from ReportLoadData", 1)
        While (Not rsSSRpt.EOF)
            ' The loop stops at the next record once reportAbort is True. Because the exit label
            ' leaves it True, it must be False on entry for any item to be processed.
            If AppGlobals.reportAbort = True Then GoTo EndReport

            ' i starts at 1 and is raised after use, so with 4 items the bar shows 25, 50, 75 and
            ' 100.
            PrgressBar.Value = (i / rsSSRpt.RecordCount) * 100
            i = i + 1
            ' Every accumulator is reset per item, since several of them are built by adding more
            ' than one field.
            AddTotalOfColumn = 0
            MainOpnQty = 0
            AltOpnQty = 0
            SubOpnQty = 0
            MainClsQty = 0
            AltClsQty = 0
            SubClsQty = 0
            MainInQty = 0
            AltInQty = 0
            SubInQty = 0
            AvgClsRate = 0
            AvgClsRateAlt = 0
            AvgClsRateSub = 0
            ClsCOAmt = 0
            ClCOAmt = 0
            PurchaseClsQty = 0
            OutQty = 0
            InAmt = 0
            OutAmt = 0
            ItemHSNCode = ""
            OpnCostingValue = 0
            ItemGst = ""
            ' Opening quantities are the summed masteropnitem rows for the item; an item with no
            ' such rows keeps 0.
            If Not IsDBNull(rsSSRpt.Fields("MainOpeningStock").Value) Then MainOpnQty = rsSSRpt.Fields("MainOpeningStock").Value
            If Not IsDBNull(rsSSRpt.Fields("AltOpeningStock").Value) Then AltOpnQty = rsSSRpt.Fields("AltOpeningStock").Value
            If Not IsDBNull(rsSSRpt.Fields("SubOpeningStock").Value) Then SubOpnQty = rsSSRpt.Fields("SubOpeningStock").Value


            ' The net movement starts from the first vchtype list and then adds the second; if
            ' both are NULL it stays 0.
            If Not IsDBNull(rsSSRpt.Fields("MainTranStock").Value) Then MainClsQty = rsSSRpt.Fields("MainTranStock").Value
            If Not IsDBNull(rsSSRpt.Fields("AltTranStock").Value) Then AltClsQty = rsSSRpt.Fields("AltTranStock").Value
            If Not IsDBNull(rsSSRpt.Fields("SubTranStock").Value) Then SubClsQty = rsSSRpt.Fields("SubTranStock").Value

            If Not IsDBNull(rsSSRpt.Fields("MainTranStock1").Value) Then MainClsQty = MainClsQty + rsSSRpt.Fields("MainTranStock1").Value
            If Not IsDBNull(rsSSRpt.Fields("AltTranStock1").Value) Then AltClsQty = AltClsQty + rsSSRpt.Fields("AltTranStock1").Value
            If Not IsDBNull(rsSSRpt.Fields("SubTranStock1").Value) Then SubClsQty = SubClsQty + rsSSRpt.Fields("SubTranStock1").Value

            ' For example, purchaseqty 20 and purchaseqty1 3 give PurchaseClsQty 23, which is
            ' staged as V7 and shown as Qty. In.
            If Not IsDBNull(rsSSRpt.Fields("purchaseqty").Value) Then PurchaseClsQty = PurchaseClsQty + rsSSRpt.Fields("purchaseqty").Value
            If Not IsDBNull(rsSSRpt.Fields("purchaseqty1").Value) Then PurchaseClsQty = PurchaseClsQty + rsSSRpt.Fields("purchaseqty1").Value

            ' Sale sums are negated so Qty. Out shows as positive: saleqty -5 and saleqty1 -2 give
            ' OutQty 7.
            If Not IsDBNull(rsSSRpt.Fields("saleqty").Value) Then OutQty = OutQty + (rsSSRpt.Fields("saleqty").Value * -1)
            If Not IsDBNull(rsSSRpt.Fields("saleqty1").Value) Then OutQty = OutQty + (rsSSRpt.Fields("saleqty1").Value * -1)

            If Not IsDBNull(rsSSRpt.Fields("inamt").Value) Then InAmt = InAmt + rsSSRpt.Fields("inamt").Value
            If Not IsDBNull(rsSSRpt.Fields("inamt1").Value) Then InAmt = InAmt + rsSSRpt.Fields("inamt1").Value


            ' Out amounts are added as returned, without the sign change applied to OutQty.
            If Not IsDBNull(rsSSRpt.Fields("outamt").Value) Then OutAmt = OutAmt + rsSSRpt.Fields("outamt").Value
            If Not IsDBNull(rsSSRpt.Fields("outamt1").Value) Then OutAmt = OutAmt + rsSSRpt.Fields("outamt1").Value
            If Not IsDBNull(rsSSRpt.Fields("OpeningValue").Value) Then OpnCostingValue = rsSSRpt.Fields("OpeningValue").Value
            If Not IsDBNull(rsSSRpt.Fields("hsncode").Value) Then ItemHSNCode = rsSSRpt.Fields("hsncode").Value


            MainInQty = MainOpnQty + MainClsQty
            AltInQty = AltOpnQty + AltClsQty
            SubInQty = SubOpnQty + SubClsQty
            ClsCOAmt = 0
            ClCOAmt = 0
            ' Costing is computed only when amounts are shown, so V12 is staged as 0 otherwise.
            If ReportFilters(2) = "Y" Then
                Dim MainCost As String = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                Dim rsMainCost As New ADODB.Recordset
                rsMainCost = AppGlobals.QueryExecutor.RunSqlQueryReturn(MainCost, 1)
                ClsCOAmt = 0
                ClCOAmt = 0
                If rsMainCost.RecordCount > 0 Then
                    While (Not rsMainCost.EOF)
                        ' The closing cost is the sum of ItemCostingValue for this item against
                        ' each code returned by the cost query, up to TillDate. With no such codes
                        ' it stays 0.
                        ClsCOAmt = ClsCOAmt + AppGlobals.MasterData.ItemCostingValue(rsSSRpt.Fields("code").Value, rsMainCost.Fields("code").Value, TillDate)
                        rsMainCost.MoveNext()
                    End While
                End If
                If MainInQty <> 0 Then AvgClsRate = ClsCOAmt / MainInQty
                If AltInQty <> 0 Then AvgClsRateAlt = ClsCOAmt / AltInQty
                If SubInQty <> 0 Then AvgClsRateSub = ClsCOAmt / SubInQty
                If AvgClsRate < 0 Then AvgClsRate = TruncateDecimal(AvgClsRate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                If AvgClsRateAlt < 0 Then AvgClsRateAlt = TruncateDecimal(AvgClsRateAlt * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                If AvgClsRateSub < 0 Then AvgClsRateSub = TruncateDecimal(AvgClsRateSub * -1, AppGlobals.InventorySettings.ItemPriceDecimal)

            End If
            ' Each TagDateClass pairs a ReportLoadData column name with its value. The two loops
            ' below emit names and values from this same list in the same order, so adding a pair
            ' here keeps the INSERT columns and values aligned. V4 holds the net movement, not a
            ' closing quantity; the closing figure is formed later as V1 + V4.
            Dim LineValue As New List(Of TagDateClass)
            LineValue.Add(New TagDateClass("V1", MainOpnQty))
            LineValue.Add(New TagDateClass("V2", AltOpnQty))
            LineValue.Add(New TagDateClass("V3", SubOpnQty))

            LineValue.Add(New TagDateClass("V4", MainClsQty))
            LineValue.Add(New TagDateClass("V5", AltClsQty))
            LineValue.Add(New TagDateClass("V6", SubClsQty))

            LineValue.Add(New TagDateClass("V7", PurchaseClsQty))
            LineValue.Add(New TagDateClass("V8", OutQty))

            LineValue.Add(New TagDateClass("V9", InAmt))
            LineValue.Add(New TagDateClass("V10", OutAmt))
            LineValue.Add(New TagDateClass("V11", OpnCostingValue))
            LineValue.Add(New TagDateClass("V12", ClsCOAmt))

            ' Text values go through SqlEscapeString because FieldValue is joined directly into
            ' the INSERT text.
            LineValue.Add(New TagDateClass("T1", SqlEscapeString(ItemHSNCode)))
            LineValue.Add(New TagDateClass("T2", SqlEscapeString(rsSSRpt.Fields("itemname").Value)))
            SSRpt = ""
            ' Produces text of the form INSERT INTO ReportLoadData (V1,...,T2) values ( ... ),
            ' with a comma before every entry except the first.
            SSRpt = " INSERT INTO ReportLoadData ("
            For cnt As Integer = 0 To LineValue.Count - 1
                Dim LI1 As TagDateClass = LineValue(cnt)
                If cnt > 0 Then
                    SSRpt = SSRpt + ","
                End If
                SSRpt = SSRpt + LI1.FieldName
                LI1 = Nothing
            Next
            SSRpt = SSRpt + ") values ( "
            For cnt As Integer = 0 To LineValue.Count - 1
                Dim LI1 As TagDateClass = LineValue(cnt)
                If cnt > 0 Then
                    SSRpt = SSRpt + ","
                End If
                SSRpt = SSRpt + LI1.FieldValue
                LI1 = Nothing
            Next
            SSRpt = SSRpt + " )"
            AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(SSRpt, 1)
            rsSSRpt.MoveNext()
        End While
        ' Rows are grouped by HSN code and item name and sorted by name. Each item was inserted
        ' once, so a group normally holds one row, but items sharing a name are merged. The
        ' aliases map back to the staged columns: opnqty V1, opnamt V11, qtyin V7, amtin V9,
        ' qtyout V8, amtout V10, clqty V4, costingamt V12.
        SSRpt = "select t1 as hsncode, sum(v1 ) as opnqty, sum(v11) as opnamt, sum(v7) as qtyin, sum(v9 )as amtin, sum(v8) as qtyout,"
        SSRpt = SSRpt + "sum(v10) as amtout, sum(v4) as clqty,sum(v12) as costingamt,t2 as itemname from reportloaddata group by t1,t2  order by t2"

        ' This query goes through the same temporary-query path as the delete and the inserts, so
        ' it reads the rows just staged.
        rsSSRpt = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(SSRpt, 1)
        While (Not rsSSRpt.EOF)
            LIText(0) = ""
            LIText(1) = ""
            LIText(2) = ""
            LIText(3) = ""
            LIText(4) = ""
            LIText(5) = ""
            LIText(6) = ""
            LIText(7) = ""
            LIText(8) = ""
            LIText(9) = ""
            LIText(10) = ""
            LIText(11) = ""
            LIText(12) = ""
            LIText(13) = ""
            AddTotalOfColumn = 0
            ' AddTotalOfColumn walks the cell index in step with the column layout. Every amount
            ' step taken or skipped here must match the columns added at the top.
            If Not IsDBNull(rsSSRpt.Fields("itemname").Value) Then LIText(AddTotalOfColumn) = rsSSRpt.Fields("itemname").Value

            AddTotalOfColumn = AddTotalOfColumn + 1
            LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("opnqty").Value, 2)
            ' A blank footer slot is set to 0 first because CDbl on an empty string throws an
            ' InvalidCastException.
            If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                Throw_Total_Footer(AddTotalOfColumn) = 0
            End If
            Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(rsSSRpt.Fields("opnqty").Value), 2)
            AddTotalOfColumn = AddTotalOfColumn + 1
            ' When an amount field is NULL the cell stays blank, but the index still advances so
            ' later cells stay in their columns.
            If ReportFilters(2) = "Y" Then
                If Not IsDBNull(rsSSRpt.Fields("opnamt").Value) Then
                    LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("opnamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                        Throw_Total_Footer(AddTotalOfColumn) = 0
                    End If
                    Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(rsSSRpt.Fields("opnamt").Value), 2)
                End If
                AddTotalOfColumn = AddTotalOfColumn + 1
            End If

            If Not IsDBNull(rsSSRpt.Fields("qtyin").Value) Then
                LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("qtyin").Value, 2)
                If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                    Throw_Total_Footer(AddTotalOfColumn) = 0
                End If
                Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(rsSSRpt.Fields("qtyin").Value), 2)
            End If
            AddTotalOfColumn = AddTotalOfColumn + 1
            If ReportFilters(2) = "Y" Then
                If Not IsDBNull(rsSSRpt.Fields("amtin").Value) Then
                    LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("amtin").Value, 2)
                    If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                        Throw_Total_Footer(AddTotalOfColumn) = 0
                    End If
                    Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(rsSSRpt.Fields("amtin").Value), 2)
                End If
                AddTotalOfColumn = AddTotalOfColumn + 1
            End If
            If Not IsDBNull(rsSSRpt.Fields("qtyout").Value) Then
                LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("qtyout").Value, 2)
                If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                    Throw_Total_Footer(AddTotalOfColumn) = 0
                End If
                Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(rsSSRpt.Fields("qtyout").Value), 2)
            End If
            AddTotalOfColumn = AddTotalOfColumn + 1
            If ReportFilters(2) = "Y" Then
                If Not IsDBNull(rsSSRpt.Fields("amtout").Value) Then
                    LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("amtout").Value, 2)
                    If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                        Throw_Total_Footer(AddTotalOfColumn) = 0
                    End If
                    Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(rsSSRpt.Fields("amtout").Value), 2)
                End If
                AddTotalOfColumn = AddTotalOfColumn + 1
            End If
            ' The closing quantity is opening plus net movement: opnqty 10 and clqty -3 show 7.
            LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("opnqty").Value + rsSSRpt.Fields("clqty").Value, 2)
            If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                Throw_Total_Footer(AddTotalOfColumn) = 0
            End If
            Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(rsSSRpt.Fields("opnqty").Value + rsSSRpt.Fields("clqty").Value), 2)
            AddTotalOfColumn = AddTotalOfColumn + 1
            If ReportFilters(2) = "Y" Then
                ' The sign of this row's closing quantity decides whether the costing amount is
                ' flipped. The footer adds the truncated text just shown, not the raw field, so
                ' the total always equals the sum of the visible cells.
                If rsSSRpt.Fields("opnqty").Value + rsSSRpt.Fields("clqty").Value < 0 Then
                    ' For example, a costingamt of 150 with a closing quantity of -2 shows -150;
                    ' with a closing quantity of 0 or more it shows 150. Amounts here use the
                    ' currency decimal setting, while the other cells use 2 places.
                    LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("costingamt").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                        Throw_Total_Footer(AddTotalOfColumn) = 0
                    End If
                    Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(LIText(AddTotalOfColumn)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    LIText(AddTotalOfColumn) = TruncateDecimal(rsSSRpt.Fields("costingamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(AddTotalOfColumn))) = 0 Then
                        Throw_Total_Footer(AddTotalOfColumn) = 0
                    End If
                    Throw_Total_Footer(AddTotalOfColumn) = TruncateDecimal(CDbl(Throw_Total_Footer(AddTotalOfColumn)) + CDbl(LIText(AddTotalOfColumn)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                AddTotalOfColumn = AddTotalOfColumn + 1
            End If
            ' The whole LIText array is passed: its first element becomes the item text and the
            ' rest become subitems.
            LI = New ListViewItem(LIText)
            'A Name of Report; B Master 1 ; C Master Type ; D Dated 1; E Dated 2; F Name  G Master Code From; H Master Code To; I Under Group Code ; J With Detail; K Closing Stock; L Only Stock Item; M Only Outstanding;
            'N Item Code From; O Item Code To ; P Item Group From ; Q Item Group Current ; R Zero Bal; S Show Monthly ; T Show Opening ; U Stock Location; V District; W Party Alias; X Master1(User); y Master2 ; Z MasterType
            LI.Tag = "StockLedgerItemWise" & ";" & rsSSRpt.Fields("itemname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(2) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(LI)
            rsSSRpt.MoveNext()
        End While

' Reached on normal completion, on abort and on the refresh skip. It always leaves reportAbort
' True and hides the bar, and DoEvents lets the form repaint before the method returns.
EndReport:
        AppGlobals.tmpEnterCnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
