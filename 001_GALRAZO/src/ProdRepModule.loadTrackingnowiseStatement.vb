' Fills a ListView with a statement of generated, consumed, adjusted and pending quantities for
' one tracking number (t1) in vchitemref, grouped by process, work area and item. The single
' routine first decides from RefreshReport and ReportReload whether to run at all. It then loads
' the parameter configuration, builds the columns and header captions from ReportFilters, and
' assembles one SQL string: an inner select of method 1 rows carrying per-refcode sums, wrapped in
' an outer group-by that totals them. Each result row is laid out into ValueArr in exactly the
' column order created earlier, coloured by its pending quantity and tagged with a semicolon
' string of its keys. AppGlobals.reportAbort is polled during the loop and left True on every
' exit.
Imports ADODB

Partial Public Class ProdRepModule

    '*******************Tracking No Wise Work Order Statement *********************
    ' Changes Query from vchitemref to ProductionRefrence
    ' As On 06 Jan 2010
    ' Changes Query from ProductionRefrence to VCHITEMREF
    ' As On 07 Jan 2010
    Sub loadTrackingnowiseStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose how the From/To dates in the
        ' second header are rendered.
        Const CTY As String = CompanyDateTypeAD
        ' Parameter settings for the chosen item group; its SrNo decides how many of para1..para5
        ' become columns and are read for each row.
        Dim gblPara As ConfigurationInfo.udtInvParameterSetting
        ' 1-based number of the record being processed, used only for the progress percentage.
        Dim gblProgValue As Long
        ' These flags are set while the columns are built and then drive three later steps in
        ' lockstep: the outer select list, the group-by list and the per-row fill, so a column
        ' gets data only when its flag is on.
        Dim ShowMunit As Boolean, ShowAunit As Boolean, ShowSunit As Boolean, ShowPara As Boolean, ShowMC As Boolean
        Dim I_M_Group As MasterConfig.udtMasterItemGrp
        ' -1 stands for "no specific group" when loading the group master and the parameter
        ' configuration.
        Dim ItemGroup As Long
        Dim ValueArr() As String, ListI As ListViewItem
        Dim WhereCond As String, Recs As ADODB.Recordset
        Dim I As Integer
        ' RetailDoubleValue holds the row's pending quantity in the chosen unit and drives both
        ' the hide-zero filter and the row colour; EntryPoint is the next ValueArr slot, which is
        ' also the next column index.
        Dim RetailDoubleValue As Double, CanDisplay As Boolean, EntryPoint As Integer
        ' In VB.NET all five are String; they keep the raw parameter codes of the current row for
        ' the item tag, while the columns show the names.
        Dim Pr1, Pr2, Pr3, Pr4, Pr5 As String

        ' With refresh ticked and a load already done (ReportReload True), the call only marks the
        ' report finished and returns, leaving the list untouched. Otherwise ReportReload is set
        ' so that the next call with refresh ticked is skipped; it is ByRef, so the caller keeps
        ' the flag.
        If (RefreshReport.Checked = True) And (ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Tracking No. wise Work Order Statement"

        ' Columns are cleared as well as items because the column set below changes with the
        ' filters.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call HeadingFooting_CaptionClear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ShowMunit = False : ShowAunit = False : ShowSunit = False : ShowPara = False : ShowMC = False

        ' Stays -1 unless a single item or an item group is chosen.
        ItemGroup = -1

        ' For ONE, the group is the parent group of the item named in ReportFilters(3) (master
        ' type 6); for GROUP, it is the code of the group named in ReportFilters(2) (master type
        ' 5).
        If ReportFilters(1) = "ONE" Then
            ItemGroup = gblMasterService.MasterCode2ParGrpCode(gblMasterService.MasterName2Code(ReportFilters(3), 6, 0))
        ElseIf ReportFilters(1) = "GROUP" Then
            ItemGroup = gblMasterService.MasterName2Code(ReportFilters(2), 5, 0)
        End If
        I_M_Group = gblMasterConfig.LoadItemGrpMaster(ItemGroup)
        ' A group whose ParameterConfigType is 0 falls back to -1. ALL, SELECTED and CATEGORY are
        ' forced to -1 as well, even though LoadItemGrpMaster has already been called for them.
        If I_M_Group.ParameterConfigType = 0 Then ItemGroup = -1
        If (ReportFilters(1) = "ALL") Or (ReportFilters(1) = "SELECTED") Or (ReportFilters(1) = "CATEGORY") Then ItemGroup = -1

        gblPara = GlobalDBL.LoadConfigParameter(ItemGroup)

        ' These three fixed columns match ValueArr slots 0, 1 and 2 in the row loop.
        MastList.Columns.Add("Process", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Work Area", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
        ' ReportFilters(11) = "Y" adds the two MC columns; the row loop writes the MC name and a
        ' literal "0" for MC Stock.
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("MC", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("MC Stock", 150, HorizontalAlignment.Right)
            ShowMC = True
        End If
        ' With SrNo = n, columns P1..Pn are added, captioned from gblPara. A SrNo outside 1..5
        ' adds no parameter columns, yet ShowPara is still set, which still adds para1..para5 to
        ' the query.
        If ReportFilters(12) = "Y" Then
            If gblPara.SrNo = 1 Then
                MastList.Columns.Add("P1(" & gblPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            ElseIf gblPara.SrNo = 2 Then
                MastList.Columns.Add("P1(" & gblPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & gblPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            ElseIf gblPara.SrNo = 3 Then
                MastList.Columns.Add("P1(" & gblPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & gblPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & gblPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            ElseIf gblPara.SrNo = 4 Then
                MastList.Columns.Add("P1(" & gblPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & gblPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & gblPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & gblPara.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            ElseIf gblPara.SrNo = 5 Then
                MastList.Columns.Add("P1(" & gblPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & gblPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & gblPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & gblPara.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & gblPara.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            End If
            ShowPara = True
        End If
        ' "All" adds all three unit blocks whatever the company settings. "Both" always adds the
        ' main block and adds the alternate and sub blocks only where _Company_ConfigSetting
        ' enables them. Any other value adds one block headed "Unit".
        If ReportFilters(10) = "All" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)


            MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            ShowMunit = True : ShowAunit = True : ShowSunit = True

        ElseIf ReportFilters(10) = "Both" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            ShowMunit = True
            If _Company_ConfigSetting.AltUnit = True Then
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                ShowAunit = True
            End If
            If _Company_ConfigSetting.SubUnit = True Then
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                ShowSunit = True
            End If
        Else
            ' Which unit fills this single block is chosen by the Main, Alternate and Sub checks
            ' below. A ReportFilters(10) value outside All, Both, Main, Alternate and Sub sets no
            ' unit flag, so these five columns receive no data.
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(10) = "Main" Then
            ShowMunit = True
        End If

        If ReportFilters(10) = "Alternate" Then
            ShowAunit = True
        End If

        If ReportFilters(10) = "Sub" Then
            ShowSunit = True
        End If

        Call TitleShow_Column("TrackingnowiseStatement", MastList)
        ' 41 slots (0..40). At most 25 are used: 3 fixed, 2 MC, 5 parameter and 15 unit columns.
        ' ListViewItem(ValueArr) turns every slot into a subitem, including the empty ones past
        ' the last column.
        ReDim ValueArr(40)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' In this date type both dates go through as_ADStoBS; otherwise they are parsed with CDate
        ' and shown as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CTY Then
            Lbl_Header2.Text = "From : " & as_ADStoBS(ReportFilters(7)) & " To : " & as_ADStoBS(ReportFilters(8))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
        End If

        Lbl_Header3.Text = "Tracking No. : " & ReportFilters(0) & ""
        ' ONE and CATEGORY both take their caption from ReportFilters(3); the item filter in the
        ' query reads the same slot for both modes.
        If ReportFilters(1) = "ALL" Then
            Lbl_Header4.Text = "All Items"
        End If
        If ReportFilters(1) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Items"
        End If
        If ReportFilters(1) = "GROUP" Then
            Lbl_Header4.Text = "Item GROUP : " & ReportFilters(2)
        End If
        If ReportFilters(1) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(3)
        End If
        If ReportFilters(1) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(3)
        End If

        ' The process caption uses ReportFilters(5) for a group and ReportFilters(6) for a single
        ' process, the same slots the process filter in the query uses.
        If ReportFilters(4) = "ALL" Then
            Lbl_Header5.Text = "All Process"
        End If
        If ReportFilters(4) = "GROUP" Then
            Lbl_Header5.Text = "Process GROUP : " & ReportFilters(5)
        End If
        If ReportFilters(4) = "ONE" Then
            Lbl_Header5.Text = "Process Name : " & ReportFilters(6)
        End If

        ' Outer select over the derived table v. The names here must match the aliases given in
        ' the inner select below.
        WhereCond = "select t1,v6,itemcode,IName,v5,v4,ProcessName,ProcessSrno"
        If ShowPara = True Then
            WhereCond = WhereCond & ",para1,para2,para3,para4,para5"
        End If

        If ShowMC = True Then
            WhereCond = WhereCond & ",mccode,MCName"
        End If

        If ShowMunit = True Then
            ' The outer sums carry a trailing 1 in their alias (MActQty1 and so on); these are the
            ' names the row loop reads, while the unsuffixed names are the inner per-row columns.
            WhereCond = WhereCond & ",Munit,sum(MActQty) as MActQty1,sum(MAdjQty) as MAdjQty1,sum(MPenQty) as MPenQty1 "
        End If
        If ShowAunit = True Then
            WhereCond = WhereCond & ",Aunit,sum(AActQty) as AActQty1,sum(AAdjQty) as AAdjQty1,sum(APenQty) as APenQty1 "
        End If
        If ShowSunit = True Then
            WhereCond = WhereCond & ",Sunit,sum(SActQty) as SActQty1,sum(SAdjQty) as SAdjQty1,sum(SPenQty) as SPenQty1 "
        End If

        ' Inner select: one row per matching vchitemref line, enriched with master1 lookups and
        ' per-refcode sums.
        WhereCond = WhereCond & " from ("
        WhereCond = WhereCond & "select refcode,t1,v6,method"
        ' ReportFilters(9) is inserted verbatim as the master1 column that supplies IName.
        WhereCond = WhereCond & ",itemcode,(select " & ReportFilters(9) & " from master1 as m where m.code=vchitemref.itemcode) as IName"
        WhereCond = WhereCond & ",v5,v4,(select name from master1 as m where m.code=vchitemref.v4) as ProcessName"
        ' ProcessSrno is the process master's V1 and is used only to order the result.
        WhereCond = WhereCond & ",(select V1 from master1 as m where m.code=vchitemref.v4) as ProcessSrno"
        If ShowPara = True Then
            WhereCond = WhereCond & ",para1,para2,para3,para4,para5"
        End If
        If ShowMC = True Then
            WhereCond = WhereCond & ",mccode,(select name from master1 as m where m.code=vchitemref.mccode) as MCName"
        End If
        If ShowMunit = True Then
            ' The unit name is the master whose code is the item's v1 field; the alternate and sub
            ' blocks use v4 and v8 of the item in the same way.
            WhereCond = WhereCond & ",(select name from master1 as m where m.code in (select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)) as Munit"
            ' Each inner row carries the totals of its whole refcode: method 1 rows give the
            ' actual quantity, method 2 rows the adjustment, and both together the pending
            ' quantity. For a refcode with one method 1 row of 100 and method 2 rows totalling
            ' -30, this gives 100, -30 and 70.
            WhereCond = WhereCond & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=1) as MActQty"
            WhereCond = WhereCond & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=2) as MAdjQty"
            WhereCond = WhereCond & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method in (1,2)) as MPenQty"
        End If
        If ShowAunit = True Then
            ' Same pattern as the main unit, summing Altqty.
            WhereCond = WhereCond & ",(select name from master1 as m where m.code in (select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)) as Aunit"
            WhereCond = WhereCond & ",(select sum(V.Altqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=1) as AActQty"
            WhereCond = WhereCond & ",(select sum(V.Altqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=2) as AAdjQty"
            WhereCond = WhereCond & ",(select sum(V.Altqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method in (1,2)) as APenQty"
        End If
        If ShowSunit = True Then
            ' Same pattern as the main unit, summing Subqty.
            WhereCond = WhereCond & ",(select name from master1 as m where m.code in (select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)) as Sunit"
            WhereCond = WhereCond & ",(select sum(V.Subqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=1) as SActQty"
            WhereCond = WhereCond & ",(select sum(V.Subqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=2) as SAdjQty"
            WhereCond = WhereCond & ",(select sum(V.Subqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method in (1,2)) as SPenQty"
        End If

        ' Only method 1 rows with v6 of 1 or 2, t3 other than '1', and the given tracking number
        ' enter the inner set; single quotes in the tracking number are doubled. Each such row
        ' carries the full refcode totals, so the outer sums add those totals once per qualifying
        ' row of the refcode.
        WhereCond = WhereCond & " from vchitemref where t3<>'1' and  method=1 and v6 In (1,2) and t1='" & Replace(ReportFilters(0), "'", "''") & "'"

        ' Both ends of the date range are inclusive.
        WhereCond = WhereCond & "  and dated >= " & FormatDateForQuery(CDate(ReportFilters(7)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(8)), 0, False) & "  "

        ' Filter Of Process Type
        If ReportFilters(4) = "ALL" Then
            WhereCond = WhereCond & ""
        End If

        If ReportFilters(4) = "GROUP" Then
            ' A process group (master type 207) matches every process whose parentgrp is that
            ' group; a single process (master type 206) matches v4 directly.
            WhereCond = WhereCond & " and v4 in (select code from master1 as m where m.parentgrp=" & gblMasterService.MasterName2Code(ReportFilters(5), 207, 0) & ")"
        End If

        If ReportFilters(4) = "ONE" Then
            WhereCond = WhereCond & " and v4 = " & gblMasterService.MasterName2Code(ReportFilters(6), 206, 0) & ""
        End If

        ' Filter Of Item
        If ReportFilters(1) = "ALL" Then
            WhereCond = WhereCond & ""
        End If

        If ReportFilters(1) = "GROUP" Then
            ' The text returned by as_RetriveGroupCode is followed directly by -1 inside the IN
            ' list.
            WhereCond = WhereCond & "    and  itemcode in (select code from master1 where parentgrp in (" & as_RetriveGroupCode(ReportFilters(2)) & "-1))"
        End If

        If ReportFilters(1) = "ONE" Then
            ' The item code is looked up by name as master type 6.
            WhereCond = WhereCond & "      and  itemcode = " & gblMasterService.MasterName2Code(ReportFilters(3), 6, 0) & ""
        End If

        If ReportFilters(1) = "SELECTED" Then
            ' AppGlobals.TempSelectedItem must hold a non-empty, comma-separated list of item codes.
            WhereCond = WhereCond & " and  itemcode in ( " & AppGlobals.TempSelectedItem & ") "
        End If

        If ReportFilters(1) = "CATEGORY" Then
            ' The category code is looked up by name as master type 121 and matched through
            ' mastercategory.
            WhereCond = WhereCond & " and  itemcode in (select mastercode from mastercategory where catecode in (" & gblMasterService.MasterName2Code(ReportFilters(3), 121, 0) & "))"
        End If

        ' Every non-aggregated outer column must appear here. The same flags append the same extra
        ' columns in the same order as in the outer select.
        WhereCond = WhereCond & " ) as v group by t1,v6,itemcode,IName,v5,v4,ProcessName,ProcessSrno "

        If ShowPara = True Then
            WhereCond = WhereCond & ",para1,para2,para3,para4,para5"
        End If

        If ShowMC = True Then
            WhereCond = WhereCond & ",mccode,MCName"
        End If

        If ShowMunit = True Then
            WhereCond = WhereCond & ",Munit"
        End If
        If ShowAunit = True Then
            WhereCond = WhereCond & ",Aunit"
        End If
        If ShowSunit = True Then
            WhereCond = WhereCond & ",Sunit"
        End If

        ' Rows are ordered by process serial, then process code, then v6 descending, so v6 = 2
        ' rows come before v6 = 1 rows of the same process.
        WhereCond = WhereCond & " order by ProcessSrno,v4,v6 desc"

        Recs = New ADODB.Recordset
        ' The recordset returned by RunSqlQueryReturn replaces the one just created.
        Recs = gblExecuteQuery.RunSqlQueryReturn(WhereCond, 1)

        gblProgValue = 1
        EntryPoint = 0

        Do Until Recs.EOF

            ' The loop stops on reportAbort. The routine also sets that flag True on every exit
            ' and never clears it, so rows appear only if it is reset to False before the call.
            ' This exit closes the recordset but leaves the progress bar visible.
            If AppGlobals.reportAbort = True Then Recs.Close() : Exit Sub
            ' With 4 records the bar shows 25, 50, 75 and 100, because gblProgValue starts at 1.
            PrgressBar.Value = gblProgValue / Recs.RecordCount * 100
            gblProgValue = gblProgValue + 1

            ' Slots are blanked for each record so that values from the previous row do not
            ' survive in columns left empty by nulls.
            For I = 0 To 39
                ValueArr(I) = ""
            Next

            EntryPoint = 0

            RetailDoubleValue = 0

            ' "All" and "Both" judge the row by the main-unit pending quantity; "Main",
            ' "Alternate" and "Sub" use their own unit and its decimal setting. A null pending
            ' quantity, or any other ReportFilters(10) value, leaves the value at 0.
            If (ReportFilters(10) = "All") Or (ReportFilters(10) = "Both") Then
                If IsDBNull(Recs("MPenQty1").Value) = False Then
                    RetailDoubleValue = as_ar(Recs("MPenQty1").Value, _Company_ConfigSetting.QtyDecimal)
                End If
            ElseIf ReportFilters(10) = "Main" Then
                If IsDBNull(Recs("MPenQty1").Value) = False Then
                    RetailDoubleValue = as_ar(Recs("MPenQty1").Value, _Company_ConfigSetting.QtyDecimal)
                End If
            ElseIf ReportFilters(10) = "Alternate" Then
                If IsDBNull(Recs("APenQty1").Value) = False Then
                    RetailDoubleValue = as_ar(Recs("APenQty1").Value, _Company_ConfigSetting.AltQtyDecimal)
                End If
            ElseIf ReportFilters(10) = "Sub" Then
                If IsDBNull(Recs("SPenQty1").Value) = False Then
                    RetailDoubleValue = as_ar(Recs("SPenQty1").Value, _Company_ConfigSetting.SubUnitDecimal)
                End If
            End If

            CanDisplay = False
            ' With ReportFilters(13) = "Y", rows whose pending quantity is 0, negative or null are
            ' skipped entirely.
            If ReportFilters(13) = "Y" Then
                If RetailDoubleValue > 0 Then
                    CanDisplay = True
                End If
            Else
                CanDisplay = True
            End If

            If CanDisplay = True Then

                ' EntryPoint advances even when a value is null, so every later value stays under
                ' its own column.
                If IsDBNull(Recs("ProcessName").Value) = False Then
                    ValueArr(EntryPoint) = Recs("ProcessName").Value
                End If
                EntryPoint = EntryPoint + 1

                ' Work area codes 1, 2 and 3 map to In-House, Out-House and Open Area; any other
                ' value leaves the column blank.
                If Recs("v5").Value = 1 Then
                    ValueArr(EntryPoint) = "In-House"
                End If

                If Recs("v5").Value = 2 Then
                    ValueArr(EntryPoint) = "Out-House"
                End If
                If Recs("v5").Value = 3 Then
                    ValueArr(EntryPoint) = "Open Area"
                End If
                EntryPoint = EntryPoint + 1

                If IsDBNull(Recs("IName").Value) = False Then
                    ValueArr(EntryPoint) = Recs("IName").Value
                End If
                EntryPoint = EntryPoint + 1


                ' The MC name is followed by a fixed "0" in the MC Stock column.
                If ShowMC = True Then

                    If IsDBNull(Recs("MCName").Value) = False Then
                        ValueArr(EntryPoint) = Recs("MCName").Value
                    End If
                    EntryPoint = EntryPoint + 1

                    ValueArr(EntryPoint) = "0"
                    EntryPoint = EntryPoint + 1

                End If

                If ShowPara = True Then

                    ' The codes are reset for each row so the tag never carries parameter codes
                    ' from an earlier row.
                    Pr1 = "" : Pr2 = "" : Pr3 = "" : Pr4 = "" : Pr5 = ""

                    ' The number of slots filled equals SrNo, matching the P1..Pn columns. Each
                    ' column shows the name from MasterParameterCode2Name, while the raw code is
                    ' kept in Pr1..Pr5 for the tag.
                    If gblPara.SrNo = 1 Then

                        If IsDBNull(Recs!para1.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para1.Value)
                            Pr1 = Recs!para1.Value
                        End If
                        EntryPoint = EntryPoint + 1

                    ElseIf gblPara.SrNo = 2 Then

                        If IsDBNull(Recs!para1.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para1.Value)
                            Pr1 = Recs!para1.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para2.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para2.Value)
                            Pr2 = Recs!para2.Value
                        End If
                        EntryPoint = EntryPoint + 1

                    ElseIf gblPara.SrNo = 3 Then

                        If IsDBNull(Recs!para1.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para1.Value)
                            Pr1 = Recs!para1.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para2.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para2.Value)
                            Pr2 = Recs!para2.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para3.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para3.Value)
                            Pr3 = Recs!para3.Value
                        End If
                        EntryPoint = EntryPoint + 1

                    ElseIf gblPara.SrNo = 4 Then

                        If IsDBNull(Recs!para1.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para1.Value)
                            Pr1 = Recs!para1.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para2.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para2.Value)
                            Pr2 = Recs!para2.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para3.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para3.Value)
                            Pr3 = Recs!para3.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para4.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para4.Value)
                            Pr4 = Recs!para4.Value
                        End If
                        EntryPoint = EntryPoint + 1

                    ElseIf gblPara.SrNo = 5 Then

                        If IsDBNull(Recs!para1.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para1.Value)
                            Pr1 = Recs!para1.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para2.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para2.Value)
                            Pr2 = Recs!para2.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para3.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para3.Value)
                            Pr3 = Recs!para3.Value
                        End If
                        EntryPoint = EntryPoint + 1

                        If IsDBNull(Recs!para4.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para4.Value)
                            Pr4 = Recs!para4.Value
                        End If
                        EntryPoint = EntryPoint + 1


                        If IsDBNull(Recs!para5.Value) = False Then
                            ValueArr(EntryPoint) = gblMasterService.MasterParameterCode2Name(Recs!para5.Value)
                            Pr5 = Recs!para5.Value
                        End If
                        EntryPoint = EntryPoint + 1

                    End If

                End If

                ' Each unit block fills five slots: unit name, Generated, Consumed, Adjusted,
                ' Pending.
                If ShowMunit = True Then

                    If IsDBNull(Recs("Munit").Value) = False Then
                        ValueArr(EntryPoint) = Recs("Munit").Value
                    End If
                    EntryPoint = EntryPoint + 1

                    ' The query limits v6 to 1 or 2, so exactly one branch runs. With v6 = 1 the
                    ' actual quantity goes under Generated and Consumed stays blank; with v6 = 2
                    ' it goes under Consumed and Generated stays blank. Both branches use two
                    ' slots, so the columns stay aligned.
                    If Recs("v6").Value = 1 Then
                        If IsDBNull(Recs("MActQty1").Value) = False Then
                            ValueArr(EntryPoint) = as_ar(Recs("MActQty1").Value, _Company_ConfigSetting.QtyDecimal)
                        End If
                        EntryPoint = EntryPoint + 1

                        ValueArr(EntryPoint) = ""
                        EntryPoint = EntryPoint + 1
                    ElseIf Recs("v6").Value = 2 Then
                        ValueArr(EntryPoint) = ""
                        EntryPoint = EntryPoint + 1
                        If IsDBNull(Recs("MActQty1").Value) = False Then
                            ValueArr(EntryPoint) = as_ar(Recs("MActQty1").Value, _Company_ConfigSetting.QtyDecimal)
                        End If
                        EntryPoint = EntryPoint + 1

                    End If

                    If IsDBNull(Recs("MAdjQty1").Value) = False Then
                        ' The adjustment is shown with its sign flipped: a summed adjustment of
                        ' -30 is displayed as 30, while pending stays as summed (70 in the earlier
                        ' example).
                        ValueArr(EntryPoint) = as_ar((Recs("MAdjQty1").Value * -1), _Company_ConfigSetting.QtyDecimal)
                    End If
                    EntryPoint = EntryPoint + 1

                    If IsDBNull(Recs("MPenQty1").Value) = False Then
                        ValueArr(EntryPoint) = as_ar(Recs("MPenQty1").Value, _Company_ConfigSetting.QtyDecimal)
                    End If
                    EntryPoint = EntryPoint + 1

                End If
                ' Same five-slot layout as the main unit, using the alternate quantities and
                ' AltQtyDecimal.
                If ShowAunit = True Then

                    If IsDBNull(Recs("Aunit").Value) = False Then
                        ValueArr(EntryPoint) = Recs("Aunit").Value
                    End If
                    EntryPoint = EntryPoint + 1

                    If Recs("v6").Value = 1 Then
                        If IsDBNull(Recs("AActQty1").Value) = False Then
                            ValueArr(EntryPoint) = as_ar(Recs("AActQty1").Value, _Company_ConfigSetting.AltQtyDecimal)
                        End If
                        EntryPoint = EntryPoint + 1

                        ValueArr(EntryPoint) = ""
                        EntryPoint = EntryPoint + 1

                    ElseIf Recs("v6").Value = 2 Then
                        ValueArr(EntryPoint) = ""
                        EntryPoint = EntryPoint + 1
                        If IsDBNull(Recs("AActQty1").Value) = False Then
                            ValueArr(EntryPoint) = as_ar(Recs("AActQty1").Value, _Company_ConfigSetting.AltQtyDecimal)
                        End If
                        EntryPoint = EntryPoint + 1

                    End If

                    If IsDBNull(Recs("AAdjQty1").Value) = False Then
                        ValueArr(EntryPoint) = as_ar((Recs("AAdjQty1").Value * -1), _Company_ConfigSetting.AltQtyDecimal)
                    End If
                    EntryPoint = EntryPoint + 1

                    If IsDBNull(Recs("APenQty1").Value) = False Then
                        ValueArr(EntryPoint) = as_ar(Recs("APenQty1").Value, _Company_ConfigSetting.AltQtyDecimal)
                    End If
                    EntryPoint = EntryPoint + 1

                End If
                ' Same five-slot layout as the main unit, using the sub quantities and
                ' SubUnitDecimal.
                If ShowSunit = True Then

                    If IsDBNull(Recs("Sunit").Value) = False Then
                        ValueArr(EntryPoint) = Recs("Sunit").Value
                    End If
                    EntryPoint = EntryPoint + 1

                    If Recs("v6").Value = 1 Then
                        If IsDBNull(Recs("SActQty1").Value) = False Then
                            ValueArr(EntryPoint) = as_ar(Recs("SActQty1").Value, _Company_ConfigSetting.SubUnitDecimal)
                        End If
                        EntryPoint = EntryPoint + 1

                        ValueArr(EntryPoint) = ""
                        EntryPoint = EntryPoint + 1

                    ElseIf Recs("v6").Value = 2 Then
                        ValueArr(EntryPoint) = ""
                        EntryPoint = EntryPoint + 1
                        If IsDBNull(Recs("SActQty1").Value) = False Then
                            ValueArr(EntryPoint) = as_ar(Recs("SActQty1").Value, _Company_ConfigSetting.SubUnitDecimal)
                        End If
                        EntryPoint = EntryPoint + 1

                    End If

                    If IsDBNull(Recs("SAdjQty1").Value) = False Then
                        ValueArr(EntryPoint) = as_ar((Recs("SAdjQty1").Value * -1), _Company_ConfigSetting.SubUnitDecimal)
                    End If
                    EntryPoint = EntryPoint + 1

                    If IsDBNull(Recs("SPenQty1").Value) = False Then
                        ValueArr(EntryPoint) = as_ar(Recs("SPenQty1").Value, _Company_ConfigSetting.SubUnitDecimal)
                    End If
                    EntryPoint = EntryPoint + 1

                End If

                ListI = New ListViewItem(ValueArr)

                ' Rows with a positive pending quantity are black; zero, negative or null pending
                ' shows in red.
                If RetailDoubleValue > 0 Then
                    ListI.ForeColor = Color.Black
                Else
                    ListI.ForeColor = Color.Red
                End If

                If ShowPara = True Then ' Only for Tag Purpose
                    ' The tag is semicolon-delimited in a fixed order: kind, tracking number,
                    ' itemcode, V4, V5, from date, to date, ReportFilters(9), ReportFilters(10),
                    ' ReportFilters(11), mccode or empty; the parameter kind then adds
                    ' ReportFilters(12) and Pr1..Pr5.
                    ListI.Tag = "TrackingnowiseStatementParadet;" & ReportFilters(0) & ";" & Recs("itemcode").Value & ";" & Recs("V4").Value & ";" & Recs("V5").Value & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";"
                    ListI.Tag = ListI.Tag & ReportFilters(11) & ";"
                    If ShowMC = True Then
                        ListI.Tag = ListI.Tag & Recs("mccode").Value & ";"
                    Else
                        ListI.Tag = ListI.Tag & "" & ";"
                    End If
                    ListI.Tag = ListI.Tag & ReportFilters(12) & ";" & Pr1 & ";" & Pr2 & ";" & Pr3 & ";" & Pr4 & ";" & Pr5 & ";"
                Else
                    ' Without parameters the tag uses the other kind name and stops after the
                    ' mccode field.
                    ListI.Tag = "TrackingnowiseStatementdet;" & ReportFilters(0) & ";" & Recs("itemcode").Value & ";" & Recs("V4").Value & ";" & Recs("V5").Value & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";"
                    ListI.Tag = ListI.Tag & ReportFilters(11) & ";"
                    If ShowMC = True Then
                        ListI.Tag = ListI.Tag & Recs("mccode").Value & ";"
                    Else
                        ListI.Tag = ListI.Tag & "" & ";"
                    End If
                End If

                MastList.Items.Add(ListI)

            End If

            Recs.MoveNext()

        Loop
        Recs.Close()

        ' The finished state matches the early exit at the top: both flags are set True and the
        ' progress bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
