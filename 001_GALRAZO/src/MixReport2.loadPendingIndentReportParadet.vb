' Fills a ListView with a per-voucher pending-indent detail for one item, reference code, MC, bin
' and date range, all taken from fixed positions in ReportFilters, or stops a load that is already
' running. To build, it clears the list, adds columns chosen by the unit mode in entry 7 and the
' price flag in entry 8, and writes the header labels. It then composes one UNION ALL query over
' vchitemref for method 1 and method 2 rows and walks the result. Each kept record becomes one
' list row whose cells are placed by a running column index, and the same index places running
' totals in Throw_Total_Footer, so cell order must match the column order added earlier.
' AppGlobals.reportAbort is shared with the caller: the row loop tests it on every record and the
' method sets it True when it ends.
Partial Public Class MixReport2
    Sub loadPendingIndentReportParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' Holds the settings of the selected item's group. Only ParameterConfigType is read from
        ' it, and that value decides whether parameter names are resolved with the item's group
        ' code or with -1.
        Dim objMasterItemGrp As MasterConfig.udtMasterItemGrp
        ' Running index into objgroup and Throw_Total_Footer. It restarts at 0 for each record and
        ' advances by one per cell written, so a quantity cell and its footer total always share
        ' the same position.
        Dim colX As Integer

        ' With RefreshReport checked and ReportReload already True from an earlier build, the call
        ' acts as a stop request. It sets reportAbort, which the row loop of a running build tests
        ' before each record, and hides the progress bar without touching the list. Every other
        ' combination rebuilds the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar takes effect on screen
            ' before control returns.
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here marks in the caller's variable that a
            ' build has started. A later call with RefreshReport checked then takes the stop
            ' branch instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Pending Indent Report(In-house) - Details"
            ' Items and columns are both removed because the column set is rebuilt below from the
            ' unit and price filters and can differ from the previous run. Refresh repaints the
            ' emptied control before the slower query work starts.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' blankheaderfooter receives the header and footer labels together with
            ' Throw_Total_Footer before any total is added to that array. The accumulation further
            ' down treats a blank footer entry as 0, so each column's total starts from the state
            ' this call leaves.
            Call blankheaderfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call blankheaderfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The item name in entry 1 becomes a code (type 6), that code becomes its group code,
            ' and the group's settings are loaded. The parameter step repeats the same chain when
            ' ParameterConfigType is not 0.
            objMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)))

            Dim sql1 As String
            Dim objgroup() As String
            Dim Result1 As Integer, Result2 As Long
            Dim rs1 As ADODB.Recordset

            ' The first four columns are always present and receive cells 0 to 3 of each row:
            ' date, voucher number, voucher type short name and item name.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            ' "All" gives three unit blocks (main, alternate, sub), each holding a unit name and a
            ' required quantity, plus a price when entry 8 is "Y". Any other unit mode gives one
            ' block. Counting these with the adjustment and amount columns below gives: All with
            ' prices 4+9+6+1 = 20 columns, All without prices 4+6+3 = 13, one unit with prices
            ' 4+3+2+1 = 10, one unit without prices 4+2+1 = 7.
            If ReportFilters.Item(7) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Req. Qty.", 100, HorizontalAlignment.Right)
                ' Each price column sits directly after the quantity it prices. The row code
                ' writes a price cell only when entry 8 is "Y", which keeps the cells in step with
                ' these conditional columns.
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Req. Qty.", 150, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Req. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Req. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If

            ' Adjustment columns follow the requirement columns, with one quantity per unit and a
            ' price after each when prices are shown. The row code writes negative sums here with
            ' the sign removed.
            If ReportFilters.Item(7) = "All" Then
                MastList.Columns.Add("Adj Main Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj Alt. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj Sub. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If
            ' The single Amount column comes last and exists only with prices on. The row code
            ' writes it after every quantity block.
            If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            ' Entries 9 to 13 are passed through MasterParameterCode2Name for display. The unit
            ' mode text from entry 7 leads the label.
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(7) & _
                                "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(9)) & _
                                ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(10)) & _
                                ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(11)) & _
                                ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(12)) & _
                                ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(13))
            ' The item name and MC name come straight from entries 1 and 0. The bin line is set
            ' only when SysConfig.EnableBin is True; otherwise Lbl_Header3 is not assigned here.
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(0)
            If SysConfig.EnableBin = True Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(2)
            End If

            ' objgroup holds the cell texts of one row in 41 slots (indexes 0 to 40). It is reused
            ' for every record and handed whole to each ListViewItem. With all units and prices
            ' on, the row code fills indexes 0 to 19.
            ReDim objgroup(40)
            ' myitemcode and myvchcode keep values from the last written row. Starting them at -1
            ' makes the first written record differ at the voucher and item comparisons, so its
            ' voucher and item cells are filled. After each written row they are reassigned from
            ' refcode and partycode.
            Dim myitemcode As Long = -1
            Dim myvchcode As Long = -1
            ' Collects the parameter conditions built below as pieces like " and paraN = '...'".
            ' It starts empty, so no parameter condition applies when entries 9 to 13 are all
            ' blank. It is appended to both halves of the union.
            Dim mySeriesName As String = ""
            ' Entry 6 names the master1 column used for party and item names. The value is wrapped
            ' in square brackets with every "]" doubled, so Name]x becomes [Name]]x] and stays a
            ' single identifier inside the name subqueries.
            Dim nameColumn As String = "[" & Replace(CStr(ReportFilters.Item(6)), "]", "]]") & "]"
            Dim refCodeValue As Long = 0
            ' Entry 14 is trimmed and parsed as the reference code. Text that is not a whole
            ' number leaves refCodeValue at 0, and both halves then select rows with refcode=0.
            ' For example, " 125 " parses to 125.
            Long.TryParse(Trim(CStr(ReportFilters.Item(14))), refCodeValue)

            ' Each row of the first half carries the voucher fields and the five parameters, plus
            ' several per-row lookups. These are the bin name from master1 type 130, the MC name
            ' from type 11, and the series code from tran1 for the voucher. The party and item
            ' names are read from the column named by entry 6.
            sql1 = "select dated,vchno,vchtype,refcode,refno,duedate," & _
                        "itemcode,bincode,para1,para2,para3,para4,para5," & _
                        "(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname," & _
                        "mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname," & _
                        "partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                        "(select " & nameColumn & " from master1 as m where m.code=vchitemref.partycode) as pname," & _
                        "(select " & nameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            ' Quantities are correlated sums over other vchitemref rows (alias ip) that share this
            ' row's item, refcode and all five parameters. The ip rows must also have method=1,
            ' vchtype 31 and rectype 37, match the filter's MC, bin and item codes, and fall in
            ' the inclusive date range. "All" adds mqty1, aqty1 and sqty1 with their unit names,
            ' and the loop reads those aliases only in that mode.
            If ReportFilters.Item(7) = "All" Then
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 ) as mqty1,"
                ' The unit name is found in two steps. The item's master1 record (type 6) holds a
                ' code in column v1, and the master1 row with that code supplies the name.
                ' Alternate and sub units use columns v4 and v8 the same way.
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "   and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters.Item(7) = "Main" Then
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(7) = "Alternate" Then
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(7) = "Sub" Then
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If

            ' amt sums amount under the same matching rules as the quantity sums. The loop uses it
            ' both as the shown amount and as the numerator of every per-unit price.
            sql1 = sql1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0  " & " and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
            sql1 = sql1 & " and ip.refcode=vchitemref.refcode and ip.method=1 "
            sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
            sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
            sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
            ' Outer filter of the first half: method 1 rows of vchtype 31 and rectype 37 for the
            ' parsed refcode and the filter's bin, MC and item codes. Both ends of the date range
            ' from entries 4 and 5 are included.
            sql1 = sql1 & "  from vchitemref where vchtype in(31) and method=1 and refcode=" & CStr(refCodeValue) & " and Bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & "  and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and rectype = " & 37 & " "
            sql1 = sql1 & "  and dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
            sql1 = sql1 & " and dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "

            ' "--All Series--" adds no condition. Any other name in entry 3 is turned into a
            ' series code (type 12) and limits rows to vouchers whose tran1 record carries that
            ' series. This condition is added to the first half only.
            If ReportFilters.Item(3) = "--All Series--" Then
                sql1 = sql1 & ""
            Else
                sql1 = sql1 & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(3), 12) & ")  "
            End If

            ' Each non-empty parameter name in entries 9 to 13 adds a condition on para1 to para5.
            ' With ParameterConfigType 0 the name is resolved without a group (-1); otherwise the
            ' item's group code is passed. A result of 0 compares the column with the name text
            ' itself. Any other result compares it with "@#@#@#" followed by the code, so a code
            ' of 57 for entry 10 adds " and para2 = '@#@#@#57'".
            If objMasterItemGrp.ParameterConfigType = 0 Then

                If ReportFilters.Item(9) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(9), 1, 0, -1)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para1 = '" & ReportFilters.Item(9) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para1 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

                If ReportFilters.Item(10) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(10), 2, 0, -1)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para2 = '" & ReportFilters.Item(10) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para2 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

                If ReportFilters.Item(11) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(11), 3, 0, -1)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para3 = '" & ReportFilters.Item(11) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para3 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

                If ReportFilters.Item(12) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(12), 4, 0, -1)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para4 = '" & ReportFilters.Item(12) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para4 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

                If ReportFilters.Item(13) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(13), 5, 0, -1)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para5 = '" & ReportFilters.Item(13) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para5 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

            Else

                ' Result2 repeats the name-to-code-to-group chain used for objMasterItemGrp. The
                ' parameter lookups in this branch are therefore made within the selected item's
                ' group.
                Result2 = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0))
                If ReportFilters.Item(9) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(9), 1, 0, Result2)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para1 = '" & ReportFilters.Item(9) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para1 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

                If ReportFilters.Item(10) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(10), 2, 0, Result2)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para2 = '" & ReportFilters.Item(10) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para2 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

                If ReportFilters.Item(11) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(11), 3, 0, Result2)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para3 = '" & ReportFilters.Item(11) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para3 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

                If ReportFilters.Item(12) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(12), 4, 0, Result2)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para4 = '" & ReportFilters.Item(12) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para4 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

                If ReportFilters.Item(13) <> "" Then
                    Result1 = MasterData.MasterParaName2Code(ReportFilters.Item(13), 5, 0, Result2)
                    If Result1 = 0 Then
                        mySeriesName = mySeriesName & " and para5 = '" & ReportFilters.Item(13) & "'"
                    Else
                        mySeriesName = mySeriesName & " and para5 = '@#@#@#" & CStr(Result1) & "'"
                    End If
                End If

            End If

            ' The group by lists every plain column of the select list. Rows sharing all of those
            ' values collapse into one output row, and the correlated sums are evaluated once per
            ' group.
            sql1 = sql1 & mySeriesName
            sql1 = sql1 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5"
            ' UNION ALL keeps every row of both halves, even identical ones. The two select lists
            ' must keep the same number, order and types of columns, and the loop reads fields by
            ' the aliases used here.
            sql1 = sql1 & " union all "
            ' The second half repeats the first half's select shape so the union lines up, but it
            ' draws method 2 rows.
            sql1 = sql1 & " select dated,vchno,vchtype,refcode,refno,duedate," & _
                    "itemcode,bincode,para1,para2,para3,para4,para5," & _
                    "(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname," & _
                    "mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname," & _
                    "partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                    "(select " & nameColumn & " from master1 as m where m.code=vchitemref.partycode) as pname," & _
                    "(select " & nameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            ' These sums match ip rows with method=2 and drop the vchtype 31 condition, keeping
            ' only ip.vchtype<>0. Otherwise they follow the first half and use the same aliases
            ' for each unit mode.
            If ReportFilters.Item(7) = "All" Then
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 ) as mqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "   and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "   and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters.Item(7) = "Main" Then
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(7) = "Alternate" Then
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(7) = "Sub" Then
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
                sql1 = sql1 & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
                sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
                sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If

            ' amt in the second half keeps the first half's alias, so the loop reads a single amt
            ' field whichever half a record came from.
            sql1 = sql1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0  " & " and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
            sql1 = sql1 & " and ip.refcode=vchitemref.refcode and ip.method=1"
            sql1 = sql1 & "  and ip.dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
            sql1 = sql1 & " and ip.dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
            sql1 = sql1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
            ' Outer filter of the second half: method 2 rows of rectype 37 for the parsed refcode
            ' and item code within the same date range. Unlike the first half, it has no vchtype,
            ' bin, MC or series condition. The same parameter conditions are appended next.
            sql1 = sql1 & "  from vchitemref where method=2 and refcode=" & CStr(refCodeValue) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and rectype = " & 37 & " "
            sql1 = sql1 & "  and dated>=" & FormatDateSQLServer(CDate(ReportFilters.Item(4)), 0, False)
            sql1 = sql1 & " and dated<=" & FormatDateSQLServer(CDate(ReportFilters.Item(5)), 0, False) & " "
            sql1 = sql1 & mySeriesName
            sql1 = sql1 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5"

            rs1 = New ADODB.Recordset
            ' The whole query runs in this one call. The loop below divides by rs1.RecordCount to
            ' update progress and moves through the records with MoveNext until EOF.
            rs1 = QueryExecutor.RunSqlQueryReturn(sql1, 1)

            Dim ReportRowCnt As Integer
            ' Row counter for the progress bar. It starts at 1 and is read before being increased,
            ' so 4 records move the bar through 25, 50, 75 and 100.
            ReportRowCnt = 1
            ' Per-unit prices (amt divided by quantity) for the main or single unit, the alternate
            ' unit and the sub unit. They are set in the requirement part of a row and read by the
            ' adjustment price cells and the amount cell. Because they are declared outside the
            ' loop, each keeps its last value until a later row assigns it again.
            Dim QAMT As Double
            Dim QAMT1 As Double
            Dim QAMT2 As Double

            ' Records are read in query order. The abort flag is tested before each record, so a
            ' stop request made through the other branch ends the loop at the next record. The
            ' flag must be False when the loop starts, or no rows are added.
            Do While rs1.EOF = False
                If AppGlobals.reportAbort = True Then Exit Do
                ' The ratio is assigned to the integer Value property, so the first of 3 records
                ' gives 33.
                PrgressBar.Value = (ReportRowCnt / rs1.RecordCount) * 100
                ReportRowCnt = ReportRowCnt + 1

                ' Clears the first sixteen cells before the row is built, so text from the
                ' previous record does not stay in cells this record leaves unwritten.
                objgroup(0) = ""
                objgroup(1) = ""
                objgroup(2) = ""
                objgroup(3) = ""
                objgroup(4) = ""
                objgroup(5) = ""
                objgroup(6) = ""
                objgroup(7) = ""
                objgroup(8) = ""
                objgroup(9) = ""
                objgroup(10) = ""
                objgroup(11) = ""
                objgroup(12) = ""
                objgroup(13) = ""
                objgroup(14) = ""
                objgroup(15) = ""
                ' REQQTY1 stays -1 to keep the record and is set to 0 to skip it. In "All" mode
                ' the record is skipped when any of the three sums is 0, so mqty1 5, aqty1 0 and
                ' sqty1 2 drops it. In other modes it is skipped when qty1 is 0. A skipped record
                ' adds no row and no totals but still counts toward progress.
                Dim REQQTY1 As Long = -1

                If ReportFilters.Item(7) = "All" Then
                    If rs1.Fields("mqty1").Value = 0 Or rs1.Fields("aqty1").Value = 0 Or rs1.Fields("sqty1").Value = 0 Then
                        REQQTY1 = 0
                    End If
                Else
                    If rs1.Fields("qty1").Value = 0 Then
                        REQQTY1 = 0
                    End If
                End If

                ' Cells are written left to right from index 0, with an increment after each
                ' write. Blank branches write as many cells as filled ones, so later cells still
                ' land under the right header.
                colX = 0

                If REQQTY1 <> 0 Then
                    ' Date, voucher number and type are written only when vchcode differs from
                    ' myvchcode. Otherwise the Else part below writes three blank cells, so
                    ' consecutive rows of one voucher show those details once.
                    If myvchcode <> rs1.Fields("vchcode").Value Then

                        ' CDT_DE formats the date with BritishDate. Any other company date type
                        ' formats it as dd-MM-yyyy.
                        If AppGlobals.Comp_CompanyDateType = CDT_DE Then
                            objgroup(colX) = BritishDate(CDate(rs1.Fields("dated").Value))
                        Else
                            objgroup(colX) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        colX = colX + 1
                        objgroup(colX) = Trim(rs1.Fields("vchno").Value)

                        colX = colX + 1
                        ' vchtype is stored as a number and shown through its short name.
                        objgroup(colX) = MasterData.Vchtype2ShortName(CLng(rs1.Fields("vchtype").Value))

                        colX = colX + 1
                        ' The item name and all quantity cells are filled only when itemcode
                        ' differs from myitemcode. When they match, only the voucher cells are
                        ' set, and the rest of the row stays as the reset above left it.
                        If myitemcode <> rs1.Fields("itemcode").Value Then
                            objgroup(colX) = rs1.Fields("Iname").Value

                            colX = colX + 1
                            ' The sign of mqty1 chooses the layout for all three units at once. A
                            ' zero or positive sum goes to the required-quantity columns and
                            ' leaves the adjustment columns blank, and a negative sum does the
                            ' reverse. Example with prices on: mqty1 12 and amt 300 give "12.00",
                            ' price 25.00 and amount 300.00.
                            If ReportFilters.Item(7) = "All" Then
                                If rs1.Fields("mqty1").Value >= 0 Then
                                    ' A NULL sum, meaning no matching ip rows, still writes its
                                    ' placeholder cells in the Else part. This keeps the alternate
                                    ' and sub blocks under their own columns.
                                    If Not IsDBNull(rs1.Fields("mqty1").Value) Then
                                        objgroup(colX) = rs1.Fields("munit").Value
                                        colX = colX + 1
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("mqty1").Value), 2)
                                        ' Throw_Total_Footer is indexed by the same colX as the
                                        ' quantity cell. A blank entry is first set to 0, and the
                                        ' running sum is then stored as two-decimal text. For
                                        ' example, "10.50" plus 2.25 stores 12.75.
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("mqty1").Value), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            ' QAMT is kept for use in the adjustment part, and the
                                            ' same division is repeated for the cell text, rounded
                                            ' to two places. For example, amt 300 over mqty1 12
                                            ' gives 25.
                                            QAMT = rs1.Fields("amt").Value / rs1.Fields("mqty1").Value
                                            objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value / rs1.Fields("mqty1").Value), 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If
                                    ' Alternate unit block: the same pattern using aqty1, aunit
                                    ' and QAMT1, with its total kept at its own column index.
                                    If Not IsDBNull(rs1.Fields("aqty1").Value) Then
                                        objgroup(colX) = rs1.Fields("aunit").Value
                                        colX = colX + 1
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("aqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("aqty1").Value), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            QAMT1 = rs1.Fields("amt").Value / rs1.Fields("aqty1").Value
                                            objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value / rs1.Fields("aqty1").Value), 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If

                                    ' Sub unit block: the same pattern using sqty1, sunit and
                                    ' QAMT2.
                                    If Not IsDBNull(rs1.Fields("sqty1").Value) Then
                                        objgroup(colX) = rs1.Fields("sunit").Value
                                        colX = colX + 1
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("sqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("sqty1").Value), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            QAMT2 = rs1.Fields("amt").Value / rs1.Fields("sqty1").Value
                                            objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value / rs1.Fields("sqty1").Value), 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If
                                Else
                                    ' Negative main sum: the requirement columns show only the
                                    ' three unit names, with blank quantity and price cells,
                                    ' because the quantities are written in the adjustment columns
                                    ' next.
                                    objgroup(colX) = rs1.Fields("munit").Value
                                    colX = colX + 1
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                    objgroup(colX) = rs1.Fields("aunit").Value
                                    colX = colX + 1
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                    objgroup(colX) = rs1.Fields("sunit").Value
                                    colX = colX + 1
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                End If
                            Else

                                ' Single-unit mode splits on the sign of qty1 in the same way,
                                ' taking the name from unit and storing the price in QAMT.
                                If rs1.Fields("qty1").Value >= 0 Then
                                    If Not IsDBNull(rs1.Fields("qty1").Value) Then
                                        objgroup(colX) = rs1.Fields("unit").Value
                                        colX = colX + 1
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("qty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("qty1").Value), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            QAMT = rs1.Fields("amt").Value / rs1.Fields("qty1").Value
                                            objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value / rs1.Fields("qty1").Value), 2)
                                            colX = colX + 1
                                        End If
                                    End If
                                Else
                                    objgroup(colX) = rs1.Fields("unit").Value
                                    colX = colX + 1
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                End If

                            End If

                            'Now for other unit
                            If ReportFilters.Item(7) = "All" Then
                                ' Adjustment part for "All": negative sums are shown and totalled
                                ' with the sign removed, and the price cells reuse QAMT, QAMT1 and
                                ' QAMT2. For example, mqty1 -4 shows "4.00" and adds 4 to that
                                ' column's total.
                                If rs1.Fields("mqty1").Value < 0 Then
                                    If Not IsDBNull(rs1.Fields("mqty1").Value) Then
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("mqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("mqty1").Value * -1), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = FormatDecimals(QAMT, 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If
                                    If Not IsDBNull(rs1.Fields("aqty1").Value) Then
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("aqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("aqty1").Value * -1), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = FormatDecimals(QAMT1, 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If

                                    If Not IsDBNull(rs1.Fields("sqty1").Value) Then
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("sqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("sqty1").Value * -1), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = FormatDecimals(QAMT2, 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If
                                Else
                                    ' Non-negative main sum: all three adjustment quantity cells,
                                    ' and their price cells when prices are on, are left blank.
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                End If
                            Else
                                ' Single-unit adjustment: a negative qty1 is shown and totalled as
                                ' a positive number, with QAMT as its price. Otherwise the
                                ' quantity and price cells are blank.
                                If rs1.Fields("qty1").Value < 0 Then
                                    If Not IsDBNull(rs1.Fields("qty1").Value) Then
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("qty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("qty1").Value * -1), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = FormatDecimals(QAMT, 2)
                                            colX = colX + 1
                                        End If
                                    End If
                                Else
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                End If

                            End If

                            'amount

                            If ReportFilters.Item(8) = "Y" Then

                                ' Amount cell: for a negative main sum it is QAMT times the
                                ' quantity with the sign removed; otherwise it is the summed amt.
                                ' For example, QAMT 25 with mqty1 -4 gives 100.00, while mqty1 12
                                ' with amt 300 gives 300.00. Either value is added to the amount
                                ' column's total.
                                If ReportFilters.Item(7) = "All" Then
                                    If rs1.Fields("mqty1").Value < 0 Then
                                        objgroup(colX) = FormatDecimals(CDbl(QAMT * (rs1.Fields("mqty1").Value * -1)), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(QAMT * (rs1.Fields("mqty1").Value * -1)), 2)
                                        colX = colX + 1
                                    Else
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("amt").Value), 2)
                                        colX = colX + 1
                                    End If
                                Else
                                    ' The single-unit amount follows the same rule, using qty1 and
                                    ' QAMT.
                                    If rs1.Fields("qty1").Value < 0 Then
                                        objgroup(colX) = FormatDecimals(CDbl(QAMT * (rs1.Fields("qty1").Value * -1)), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(QAMT * (rs1.Fields("qty1").Value * -1)), 2)

                                    Else
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("amt").Value), 2)
                                        colX = colX + 1
                                    End If
                                End If
                            End If

                        End If
                    Else

                        ' Same-voucher case: three blank cells stand in for date, number and type,
                        ' and the item and quantity cells then follow exactly as in the branch
                        ' above. Any change to the cell layout must be made in both branches to
                        ' stay aligned with the columns.
                        objgroup(colX) = ""
                        colX = colX + 1
                        objgroup(colX) = ""
                        colX = colX + 1
                        objgroup(colX) = ""
                        colX = colX + 1

                        If myitemcode <> rs1.Fields("itemcode").Value Then
                            objgroup(colX) = rs1.Fields("iname").Value
                            colX = colX + 1
                            If ReportFilters.Item(7) = "All" Then
                                If rs1.Fields("mqty1").Value >= 0 Then

                                    If Not IsDBNull(rs1.Fields("mqty1").Value) Then
                                        objgroup(colX) = rs1.Fields("munit").Value
                                        colX = colX + 1
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("mqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("mqty1").Value), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            QAMT = rs1.Fields("amt").Value / rs1.Fields("mqty1").Value
                                            objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value / rs1.Fields("mqty1").Value), 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If
                                    If Not IsDBNull(rs1.Fields("aqty1").Value) Then
                                        objgroup(colX) = rs1.Fields("aunit").Value
                                        colX = colX + 1
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("aqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("aqty1").Value), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            QAMT1 = rs1.Fields("amt").Value / rs1.Fields("aqty1").Value
                                            objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value / rs1.Fields("aqty1").Value), 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If

                                    If Not IsDBNull(rs1.Fields("sqty1").Value) Then
                                        objgroup(colX) = rs1.Fields("sunit").Value
                                        colX = colX + 1
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("sqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("sqty1").Value), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            QAMT2 = rs1.Fields("amt").Value / rs1.Fields("sqty1").Value
                                            objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value / rs1.Fields("sqty1").Value), 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If
                                Else
                                    objgroup(colX) = rs1.Fields("munit").Value
                                    colX = colX + 1
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If

                                    objgroup(colX) = rs1.Fields("aunit").Value
                                    colX = colX + 1
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If

                                    objgroup(colX) = rs1.Fields("sunit").Value
                                    colX = colX + 1
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                End If
                            Else
                                If rs1.Fields("qty1").Value >= 0 Then

                                    If Not IsDBNull(rs1.Fields("qty1").Value) Then
                                        objgroup(colX) = rs1.Fields("unit").Value
                                        colX = colX + 1
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("qty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("qty1").Value), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            QAMT = rs1.Fields("amt").Value / rs1.Fields("qty1").Value
                                            objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value / rs1.Fields("qty1").Value), 2)
                                            colX = colX + 1
                                        End If
                                    End If
                                Else
                                    objgroup(colX) = rs1.Fields("unit").Value
                                    colX = colX + 1
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                End If
                            End If

                            'Now for other unit
                            If ReportFilters.Item(7) = "All" Then
                                ' Adjustment part for the same-voucher case. It matches the first
                                ' branch cell for cell, including the shared footer positions.
                                If rs1.Fields("mqty1").Value < 0 Then

                                    If Not IsDBNull(rs1.Fields("mqty1").Value) Then
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("mqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("mqty1").Value * -1), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = FormatDecimals(QAMT, 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If

                                    If Not IsDBNull(rs1.Fields("aqty1").Value) Then
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("aqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("aqty1").Value * -1), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = FormatDecimals(QAMT1, 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If

                                    If Not IsDBNull(rs1.Fields("sqty1").Value) Then
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("sqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("sqty1").Value * -1), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = FormatDecimals(QAMT2, 2)
                                            colX = colX + 1
                                        End If
                                    Else
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = ""
                                            colX = colX + 1
                                        End If
                                    End If
                                Else
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                End If

                            Else
                                If rs1.Fields("qty1").Value < 0 Then
                                    If Not IsDBNull(rs1.Fields("qty1").Value) Then
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("qty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("qty1").Value * -1), 2)
                                        colX = colX + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            objgroup(colX) = FormatDecimals(QAMT, 2)
                                            colX = colX + 1
                                        End If
                                    End If
                                Else
                                    objgroup(colX) = ""
                                    colX = colX + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        objgroup(colX) = ""
                                        colX = colX + 1
                                    End If
                                End If
                            End If

                            'amount

                            If ReportFilters.Item(8) = "Y" Then

                                ' The amount cell here repeats the first branch's rule: QAMT times
                                ' the unsigned quantity for negative sums, otherwise amt.
                                If ReportFilters.Item(7) = "All" Then
                                    If rs1.Fields("mqty1").Value < 0 Then
                                        objgroup(colX) = FormatDecimals(CDbl(QAMT * (rs1.Fields("mqty1").Value * -1)), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(QAMT * (rs1.Fields("mqty1").Value * -1)), 2)
                                        colX = colX + 1
                                    Else
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("amt").Value), 2)
                                        colX = colX + 1
                                    End If

                                Else
                                    If rs1.Fields("qty1").Value < 0 Then
                                        objgroup(colX) = FormatDecimals(CDbl(QAMT * (rs1.Fields("qty1").Value * -1)), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(QAMT * (rs1.Fields("qty1").Value * -1)), 2)

                                    Else
                                        objgroup(colX) = FormatDecimals(CDbl(rs1.Fields("amt").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(colX))) = 0 Then Throw_Total_Footer(colX) = 0
                                        Throw_Total_Footer(colX) = FormatDecimals(CDbl(Throw_Total_Footer(colX)) + CDbl(rs1.Fields("amt").Value), 2)
                                        colX = colX + 1
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' These values are stored only for written rows. The next candidate's vchcode
                    ' and itemcode are compared with them at the voucher and item steps.
                    myvchcode = rs1.Fields("refcode").Value
                    myitemcode = rs1.Fields("partycode").Value

                    Dim lvt1 As System.Windows.Forms.ListViewItem
                    ' The array's first string becomes the item text under Date, and each later
                    ' string becomes a subitem in column order.
                    lvt1 = New System.Windows.Forms.ListViewItem(objgroup)

                    ' Tag holds vchcode, series code and vchtype, each followed by ";", for
                    ' example "1024;7;31;". Splitting it on ";" gives four parts, the last one
                    ' empty.
                    lvt1.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("series").Value & ";" & rs1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvt1)

                End If

                ' Every record advances the cursor, skipped ones included, so the loop always
                ' reaches EOF unless aborted.
                rs1.MoveNext()
            Loop
        End If

        ' Runs after both branches. The list is shown in detail view with grid lines and whole-row
        ' selection, reportAbort is set True and the progress bar is hidden, so a finished,
        ' stopped or stop-request call leaves the same end state.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
