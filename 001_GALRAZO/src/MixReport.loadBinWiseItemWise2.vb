' Builds a bin-wise, item-wise stock listing in a ListView as of one report date, with optional
' columns for main, alternate and sub quantities, per-unit prices and value. The single method
' reads its settings from positional entries of the ReportFilters list. From them it lays out the
' columns and header labels and builds one SQL statement whose subqueries total the bin-item
' movements. Each returned row then becomes a list item. Column layout and row filling test the
' same flags in the same order, so each cell lands under its header. The ByRef ReportReload flag,
' together with the refresh check box, decides whether a call builds the report or returns at
' once.
Partial Public Class MixReport


    ''' <summary>
    ''' Everything is passed ByRef and owned by the caller, and nothing is returned. Results go only
    ''' into MastList, the labels and the AppGlobals flags. ReportFilters must hold entries up to
    ''' index 13, because indexes 0 to 6 and 8 to 13 are all read: 0 is the date, 1 to 3 the item
    ''' filter, 4 to 6 the bin filter, and 9 to 13 the column options.
    ''' </summary>
    Public Sub loadBinWiseItemWise2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpRowCounter As Long
        Dim fst As String
        ' When a refresh is requested while ReportReload is already True, the whole build is
        ' skipped and the current list stays as it is. The globals and the progress bar are still
        ' reset exactly as at the normal end of the method.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Because the flag is ByRef, the caller's variable is now True, so a later call with the
        ' refresh box ticked takes the early exit above until the caller clears it again.
        ReportReload = True

        LableHading.Text = "Bin Wise Item Wise Stock2"
        ' Columns are cleared along with the items because the set of columns depends on the
        ' option flags, and columns left from an earlier run would put the new cells under the
        ' wrong headers.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        gridviewHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Item(13) changes only the caption and width of the first column; every row still puts
        ' the item name in that cell.
        If ReportFilters.Item(13) = "Y" Then
            MastList.Columns.Add("Bin Name/Item Name", 200, HorizontalAlignment.Left)

        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If

        ' Each quantity flag adds a unit column and a quantity column, and together with the value
        ' flag Item(12) also a price column. The order here, main, then alternate, then sub, then
        ' value, is the order in which the loop fills cells, so changing one means changing the
        ' other. Example: Item(9)=Y, Item(12)=Y and the others N give Item Name, Unit, Total Bin
        ' Qty., Main Price, Value.
        If ReportFilters.Item(9) = "Y" Then
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Bin Qty.", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(9) = "Y" And ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Main Price", 150, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt. Qty", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(10) = "Y" And ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Alt. Price", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(11) = "Y" Then
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Qty", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(11) = "Y" And ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Sub Price", 150, HorizontalAlignment.Right)
        End If
        ' Value is always the last column, so with all three quantity flags and the value flag on
        ' there are eleven columns, which fits within the slots of ledgervalue.
        If ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Value", 150, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' This second call comes after the columns exist and just before the header label texts
        ' are assigned, so those assignments run after anything it sets.
        gridviewHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' These texts are only labels; the matching SQL conditions for the same modes are appended
        ' after the subqueries. A mode not listed here leaves Lbl_Header2 untouched by this block.
        If ReportFilters.Item(1) = "ALL" Then
            Lbl_Header2.Text = "All Items "
        ElseIf ReportFilters.Item(1) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(1) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(3)
        ElseIf ReportFilters.Item(1) = "SELECTED" Then
            Lbl_Header2.Text = "Selected Items"
        ElseIf ReportFilters.Item(1) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(3)
        End If
        ' The same bin modes are tested again below, first to choose which set of total subqueries
        ' to build and then to add the outer filter.
        If ReportFilters.Item(4) = "ALL" Then
            Lbl_Header4.Text = "All Bin"
        ElseIf ReportFilters.Item(4) = "Under MC" Then
            Lbl_Header4.Text = "Under MC : " & ReportFilters.Item(5)
        ElseIf ReportFilters.Item(4) = "ONE" Then
            Lbl_Header4.Text = "Bin Name : " & ReportFilters.Item(6)
        End If
        ' If the company date type equals BS, the date goes through SysDateConvert; otherwise it
        ' is shown in dd-MM-yyyy form.
        If AppGlobals.Comp_CompanyDateType = BS Then
            Lbl_Header5.Text = "Report Date As On : " & SysDateConvert(CDate(ReportFilters.Item(0)))
        Else
            Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy")
        End If

        ' Slots 0 to 13 are reset to empty strings for each row, and a row fills at most eleven of
        ' them.
        Dim ledgervalue(14) As String

        ' loadFirstRowView receives the report key and the list before any rows are added.
        loadFirstRowView("BinWiseItemWise2", MastList)

        Dim LVI As ListViewItem
        Dim PCS As Double = 0
        Dim IRate As Double = 0
        Dim IValue As Double = 0
        ' The inner query groups bin-item rows by mastercode, mastercode1 and mastercode2 and
        ' attaches per-group totals through correlated subqueries. The outer select exists only so
        ' the result can be ordered by the IName alias.
        fst = "select * from (select mastercode,mastercode1,mastercode2"
        fst += ",(select name from master1 as m1 where m1.code=masterbinitem.mastercode) as IName"
        ' Every total subquery applies the same exclusions: the listed vchtype values, any vchcode
        ' found in tran2 with rectype 16 and trantype 1, and any row dated after the report date.
        ' In ALL mode the v1, v2 and v3 totals are matched on all three codes of the current
        ' group.
        If ReportFilters.Item(4) = "ALL" Then
            fst += ",(select sum(v1) from masterbinitem as m2 where m2.vchtype not in(12,13,26,27,30,31,32) and m2.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1)  and m2.mastercode2=masterbinitem.mastercode2 and m2.mastercode1=masterbinitem.mastercode1 and m2.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += "  ) as IMqty"
            fst += ",(select sum(v2) from masterbinitem as m3 where m3.vchtype not in(12,13,26,27,30,31,32) and m3.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1)  and m3.mastercode2=masterbinitem.mastercode2 and m3.mastercode1=masterbinitem.mastercode1 and m3.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += " ) as IAqty"
            fst += ",(select sum(v3) from masterbinitem as m4 where m4.vchtype not in(12,13,26,27,30,31,32) and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += " ) as ISqty"
            ' Each unit name comes from the item's own master1 row, whose v1, v4 and v8 fields
            ' hold codes of other master1 rows; the names of those rows are returned as IMunit,
            ' IAunit and ISunit.
            fst += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IMunit"
            fst += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IAunit"
            fst += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as ISunit"
            ' IVqty totals v6 for the code looked up from Item(6), not for the group's own
            ' mastercode2.
            fst = fst & ",(select sum(v6) from masterbinitem as m5 where m5.vchtype not in(12,13,26,27,30,31,32) and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m5.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += "   ) as IVqty"
        ElseIf ReportFilters.Item(4) = "Under MC" Then
            ' In Under MC mode the totals are fixed to the code looked up from Item(6) with type
            ' 130 and the code looked up from Item(5) with type 11, instead of being matched to
            ' the group's mastercode1 and mastercode2.
            fst = fst & ",(select sum(v1) from masterbinitem as m2 where m2.vchtype not in(12,13,26,27,30,31,32) and m2.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1)  and m2.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m2.mastercode1=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " and m2.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += "  ) as IMqty"
            fst = fst & ",(select sum(v2) from masterbinitem as m3 where m3.vchtype not in(12,13,26,27,30,31,32) and m3.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1)  and m3.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m3.mastercode1=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " and m3.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += " ) as IAqty"
            fst = fst & ",(select sum(v3) from masterbinitem as m4 where m4.vchtype not in(12,13,26,27,30,31,32) and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m4.mastercode1=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " and m4.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += "  ) as ISqty"
            fst += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IMunit"
            fst += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IAunit"
            fst += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as ISunit"
            fst = fst & ",(select sum(v6) from masterbinitem as m5 where m5.vchtype not in(12,13,26,27,30,31,32) and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m5.mastercode1=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " and m5.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += " ) as IVqty"
        ElseIf ReportFilters.Item(4) = "ONE" Then
            ' In ONE mode only mastercode2 is fixed, to the Item(6) code; mastercode1 and
            ' mastercode stay matched to the current group.
            fst = fst & ",(select sum(v1) from masterbinitem as m2 where m2.vchtype not in(12,13,26,27,30,31,32) and m2.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1)  and m2.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m2.mastercode1=masterbinitem.mastercode1 and m2.mastercode=masterbinitem.mastercode "
            fst = fst & "  and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += " ) as IMqty"
            fst = fst & ",(select sum(v2) from masterbinitem as m3 where m3.vchtype not in(12,13,26,27,30,31,32) and m3.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1)  and m3.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m3.mastercode1=masterbinitem.mastercode1 and m3.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += " ) as IAqty"
            fst = fst & ",(select sum(v3) from masterbinitem as m4 where m4.vchtype not in(12,13,26,27,30,31,32) and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += "  ) as ISqty"
            fst += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IMunit"
            fst += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IAunit"
            fst += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as ISunit"
            fst = fst & ",(select sum(v6) from masterbinitem as m5 where m5.vchtype not in(12,13,26,27,30,31,32) and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " and m5.mastercode=masterbinitem.mastercode "
            fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            fst += " ) as IVqty"
        End If

        ' The main filter keeps rows whose mastercode is a master1 row of mastertype 6 and whose
        ' mastercode2 is one of mastertype 130, with the same vchtype exclusion. It does not apply
        ' the tran2 exclusion, so a group can come back with NULL totals, and the loop skips those
        ' rows.
        fst += " from masterbinitem where vchtype not in(12,13,26,27,30,31,32) and mastercode in(select code from master1 as m where m.mastertype=6) and mastercode2 in(select code from master1 as m where m.mastertype=130) "
        fst = fst & " and dated <=  " & DateForSql(CDate(ReportFilters.Item(0)), 0, False) & " "
        ' This condition is added in every bin mode, ALL included, so only rows for the Item(6)
        ' code are grouped.
        fst = fst & "and mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & "  "
        If ReportFilters.Item(1) = "ALL" Then
            fst += ""
        ElseIf ReportFilters.Item(1) = "GROUP" Then
            ' GROUP keeps items whose parentgrp appears in the list built by CreateString from
            ' Item(2), with -1 appended as the last entry.
            fst += " and  mastercode in (select code from master1 where parentgrp in (" & CreateString(CStr(ReportFilters.Item(2))) & "-1))"
        ElseIf ReportFilters.Item(1) = "ONE" Then
            fst = fst & " and mastercode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 6, 0) & " "
        ElseIf ReportFilters.Item(1) = "SELECTED" Then
            ' SELECTED inserts AppGlobals.TempSelectedItem into the IN list as it stands, so that
            ' global must already hold a valid SQL value list of item codes before this method
            ' runs.
            fst += " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters.Item(1) = "CATEGORY" Then
            ' CATEGORY keeps items linked in mastercategory to the category code looked up from
            ' Item(3), the same entry that ONE mode reads as an item name.
            fst = fst & " and mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 121, 0) & ")"
        End If
        If ReportFilters.Item(4) = "ALL" Then
            fst += ""
        ElseIf ReportFilters.Item(4) = "Under MC" Then
            ' Under MC additionally restricts mastercode1; ONE repeats the mastercode2 condition
            ' already added above.
            fst = fst & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " "
        ElseIf ReportFilters.Item(4) = "ONE" Then
            fst = fst & " and mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " "
        End If

        ' Grouping yields one row per combination of item, mastercode1 and mastercode2, so the
        ' list gets at most one line per combination.
        fst += " group by mastercode,mastercode1,mastercode2"

        fst += " ) as v order by Iname"
        Dim rsmain As New ADODB.Recordset
        ' The Recordset created on the line above is replaced by the one this call returns.
        rsmain = QueryExecutor.RunSqlQueryReturn(fst, 1)

        tmpRowCounter = 1
        While rsmain.EOF = False
            ledgervalue(0) = "" 'item
            ledgervalue(1) = ""
            ledgervalue(2) = ""
            ledgervalue(3) = ""
            ledgervalue(4) = ""
            ledgervalue(5) = ""
            ledgervalue(6) = ""
            ledgervalue(7) = ""
            ledgervalue(8) = ""
            ledgervalue(9) = ""
            ledgervalue(10) = ""
            ledgervalue(11) = ""
            ledgervalue(12) = ""
            ledgervalue(13) = ""
            ' PCS is the index of the next free cell in the row; it restarts at 0 so that each row
            ' begins with the name cell.
            PCS = 0
            ' ItemBinCosting receives the group's item code, mastercode1 and bin code plus the
            ' report date. Its result is both the Value cell and the dividend for every price
            ' column.
            IValue = MasterData.ItemBinCosting(CLng(rsmain.Fields("mastercode").Value), CLng(rsmain.Fields("mastercode1").Value), CDate(ReportFilters.Item(0)), 0, CLng(rsmain.Fields("mastercode2").Value), 0)
            ' Items whose main quantity in the bin is zero or null are left out of the list entirely.
            ' IValue has already been computed for them.
            If Not IsDBNull(rsmain.Fields.Item("IMqty").Value) AndAlso rsmain.Fields.Item("IMqty").Value <> 0 Then
                ' Cells are filled strictly in header order, and PCS advances after each one.
                ledgervalue(PCS) = rsmain.Fields.Item("IName").Value
                PCS = PCS + 1
                If ReportFilters.Item(9) = "Y" Then
                    ledgervalue(PCS) = rsmain.Fields.Item("IMunit").Value
                    PCS = PCS + 1
                    ledgervalue(PCS) = NumberFormat(CDbl(rsmain.Fields.Item("IMqty").Value), 2)
                    PCS = PCS + 1
                End If
                If ReportFilters.Item(9) = "Y" And ReportFilters.Item(12) = "Y" Then
                    ' Each price is the costed value divided by the quantity; for example, a value
                    ' of 500 with a main quantity of 20 shows 25.00. IMqty cannot be zero here
                    ' because of the check above.
                    ledgervalue(PCS) = NumberFormat(CDbl((IValue) / rsmain.Fields.Item("IMqty").Value), 2)
                    PCS = PCS + 1
                End If
                If ReportFilters.Item(10) = "Y" Then
                    ' Convert.ToString turns a NULL unit name from the query into an empty string.
                    ledgervalue(PCS) = Convert.ToString(rsmain.Fields.Item("IAunit").Value)
                    PCS = PCS + 1
                    ledgervalue(PCS) = NumberFormat(CDbl(rsmain.Fields.Item("IAqty").Value), 2)
                    PCS = PCS + 1
                End If
                If ReportFilters.Item(10) = "Y" And ReportFilters.Item(12) = "Y" Then
                    ledgervalue(PCS) = NumberFormat(CDbl((IValue) / rsmain.Fields.Item("IAqty").Value), 2)
                    PCS = PCS + 1
                End If
                If ReportFilters.Item(11) = "Y" Then
                    ledgervalue(PCS) = Convert.ToString(rsmain.Fields.Item("ISunit").Value)
                    PCS = PCS + 1
                    ledgervalue(PCS) = NumberFormat(CDbl(rsmain.Fields.Item("ISqty").Value), 2)
                    PCS = PCS + 1
                End If
                If ReportFilters.Item(11) = "Y" And ReportFilters.Item(12) = "Y" Then
                    ledgervalue(PCS) = NumberFormat(CDbl((IValue) / rsmain.Fields.Item("ISqty").Value), 2)
                    PCS = PCS + 1
                End If
                ' Value is formatted from IValue directly, not derived from any quantity.
                If ReportFilters.Item(12) = "Y" Then
                    ledgervalue(PCS) = NumberFormat(IValue, 2)
                    PCS = PCS + 1
                End If

                ' Every slot of ledgervalue becomes a subitem, so cells after the last one filled
                ' are the empty strings set at the top of the loop.
                LVI = New ListViewItem(ledgervalue)
                ' All rows get the same text colour.
                LVI.ForeColor = Color.Chocolate
                ' The tag packs a fixed sequence separated by semicolons: a type key, the
                ' GetTagPrefix result, the report date, the item name, filter entries 4, 5, 6 and
                ' 8 to 12, and a trailing Y. Any code that splits the tag depends on these
                ' positions.
                LVI.Tag = "StockLedgerBinWiseItem" & ";" & GetTagPrefix("") & ";" & ReportFilters.Item(0) & ";" & rsmain.Fields("IName").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(10) & ";" & ReportFilters.Item(11) & ";" & ReportFilters.Item(12) & ";" & "Y" & ";"
                MastList.Items.Add(LVI)
            End If
            rsmain.MoveNext()
        End While
        ' The recordset is closed only after the last row has been read.
        rsmain.Close()

        ' This leaves the same final state as the early exit: both globals True and the progress
        ' bar hidden, with DoEvents letting the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
