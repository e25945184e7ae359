' Builds an opening-stock report for one inventory group in a ListView. The as-on date is
' lstDet(0). It first adds one green row for each direct subgroup, using the quantity and amount
' returned by StkValuationMethod_Costing. It then adds one row for each item in the group. An
' item's quantity is its masteropnitem opening record plus the tran2 movements dated before the
' start date, and masterbundle rows are added too unless lstDet(2) is "N". When items do not carry
' separate valuation methods, the amount is then revalued according to
' InventorySettings.StkValueMethod. Item totals accumulate into the caller's lstRowTotal slots 2
' and 4, and both exits end by setting AppGlobals.tmpentercnt and reportAbort and hiding the
' progress bar.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class MixReport
    ''' <summary>
    ''' Every argument is passed ByRef, so changes to lstRowTotal and blnfrmVchTypeWise reach the
    ''' caller. lstDet is read by position: 0 is the as-on date, 1 the group name, 2 the "N" flag
    ''' that leaves out masterbundle rows, 3 the scope of type-11 masters ("ALL" or "ONE"; method 3
    ''' also accepts "GROUP" and "SELECTED"), 4 the input to SubItemCategory, 5 the type-11 master
    ''' name, 6 "N" to hide zero-quantity rows and 7 "Y" for the Amount column.
    ''' </summary>
    Private Sub GroupOpnstk(ByRef lbl As Label, ByRef prg As ProgressBar, ByRef lvw As ListView, ByRef lstDet As ArrayList, ByRef lstRowTotal As String(), ByRef lb1 As Label, ByRef lb2 As Label, ByRef lb3 As Label, ByRef lb4 As Label, ByRef lb5 As Label, ByRef lb6 As Label, ByRef lb7 As Label, ByRef lb8 As Label, ByRef strColTotal As String(), ByRef chkAbort As CheckBox, ByRef blnfrmVchTypeWise As Boolean)
        ' Row counter for the progress bar. It starts at 0 for the subgroup loop and is reset to 1
        ' before the item loop.
        Dim ProgrVal As Long
        ' The report body is skipped only when abort is ticked and blnfrmVchTypeWise is already
        ' True. The Else branch sets that flag to True through ByRef, so a later call made while
        ' abort is ticked takes this short path and only runs the same clean-up as the method's
        ' tail.
        If chkAbort.Checked And blnfrmVchTypeWise = True Then

            ' These flag settings are the same ones done again after End If, so both paths leave
            ' AppGlobals in the same state.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            prg.Visible = False
            ' DoEvents processes pending window messages so the hidden progress bar repaints
            ' before control returns.
            Application.DoEvents()
        Else
            ' Written back to the caller's variable, which is what arms the abort check above for
            ' the next call.
            blnfrmVchTypeWise = True
            lbl.Text = "Group Opening Stock"
            ' Clearing both items and columns before adding columns keeps the new column set from
            ' being appended after a previous report's columns.
            lvw.Items.Clear()
            lvw.Columns.Clear()
            lvw.Refresh()
            ' DisplayHDR receives all eight header labels and lstRowTotal. lb3 and lb4 are
            ' overwritten a few lines below, after this call has run.
            DisplayHDR(lb1, lb2, lb3, lb4, lb5, lb6, lb7, lb8, lstRowTotal)
            ' The column order matches the lsttotal slots used for every row: 0 name, 1 type text,
            ' 2 quantity, 3 unit, 4 amount.
            lvw.Columns.Add("Group/Item", 300, HorizontalAlignment.Left)
            lvw.Columns.Add("Type", 120, HorizontalAlignment.Right)
            lvw.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            lvw.Columns.Add("Unit", 120, HorizontalAlignment.Left)


            ' The Amount column exists only when lstDet(7) is "Y". Rows still fill slot 4, which
            ' simply has no visible column otherwise.
            If lstDet(7) = "Y" Then
                lvw.Columns.Add("Amount", 120, HorizontalAlignment.Right)
            End If

            lvw.View = View.Details
            lvw.GridLines = True
            lvw.FullRowSelect = True
            ' Called only after all columns have been added, keyed by the report name
            ' "GroupOpnstk".
            ColWidthRet("GroupOpnstk", lvw)
            Dim strfilterstring As String

            ' The same filter text is spliced after a table alias (e.g. "main.") or used bare in
            ' every movement query below. Voucher type 39 is left out only when
            ' EnableJobWorkOut_JobTranfQty is False, so turning that setting on brings type-39
            ' rows into every quantity and amount.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then

                strfilterstring = "vchtype not in(12,13,26,27,30,31,32,36)"

            Else

                strfilterstring = "vchtype not in(12,13,26,27,30,31,32,39,36)"

            End If

            Dim ob As Long = 0
            Dim sql As String
            lb3.Text = "Group : - " & lstDet(1)
            ' In the multi-date company mode, the label text comes from asonfun. Otherwise
            ' lstDet(0) is parsed with CDate and shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = DateType_Multi Then
                lb4.Text = "Report Date As On : " & asonfun(lstDet(0))
            Else
                lb4.Text = "Report Date As On : " & Format(CDate(lstDet(0)), "dd-MM-yyyy")
            End If
            Dim dtLasttran As Date
            ' The day before the as-on date. It is used only in valuation method 3, as the date
            ' passed to ms.ItemCostingValue.
            dtLasttran = DateAdd(DateInterval.Day, -1, CDate(lstDet(0)))
            ' Seven slots, but only 0 to 4 are written. The array is reused for every subgroup and
            ' item row, so each row overwrites the previous values before its ListViewItem is
            ' built.
            Dim lsttotal(6) As String
            Dim recset As New ADODB.Recordset
            Dim mainunit As Long
            ' mainunit keeps its default 0 when config has no row with mastercode 1.
            sql = "Select v10 from config where mastercode=1"
            recset = QueryExecutor.RunSqlQueryReturn(sql, 1)
            If recset.RecordCount > 0 Then
                mainunit = recset.Fields("v10").Value
            End If

            ' StkValueMethod selects the revaluation branch for items further down. The codes
            ' handled are 0, 1, 2, 3 and 5.
            Dim stckvaluemethod As Integer = 0
            stckvaluemethod = InventorySettings.StkValueMethod
            ' Subgroups are the mastertype 5 rows whose parentgrp is among the code(s) returned by
            ' MasterName2Code for the group name. The result is pasted inside IN(...) as text.
            sql = "select code,name from master1 where  parentgrp in (" & ms.MasterName2Code(lstDet(1), 5, 0) & ") and mastertype=5 "
            Dim csCommand As New ADODB.Recordset
            Dim groupitemlist() As String
            csCommand = QueryExecutor.RunSqlQueryReturn(sql, 1)
            While csCommand.EOF = False
                ' The value is taken before ProgrVal is incremented, so with 4 subgroups the bar
                ' shows 0, 25, 50 and 75. The item loop starts the counter at 1 and reaches 100 on
                ' its last row.
                prg.Value = ProgrVal / csCommand.RecordCount * 100
                ProgrVal = ProgrVal + 1
                ' Only slots 0 to 3 are blanked here. Slot 4 is always rewritten before a row is
                ' added, so no stale amount is shown.
                lsttotal(0) = ""
                lsttotal(1) = ""
                lsttotal(2) = ""
                lsttotal(3) = ""
                ' With a single valuation method, each handled code makes the same call and passes
                ' the method number through. When items carry separate methods, code 11 is passed
                ' instead. The comma-separated result is split into groupitemlist.
                If InventorySettings.SeparateStkValuationMethodForItems = False Then
                    If stckvaluemethod = 1 Then
                        groupitemlist = Split(StkValuationMethod_Costing(csCommand.Fields("code").Value, stckvaluemethod, 0, lstDet(1)), ",")
                    ElseIf stckvaluemethod = 5 Then
                        groupitemlist = Split(StkValuationMethod_Costing(csCommand.Fields("code").Value, stckvaluemethod, 0, lstDet(1)), ",")
                    ElseIf stckvaluemethod = 2 Then
                        groupitemlist = Split(StkValuationMethod_Costing(csCommand.Fields("code").Value, stckvaluemethod, 0, lstDet(1)), ",")
                    ElseIf stckvaluemethod = 0 Then
                        groupitemlist = Split(StkValuationMethod_Costing(csCommand.Fields("code").Value, stckvaluemethod, 0, lstDet(1)), ",")
                    ElseIf stckvaluemethod = 3 Then
                        groupitemlist = Split(StkValuationMethod_Costing(csCommand.Fields("code").Value, stckvaluemethod, 0, lstDet(1)), ",")
                    End If
                Else
                    groupitemlist = Split(StkValuationMethod_Costing(csCommand.Fields("code").Value, 11, 0, lstDet(1)), ",")
                End If

                ' With lstDet(6) = "N", a subgroup row is added only when its quantity (element 0
                ' of the split result) is non-zero. VB converts the string for the numeric
                ' comparison, so "0" hides the row.
                If lstDet(6) = "N" Then
                    If groupitemlist(0) <> 0 Then
                        lsttotal(0) = "-> " & csCommand.Fields("name").Value
                        lsttotal(1) = "Units"
                        ' Element 0 of the split result is shown as the quantity and element 2 as
                        ' the amount. Element 1 is not displayed.
                        lsttotal(2) = FormatDecimal(groupitemlist(0), 2)
                        lsttotal(3) = "Units"
                        lsttotal(4) = FormatDecimal(groupitemlist(2), 2)
                        Dim lvitmGroupName As New ListViewItem(lsttotal)
                        ' Green marks subgroup rows, so they stand apart from the item rows that
                        ' follow.
                        lvitmGroupName.ForeColor = Color.Green

                        ' The Tag repeats lstDet in order, starting "GroupOpnstk;", with the
                        ' subgroup's name in place of the group name at index 1. Any reader that
                        ' splits it on ";" sees the same positions as lstDet.
                        lvitmGroupName.Tag = "GroupOpnstk;" & lstDet(0) & ";" & csCommand.Fields("name").Value & ";" & lstDet(2) & ";" & lstDet(3) & ";" & lstDet(4) & ";" & lstDet(5) & ";" & lstDet(6) & ";" & lstDet(7) & ";"
                        lvw.Items.Add(lvitmGroupName)
                    End If
                Else

                    ' When lstDet(6) is not "N", every subgroup gets a row, including those with
                    ' zero quantity.
                    lsttotal(0) = "-> " & csCommand.Fields("name").Value
                    lsttotal(1) = "Units"
                    lsttotal(2) = FormatDecimal(groupitemlist(0), 2)
                    lsttotal(3) = "Units"
                    lsttotal(4) = FormatDecimal(groupitemlist(2), 2)
                    Dim lvitmGroupName As New ListViewItem(lsttotal)
                    lvitmGroupName.ForeColor = Color.Green

                    lvitmGroupName.Tag = "GroupOpnstk;" & lstDet(0) & ";" & csCommand.Fields("name").Value & ";" & lstDet(2) & ";" & lstDet(3) & ";" & lstDet(4) & ";" & lstDet(5) & ";" & lstDet(6) & ";" & lstDet(7) & ";"
                    lvw.Items.Add(lvitmGroupName)


                End If

                csCommand.MoveNext()
            End While

            ' With lstDet(2) = "N", one query reads items with their tran2 movements only.
            ' Otherwise a UNION ALL adds masterbundle movements, and an outer GROUP BY sums both
            ' parts.
            If lstDet(2) = "N" Then
                sql = "select name as ItemName ,code,"

                If lstDet(3) = "ALL" Then
                    ' Opening figures for the "ALL" scope come from every masteropnitem row of the
                    ' item: v1 main, v2 alternate and v3 sub quantities, and v4 the value.
                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf lstDet(3) = "ONE" Then
                    ' For "ONE", every subquery is restricted to the single type-11 master whose
                    ' code MasterName2Code returns for lstDet(5).
                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as SubOpeningStock ,"
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as OpeningValue ,"
                End If
                sql = sql & " v25 as MRP ,  "
                sql = sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"


                If lstDet(3) = "ALL" Then
                    ' Each correlated subquery returns one summed row, or no row (NULL) when the
                    ' item has no matching tran2 record. The item loop turns NULL into 0.
                    sql = sql & "(select sum(main.v145) from tran2 as main where  main." & strfilterstring & " and main.mastercode1=master1.code "
                    ' funcGetStartDate's result is pasted into the SQL as is. The comparison is
                    ' strict, so records dated on that start date are not counted.
                    sql = sql & " and main.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by main.mastercode1)  as mainqty, "
                    sql = sql & "(select sum(alt.v146) from tran2 as alt where  alt." & strfilterstring & " and alt.mastercode1=master1.code "
                    sql = sql & " and alt.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by alt.mastercode1)  as altqty, "
                    ' Sub quantity and amount also skip type 4 rows. Main and alternate quantity
                    ' do not apply that condition.
                    sql = sql & "(select sum(sub.v147) from tran2 as sub where sub." & strfilterstring & " and sub.type<>4 and sub.mastercode1=master1.code "
                    sql = sql & " and sub.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by sub.mastercode1)  as subqty,"
                    sql = sql & "(select sum(Amt.v151) from tran2 as Amt where Amt." & strfilterstring & " and Amt.type<>4 and Amt.mastercode1=master1.code "
                    sql = sql & " and Amt.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by Amt.mastercode1)  as tAmt,"
                ElseIf lstDet(3) = "ONE" Then
                    sql = sql & " (select sum(main.v145) from tran2 as main where  main." & strfilterstring & " and main.mastercode1=master1.code and main.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and main.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & ""
                    sql = sql & " group by main.mastercode1) as mainqty, "
                    sql = sql & " (select sum(alt.v146) from tran2 as alt where  alt." & strfilterstring & " and alt.mastercode1=master1.code and alt.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and alt.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by alt.mastercode1) as altqty, "
                    sql = sql & " (select sum(sub.v147) from tran2 as sub where sub." & strfilterstring & " and sub.type<>4 and sub.mastercode1=master1.code and sub.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and sub.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by sub.mastercode1) as subqty, "
                    sql = sql & " (select sum(Amt.v151) from tran2 as Amt where Amt." & strfilterstring & " and Amt.type<>4 and Amt.mastercode1=master1.code and Amt.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and Amt.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by Amt.mastercode1) as tAmt, "
                End If
                ' Unit names are looked up in master1 through the item's v1, v4 and v8 codes.
                ' These become the unit columns; only mainUnit is displayed.
                sql = sql & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                sql = sql & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                sql = sql & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                sql = sql & " from master1  "
                ' Items are mastertype 6 rows with b18 = -1 whose parent is the selected group.
                ' This branch has no v45 condition.
                sql = sql & " where mastertype=6 and b18=-1"
                sql = sql & " and parentgrp in (" & ms.MasterName2Code(lstDet(1), 5, 0) & ") "
                sql = sql & " order by name"
            Else
                ' The outer select lists the opening columns as plain grouped columns and sums
                ' only the movement columns. Opening figures therefore appear once per item while
                ' the tran2 and masterbundle quantities add up.
                sql = "select ItemName,code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp,mainunit,altunit,subunit,sum(mainqty1) as mainqty,sum(altqty1) as altqty, sum(subqty1) as subqty,sum(tamt1) as tamt"
                sql = sql & " from(select name as ItemName ,code,"
                If lstDet(3) = "ALL" Then
                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf lstDet(3) = "ONE" Then
                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as SubOpeningStock ,"
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as OpeningValue ,"
                End If
                sql = sql & " v25 as MRP ,  "
                sql = sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                If lstDet(3) = "ALL" Then
                    sql = sql & "(select sum(main.v145) from tran2 as main where  main." & strfilterstring & " and main.mastercode1=master1.code "
                    sql = sql & " and main.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by main.mastercode1)  as mainqty1, "
                    sql = sql & "(select sum(alt.v146) from tran2 as alt where  alt." & strfilterstring & " and alt.mastercode1=master1.code "
                    sql = sql & " and alt.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by alt.mastercode1)  as altqty1, "
                    sql = sql & "(select sum(sub.v147) from tran2 as sub where sub." & strfilterstring & " and sub.type<>4 and sub.mastercode1=master1.code "
                    sql = sql & " and sub.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by sub.mastercode1)  as subqty1,"
                    sql = sql & "(select sum(Amt.v151) from tran2 as Amt where Amt." & strfilterstring & " and Amt.type<>4 and Amt.mastercode1=master1.code "
                    sql = sql & " and Amt.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by Amt.mastercode1)  as tAmt1,"
                ElseIf lstDet(3) = "ONE" Then
                    sql = sql & " (select sum(main.v145) from tran2 as main where  main." & strfilterstring & " and main.mastercode1=master1.code and main.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and main.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by main.mastercode1) as mainqty1, "
                    sql = sql & " (select sum(alt.v146) from tran2 as alt where  alt." & strfilterstring & " and alt.mastercode1=master1.code and alt.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and alt.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by alt.mastercode1) as altqty1, "
                    sql = sql & " (select sum(sub.v147) from tran2 as sub where sub." & strfilterstring & " and sub.type<>4 and sub.mastercode1=master1.code and sub.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and sub.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by sub.mastercode1) as subqty1, "
                    sql = sql & " (select sum(Amt.v151) from tran2 as Amt where Amt." & strfilterstring & " and Amt.type<>4 and Amt.mastercode1=master1.code and Amt.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and Amt.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by Amt.mastercode1) as tAmt1, "
                End If
                sql = sql & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                sql = sql & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                sql = sql & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                sql = sql & " from master1  "
                ' Both halves of the union keep only items with v45 <> 4, so such items are
                ' missing from this branch but present when lstDet(2) is "N".
                sql = sql & " where mastertype=6 and b18=-1 and v45<>4 "
                sql = sql & " and parentgrp in (" & ms.MasterName2Code(lstDet(1), 5, 0) & ") "
                ' Both halves select the same opening columns for an item, so they collapse into
                ' one group in the outer query.
                sql = sql & " union all "
                sql = sql & "select name as ItemName ,code,"

                If lstDet(3) = "ALL" Then
                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf lstDet(3) = "ONE" Then
                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as SubOpeningStock ,"
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & ms.MasterName2Code(lstDet(5), 11, 0) & ") as OpeningValue ,"
                End If

                sql = sql & " v25 as MRP ,  "
                sql = sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                If lstDet(3) = "ALL" Then
                    ' masterbundle movements count only when their vchcode belongs to a tran2 row
                    ' with rectype <> 16 and trantype = 1. They are matched to the item through
                    ' griditemcode and, for "ONE", through mccode.
                    sql = sql & "(select sum(main.mainqty) from masterbundle as main where main." & strfilterstring & " and main.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  main.griditemcode=master1.code "
                    sql = sql & " and main.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by main.griditemcode)  as mainqty1, "
                    sql = sql & "(select sum(alt.altqty) from masterbundle as alt where alt." & strfilterstring & " and alt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  alt.griditemcode=master1.code "
                    sql = sql & " and alt.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "
                    sql = sql & " group by alt.griditemcode)  as altqty1, "
                    sql = sql & "(select sum(sub.subqty) from masterbundle as sub where sub." & strfilterstring & " and sub.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  sub.griditemcode=master1.code "
                    sql = sql & " and sub.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by sub.griditemcode)  as subqty1,"
                    sql = sql & "(select sum(Amt.GrdTag_GrdAmount) from masterbundle as Amt  where Amt." & strfilterstring & " and Amt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  Amt.griditemcode=master1.code and Amt.dated <   " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  group by Amt.griditemcode)  as tAmt1,"

                ElseIf lstDet(3) = "ONE" Then
                    sql = sql & " (select sum(main.mainqty) from masterbundle as main where main." & strfilterstring & " and main.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  main.griditemcode=master1.code and main.mccode = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and main.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by main.griditemcode) as mainqty1, "
                    sql = sql & " (select sum(alt.altqty) from masterbundle as alt where alt." & strfilterstring & " and alt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  alt.griditemcode=master1.code and alt.mccode = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and alt.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by alt.griditemcode) as altqty1, "
                    sql = sql & " (select sum(sub.subqty) from masterbundle as sub where sub." & strfilterstring & " and sub.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  sub.griditemcode=master1.code and sub.mccode = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and sub.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & " group by sub.griditemcode) as subqty1, "
                    sql = sql & " (select sum(Amt.GrdTag_GrdAmount) from masterbundle as Amt  where Amt." & strfilterstring & " and Amt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  Amt.griditemcode=master1.code and Amt.mccode = " & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                    sql = sql & " and Amt.dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                    sql = sql & "  group by Amt.griditemcode) as tAmt1, "
                End If
                sql = sql & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                sql = sql & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                sql = sql & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                sql = sql & " from master1  "
                sql = sql & " where mastertype=6 and b18=-1 and v45<>4 "
                sql = sql & " and parentgrp in (" & ms.MasterName2Code(lstDet(1), 5, 0) & ") "
                ' Example: tran2 gives mainqty1 = 40 and masterbundle gives 15 for the same item;
                ' the group yields mainqty = 55 alongside a single MainOpeningStock value.
                sql = sql & ")as v group by ItemName,code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp,mainunit,altunit,subunit"
                sql = sql & " order by ItemName"
            End If
            Dim csCommand1 As New ADODB.Recordset

            csCommand1 = QueryExecutor.RunSqlQueryReturn(sql, 1)

            ' Starting at 1 makes the bar reach 100 on the last item.
            ProgrVal = 1
            Dim sqlstr As String
            Dim dblqty As Double
            Dim dblamount As Double
            Dim dblBillqty As Double
            Dim billamount As Double
            Dim strItemCalDate1 As String


            While Not csCommand1.EOF
                prg.Value = ProgrVal / csCommand1.RecordCount * 100
                ProgrVal = ProgrVal + 1

                ' Reset for every item, so a rate from the previous item never carries over.
                Dim dblrate As Double
                dblrate = 0
                ' Subqueries with no matching rows come back as DBNull, and each field is mapped
                ' to 0 so the sums below stay numeric.
                If IsDBNull(csCommand1.Fields("mainqty").Value) = False Then
                    dblqty = csCommand1.Fields("mainqty").Value
                Else
                    dblqty = 0
                End If

                If IsDBNull(csCommand1.Fields("MainOpeningStock").Value) = False Then
                    dblBillqty = csCommand1.Fields("MainOpeningStock").Value
                Else
                    dblBillqty = 0
                End If

                If IsDBNull(csCommand1.Fields("OpeningValue").Value) = False Then
                    billamount = csCommand1.Fields("OpeningValue").Value
                Else
                    billamount = 0
                End If

                If IsDBNull(csCommand1.Fields("tAmt").Value) = False Then
                    dblamount = csCommand1.Fields("tAmt").Value
                Else
                    dblamount = 0
                End If

                Dim dblinvqty As Double
                Dim dblinvamount As Double

                ' Example: an opening quantity of 30 plus 40 moved before the start date gives 70.
                ' The amounts combine the same way.
                dblinvqty = dblBillqty + dblqty
                dblinvamount = dblamount + billamount


                ' This is the average rate from the combined amount and quantity. It is made
                ' positive because amount and quantity can carry opposite signs. With a zero
                ' dblinvqty the division is skipped and the rate stays 0.
                ' Example: 3500 over 70 gives 50, and -3500 over 70 also ends as 50.
                If dblinvqty <> 0 Then dblrate = dblinvamount / dblinvqty
                If dblrate < 0 Then
                    dblrate = dblrate * -1
                End If


                ' When items carry separate valuation methods, none of the revaluation below runs,
                ' and the displayed amount remains the tAmt sum read above.
                If InventorySettings.SeparateStkValuationMethodForItems = False Then
                    sqlstr = ""

                    ' Method 1 values stock at the rate of the latest vchtype 2 transaction before
                    ' the start date. Vouchers appearing in tran2 with adjrectype 25 or 8 and
                    ' vchtype 9 or 2 are excluded.
                    If stckvaluemethod = 1 Then

                        If lstDet(2) = "N" Then
                            ' TOP 1 combined with ORDER BY dated DESC returns the newest
                            ' qualifying row only.
                            sqlstr = "select top 1 v145,v146,v147,v151 from tran2 where " & strfilterstring & " and type<>4 " & _
                           "and vchcode not in" & _
                           "(select vchcode from tran2 as t" & _
                           " where t.adjrectype in(25,8) and t.vchtype in(9,2))" & _
                           " and mastercode1=" & csCommand1.Fields("code").Value & " and vchtype=2 "

                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "

                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mastercode2=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If

                            sqlstr = sqlstr & " order by dated desc "


                        Else
                            sqlstr = "select top 1 v145,v146,v147,v151 from tran2 where " & strfilterstring & " and type<>4 " & _
                           "and vchcode not in" & _
                           "(select vchcode from tran2 as t" & _
                           " where t.adjrectype in(25,8) and t.vchtype in(9,2))" & _
                           " and mastercode1=" & csCommand1.Fields("code").Value & " and vchtype=2 "

                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "

                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mastercode2=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If

                            ' The tran2 part is wrapped in a derived table so its TOP 1 and ORDER
                            ' BY apply before the UNION ALL. The union then returns at most one
                            ' tran2 row and one masterbundle row.
                            sqlstr = "select * from (" & sqlstr & " order by dated desc ) as a "

                            sqlstr = sqlstr & " union all "

                            ' The union takes its column names from the first select, so
                            ' masterbundle's mainqty and GrdTag_GrdAmount are read below as v145
                            ' and v151.
                            sqlstr = sqlstr & "  select top 1 mainqty,altqty,subqty,GrdTag_GrdAmount " & _
                                   "from masterbundle where " & strfilterstring & " and vchcode in(select vchcode from tran2 as t " & _
                                   "where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t " & _
                                   "where t.adjrectype in(25,8) and t.vchtype in(9,2)) " & _
                                   " and griditemcode=" & csCommand1.Fields("code").Value & " and vchtype=2 "

                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "

                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mccode=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If
                        End If

                        Dim rssqlMaininv As New ADODB.Recordset

                        rssqlMaininv = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)

                        ' Every returned row overwrites dblrate, so in the union case the
                        ' masterbundle row, when present, decides the rate.
                        If rssqlMaininv.RecordCount > 0 Then
                            While Not rssqlMaininv.EOF

                                ' Example: v151 = 3500 over v145 = 70 gives a rate of 50. With 40
                                ' in stock the amount becomes 2000.
                                If IsDBNull(rssqlMaininv.Fields("v145").Value) = False Then
                                    dblrate = rssqlMaininv.Fields("v151").Value / rssqlMaininv.Fields("v145").Value
                                End If
                                rssqlMaininv.MoveNext()
                            End While
                        End If
                        ' When the query returns no rows, dblrate still holds the average rate
                        ' from above, so the amount becomes quantity times that average. Opening
                        ' value alone is used only when that rate is also zero.
                        If dblrate <> 0 Then
                            dblamount = dblinvqty * dblrate
                        Else
                            dblamount = billamount
                        End If

                        dblrate = dblamount / dblinvqty

                        If dblrate < 0 Then
                            dblrate = dblrate * -1
                        End If
                    ElseIf stckvaluemethod = 5 Then
                        ' Method 5 multiplies the item's v31 value from master1 by the stock
                        ' quantity. With no matching row, dblamount keeps the tAmt sum.
                        sqlstr = "select v31 from master1 where code=" & csCommand1.Fields("code").Value & " "


                        Dim rssqlMaininv As New ADODB.Recordset

                        rssqlMaininv = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)

                        If rssqlMaininv.RecordCount > 0 Then
                            While Not rssqlMaininv.EOF
                                dblamount = rssqlMaininv.Fields("v31").Value * dblinvqty
                                rssqlMaininv.MoveNext()
                            End While
                        End If
                        dblrate = dblamount / dblinvqty

                        If dblrate < 0 Then
                            dblrate = dblrate * -1
                        End If
                    ElseIf stckvaluemethod = 2 Then

                        ' Method 2 follows method 1 but takes the latest vchtype 9 transaction
                        ' instead.
                        If lstDet(2) = "N" Then
                            sqlstr = "select top 1 v145,v146,v147,v151 from tran2 where " & strfilterstring & " and type<>4" & _
                           " and vchcode not in(select vchcode from tran2 as t" & _
                           " where t.adjrectype in(25,8) and t.vchtype in(9,2))" & _
                           " and mastercode1=" & csCommand1.Fields("code").Value & " and vchtype=9 "

                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "

                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mastercode2=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If

                            sqlstr = sqlstr & " order by dated desc "

                        Else
                            sqlstr = "select top 1 v145,v146,v147,v151 from tran2 where " & strfilterstring & " and type<>4" & _
                           " and vchcode not in(select vchcode from tran2 as t" & _
                           " where t.adjrectype in(25,8) and t.vchtype in(9,2))" & _
                           " and mastercode1=" & csCommand1.Fields("code").Value & " and vchtype=9 "

                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & "  "

                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mastercode2=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If

                            sqlstr = "select * from (" & sqlstr & " order by dated desc ) as a "

                            sqlstr = sqlstr & " union all "

                            sqlstr = sqlstr & "  select top 1 mainqty,altqty,subqty,GrdTag_GrdAmount " & _
                                   "from masterbundle where " & strfilterstring & " and vchcode in(select vchcode from tran2 as t " & _
                                   "where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t " & _
                                   "where t.adjrectype in(25,8) and t.vchtype in(9,2)) " & _
                                   " and griditemcode=" & csCommand1.Fields("code").Value & " and vchtype=9 "
                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "

                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mccode=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If

                        End If

                        Dim rssqlMaininv As New ADODB.Recordset
                        rssqlMaininv = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)

                        If rssqlMaininv.RecordCount > 0 Then
                            While Not rssqlMaininv.EOF
                                If IsDBNull(rssqlMaininv.Fields("v145").Value) = False Then
                                    ' The quantity is negated before dividing. Example: v151 =
                                    ' 1200 and v145 = -20 give 1200 / 20 = 60.
                                    dblrate = rssqlMaininv.Fields("v151").Value / (rssqlMaininv.Fields("v145").Value * -1)
                                End If
                                rssqlMaininv.MoveNext()
                            End While
                        End If
                        If dblrate <> 0 Then
                            dblamount = dblinvqty * dblrate
                        Else
                            dblamount = billamount
                        End If

                        dblrate = dblamount / dblinvqty

                        If dblrate < 0 Then
                            dblrate = dblrate * -1
                        End If
                    ElseIf stckvaluemethod = 0 Then

                        ' Method 0 walks the item's records from the newest voucher backwards
                        ' until the stock quantity is used up.
                        If lstDet(2) = "N" Then
                            ' Opening rows get vchcode 0, so ORDER BY vchcode DESC places them
                            ' after every voucher. Columns are named v1 (quantity) and v4 (value)
                            ' for all unioned parts.
                            sqlstr = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & csCommand1.Fields("code").Value & ""
                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mastercode2=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If
                            sqlstr = sqlstr & "   union all"
                            sqlstr = sqlstr & " select  v145,v151,vchcode from tran2 where mastercode1=" & csCommand1.Fields("code").Value & " and vchtype=2 "
                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & ""
                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mastercode2=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If
                            sqlstr = sqlstr & "   ) as v order by vchcode desc"

                        Else
                            sqlstr = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & csCommand1.Fields("code").Value & ""
                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mastercode2=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If
                            sqlstr = sqlstr & "   union all"
                            sqlstr = sqlstr & " select  v145,v151,vchcode from tran2 where mastercode1=" & csCommand1.Fields("code").Value & " and vchtype=2 "
                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & ""
                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mastercode2=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If
                            sqlstr = sqlstr & " union all "
                            sqlstr = sqlstr & "  select mainqty,GrdTag_GrdAmount,vchcode from masterbundle where griditemcode=" & csCommand1.Fields("code").Value & " and vchtype=2 "
                            sqlstr = sqlstr & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                            If lstDet(3) = "ONE" Then
                                sqlstr = sqlstr & " and mccode=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                            ElseIf lstDet(3) = "ALL" Then
                                sqlstr = sqlstr & " "
                            End If
                            sqlstr = sqlstr & " ) as v order by vchcode desc"

                        End If

                        Dim rssqlMaininv As New ADODB.Recordset

                        rssqlMaininv = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)

                        Dim dblval As Double
                        Dim dblbal As Double
                        dblval = 0
                        ' dblbal is the quantity still to be valued. It starts at the full stock
                        ' quantity.
                        dblbal = dblinvqty

                        If rssqlMaininv.RecordCount > 0 Then
                            While Not rssqlMaininv.EOF

                                ' While a record's quantity is smaller than the balance, its full
                                ' value is taken. The record that reaches the balance contributes
                                ' only a pro-rated share. Example: stock 25, records (10, 600)
                                ' then (20, 1000): balance drops to 15, then 1000 / 20 × 15 = 750
                                ' is added, giving 1350. Once the balance is 0, later positive
                                ' records add nothing.
                                If dblbal - rssqlMaininv.Fields("v1").Value > 0 Then
                                    dblbal = dblbal - rssqlMaininv.Fields("v1").Value
                                    dblval = dblval + rssqlMaininv.Fields("v4").Value
                                Else
                                    dblval = dblval + (rssqlMaininv.Fields("v4").Value / rssqlMaininv.Fields("v1").Value) * dblbal
                                    dblbal = 0
                                End If
                                rssqlMaininv.MoveNext()

                            End While

                        End If
                        ' The amount is whatever value the walk collected, so 0 when the query
                        ' returns no rows.
                        dblamount = dblval
                        dblrate = dblamount / dblinvqty

                        If dblrate < 0 Then
                            dblrate = dblrate * -1
                        End If
                    ElseIf stckvaluemethod = 3 Then
                        ' Method 3 sums a costing value over the type-11 masters with b1 = -1 that
                        ' fall within the chosen scope.
                        sqlstr = "select code from master1 as m where m.mastertype=11 and m.b1=-1"

                        If lstDet(3) = "ONE" Then
                            sqlstr = sqlstr & " and code=" & ms.MasterName2Code(lstDet(5), 11, 0) & " "
                        ElseIf lstDet(3) = "ALL" Then
                            sqlstr = sqlstr & " "
                        ElseIf lstDet(3) = "GROUP" Then
                            ' "GROUP" takes codes from SubItemCategory(lstDet(4)), and "SELECTED"
                            ' takes the code list kept in AppGlobals.TempSelectedMC.
                            sqlstr = sqlstr & " and code in (" & SubItemCategory(lstDet(4)) & "- 1 ) "
                        ElseIf lstDet(3) = "SELECTED" Then
                            sqlstr = sqlstr & " and code in (" & AppGlobals.TempSelectedMC & ") "
                        End If

                        Dim rssqlMaininv As New ADODB.Recordset
                        rssqlMaininv = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)

                        Dim dblInvQty1 As Double
                        Dim dblinvamt1 As Double
                        Dim dblbal1 As Double

                        Dim dblItemValue As Double
                        Dim lastmccode As Long
                        dblinvamt1 = 0
                        dblbal1 = 0
                        dblInvQty1 = 0

                        ' -1 guarantees that the first pass through the loop takes the assignment
                        ' branch at the comparison below.
                        lastmccode = -1

                        If rssqlMaininv.RecordCount > 0 Then
                            While Not rssqlMaininv.EOF

                                If lstDet(2) = "N" Then
                                    sqlstr = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated from masteropnitem where mastercode2 = " & rssqlMaininv.Fields("code").Value & " and mastercode1=" & csCommand1.Fields("code").Value & " "
                                    sqlstr = sqlstr & " union all "
                                    sqlstr = sqlstr & "  select  v145,v151,vchcode,vchtype,dated from tran2 where type<>4 and mastercode2 = " & rssqlMaininv.Fields("code").Value & " and " & strfilterstring & " and mastercode1=" & csCommand1.Fields("code").Value & "  "
                                    sql = sql & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                                    sqlstr = sqlstr & "  order by dated,vchtype,vchcode  "


                                Else
                                    sqlstr = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated from masteropnitem where mastercode2 = " & rssqlMaininv.Fields("code").Value & " and mastercode1=" & csCommand1.Fields("code").Value & " "
                                    sqlstr = sqlstr & " union all "
                                    sqlstr = sqlstr & "  select  v145,v151,vchcode,vchtype,dated from tran2 where type<>4 and mastercode2 = " & rssqlMaininv.Fields("code").Value & " and " & strfilterstring & " and mastercode1=" & csCommand1.Fields("code").Value & "  "
                                    sql = sql & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "

                                    sqlstr = sqlstr & " union all "

                                    sqlstr = sqlstr & "  select mainqty,GrdTag_GrdAmount,vchcode,vchtype,dated from masterbundle where mccode = " & rssqlMaininv.Fields("code").Value & " and " & strfilterstring & " and vchcode in(select vchcode from tran2 as t " & _
                                                     "where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t " & _
                                                     "where t.adjrectype in(25,8) and t.vchtype in(9,2))" & _
                                                     " and griditemcode=" & csCommand1.Fields("code").Value & "  "
                                    sql = sql & " and dated < " & funcGetStartDate(CDate(lstDet(0)), 0, False) & " "
                                    sqlstr = sqlstr & "  order by dated,vchtype,vchcode  "

                                End If

                                Dim rssqlmcwise As New ADODB.Recordset

                                rssqlmcwise = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                                dblbal1 = 0
                                dblInvQty1 = 0
                                While Not rssqlmcwise.EOF

                                    If rssqlmcwise.Fields("v1").Value < 0 Then
                                        If rssqlmcwise.Fields("vchtype").Value = 9 Or rssqlmcwise.Fields("vchtype").Value = 10 Or rssqlmcwise.Fields("vchtype").Value = 11 Or rssqlmcwise.Fields("vchtype").Value = 5 Then
                                            dblInvQty1 = dblbal1 + rssqlmcwise.Fields("v1").Value

                                            dblbal1 = dblbal1 + rssqlmcwise.Fields("v1").Value
                                        Else

                                            dblbal1 = dblbal1 + rssqlmcwise.Fields("v1").Value

                                        End If
                                    Else

                                        If rssqlmcwise.Fields("vchtype").Value = 9 Or rssqlmcwise.Fields("vchtype").Value = 10 Or rssqlmcwise.Fields("vchtype").Value = 11 Then

                                            dblInvQty1 = dblbal1 + rssqlmcwise.Fields("v1").Value
                                            dblbal1 = dblbal1 + rssqlmcwise.Fields("v1").Value
                                        Else
                                            dblbal1 = dblbal1 + rssqlmcwise.Fields("v1").Value
                                            dblinvamt1 = dblinvamt1 + rssqlmcwise.Fields("v4").Value

                                        End If
                                    End If
                                    rssqlmcwise.MoveNext()
                                End While


                                ' The costing date is the day before the as-on date. It is
                                ' converted to text here (as-on text in the multi-date mode) and
                                ' parsed back with CDate in the call below.
                                If AppGlobals.Comp_CompanyDateType = DateType_Multi Then
                                    strItemCalDate1 = AsOnDateText(dtLasttran)
                                Else
                                    strItemCalDate1 = dtLasttran
                                End If


                                ' The result of ItemCostingValue for this item and type-11 master
                                ' is the value that counts for this pass.
                                dblinvamt1 = ms.ItemCostingValue(csCommand1.Fields("code").Value, rssqlMaininv.Fields("code").Value, CDate(strItemCalDate1))

                                ' lastmccode holds the item code, which does not change inside
                                ' this loop. The first pass therefore assigns and later passes
                                ' add. Example: values 400 and 250 for two masters give 650. With
                                ' no qualifying masters, dblamount keeps the tAmt sum.
                                If lastmccode <> csCommand1.Fields("code").Value Then
                                    dblItemValue = dblinvamt1
                                Else
                                    dblItemValue = dblItemValue + dblinvamt1
                                End If
                                dblamount = dblItemValue
                                lastmccode = csCommand1.Fields("code").Value

                                rssqlMaininv.MoveNext()
                            End While

                        End If
                        dblrate = dblamount / dblinvqty

                        If dblrate < 0 Then
                            dblrate = dblrate * -1
                        End If
                    End If

                End If


                ' With lstDet(6) = "N", items whose combined quantity is zero get no row and add
                ' nothing to the totals.
                If lstDet(6) = "N" Then
                    If dblinvqty <> 0 Then
                        lsttotal(0) = csCommand1.Fields("ItemName").Value
                        lsttotal(1) = "Item"
                        lsttotal(2) = FormatDecimal(dblinvqty, 2)
                        ' lstRowTotal belongs to the caller and is kept as formatted text. A blank
                        ' slot is treated as 0 before adding. Example: "" plus 12.5 becomes
                        ' "12.50".
                        If Len(Trim(lstRowTotal(2))) = 0 Then
                            lstRowTotal(2) = 0
                        End If
                        lstRowTotal(2) = FormatDecimal(CDbl(lstRowTotal(2)) + dblinvqty, 2)
                        lsttotal(3) = csCommand1.Fields("mainUnit").Value
                        lsttotal(4) = FormatDecimal(dblamount, 2)
                        If Len(Trim(lstRowTotal(4))) = 0 Then
                            lstRowTotal(4) = 0
                        End If
                        lstRowTotal(4) = FormatDecimal(CDbl(lstRowTotal(4)) + dblamount, 2)

                        Dim lvitmGroupName As New ListViewItem(lsttotal)

                        ' The comparison is plain text against the financial-year start formatted
                        ' as dd-MM-yyyy, so lstDet(0) must use that format to match.
                        If lstDet(0) <> Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") Then
                            ' When the as-on date is not the financial-year start, the Tag is a
                            ' semicolon list starting "OpeningStockMCWise;ONE;;" and carrying the
                            ' item name, the as-on date and lstDet(7) and lstDet(2).
                            lvitmGroupName.Tag = "OpeningStockMCWise;ONE;;" & csCommand1.Fields("ItemName").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & lstDet(0) & ";" & "Name" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & lstDet(7) & ";" & ";" & lstDet(2) & ";"

                            lvw.Items.Add(lvitmGroupName)
                        Else
                            ' On the financial-year start date, the Tag holds only the item code
                            ' followed by ";".
                            lvitmGroupName.Tag = csCommand1.Fields("code").Value & ";"
                            lvw.Items.Add(lvitmGroupName)
                        End If


                    End If

                Else


                    ' When lstDet(6) is not "N", every item gets a row and counts toward the
                    ' totals, even with zero quantity.
                    lsttotal(0) = csCommand1.Fields("ItemName").Value
                    lsttotal(1) = "Item"
                    lsttotal(2) = FormatDecimal(dblinvqty, 2)
                    If Len(Trim(lstRowTotal(2))) = 0 Then
                        lstRowTotal(2) = 0
                    End If
                    lstRowTotal(2) = FormatDecimal(CDbl(lstRowTotal(2)) + dblinvqty, 2)
                    lsttotal(3) = csCommand1.Fields("mainUnit").Value
                    lsttotal(4) = FormatDecimal(dblamount, 2)
                    If Len(Trim(lstRowTotal(4))) = 0 Then
                        lstRowTotal(4) = 0
                    End If
                    lstRowTotal(4) = FormatDecimal(CDbl(lstRowTotal(4)) + dblamount, 2)

                    Dim lvitmGroupName As New ListViewItem(lsttotal)

                    If lstDet(0) <> Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") Then

                        lvitmGroupName.Tag = "OpeningStockMCWise;ONE;;" & csCommand1.Fields("ItemName").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & lstDet(0) & ";" & "Name" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & lstDet(7) & ";" & lstDet(2) & ";"
                        lvw.Items.Add(lvitmGroupName)
                    Else

                        lvitmGroupName.Tag = csCommand1.Fields("code").Value & ";"
                        lvw.Items.Add(lvitmGroupName)
                    End If

                End If

                csCommand1.MoveNext()
            End While
        End If

        ' Runs on both the abort path and the full path, leaving the same AppGlobals flags and
        ' hidden progress bar either way.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        prg.Visible = False
        Application.DoEvents()

    End Sub
End Class
