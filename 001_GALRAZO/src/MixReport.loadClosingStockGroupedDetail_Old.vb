' Builds a grouped stock status report in a ListView: one row per parent item group with opening
' quantity, quantity in, quantity out and closing quantity, plus matching amounts when
' ReportFilters item 7 is "Y". The method works in three stages. It reads the group rows, runs one
' wide per-item query for each group and writes each item's sums into the ReportLoadData work
' table. It then sums that table by group and builds the list rows. Column totals build up in the
' caller's Throw_Total_Footer array, at the same index as each column, and AppGlobals.reportAbort
' is polled in the group loop and set on every exit.
Partial Public Class MixReport

#Region "Closing Stock Grouped"
    Sub loadClosingStockGroupedDetail_Old(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const CompType_DateType As String = CompanyDateTypeAD
        Dim I As Long
        Dim ItemSetting As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim RsTemp As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor

        ' When the refresh box is checked and ReportReload is already True, nothing is rebuilt and
        ' control jumps straight to the shared cleanup at ReportEnd. Otherwise ReportReload is set
        ' to True. Because it is ByRef, the caller keeps that value, so a later call made with the
        ' box checked will skip the rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo ReportEnd
        Else
            ReportReload = True

        End If
        Dim TempSql, TempSql1 As String
        Dim TempRs As ADODB.Recordset
        Dim ItemRs As ADODB.Recordset
        Dim ItemClosingRecord As ADODB.Recordset
        Dim item As System.Windows.Forms.ListViewItem
        Dim TempClosingDate As Date
        ' The list is emptied of both items and columns, because the column set below depends on
        ' the amount option and differs from run to run.
        LableHading.Text = "Stock Status Grouped Detail"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Lbl_Header2, Lbl_Header4 and Lbl_Header5 are assigned again further down, so anything
        ' this call puts in those three labels is replaced.
        Call LoadHeadingData(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim X As Double
        Dim TempMasterFlag As Boolean
        X = 0
        TempMasterFlag = False
        ' The column order fixes the index layout that every data row and footer total uses later.
        ' With amounts off (item 7 not "Y") there are five columns: 0 group, 1 opening qty, 2 qty
        ' in, 3 qty out, 4 closing qty. With amounts on there are nine, and each amount column
        ' sits right after its quantity column, giving indexes 0 to 8.
        MastList.Columns.Add("Group Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Opn. Qty.", 90, HorizontalAlignment.Right)
        If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Opn. Amt", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. In", 70, HorizontalAlignment.Right)
        If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Amt. In", 70, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Out", 90, HorizontalAlignment.Right)
        If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Amt. Out", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Cl. Qty.", 90, HorizontalAlignment.Right)
        If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Cl. Amt.", 90, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called only after all columns exist, with the report key that names this layout.
        Call SetListViewColumnArray("ClosingStockGroupedDetail", MastList)


        ' One buffer is reused for every list row. Only indexes 0 to 13 are blanked per row, which
        ' covers the nine columns used at most.
        Dim ArrItem(100) As String
        ' The Alt and Sub variants hold the same figures in the item's second and third units,
        ' read from the v2/v3 and v146/v147 columns.
        Dim Opn_Qty, Opn_QtyAlt, Opn_QtySub, Opn_Amt, In_Qty, In_QtyAlt, In_QtySub, Out_Qty, Out_QtyAlt, Out_QtySub As Double
        Dim Qty_Cl, QtyAlt_Cl, QtySub_Cl, Amt_Cl As Double
        Dim Qty_In, Qty_Out, Amt_In, Amt_Out As Double
        Dim OpnMasterCode As String
        Dim ParentName As String
        Dim OpeningValue As Double
        Dim InwardValue As Double
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Companies whose date type equals CompanyDateTypeAD get FormatDateEntery. All others get
        ' a fixed dd-MM-yyyy format. Item 5 is the period start and item 6 the period end.
        If AppGlobals.Comp_CompanyDateType = CompType_DateType Then
            Lbl_Header2.Text = "From : " & FormatDateEntery(CDate(ReportFilters.Item(5))) & " To : " & FormatDateEntery(CDate(ReportFilters.Item(6)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
        End If

        ' ReportFilters layout used throughout: 0 is the group scope ("ALL" or "GROUP") and 1 the
        ' group name. Item 2 is the material-centre scope ("ALL", "ONE", "GROUP" or "SELECTED"), 3
        ' the centre group and 4 the single centre. Items 5 and 6 are the dates, 7 is the "Y"
        ' amount switch and 8 is the "Y" non-zero filter.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "Group : All Groups"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(1)
        End If

        If ReportFilters.Item(2) = "ONE" Then
            Lbl_Header5.Text = "Material Center : " & ReportFilters.Item(4)
        End If

        If ReportFilters.Item(2) = "ALL" Then
            Lbl_Header5.Text = "All MC"
        End If

        If ReportFilters.Item(2) = "GROUP" Then
            Lbl_Header5.Text = "Material Center Group : " & ReportFilters.Item(3)
        End If

        If ReportFilters.Item(2) = "SELECTED" Then
            Lbl_Header5.Text = "Selected MC"
        End If

        ' Costing values further down are taken as at the period end date.
        TempClosingDate = CDate(ReportFilters.Item(6))


        ItemRs = New ADODB.Recordset
        ' "ALL" selects every top-level group (parentgrp=0) of master type 5, while "GROUP"
        ' selects the one group with the given name, with single quotes doubled so the name stays
        ' a valid SQL literal. Item 0 must be one of these two values, or TempSql is left unset
        ' when the query runs.
        If ReportFilters.Item(0) = "ALL" Then
            TempSql = " select code , name from master1 where mastertype=5 and parentgrp=0  "
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            TempSql = " select code , name from master1 where mastertype=5 and name ='" & Replace(ReportFilters.Item(1), "'", "''") & "'"
        End If

        Dim MasterName, OpnMasterName As String
        Dim RefCode As Long
        MasterName = ""
        OpnMasterName = ""
        ' Two SQL fragments restrict the report to material centres. MasterName is appended inside
        ' every masteropnitem and tran2 subquery and filters on mastercode2. OpnMasterName is used
        ' only in the costing query and filters master1 rows directly. For "ALL" both stay empty,
        ' so no centre restriction applies.
        If ReportFilters.Item(2) = "ALL" Then
            MasterName = ""
            OpnMasterName = ""
        ElseIf ReportFilters.Item(2) = "GROUP" Then
            ' -1 is appended as the last element of each IN list after the codes from
            ' GetQryFilterString.
            MasterName = "  and mastercode2 in (select code from master1 where parentgrp in (" & GetQryFilterString(ReportFilters.Item(3)) & "-1))"
            OpnMasterName = " and parentgrp in ( " & GetQryFilterString(ReportFilters.Item(3)) & "-1) "
        ElseIf ReportFilters.Item(2) = "ONE" Then
            ' RefCode is reset to 0 before each name lookup. The same centre name is resolved
            ' twice, once for each fragment.
            RefCode = 0
            MasterName = " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, RefCode) & ") "
            RefCode = 0
            OpnMasterName = " and code = " & MasterData.MasterName2Code(ReportFilters.Item(4), 11, RefCode)
        ElseIf ReportFilters.Item(2) = "SELECTED" Then
            ' AppGlobals.TempSelectedMC is spliced in as the IN list as it stands, so it must
            ' already hold a comma-separated list of centre codes.
            MasterName = "   and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
            OpnMasterName = " and code in (" & AppGlobals.TempSelectedMC & ") "
        End If

        TempRs = New ADODB.Recordset
        TempRs = RsTemp.RunSqlQueryReturn(TempSql, CommandTypeValues.adCmdText)
        TempSql1 = ""
        I = 1

        ' The code of the first group row is read before any EOF check, so the group query has to
        ' return a row. This value only restricts the item query in "GROUP" mode, where exactly
        ' that one group is expected.
        OpnMasterCode = TempRs.Fields("code").Value
        Dim vchcodeFilter As String
        ' Every tran2 subquery below counts only rows whose voucher has a non-zero v40 in tran1.
        vchcodeFilter = " and vchcode in (select vchcode from tran1 where v40 <> 0) "
        While TempRs.EOF = False
            ' Checked once per group. An abort jumps to the same cleanup used at normal
            ' completion, so rows already added to the list stay in it.
            If AppGlobals.reportAbort = True Then GoTo ReportEnd
            PrgressBar.Value = (I / TempRs.RecordCount) * 100
            I = I + 1

            ' One row is returned per item, and every figure comes from a correlated subquery
            ' against the current master1 row. Opening stock and value come from masteropnitem v1
            ' to v4. Period movements come from tran2 v145 to v147 (quantities) and v151 (amounts)
            ' between the two dates inclusive. The Opn*amt columns sum amounts dated before the
            ' period start.
            TempSql = "   select t5 as hsncode,code,name as itemname,parentgrp,(select m.name from master1 as m where m.code= master1.parentgrp ) as ParentGrp1,"
            TempSql = TempSql & " (select sum(v1) from masteropnitem where mastercode1 = master1.code " & MasterName & " ) as MainOpeningStock ,"
            TempSql = TempSql & " (select sum(v2) from masteropnitem where mastercode1 = master1.code  " & MasterName & ") as AltOpeningStock ,"
            TempSql = TempSql & " (select sum(v3) from masteropnitem where mastercode1 = master1.code " & MasterName & " ) as SubOpeningStock ,"
            TempSql = TempSql & " (select sum(v4) from masteropnitem where mastercode1 = master1.code  " & MasterName & " ) as OpeningValue ,"
            ' purchaseqty and purchaseqty1 together form the "Qty. In" figure. The second covers
            ' voucher types 5 and 8 and takes only positive v145 rows from them.
            TempSql = TempSql & "  (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(2,4)  " & vchcodeFilter & MasterName & " and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & " ) as purchaseqty, "
            TempSql = TempSql & "  (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v145>0  " & vchcodeFilter & MasterName & " and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & " ) as purchaseqty1,"
            ' saleqty and saleqty1 form "Qty. Out". saleqty1 takes only negative v145 rows of
            ' voucher types 5 and 8, so those same types add to the in side when positive and to
            ' the out side when negative.
            TempSql = TempSql & " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(9,11)  " & vchcodeFilter & MasterName & " and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "   ) as saleqty, "
            TempSql = TempSql & " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(5,8)  " & vchcodeFilter & MasterName & " and v145<0   and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & " ) as saleqty1, "
            ' MainTranStock and MainTranStock1 cover two lists of voucher types with trantype=1.
            ' Their sum becomes the item's net movement, which later drives the closing quantity.
            TempSql = TempSql & " (select sum(v145) from tran2 where mastercode1 = master1.code and trantype=1   " & vchcodeFilter & MasterName & " and "
            TempSql = TempSql & " vchtype  in (2,10,9,3) and AdjRecType not in (25,8,10)  and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "  ) as MainTranStock ,"
            TempSql = TempSql & " (select sum(v146) from tran2 where mastercode1 = master1.code and trantype=1  " & vchcodeFilter & MasterName & "  and "
            TempSql = TempSql & " vchtype  in (2,10,9,3) and AdjRecType not in (25,8,10)  and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "  ) as AltTranStock ,"
            TempSql = TempSql & " (select sum(v147) from tran2 where mastercode1 = master1.code and trantype=1    " & vchcodeFilter & MasterName & " and  "
            TempSql = TempSql & " vchtype  in (2,10,9,3) and AdjRecType not in (25,8,10) and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "  ) as SubTranStock ,"
            TempSql = TempSql & " (select sum(v145) from tran2 where mastercode1 = master1.code  " & vchcodeFilter & MasterName & " and trantype=1   "
            TempSql = TempSql & " and  vchtype  in (11,4,8,5,6,7,40,41,35)   and  dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "  ) as MainTranStock1 ,"
            TempSql = TempSql & " (select sum(v146) from tran2 where mastercode1 = master1.code and trantype=1   " & vchcodeFilter & MasterName & " and "
            TempSql = TempSql & " vchtype  in (11,4,8,5,6,7,40,41,35)  and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "  ) as AltTranStock1 ,"
            TempSql = TempSql & " (select sum(v147) from tran2 where mastercode1 = master1.code and trantype=1  " & vchcodeFilter & MasterName & "  and  "
            TempSql = TempSql & " vchtype  in (11,4,8,5,6,7,40,41,35) and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & " ) as SubTranStock1, "
            ' Inward amounts are the v151 values on positive-quantity rows. The main sum excludes
            ' a list of voucher types, and inamt1 adds back types 2 and 9 with their own
            ' adjrectype exclusions. Outward amounts (outamt, outamt1) repeat this split on
            ' negative-quantity rows and also leave out a list of series codes.
            TempSql = TempSql & "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  " & vchcodeFilter & MasterName & " and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and [type]<>4  and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "  ) as inamt,"
            TempSql = TempSql & " (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  " & vchcodeFilter & MasterName & " and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4 and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "   ) as inamt1,"
            TempSql = TempSql & " (select sum(v151) from tran2 where v145<0 and mastercode1=master1.code  " & vchcodeFilter & MasterName & " and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and   SeriesCode not in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  and [type]<>4  and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "  ) as outamt,"
            TempSql = TempSql & "  (select sum(v151) from tran2 where v145<0 and mastercode1=master1.code  " & vchcodeFilter & MasterName & " and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4  and dated >=  " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "     and dated <=  " & GetAcDate(CDate(ReportFilters.Item(6)), 0, False) & "  ) as outamt1,"
            TempSql = TempSql & "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  " & vchcodeFilter & MasterName & " and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and  SeriesCode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  and [type]<>4  and dated < " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "    ) as Opninamt,"
            TempSql = TempSql & "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  " & vchcodeFilter & MasterName & " and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4  and dated < " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "   ) as Opninamt1,"
            TempSql = TempSql & " (select sum(v151*-1) from tran2 where v145<0 and mastercode1=master1.code  " & vchcodeFilter & MasterName & " and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and   SeriesCode not in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and [type]<>4  and dated < " & GetAcDate(CDate(ReportFilters.Item(5)), 0, False) & "   ) as Opnoutamt"
            ' Items are master type 6 rows with b18 = -1. In "GROUP" mode the list is also limited
            ' to direct children of the selected group.
            TempSql = TempSql & " from master1  where mastertype=6 and  b18=-1 "
            If ReportFilters.Item(0) = "ALL" Then
                TempSql = TempSql & ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                TempSql = TempSql & " and  parentgrp = " & OpnMasterCode & ""
            End If
            TempSql = TempSql & " order by name"

            ItemRs = RsTemp.RunSqlQueryReturn(TempSql, CommandTypeValues.adCmdText)

            ' The work table is cleared at the top of each group iteration. When the group loop
            ' ends, it therefore holds only the items inserted during the last iteration.
            RsTemp.RunTmpSqlQueryExecute("delete from ReportLoadData", CommandTypeValues.adCmdText)
            While ItemRs.EOF = False
                ' Every accumulator is reset per item, because the additions below build on these
                ' values and would otherwise carry over from the previous item.
                X = 0
                Opn_Qty = 0
                Opn_QtyAlt = 0
                Opn_QtySub = 0
                Opn_Amt = 0
                In_Qty = 0
                In_QtyAlt = 0
                In_QtySub = 0
                Out_Qty = 0
                Out_QtyAlt = 0
                Out_QtySub = 0
                Qty_Cl = 0
                QtyAlt_Cl = 0
                QtySub_Cl = 0
                Amt_Cl = 0
                Qty_In = 0
                Qty_Out = 0
                Amt_In = 0
                Amt_Out = 0
                OpeningValue = 0
                ParentName = ""
                TempMasterFlag = False
                ' A SUM over no matching rows returns NULL, so each field is read only when it is
                ' not DBNull, and a missing figure counts as zero.
                If Not IsDBNull(ItemRs.Fields("MainOpeningStock").Value) Then Opn_Qty = ItemRs.Fields("MainOpeningStock").Value
                If Not IsDBNull(ItemRs.Fields("AltOpeningStock").Value) Then Opn_QtyAlt = ItemRs.Fields("AltOpeningStock").Value
                If Not IsDBNull(ItemRs.Fields("SubOpeningStock").Value) Then Opn_QtySub = ItemRs.Fields("SubOpeningStock").Value
                If Not IsDBNull(ItemRs.Fields("MainTranStock").Value) Then In_Qty = ItemRs.Fields("MainTranStock").Value
                If Not IsDBNull(ItemRs.Fields("AltTranStock").Value) Then In_QtyAlt = ItemRs.Fields("AltTranStock").Value
                If Not IsDBNull(ItemRs.Fields("SubTranStock").Value) Then In_QtySub = ItemRs.Fields("SubTranStock").Value
                ' The two movement groups are added together. For example, MainTranStock 50 plus
                ' MainTranStock1 -20 gives a net In_Qty of 30.
                If Not IsDBNull(ItemRs.Fields("MainTranStock1").Value) Then In_Qty = In_Qty + ItemRs.Fields("MainTranStock1").Value
                If Not IsDBNull(ItemRs.Fields("AltTranStock1").Value) Then In_QtyAlt = In_QtyAlt + ItemRs.Fields("AltTranStock1").Value
                If Not IsDBNull(ItemRs.Fields("SubTranStock1").Value) Then In_QtySub = In_QtySub + ItemRs.Fields("SubTranStock1").Value
                If Not IsDBNull(ItemRs.Fields("purchaseqty").Value) Then Qty_In = Qty_In + ItemRs.Fields("purchaseqty").Value
                If Not IsDBNull(ItemRs.Fields("purchaseqty1").Value) Then Qty_In = Qty_In + ItemRs.Fields("purchaseqty1").Value
                ' The outward sums come back negative and are negated to show as positive
                ' quantities. For example, saleqty -30 and saleqty1 -5 give Qty_Out 35.
                If Not IsDBNull(ItemRs.Fields("saleqty").Value) Then Qty_Out = Qty_Out + (ItemRs.Fields("saleqty").Value * -1)
                If Not IsDBNull(ItemRs.Fields("saleqty1").Value) Then Qty_Out = Qty_Out + (ItemRs.Fields("saleqty1").Value * -1)
                If Not IsDBNull(ItemRs.Fields("inamt").Value) Then Amt_In = Amt_In + ItemRs.Fields("inamt").Value
                If Not IsDBNull(ItemRs.Fields("inamt1").Value) Then Amt_In = Amt_In + ItemRs.Fields("inamt1").Value
                If Not IsDBNull(ItemRs.Fields("outamt").Value) Then Amt_Out = Amt_Out + ItemRs.Fields("outamt").Value
                If Not IsDBNull(ItemRs.Fields("outamt1").Value) Then Amt_Out = Amt_Out + ItemRs.Fields("outamt1").Value
                If Not IsDBNull(ItemRs.Fields("OpeningValue").Value) Then OpeningValue = ItemRs.Fields("OpeningValue").Value
                ' The closing quantity in each unit is opening stock plus net movement. For
                ' example, 100 opening plus 30 movement gives 130.
                Qty_Cl = Opn_Qty + In_Qty
                QtyAlt_Cl = Opn_QtyAlt + In_QtyAlt
                QtySub_Cl = Opn_QtySub + In_QtySub
                Amt_Cl = 0
                Opn_Amt = 0
                ' With amounts on, the closing value is summed from ItemCostingValue at the period
                ' end over every material-centre code (master type 11, b1=-1) that passes
                ' OpnMasterName. Because of that filter, the centre scope applies here too.
                If ReportFilters.Item(7) = "Y" Then
                    TempSql = "select code from master1 as m where m.mastertype=11 and m.b1=-1 " & OpnMasterName
                    ItemClosingRecord = New ADODB.Recordset
                    ItemClosingRecord = RsTemp.RunSqlQueryReturn(TempSql, CommandTypeValues.adCmdText)
                    Amt_Cl = 0
                    Opn_Amt = 0
                    ' When no centre matches, Amt_Cl stays 0.
                    If ItemClosingRecord.RecordCount > 0 Then
                        While ItemClosingRecord.EOF = False
                            Amt_Cl = Amt_Cl + MasterData.ItemCostingValue(ItemRs.Fields("code").Value, ItemClosingRecord.Fields("code").Value, TempClosingDate)
                            ItemClosingRecord.MoveNext()
                        End While
                    End If
                    ' Each per-unit rate is closing value divided by closing quantity in that
                    ' unit. The division is skipped when the quantity is zero, so the rate stays
                    ' 0. For example, 500 over -20 gives -25, which the lines below turn into 25,
                    ' rounded to the item price decimals.
                    If Qty_Cl <> 0 Then Out_Qty = Amt_Cl / Qty_Cl
                    If QtyAlt_Cl <> 0 Then Out_QtyAlt = Amt_Cl / QtyAlt_Cl
                    If QtySub_Cl <> 0 Then Out_QtySub = Amt_Cl / QtySub_Cl

                    If Out_Qty < 0 Then Out_Qty = FormatA(Out_Qty * -1, ItemSetting.ItemPriceDecimal)
                    If Out_QtyAlt < 0 Then Out_QtyAlt = FormatA(Out_QtyAlt * -1, ItemSetting.ItemPriceDecimal)
                    If Out_QtySub < 0 Then Out_QtySub = FormatA(Out_QtySub * -1, ItemSetting.ItemPriceDecimal)

                End If

                ' Fields V1 to V12 take the numeric figures and T1 to T4 the text ones: HSN code,
                ' item name, parent group name and parent group code. The final aggregation reads
                ' V1, V4, V7 to V12, T3 and T4.
                Dim ListDetails As List(Of ListDet)
                ListDetails = New List(Of ListDet)
                ListDetails.Add(New ListDet("V1", Opn_Qty))
                ListDetails.Add(New ListDet("V2", Opn_QtyAlt))
                ListDetails.Add(New ListDet("V3", Opn_QtySub))
                ListDetails.Add(New ListDet("V4", In_Qty))
                ListDetails.Add(New ListDet("V5", In_QtyAlt))
                ListDetails.Add(New ListDet("V6", In_QtySub))
                ListDetails.Add(New ListDet("V7", Qty_In))
                ListDetails.Add(New ListDet("V8", Qty_Out))
                ListDetails.Add(New ListDet("V9", Amt_In))
                ListDetails.Add(New ListDet("V10", Amt_Out))
                ListDetails.Add(New ListDet("V11", OpeningValue))
                ListDetails.Add(New ListDet("V12", Amt_Cl))
                ListDetails.Add(New ListDet("T1", FixG(ItemRs.Fields("hsncode").Value)))
                ListDetails.Add(New ListDet("T2", FixG(ItemRs.Fields("itemname").Value)))
                ListDetails.Add(New ListDet("T3", FixG(ItemRs.Fields("ParentGrp1").Value)))
                ListDetails.Add(New ListDet("T4", FixG(ItemRs.Fields("parentgrp").Value)))


                TempSql = ""
                ' The column list and the value list are built from the same ListDetails in the
                ' same order, so each value always lands in its own column. The commas are placed
                ' between entries only, never before the first one.
                TempSql = " INSERT INTO ReportLoadData ("
                For II As Integer = 0 To ListDetails.Count - 1
                    Dim LDet As ListDet
                    LDet = ListDetails(II)
                    If II > 0 Then TempSql = TempSql & ","
                    TempSql = TempSql & LDet.FieldName
                    LDet = Nothing
                Next
                TempSql = TempSql & ") values ( "

                For II As Integer = 0 To ListDetails.Count - 1
                    Dim LDet As ListDet
                    LDet = ListDetails(II)
                    If II > 0 Then TempSql = TempSql & ","
                    TempSql = TempSql & LDet.FieldValue
                    LDet = Nothing
                Next
                TempSql = TempSql & " )"
                RsTemp.RunTmpSqlQueryExecute(TempSql, CommandTypeValues.adCmdText)

                ItemRs.MoveNext()
            End While
            TempRs.MoveNext()
        End While

        ' The rows left in ReportLoadData are summed by parent group name and code. V4 is aliased
        ' clqty but holds the net movement, and V12 is the costing amount.
        TempSql = "select t3 as ParentGrp1, t4 as parentgrp,sum(v1 ) as opnqty, sum(v11) as opnamt, sum(v7) as qtyin, sum(v9 )as amtin, sum(v8) as qtyout,"
        TempSql = TempSql & "sum(v10) as amtout, sum(v4) as clqty,sum(v12) as costingamt from reportloaddata group by t3,t4 "
        ItemRs = RsTemp.RunTmpSqlQueryReturn(TempSql, CommandTypeValues.adCmdText)

        While ItemRs.EOF = False
            ArrItem(0) = ""
            ArrItem(1) = ""
            ArrItem(2) = ""
            ArrItem(3) = ""
            ArrItem(4) = ""
            ArrItem(5) = ""
            ArrItem(6) = ""
            ArrItem(7) = ""
            ArrItem(8) = ""
            ArrItem(9) = ""
            ArrItem(10) = ""
            ArrItem(11) = ""
            ArrItem(12) = ""
            ArrItem(13) = ""

            ' With item 8 set to "Y", a group row is added only when its summed V4 (clqty, the net
            ' movement) is non-zero. Otherwise every group is listed. Apart from that filter, the
            ' two branches build rows the same way.
            If ReportFilters.Item(8) = "Y" Then
                If ItemRs.Fields("clqty").Value <> 0 Then
                    X = 0
                    ' X walks the column layout built at the top: it moves past each amount column
                    ' only when amounts are on, so each value and its footer total share a column
                    ' index.
                    If Not IsDBNull(ItemRs.Fields("ParentGrp1").Value) Then ArrItem(X) = ItemRs.Fields("ParentGrp1").Value

                    X = X + 1
                    ArrItem(X) = FormatA(ItemRs.Fields("opnqty").Value, 2)
                    ' An empty footer slot is seeded with 0 before CDbl is applied, and each total
                    ' is re-rounded to 2 decimals after every addition.
                    If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                    Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("opnqty").Value), 2)

                    X = X + 1

                    If ReportFilters.Item(7) = "Y" Then
                        If Not IsDBNull(ItemRs.Fields("opnamt").Value) Then
                            ArrItem(X) = FormatA(ItemRs.Fields("opnamt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                            Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("opnamt").Value), 2)
                        End If
                        X = X + 1
                    End If
                    If Not IsDBNull(ItemRs.Fields("qtyin").Value) Then
                        ArrItem(X) = FormatA(ItemRs.Fields("qtyin").Value, 2)
                        If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                        Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("qtyin").Value), 2)
                    End If
                    X = X + 1
                    If ReportFilters.Item(7) = "Y" Then
                        If Not IsDBNull(ItemRs.Fields("amtin").Value) Then
                            ArrItem(X) = FormatA(ItemRs.Fields("amtin").Value, 2)
                            If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                            Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("amtin").Value), 2)
                        End If
                        X = X + 1
                    End If
                    If Not IsDBNull(ItemRs.Fields("qtyout").Value) Then
                        ArrItem(X) = FormatA(ItemRs.Fields("qtyout").Value, 2)
                        If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                        Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("qtyout").Value), 2)
                    End If
                    X = X + 1
                    If ReportFilters.Item(7) = "Y" Then
                        If Not IsDBNull(ItemRs.Fields("amtout").Value) Then
                            ArrItem(X) = FormatA(ItemRs.Fields("amtout").Value, 2)
                            If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                            Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("amtout").Value), 2)
                        End If
                        X = X + 1
                    End If
                    ' The closing quantity shown is opening plus net movement. For example, opnqty
                    ' 100 and clqty -40 show 60.
                    ArrItem(X) = FormatA(ItemRs.Fields("opnqty").Value + ItemRs.Fields("clqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                    Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("opnqty").Value + ItemRs.Fields("clqty").Value), 2)
                    X = X + 1
                    If ReportFilters.Item(7) = "Y" Then
                        ' When that closing quantity is negative, the costing amount is negated
                        ' for display. For example, opening 10 and movement -15 give -5, so a
                        ' costing amount of 300 is shown as -300. The footer adds the displayed,
                        ' currency-rounded value, not the raw sum.
                        If ItemRs.Fields("opnqty").Value + ItemRs.Fields("clqty").Value < 0 Then
                            ArrItem(X) = FormatA(ItemRs.Fields("costingamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                            Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ArrItem(X)), DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ArrItem(X) = FormatA(ItemRs.Fields("costingamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                            Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ArrItem(X)), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        X = X + 1
                    End If
                    item = New ListViewItem(ArrItem)
                    ' The tag is a semicolon-separated string: a report key, filter items 0 to 7,
                    ' this row's parent group code and then filter item 8. Code reading the tag
                    ' can rebuild this report's filters for that one group.
                    item.Tag = "ClosingStockGroupedDetail1;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ItemRs.Fields("parentgrp").Value & ";" & ReportFilters.Item(8) & ";"

                    MastList.Items.Add(item)
                End If

            Else
                ' This branch handles the case where the non-zero filter is off, and every grouped
                ' row is listed.
                X = 0
                If Not IsDBNull(ItemRs.Fields("ParentGrp1").Value) Then ArrItem(X) = ItemRs.Fields("ParentGrp1").Value

                X = X + 1
                ' opnqty is formatted without a DBNull check, unlike the columns after it.
                ArrItem(X) = FormatA(ItemRs.Fields("opnqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("opnqty").Value), 2)

                X = X + 1

                If ReportFilters.Item(7) = "Y" Then
                    If Not IsDBNull(ItemRs.Fields("opnamt").Value) Then
                        ArrItem(X) = FormatA(ItemRs.Fields("opnamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                        Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("opnamt").Value), 2)
                    End If
                    X = X + 1
                End If
                If Not IsDBNull(ItemRs.Fields("qtyin").Value) Then
                    ArrItem(X) = FormatA(ItemRs.Fields("qtyin").Value, 2)
                    If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                    Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("qtyin").Value), 2)
                End If
                X = X + 1
                If ReportFilters.Item(7) = "Y" Then
                    If Not IsDBNull(ItemRs.Fields("amtin").Value) Then
                        ArrItem(X) = FormatA(ItemRs.Fields("amtin").Value, 2)
                        If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                        Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("amtin").Value), 2)
                    End If
                    X = X + 1
                End If
                If Not IsDBNull(ItemRs.Fields("qtyout").Value) Then
                    ArrItem(X) = FormatA(ItemRs.Fields("qtyout").Value, 2)
                    If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                    Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("qtyout").Value), 2)
                End If
                X = X + 1
                If ReportFilters.Item(7) = "Y" Then
                    If Not IsDBNull(ItemRs.Fields("amtout").Value) Then
                        ArrItem(X) = FormatA(ItemRs.Fields("amtout").Value, 2)
                        If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                        Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("amtout").Value), 2)
                    End If
                    X = X + 1
                End If
                ' This follows the same rule as the filtered branch: closing quantity is opening
                ' plus net movement, and the costing sign follows that sum.
                ArrItem(X) = FormatA(ItemRs.Fields("opnqty").Value + ItemRs.Fields("clqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ItemRs.Fields("opnqty").Value + ItemRs.Fields("clqty").Value), 2)
                X = X + 1
                If ReportFilters.Item(7) = "Y" Then
                    If ItemRs.Fields("opnqty").Value + ItemRs.Fields("clqty").Value < 0 Then
                        ArrItem(X) = FormatA(ItemRs.Fields("costingamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                        Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ArrItem(X)), DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        ArrItem(X) = FormatA(ItemRs.Fields("costingamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(X))) = 0 Then Throw_Total_Footer(X) = 0
                        Throw_Total_Footer(X) = FormatA(CDbl(Throw_Total_Footer(X)) + CDbl(ArrItem(X)), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    X = X + 1
                End If
                item = New ListViewItem(ArrItem)
                ' The tag has the same layout as in the filtered branch, so both kinds of row can
                ' be read back the same way.
                item.Tag = "ClosingStockGroupedDetail1;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ItemRs.Fields("parentgrp").Value & ";" & ReportFilters.Item(8) & ";"

                MastList.Items.Add(item)
            End If
            ItemRs.MoveNext()
        End While

' Both normal completion and both early jumps (reload skip and abort) end here. tmpentercnt and
' reportAbort are left True, and the progress bar is hidden. DoEvents lets the form repaint before
' control returns.
ReportEnd:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

#End Region


End Class
