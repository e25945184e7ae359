' Fills a ListView with the pending-quantity report for one reference number of one item and
' party, built from vchitemref rows. Columns and header labels come first from the positional
' ReportFilters values. One UNION ALL query is then built: its first half returns method-1 rows
' with their summed quantities, and its second half returns method-2 rows with their own adjusted
' quantities plus the method-1 totals of the item and party. The loop walks the rows in date
' order. It writes ordered quantities for method-1 rows, and for method-2 rows it writes the
' adjusted quantity and a running pending balance that is seeded once from the method-1 total.
' Column totals build up in Throw_Total_Footer by column index, and the ReportReload argument
' together with the shared CompanyInfo flags decides whether a call rebuilds the report or skips
' it.
Partial Public Class MixReport2
    ''' <summary>
    ''' Every argument is ByRef, so the caller's ReportReload flag and footer array are changed in
    ''' place. ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3
    ''' and 4 the date window, 5 Due or not, 6 the unit mode, 7 Y to show prices, 8 refcode, 9
    ''' rectype, and 10 to 14 the five parameter filters. Throw_Total_Footer is indexed by column,
    ''' so it needs at least 22 slots when all units and prices are shown.
    ''' </summary>
    Sub loadPendingJobChargesChallansParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RecCount As Integer
        ' A rebuild is skipped only when the refresh box is checked and a report has already been
        ' loaded. The first call with ReportReload False, or any call with the box clear, builds
        ' the report. Either way, the closing steps after End If still run.
        If RefreshReport.Checked And ReportReload Then
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with the refresh box checked takes the
            ' skip branch above.
            ReportReload = True
            Dim partycodes As String
            Dim Cmd As String

            partycodes = "11,4,39"
            LableHading.Text = "Pending Jobwork Challans (Purchase) Parameters details"
            ' Items and columns are cleared before new columns are added, so column positions
            ' start at zero and match the arr indices and footer slots used in the loop.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ClearReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ClearReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim rs As ADODB.Recordset
            ' Mastertype is loaded from the parameter group of the item named in filter 2, which
            ' is looked up as master type 6. Only its ParameterConfigType is read, when the
            ' parameter conditions are built for each half of the query.
            Dim Mastertype As MasterConfig.udtMasterItemGrp = mconfig.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0)))

            ' The six leading columns, indices 0 to 5, are shared by every unit mode and are
            ' filled the same way for both kinds of row.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            'Table Header Cols
            If ReportFilters.Item(6) = "All" Then
                'Main
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' With prices on, each unit block gets its own Price column and only the last
                ' block also gets Amount. In All mode that gives 22 columns, or 18 without prices.
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                'Alternate
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                'sub
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any unit mode other than All gets this single block. The query adds the unit,
                ' qty1 and tlqty1 columns that this branch's rows read only for Main, Alternate or
                ' Sub, so filter 6 is expected to hold one of those values or All.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

            End If
            ' Each parameter filter is shown through MasterParameterCode2Name, empty ones
            ' included, so the label always lists all five slots.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(10)) & ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(11)) & ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(12)) & ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(13)) & ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters.Item(14))
            ' Dates are shown through ConvertDateForDisplay when the company date type is
            ' bActiveYear, and as dd-MM-yyyy otherwise. The row loop follows the same rule for its
            ' dated and duedate cells.
            If CompanyInfo.Comp_CompanyDateType = bActiveYear Then
                Lbl_Header2.Text = "From : " & ConvertDateForDisplay(CDate(ReportFilters.Item(3))) & " To : " & ConvertDateForDisplay(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' The item name is shown as typed in filter 2. The same name is turned into a code for
            ' the query and for the parameter group.
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)

            Dim Vdue_con As String
            ' Vdue_con is appended inside each correlated subquery, whose alias is ip. It keeps
            ' the summed rows inside the same date window as the outer query, on duedate when
            ' filter 5 is Due and on dated otherwise. It also ties all five parameters to those of
            ' the outer vchitemref row, so each sum covers only rows with the same parameter
            ' combination.
            If ReportFilters.Item(5) = "Due" Then
                Vdue_con = " and ip.duedate>=" & DateConvFunction(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedate<=" & DateConvFunction(CDate(ReportFilters.Item(4)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
            Else
                Vdue_con = " and ip.dated>=" & DateConvFunction(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & DateConvFunction(CDate(ReportFilters.Item(4)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
            End If

            'Main Query
            Dim arr(40) As String
            Dim I As Integer
            ' paraGroup keeps -1 unless the item's ParameterConfigType is nonzero. paraCon
            ' collects the parameter conditions and is not cleared between the two halves of the
            ' query.
            Dim paraGroup As Long = -1
            Dim paraCode As Integer
            Dim paraCon As String = ""
            ' The first half of the UNION ALL returns method-1 rows. The series and the item and
            ' party names come from correlated lookups on tran1 and master1 by the row's vchcode,
            ' itemcode and partycode.
            Cmd = "select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Cmd = Cmd + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            If ReportFilters.Item(6) = "All" Then
                ' For a method-1 row the ordered quantity is the sum of mainqty over method-1 rows
                ' with the same rectype, refcode and item, inside the window and with the row's
                ' parameters, whatever their voucher, party or reference number. The tl and p
                ' columns are returned as 0 only so that this half has the same column list, in
                ' the same order, as the second half, which UNION ALL requires.
                Cmd = Cmd + " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the master1 name whose code is held in field v1 of the item's
                ' own master row (mastertype 6). The alternate and sub units use v4 and v8 the
                ' same way.
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                Cmd = Cmd + " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                Cmd = Cmd + " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' In single-unit modes the quantity column is always named qty1 and the unit
                ' column unit, whichever unit is chosen, so the loop reads the same field names
                ' for Main, Alternate and Sub.
                Cmd = Cmd + " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as qty1,0 as tlqty1,0 as pqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Alternate" Then
                Cmd = Cmd + " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as qty1,0 as tlqty1,0 as pqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then
                Cmd = Cmd + " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as qty1,0 as tlqty1,0 as pqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums MarkupPrice under the same conditions as the quantities. tlamt is 0 here
            ' only to match the column count of the second half.
            Cmd = Cmd + " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as amt,0 as tlamt"

            ' The outer date window uses the same date column as Vdue_con, so the outer rows and
            ' their subqueries are filtered on one kind of date.
            If ReportFilters.Item(5) = "Due" Then
                Cmd = Cmd & "  from vchitemref where  method=1 and rectype = " & ReportFilters.Item(9) & "  and duedate>=" & DateConvFunction(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & DateConvFunction(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Cmd = Cmd & "  from vchitemref where  method=1 and rectype = " & ReportFilters.Item(9) & "  and dated>=" & DateConvFunction(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & DateConvFunction(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' Only rows of the named item and party are selected. Both names are turned into codes
            ' with MasterName2Code, using master type 6 for the item and 2 for the party.
            Cmd = Cmd & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            Cmd = Cmd & " and partycode =  " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "" & ""
            ' Single quotes in the reference number are doubled before it is placed inside the SQL
            ' literal. Concatenating with an empty string turns a Nothing value into an empty
            ' string.
            Cmd = Cmd & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & ReportFilters.Item(8) & "  and rectype = " & ReportFilters.Item(9) & ""
            ' The first half takes only vouchers whose tran1 row has matissrectype 10. The second
            ' half has no such condition.
            Cmd = Cmd & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(10))"
            ' For each non-empty parameter filter, MasterParaName2Code looks up a code within
            ' group -1 in this branch and within the item's parameter group in the Else branch.
            If Mastertype.ParameterConfigType = 0 Then
                If ReportFilters.Item(10) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                    ' A lookup result of 0 compares the stored parameter with the typed text. Any
                    ' other result compares it with the code behind the @#@#@# prefix. For
                    ' example, if the lookup for filter 10 returns 17, the condition becomes para1
                    ' = '@#@#@#17'.
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para1 = '" & ReportFilters.Item(10) & "'"
                    Else
                        paraCon = paraCon & " and para1 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para2 = '" & ReportFilters.Item(11) & "'"
                    Else
                        paraCon = paraCon & " and para2 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para3 = '" & ReportFilters.Item(12) & "'"
                    Else
                        paraCon = paraCon & " and para3 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para4 = '" & ReportFilters.Item(13) & "'"
                    Else
                        paraCon = paraCon & " and para4 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para5 = '" & ReportFilters.Item(14) & "'"
                    Else
                        paraCon = paraCon & " and para5 = '@#@#@#" & paraCode & "'"
                    End If
                End If
            Else
                ' paraGroup is the same parameter group that Mastertype was loaded from at the
                ' top.
                paraGroup = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0))
                If ReportFilters.Item(10) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para1 = '" & ReportFilters.Item(10) & "'"
                    Else
                        paraCon = paraCon & " and para1 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para2 = '" & ReportFilters.Item(11) & "'"
                    Else
                        paraCon = paraCon & " and para2 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para3 = '" & ReportFilters.Item(12) & "'"
                    Else
                        paraCon = paraCon & " and para3 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para4 = '" & ReportFilters.Item(13) & "'"
                    Else
                        paraCon = paraCon & " and para4 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para5 = '" & ReportFilters.Item(14) & "'"
                    Else
                        paraCon = paraCon & " and para5 = '@#@#@#" & paraCode & "'"
                    End If
                End If
            End If
            ' The group by lists every plain selected column. Rows of the same voucher that share
            ' a date, due date, voucher number and parameters therefore collapse into one output
            ' row, while the quantities come from the subqueries rather than from the grouping.
            Cmd = Cmd & paraCon & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"

            ' UNION ALL keeps every row of both halves, so a method-1 row and a method-2 row are
            ' never merged even when all their columns match.
            Cmd = Cmd & " union all "
            ' The second half returns method-2 rows with the same leading columns and lookups as
            ' the first half.
            Cmd = Cmd & " select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Cmd = Cmd + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' For a method-2 row the adjusted quantity is the negated sum of mainqty over the
                ' method-2 rows of the same voucher, with the same rectype, refcode, window and
                ' parameters. The voucher condition has no item condition, so the sum covers every
                ' item on that voucher that meets the other conditions.
                Cmd = Cmd + " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & Vdue_con & ") as mqty1,"
                ' This sum is limited to the row's item and party, with no vchcode condition. It
                ' covers every method-1 row with this rectype and refcode inside the date window
                ' and with the outer row's five parameters. The loop uses it as the opening order
                ' quantity.
                Cmd = Cmd + " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as tlmqty1,"
                Cmd = Cmd + " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & ") as pmqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                Cmd = Cmd + " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & Vdue_con & ") as aqty1,"
                Cmd = Cmd + " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as tlaqty1,"
                Cmd = Cmd + " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & ") as paqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                Cmd = Cmd + " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & Vdue_con & ") as sqty1,"
                Cmd = Cmd + " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as tlsqty1,"
                Cmd = Cmd + " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & ") as psqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters.Item(6) = "Main" Then
                ' Single-unit modes use the same sums as the All branch, named qty1, tlqty1 and
                ' pqty1, and pick mainqty, altqty or subqty by the chosen unit.
                Cmd = Cmd + " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & Vdue_con & ") as qty1,"
                ' tlqty1 is the same opening method-1 total as in All mode, limited to the item
                ' and party, but in the chosen unit.
                Cmd = Cmd + " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as tlqty1,"
                Cmd = Cmd + " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "


            ElseIf ReportFilters.Item(6) = "Alternate" Then
                Cmd = Cmd + " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & Vdue_con & ") as qty1,"
                Cmd = Cmd + " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as tlqty1,"
                Cmd = Cmd + " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then
                Cmd = Cmd + " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & Vdue_con & ") as qty1,"
                Cmd = Cmd + " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as tlqty1,"
                Cmd = Cmd + " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                Cmd = Cmd & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            End If
            ' amt is the negated MarkupPrice sum of this voucher's method-2 rows. tlamt is the
            ' MarkupPrice sum of the item and party's method-1 rows, and the loop reads tlamt as
            ' the order amount for method-2 rows.
            Cmd = Cmd + " (select sum(MarkupPrice)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & Vdue_con & ") as amt,"
            Cmd = Cmd + " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 " & Vdue_con & ") as tlamt"
            ' The second half repeats the outer filters of the first half, except for the
            ' matissrectype voucher condition.
            If ReportFilters.Item(5) = "Due" Then
                Cmd = Cmd & "  from vchitemref where method=2 and rectype = " & ReportFilters.Item(9) & "  and duedate>=" & DateConvFunction(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & DateConvFunction(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Cmd = Cmd & "  from vchitemref where method=2 and rectype = " & ReportFilters.Item(9) & " and dated>=" & DateConvFunction(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & DateConvFunction(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            Cmd = Cmd & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            Cmd = Cmd & " and partycode =  " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "" & ""
            Cmd = Cmd & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & ReportFilters.Item(8) & "  and rectype = " & ReportFilters.Item(9) & ""
            ' paraCon still holds the conditions built for the first half, so this block appends a
            ' second copy of each one. ANDing the same condition twice selects the same rows.
            If Mastertype.ParameterConfigType = 0 Then
                If ReportFilters.Item(10) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para1 = '" & ReportFilters.Item(10) & "'"
                    Else
                        paraCon = paraCon & " and para1 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para2 = '" & ReportFilters.Item(11) & "'"
                    Else
                        paraCon = paraCon & " and para2 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para3 = '" & ReportFilters.Item(12) & "'"
                    Else
                        paraCon = paraCon & " and para3 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para4 = '" & ReportFilters.Item(13) & "'"
                    Else
                        paraCon = paraCon & " and para4 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para5 = '" & ReportFilters.Item(14) & "'"
                    Else
                        paraCon = paraCon & " and para5 = '@#@#@#" & paraCode & "'"
                    End If
                End If
            Else
                paraGroup = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0))
                If ReportFilters.Item(10) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para1 = '" & ReportFilters.Item(10) & "'"
                    Else
                        paraCon = paraCon & " and para1 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para2 = '" & ReportFilters.Item(11) & "'"
                    Else
                        paraCon = paraCon & " and para2 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para3 = '" & ReportFilters.Item(12) & "'"
                    Else
                        paraCon = paraCon & " and para3 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para4 = '" & ReportFilters.Item(13) & "'"
                    Else
                        paraCon = paraCon & " and para4 = '@#@#@#" & paraCode & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    paraCode = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, paraGroup)
                    If paraCode = 0 Then
                        paraCon = paraCon & " and para5 = '" & ReportFilters.Item(14) & "'"
                    Else
                        paraCon = paraCon & " and para5 = '@#@#@#" & paraCode & "'"
                    End If
                End If
            End If

            ' Rows come out by date, then reference number, then method, so on the same date the
            ' method-1 rows come before the method-2 rows. The running pending balance in the loop
            ' depends on this order, because it adds each method-2 row in turn.
            Cmd = Cmd & paraCon & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,refno,method"

            'Main Loop
            'single unit
            Dim PendingQty As Double = 0
            ' PendingFlag, FinalValue, FinalValue1 and FinalValue2 switch from 0 to 1 on the first
            ' method-2 row of their unit, so only that row seeds its running balance from the
            ' method-1 total. The balances are never reset inside the loop.
            Dim PendingFlag As Double = 0
            Dim PendingTemp As Double = 0
            ' OrderQty holds tlqty1 of the current row, OrderAmount holds the absolute tlamt, and
            ' PendingQty is the running balance for the single-unit modes.
            Dim OrderQty As Double = 0
            Dim OrderAmount As Double = 0
            Dim AmtWithoutPayments As Double = 0
            'main
            Dim AdjustmentAmt As Double = 0
            ' In All mode, AdjustmentAmt, AdjustmentAmt21 and AdjustmentAmt3 are the running main,
            ' alternate and sub balances. AdjustmentAmt1, AdjustmentAmt11 and AdjustmentAmt31 hold
            ' each row's method-1 totals, and the remaining variables are scratch values for the
            ' additions.
            Dim FinalValue As Double = 0
            Dim AdjustmentAmt2 As Double = 0
            Dim AdjustmentAmt1 As Double = 0
            'alt
            Dim AdjustmentAmt21 As Double = 0
            Dim FinalValue1 As Double = 0
            Dim AdjustmentAmt22 As Double = 0
            Dim AdjustmentAmt11 As Double = 0
            'sub
            Dim AdjustmentAmt3 As Double = 0
            Dim FinalValue2 As Double = 0
            Dim FinalValue3 As Double = 0
            Dim AdjustmentAmt31 As Double = 0
            rs = New ADODB.Recordset

            ' The query runs once, and rs.RecordCount is then read on every row to size the
            ' progress bar.
            rs = QueryExecutor.RunSqlQueryReturn(Cmd, 1)
            ' RecCount starts at 1, so the first row already shows progress. With 3 rows the bar
            ' goes to 33, 67 and 100, because the Double result is rounded when it is stored in
            ' the Integer Value.
            RecCount = 1
            While Not rs.EOF
                ' The loop ends at once when CompanyInfo.reportAbort is True. This method sets
                ' that flag to True on its way out, so it has to be False again when the loop
                ' starts for any row to be shown.
                If CompanyInfo.reportAbort Then Exit While
                PrgressBar.Value = (RecCount / rs.RecordCount) * 100
                RecCount = RecCount + 1
                ' The buffer is blanked before each row because unit cells are written only when
                ' the unit is not null, and price cells only when their total is not null. Without
                ' this a row could show the previous row's values.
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
                arr(17) = ""
                arr(18) = ""
                arr(19) = ""
                arr(20) = ""
                arr(21) = ""
                arr(22) = ""
                arr(23) = ""
                arr(24) = ""
                arr(25) = ""
                arr(26) = ""
                arr(27) = ""
                arr(28) = ""
                arr(29) = ""
                arr(30) = ""
                arr(31) = ""
                arr(32) = ""
                arr(33) = ""
                arr(34) = ""
                arr(35) = ""
                arr(36) = ""
                arr(37) = ""
                I = 0
                ' Method-1 rows show the ordered quantity and leave the adjusted and pending cells
                ' blank. The Else branch handles method-2 rows.
                If rs.Fields("method").Value = 1 Then

                    ' A null amt gives 0 and a negative one is made positive, so the price and
                    ' amount below always work from a non-negative total.
                    If IsDBNull(rs.Fields("amt").Value) Then
                        AmtWithoutPayments = 0
                    Else
                        If rs.Fields("amt").Value < 0 Then
                            AmtWithoutPayments = rs.Fields("amt").Value * -1
                        Else
                            AmtWithoutPayments = rs.Fields("amt").Value
                        End If
                    End If

                    ' The first six cells follow the six leading columns: reference number, date,
                    ' due date, trimmed voucher number, the name Vchtype2ShortName gives for
                    ' vchtype, and the party name.
                    arr(I) = rs.Fields("refno").Value
                    I = I + 1
                    If CompanyInfo.Comp_CompanyDateType = bActiveYear Then
                        arr(I) = ConvertDateForDisplay(rs.Fields("dated").Value)
                    Else
                        arr(I) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    I = I + 1
                    If CompanyInfo.Comp_CompanyDateType = bActiveYear Then
                        arr(I) = ConvertDateForDisplay(rs.Fields("duedate").Value)
                    Else
                        arr(I) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    I = I + 1
                    arr(I) = Trim(rs.Fields("vchno").Value)
                    I = I + 1
                    arr(I) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    I = I + 1
                    arr(I) = rs.Fields("pname").Value
                    I = I + 1

                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(rs.Fields("munit").Value) Then arr(I) = rs.Fields("munit").Value
                        I = I + 1
                        arr(I) = FRound(rs.Fields("mqty1").Value, 2)
                        ' An empty footer slot is set to 0 first, because adding a Double to blank
                        ' text would fail the string-to-number conversion.
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        ' Each ordered quantity is added into the footer slot of its own column,
                        ' so in All mode slot 7 holds the main ordered total.
                        Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("mqty1").Value), 2)
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The price is the absolute amt over this unit's ordered quantity; for
                            ' example, 900 over 60 gives 15. Each unit block divides the same
                            ' total by its own quantity.
                            arr(I) = FRound(AmtWithoutPayments / rs.Fields("mqty1").Value, 2)
                            I = I + 1
                        End If
                        'alt
                        If Not IsDBNull(rs.Fields("aunit").Value) Then arr(I) = rs.Fields("aunit").Value
                        I = I + 1
                        arr(I) = FRound(rs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("aqty1").Value), 2)
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        If ReportFilters.Item(7) = "Y" Then
                            arr(I) = FRound(AmtWithoutPayments / rs.Fields("aqty1").Value, 2)
                            I = I + 1
                        End If

                        'sub
                        If Not IsDBNull(rs.Fields("sunit").Value) Then arr(I) = rs.Fields("sunit").Value
                        I = I + 1
                        arr(I) = FRound(rs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("sqty1").Value), 2)

                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        If ReportFilters.Item(7) = "Y" Then
                            arr(I) = FRound(AmtWithoutPayments / rs.Fields("sqty1").Value, 2)
                            I = I + 1
                            ' The Amount cell holds the whole absolute amt of the row, and its
                            ' footer slot adds it up. With prices on in All mode this is column
                            ' 21.
                            arr(I) = FRound(AmtWithoutPayments, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + AmtWithoutPayments, 2)
                            I = I + 1
                        End If
                    Else
                        ' Single-unit rows fill one block whose cells follow the Units, Ord. Qty,
                        ' Adj. Qty and Pending Qty columns, plus Price and Amount when filter 7 is
                        ' Y.
                        If Not IsDBNull(rs.Fields("unit").Value) Then arr(I) = rs.Fields("unit").Value
                        I = I + 1
                        arr(I) = FRound(rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("qty1").Value), 2)
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        If ReportFilters.Item(7) = "Y" Then
                            arr(I) = FRound(AmtWithoutPayments / rs.Fields("qty1").Value, 2)
                            I = I + 1
                            arr(I) = FRound(AmtWithoutPayments, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + AmtWithoutPayments, 2)
                            I = I + 1
                        End If
                    End If
                    ' The ListViewItem takes the strings in arr when it is built, so the same
                    ' buffer can be refilled for the next row.
                    Dim litem1 As New ListViewItem(arr)
                    ' The tag holds the voucher code, series code and voucher type, each followed
                    ' by a semicolon.
                    litem1.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(litem1)

                Else

                    ' For method-2 rows the price comes from the absolute tlamt, the MarkupPrice
                    ' total of the item and party's method-1 rows, or from 0 when tlamt is null.
                    If IsDBNull(rs.Fields("tlamt").Value) Then
                        OrderAmount = 0
                    Else
                        If rs.Fields("tlamt").Value < 0 Then
                            OrderAmount = rs.Fields("tlamt").Value * -1
                        Else
                            OrderAmount = rs.Fields("tlamt").Value
                        End If
                    End If

                    ' The leading six cells are built the same way as for method-1 rows.
                    arr(I) = rs.Fields("refno").Value
                    I = I + 1
                    If CompanyInfo.Comp_CompanyDateType = bActiveYear Then
                        arr(I) = ConvertDateForDisplay(rs.Fields("dated").Value)
                    Else
                        arr(I) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    I = I + 1
                    If CompanyInfo.Comp_CompanyDateType = bActiveYear Then
                        arr(I) = ConvertDateForDisplay(rs.Fields("duedate").Value)
                    Else
                        arr(I) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    I = I + 1
                    arr(I) = Trim(rs.Fields("vchno").Value)
                    I = I + 1
                    arr(I) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    I = I + 1
                    arr(I) = rs.Fields("pname").Value
                    I = I + 1

                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(rs.Fields("munit").Value) Then arr(I) = rs.Fields("munit").Value
                        I = I + 1
                        ' The Ord. Qty cell stays blank for method-2 rows.
                        arr(I) = ""
                        I = I + 1

                        ' mqty1 arrives negated from the query. The cell and its footer slot
                        ' always get the positive size of the adjustment, whichever sign it has.
                        If rs.Fields("mqty1").Value < 0 Then
                            arr(I) = FRound(rs.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("mqty1").Value * -1), 2)
                            I = I + 1
                        Else
                            arr(I) = FRound(rs.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("mqty1").Value), 2)
                            I = I + 1
                        End If

                        ' A null tlmqty1, which comes back when no method-1 row matches, makes the
                        ' opening quantity 0.
                        If IsDBNull(rs.Fields("tlmqty1").Value) Then
                            AdjustmentAmt1 = 0
                        Else
                            AdjustmentAmt1 = rs.Fields("tlmqty1").Value
                        End If
                        ' The field is flipped back in the recordset row, so it again equals the
                        ' raw mainqty sum of the voucher's method-2 rows before it is added to the
                        ' balance.
                        rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1
                        ' Only the first method-2 row seeds the balance from tlmqty1; later rows
                        ' add their quantity to the running value. If the method-2 rows store
                        ' mainqty as -15 and then -10 against a tlmqty1 of 40, the Adj. Qty cells
                        ' show 15 and 10 and the pending cells show 25 and 15.
                        If FinalValue = 0 Then
                            AdjustmentAmt = AdjustmentAmt1 + rs.Fields("mqty1").Value
                            FinalValue = 1
                        Else

                            AdjustmentAmt2 = AdjustmentAmt + rs.Fields("mqty1").Value
                            AdjustmentAmt = AdjustmentAmt2
                        End If
                        ' The cell gets the absolute value, while AdjustmentAmt keeps its sign for
                        ' the next row and for the Amount cell.
                        If AdjustmentAmt < 0 Then
                            arr(I) = FRound(AdjustmentAmt * -1, 2)
                            I = I + 1
                        Else
                            arr(I) = FRound(AdjustmentAmt, 2)
                            I = I + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' The price is the order amount over the main ordered total. With a
                            ' null tlmqty1 the cell stays blank, but its index is still skipped.
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then arr(I) = FRound(OrderAmount / rs.Fields("tlmqty1").Value, 2)
                            I = I + 1
                        End If

                        'alt 
                        If Not IsDBNull(rs.Fields("aunit").Value) Then arr(I) = rs.Fields("aunit").Value
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        ' The alternate cells mirror the main ones: the negated aqty1 shows as a
                        ' positive adjusted quantity, and its footer slot grows by the same
                        ' amount.
                        If rs.Fields("aqty1").Value < 0 Then
                            arr(I) = FRound(rs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("aqty1").Value * -1), 2)
                            I = I + 1
                        Else
                            arr(I) = FRound(rs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("aqty1").Value), 2)
                            I = I + 1
                        End If

                        ' tlaqty1 is the alternate method-1 total for the item and party, and it
                        ' seeds the alternate balance.
                        If IsDBNull(rs.Fields("tlaqty1").Value) Then
                            AdjustmentAmt11 = 0
                        Else
                            AdjustmentAmt11 = rs.Fields("tlaqty1").Value
                        End If
                        ' aqty1 is flipped back like mqty1, so the alternate balance adds the raw
                        ' altqty sum of the voucher's method-2 rows.
                        rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1
                        ' FinalValue1 seeds the alternate balance from tlaqty1 only on the first
                        ' method-2 row, separately from the main and sub balances.
                        If FinalValue1 = 0 Then
                            AdjustmentAmt21 = AdjustmentAmt11 + rs.Fields("aqty1").Value
                            FinalValue1 = 1
                        Else

                            AdjustmentAmt22 = AdjustmentAmt21 + rs.Fields("aqty1").Value
                            AdjustmentAmt21 = AdjustmentAmt22
                        End If
                        If AdjustmentAmt21 < 0 Then
                            arr(I) = FRound(AdjustmentAmt21 * -1, 2)
                            I = I + 1
                        Else
                            arr(I) = FRound(AdjustmentAmt21, 2)
                            I = I + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlaqty1").Value) Then arr(I) = FRound(OrderAmount / rs.Fields("tlaqty1").Value, 2)
                            I = I + 1
                        End If

                        'sub 
                        If Not IsDBNull(rs.Fields("sunit").Value) Then arr(I) = rs.Fields("sunit").Value
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        If rs.Fields("sqty1").Value < 0 Then
                            arr(I) = FRound(rs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0

                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("sqty1").Value * -1), 2)
                            I = I + 1
                        Else
                            arr(I) = FRound(rs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("sqty1").Value), 2)
                            I = I + 1
                        End If

                        ' tlsqty1 seeds the sub balance the same way, and the sub price cell below
                        ' divides the order amount by it.
                        If IsDBNull(rs.Fields("tlsqty1").Value) Then
                            AdjustmentAmt31 = 0
                        Else
                            AdjustmentAmt31 = rs.Fields("tlsqty1").Value
                        End If
                        rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1
                        If FinalValue2 = 0 Then
                            AdjustmentAmt3 = AdjustmentAmt31 + rs.Fields("sqty1").Value
                            FinalValue2 = 1
                        Else
                            FinalValue3 = AdjustmentAmt3 + rs.Fields("sqty1").Value
                            AdjustmentAmt3 = FinalValue3
                        End If
                        If AdjustmentAmt3 < 0 Then
                            arr(I) = FRound(AdjustmentAmt3 * -1, 2)
                            I = I + 1

                        Else
                            arr(I) = FRound(AdjustmentAmt3, 2)
                            I = I + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlsqty1").Value) Then arr(I) = FRound(OrderAmount / rs.Fields("tlsqty1").Value, 2)
                            I = I + 1
                            ' In All mode the Amount cell values the main-unit pending balance,
                            ' even though it sits after the sub block. For example, OrderAmount
                            ' 500 over tlmqty1 20 gives 25, and 8 pending gives 200. The signed
                            ' balance is used, so a negative balance gives a negative amount.
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then arr(I) = FRound((OrderAmount / rs.Fields("tlmqty1").Value) * AdjustmentAmt, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0

                            ' The footer adds the amount of every method-2 row, on top of any
                            ' method-1 amounts already there. With running amounts of 200 and 100
                            ' on two rows, the Amount slot gains 300.
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl((OrderAmount / rs.Fields("tlmqty1").Value) * AdjustmentAmt), 2)
                            I = I + 1
                        End If

                    Else
                        ' Single-unit method-2 rows follow the same steps as the main block of All
                        ' mode, using qty1, tlqty1 and PendingQty.
                        If Not IsDBNull(rs.Fields("unit").Value) Then arr(I) = rs.Fields("unit").Value
                        I = I + 1
                        arr(I) = ""
                        I = I + 1
                        ' When qty1 is negative it is shown and totalled as positive; otherwise it
                        ' is used as it stands.
                        If rs.Fields("qty1").Value < 0 Then
                            arr(I) = FRound(rs.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("qty1").Value * -1), 2)
                            I = I + 1
                        Else
                            arr(I) = FRound(rs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl(rs.Fields("qty1").Value), 2)
                            I = I + 1
                        End If

                        ' A null tlqty1 gives an opening quantity of 0.
                        If IsDBNull(rs.Fields("tlqty1").Value) Then
                            OrderQty = 0
                        Else
                            OrderQty = rs.Fields("tlqty1").Value
                        End If
                        ' As in All mode, the negated qty1 is flipped back before it is added to
                        ' the balance.
                        rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1
                        ' The first method-2 row seeds PendingQty from tlqty1, and later rows only
                        ' add to it. tlqty1 on later rows therefore affects their price but not
                        ' the balance.
                        If PendingFlag = 0 Then
                            PendingQty = OrderQty + rs.Fields("qty1").Value
                            PendingFlag = 1
                        Else

                            PendingTemp = PendingQty + rs.Fields("qty1").Value
                            PendingQty = PendingTemp
                        End If
                        ' Only the display is made positive. PendingQty keeps its sign for the
                        ' next row and for the amount.
                        If PendingQty < 0 Then
                            arr(I) = FRound(PendingQty * -1, 2)
                            I = I + 1

                        Else
                            arr(I) = FRound(PendingQty, 2)
                            I = I + 1
                        End If
                        ' The price uses the order amount over this row's tlqty1. A null tlqty1
                        ' leaves both the price and the amount cells blank and adds nothing to the
                        ' footer.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then arr(I) = FRound(OrderAmount / rs.Fields("tlqty1").Value, 2)
                            I = I + 1

                            ' The amount is the order unit price times the running pending
                            ' quantity. For example, OrderAmount 1200 over tlqty1 40 gives 30, and
                            ' with 25 pending the amount is 750.
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then arr(I) = FRound((OrderAmount / rs.Fields("tlqty1").Value) * PendingQty, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then Throw_Total_Footer(I) = FRound(Throw_Total_Footer(I) + CDbl((OrderAmount / rs.Fields("tlqty1").Value) * PendingQty), 2)
                            I = I + 1
                        End If
                    End If
                    ' Method-2 rows carry the same tag format as method-1 rows.
                    Dim litem1 As New ListViewItem(arr)
                    litem1.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(litem1)

                End If
                rs.MoveNext()
            End While

        End If

        ' These view settings run in both branches, so the list is in detail view even when the
        ' rebuild was skipped.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The flags and progress bar are reset the same way as in the skip branch. DoEvents lets
        ' the form handle its pending messages, so the hidden bar and the filled list are drawn
        ' before the method returns.
        CompanyInfo.tmpentercnt = True
        CompanyInfo.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
