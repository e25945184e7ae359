' Fills a ListView with a pending-quantity report for one item, party, job reference and reference
' code. It covers order lines and the adjustment lines made against them inside a date window,
' optionally narrowed by up to five parameter values. ReportFilters(15) picks one of two source
' tables, and one UNION ALL query is built whose first half returns method 1 (order) rows and
' whose second half returns method 2 (adjustment) rows, sorted together by date, job id and
' method. A single pass over the recordset writes ordered quantities on order rows. On adjustment
' rows it writes the adjusted quantity and a running pending balance that starts from the total
' ordered and carries across every later adjustment row. Column totals build up in
' Throw_Total_Footer, and the shared flags reportAbort, tmpentercnt and ReportReload decide
' whether a call rebuilds the list and whether the row loop runs.
Partial Public Class MixReport2
    Public Sub loadPendingJobWorkInItemwiseOrderParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and an earlier call already built the list (ReportReload
        ' still True), nothing is cleared or queried. The list keeps its previous rows and only
        ' the closing steps after End If run. With the box unticked, every call rebuilds from
        ' scratch.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
        ' Marks the list as built, so the next call made with RefreshReport ticked takes the early
        ' branch above instead of running the query again. ReportReload is passed ByRef, so the
        ' caller's own variable is the one changed here.
        ReportReload = True
        ' Voucher types that count as order lines. The string is spliced verbatim into every
        ' "vchtype in(...)" test below, so it must stay a comma-separated list of plain numbers or
        ' the generated SQL breaks in many places at once.
        Dim allvchType As String = "11,4,12"
        LableHading.Text = "Pending Job Work In Item wise Order Parameters details"
        ' Both rows and columns are removed because the column set built below changes with the
        ' unit mode and the price option. Old columns left in place would shift every cell and
        ' footer index out of line.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Add_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        With MastList
            Call Add_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Resolves the item name in ReportFilters(2) to its code as master type 6, then to its
            ' parameter group, and loads that group's settings. Only
            ' ParaConfig.ParameterConfigType is read later. It decides whether parameter names are
            ' looked up with group -1 or inside this item's group.
            Dim ParaConfig As MasterConfig.udtMasterItemGrp = AppGlobals.MasterSettings.LoadItemGrpMaster(AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0)))
            ' The first six columns are shared by order and adjustment rows: reference (job id),
            ' date, due date, voucher number, voucher type and party name. They appear in the same
            ' order as the first six Rowdata slots the loop fills, so the two sequences must
            ' change together.
            .Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            .Columns.Add("Date", 100, HorizontalAlignment.Left)
            .Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            .Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            .Columns.Add("Type", 80, HorizontalAlignment.Left)
            .Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' ReportFilters(6) is the unit mode: "All" shows main, alternate and sub unit blocks
            ' side by side, any other value shows one block. Every column added here must match a
            ' slot the row loop fills, because both Rowdata positions and Throw_Total_Footer
            ' indexes follow this exact sequence.
            If ReportFilters(6) = "All" Then
                .Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                .Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                .Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                .Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' With prices on, each unit block gets its own Price column, and only the last
                ' block also gets Amount. Example: "All" with "Y" gives 6 + 5 + 5 + 6 = 22
                ' columns; "All" without prices gives 6 + 4 + 4 + 4 = 18.
                If ReportFilters(7) = "Y" Then .Columns.Add("Price", 80, HorizontalAlignment.Right)

                .Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                .Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                .Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                .Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then .Columns.Add("Price", 80, HorizontalAlignment.Right)

                .Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                .Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                .Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                .Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    .Columns.Add("Price", 80, HorizontalAlignment.Right)
                    .Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Single-unit layout: the six shared columns, then Units, Ord. Qty, Adj. Qty and
                ' Pending Qty. Price and Amount follow when ReportFilters(7) is "Y", giving 10 or
                ' 12 columns in all.
                .Columns.Add("Units", 70, HorizontalAlignment.Left)
                .Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                .Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                .Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    .Columns.Add("Price", 80, HorizontalAlignment.Right)
                    .Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' ReportFilters(10) to (14) hold the values for parameters 1 to 5. The header shows
            ' each one through MasterParameterCode2Name, including blank ones, so the label always
            ' lists all five slots.
            Lbl_Header3.Text = ("Para 1 : " + AppGlobals.MasterData.MasterParameterCode2Name((CStr(ReportFilters.Item(10)))) + ",Para 2 : " + AppGlobals.MasterData.MasterParameterCode2Name((CStr(ReportFilters.Item(11)))) + ",Para 3 : " + AppGlobals.MasterData.MasterParameterCode2Name((CStr(ReportFilters.Item(12)))) + ",Para 4 : " + AppGlobals.MasterData.MasterParameterCode2Name((CStr(ReportFilters.Item(13)))) + ",Para 5 : " + AppGlobals.MasterData.MasterParameterCode2Name((CStr(ReportFilters.Item(14)))))
            ' The header date range follows the company date setting: year-first text via
            ' get_DateINYMD, otherwise day-month-year. The row loop makes the same choice for each
            ' row's date and due date, so header and rows match.
            If Comp_CompanyDateType = CompanyDateType_YYYYMMDD Then
                Lbl_Header2.Text = "From : " + get_DateINYMD(CDate(ReportFilters.Item(3))) + " To : " + get_DateINYMD(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' The item header shows the name exactly as chosen in the filter, not the code it
            ' resolves to.
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            ' One row buffer of 41 strings, reused for every record. Each row blanks slots 0 to 37
            ' before filling them, which covers the widest 22-column layout with room to spare.
            Dim Rowdata(40) As String
            Dim parameter As Long = -1
            Dim t_para As String
            Dim tmpdt As String
            Dim lotPWiseFilter As String = ""
            ' ReportFilters(8) is converted once and spliced as a bare number into every refcode
            ' test in both halves and all subqueries. CLng raises an error here if the value is
            ' not numeric, before any SQL is built or run.
            Dim refCodeFilter As Long = CLng(ReportFilters(8))
            ' t_para is the shared tail of the correlated subqueries aliased ip. It limits ip rows
            ' to the report window on due date or voucher date, chosen by ReportFilters(5). It
            ' also requires all five para columns to equal the outer row's, so each sum covers
            ' only rows with the same parameter set.
            If ReportFilters(5) = "Due" Then
                t_para = " and ip.duedated>=" + Get_DateForDB(CDate(ReportFilters.Item(3)), 0, False) + "  and ip.duedated<=" + Get_DateForDB(CDate(ReportFilters.Item(4)), 0, False) + " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            Else
                t_para = " and ip.dated>=" + Get_DateForDB(CDate(ReportFilters.Item(3)), 0, False) + "  and ip.dated<=" + Get_DateForDB(CDate(ReportFilters.Item(4)), 0, False) + " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            End If

            Dim paraid As Integer
            Dim paraGrpCode As Long
            ' ReportFilters(15) picks the source: "Raw Material" reads vchjobdetails, and any
            ' other value reads vchitemref. The else branch builds the same query shape, with
            ' column names mapped so the loop reads identical field names either way.
            If ReportFilters(15) = "Raw Material" Then
                ' First half of a UNION ALL, giving one row per order line (method 1). Its column
                ' list and column order must match the second half exactly, because UNION ALL
                ' pairs columns by position and the result takes its column names from this first
                ' select.
                tmpdt = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,"
                ' Scalar subqueries add the voucher's series code and the item and party names.
                ' The series ends up in each row's Tag, and pname fills the Particulars column.
                tmpdt = tmpdt + "(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,"
                tmpdt = tmpdt + "(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                tmpdt = tmpdt + "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                ' In "All" mode each unit gets a quantity column plus zero placeholders for the
                ' columns only the adjustment half fills. ReportFilters(6) must be one of the four
                ' values tested here; any other value selects no quantity or unit columns, and the
                ' loop's reads of "unit" and "qty1" then fail.
                If ReportFilters(6) = "All" Then
                    ' This order-total subquery is correlated on item, parameter set, date window,
                    ' reference, method 1 and voucher. Every order row therefore shows its own
                    ' line quantity.
                    tmpdt = tmpdt & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    ' Unit names come in two steps. The item's own master1 row (mastertype 6)
                    ' holds a unit code in v1 for main, v4 for alternate and v8 for sub, and the
                    ' outer lookup turns that code into a name. No match gives NULL, which the
                    ' loop leaves as an empty cell.
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                    ' Same correlated sum as the main quantity, but over v8, the
                    ' alternate-quantity column in this table. Sub quantity uses v13 and amount
                    ' uses v15 below.
                    tmpdt = tmpdt & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                    tmpdt = tmpdt & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    ' The single-unit modes reuse one alias set (qty1, tlqty1, pqty1, unit)
                    ' whatever unit is chosen, so the loop needs only one branch for them. Only
                    ' the summed column changes: v3 for main, v8 for alternate, v13 for sub.
                    tmpdt = tmpdt & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    tmpdt = tmpdt & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    tmpdt = tmpdt & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                End If
                ' Order-line amount summed from v15 over the same correlated set. tlamt is a zero
                ' placeholder here, because only adjustment rows need the window-wide ordered
                ' amount.
                tmpdt = tmpdt & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as amt,0 as tlamt"
                ' The outer filter uses the same date field as t_para, so an order row is listed
                ' only if its own date or due date falls in the window.
                If ReportFilters(5) = "Due" Then
                    tmpdt = tmpdt & "  from vchjobdetails where  method=1 and rectype in(" & vchNatureType.Material_Out & ") and vchtype in(" & allvchType & ")  and duedated>=" + Get_DateForDB(CDate(ReportFilters.Item(3)), 0, False) + "  and duedated<=" + Get_DateForDB(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    tmpdt = tmpdt & "  from vchjobdetails where  method=1 and rectype in(" & vchNatureType.Material_Out & ") and vchtype in(" & allvchType & ")  and dated>=" + Get_DateForDB(CDate(ReportFilters.Item(3)), 0, False) + "  and dated<=" + Get_DateForDB(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                ' The item and party names are turned into codes here (master types 6 and 2) and
                ' spliced as numbers. The adjustment half repeats the same lookups, so both halves
                ' are tied to the same item and party.
                tmpdt = tmpdt + " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & "  "
                tmpdt = tmpdt + " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ""
                ' The job id is typed text and the only quoted value in this WHERE clause, so its
                ' single quotes are doubled to keep it one SQL string literal.
                tmpdt = tmpdt & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & refCodeFilter & "  and rectype in(" & vchNatureType.Material_Out & ")"
                ' Only vouchers whose tran1 header has matissrectype equal to Material_Issue or 4,
                ' or 12 together with type 11, count as order lines. The OR sits inside the
                ' subquery, so it does not loosen the outer conditions. The adjustment half has no
                ' such test.
                tmpdt = tmpdt & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(" & vchNatureType.Material_Issue & ",4) or (t.matissrectype=12 and t.type=11))"
                ' Parameter filters: each non-blank value in ReportFilters(10) to (14) adds one
                ' equality on para1 to para5, and the second argument of MasterParaName2Code is
                ' that parameter's number. The Normal configuration looks names up with group -1;
                ' any other configuration uses the item's parameter group.
                If ParaConfig.ParameterConfigType = MasterConfig.udtMasterItemGrp.ParameterConfigTypes.Normal Then
                    If CStr(ReportFilters.Item(10)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(10)), 1, 0, -1)
                        ' When MasterParaName2Code returns 0, the typed value itself is compared
                        ' as quoted text with its quotes doubled. Otherwise the column is compared
                        ' to the fixed "@#@#@#" prefix followed by the returned number; for
                        ' example, 57 gives para1 = '@#@#@#57'.
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(11)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(11)), 2, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(12)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(12)), 3, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(13)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(13)), 4, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(14)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(14)), 5, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '@#@#@#" & paraid & "'"
                        End If
                    End If
                Else
                    ' The group code is fetched from the item only in this branch. It replaces the
                    ' -1 used above so each parameter name is resolved inside that group.
                    paraGrpCode = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0))
                    If CStr(ReportFilters.Item(10)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(10)), 1, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(11)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(11)), 2, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(12)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(12)), 3, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(13)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(13)), 4, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(14)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(14)), 5, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '@#@#@#" & paraid & "'"
                        End If
                    End If
                End If
                ' Grouping by every selected key column merges detail rows that share voucher,
                ' item, dates and parameter set into one report row. All quantities come from
                ' subqueries correlated on grouped columns, so grouping changes only how many rows
                ' appear, not their sums; two matching detail lines give one row, not two.
                tmpdt = tmpdt + lotPWiseFilter & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
                ' UNION ALL keeps every row of both halves without removing duplicates. The ORDER
                ' BY that closes the second half then sorts order and adjustment rows together.
                tmpdt = tmpdt & " union all "
                ' Second half: one row per adjustment line (method 2), with the same leading
                ' columns and the same quantity aliases as the first half so positions line up.
                tmpdt = tmpdt & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,"
                tmpdt = tmpdt + "(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,"
                tmpdt = tmpdt + "(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                tmpdt = tmpdt + "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters(6) = "All" Then
                    ' The adjusted quantity for this voucher is negated in SQL. The loop shows its
                    ' magnitude and then flips it back before adding it to the running balance, so
                    ' both sign changes belong together.
                    tmpdt = tmpdt & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as mqty1,"
                    ' tlmqty1 is the total ordered main quantity for this item, reference and
                    ' parameter set across all order vouchers in the window, since it is not tied
                    ' to ip.vchcode. The loop uses it to seed the running balance and as the
                    ' divisor of the average rate.
                    tmpdt = tmpdt & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlmqty1,"
                    tmpdt = tmpdt & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pmqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                    ' The alternate-unit set is built the same way from v8: negated adjusted sum,
                    ' window total ordered, and the voucher's sum over both methods. The sub-unit
                    ' set below repeats it with v13.
                    tmpdt = tmpdt & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as aqty1,"
                    tmpdt = tmpdt & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlaqty1,"
                    tmpdt = tmpdt & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as paqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                    tmpdt = tmpdt & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as sqty1,"
                    tmpdt = tmpdt & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlsqty1,"
                    tmpdt = tmpdt & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as psqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    ' Single-unit version of the same set, again sharing the qty1, tlqty1 and
                    ' pqty1 aliases whichever unit column is summed.
                    tmpdt = tmpdt & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as qty1,"
                    tmpdt = tmpdt & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlqty1,"
                    tmpdt = tmpdt & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    tmpdt = tmpdt & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as qty1,"
                    tmpdt = tmpdt & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlqty1,"
                    tmpdt = tmpdt & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    tmpdt = tmpdt & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as qty1,"
                    tmpdt = tmpdt & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlqty1,"
                    tmpdt = tmpdt & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                End If
                ' amt is the negated adjusted amount for this voucher. tlamt on the next line is
                ' the window-wide ordered amount, which the loop divides by the total ordered
                ' quantity to get one average rate.
                tmpdt = tmpdt & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as amt,"
                tmpdt = tmpdt & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & allvchType & ")  and ip.rectype in(" & vchNatureType.Material_Out & ") and ip.mastercode1=vchjobdetails.mastercode1  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlamt"
                If ReportFilters(5) = "Due" Then
                    ' Unlike the order half, this outer filter has no voucher-type list and no
                    ' tran1 test. Adjustment rows are kept by method, record type, date window,
                    ' item, party, job id and refcode.
                    tmpdt = tmpdt & "  from vchjobdetails where method=2 and rectype in(" & vchNatureType.Material_Out & ") and duedated>=" & Get_DateForDB(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & Get_DateForDB(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    tmpdt = tmpdt & "  from vchjobdetails where method=2 and rectype in(" & vchNatureType.Material_Out & ") and dated>=" & Get_DateForDB(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & Get_DateForDB(CDate(ReportFilters(4)), 0, False) & ""
                End If

                tmpdt = tmpdt + " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & "  "
                tmpdt = tmpdt + " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ""
                ' Same job-id quoting as the order half, so both halves select the same job
                ' reference.
                tmpdt = tmpdt & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & refCodeFilter & "  and rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Out & ")"
                ' lotPWiseFilter still holds the conditions built for the order half and is not
                ' cleared, so this pass appends them a second time. Each repeated AND term matches
                ' the same rows, so the adjustment half ends up filtered on the same parameter
                ' set.
                If ParaConfig.ParameterConfigType = MasterConfig.udtMasterItemGrp.ParameterConfigTypes.Normal Then
                    If CStr(ReportFilters.Item(10)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(10)), 1, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(11)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(11)), 2, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(12)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(12)), 3, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(13)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(13)), 4, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(14)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(14)), 5, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '@#@#@#" & paraid & "'"
                        End If
                    End If
                Else
                    paraGrpCode = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0))
                    If CStr(ReportFilters.Item(10)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(10)), 1, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(11)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(11)), 2, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(12)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(12)), 3, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(13)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(13)), 4, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(14)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(14)), 5, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '@#@#@#" & paraid & "'"
                        End If
                    End If
                End If
                ' This ORDER BY sorts the whole union: by date, then job id, then method. On the
                ' same date, order rows (method 1) therefore come before adjustment rows (method
                ' 2), and the running pending balance in the loop depends on that order.
                tmpdt = tmpdt + lotPWiseFilter & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"
            Else
                ' vchitemref uses different names, so the outer-table prefix becomes "vchitemref."
                ' and ip.duedated becomes ip.duedate, while ip.dated is left as it is. The
                ' trailing space keeps t_para apart from text appended right after it without a
                ' leading space, as in the adjustment half below.
                t_para = Replace(Replace(t_para, "vchjobdetails.", "vchitemref."), "ip.duedated", "ip.duedate") & " "
                ' Aliases map vchitemref columns onto the names the loop reads, with refno as
                ' jobid and duedate as duedated, so one loop serves both sources. itemcode and
                ' partycode are selected for grouping and correlation; the loop reads only the
                ' name subqueries.
                tmpdt = "select dated,refcode,refno as jobid,duedate as duedated,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,"
                tmpdt = tmpdt + "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                tmpdt = tmpdt + "(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                tmpdt = tmpdt + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters(6) = "All" Then
                    ' In this source, quantities come from mainqty, altqty and subqty, and amounts
                    ' from amount. Rows are limited to record types Material_Issue and VchPurcExp
                    ' rather than Material_Out.
                    tmpdt = tmpdt & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                    tmpdt = tmpdt & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                    tmpdt = tmpdt & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    ' Single-unit aliases as in the raw-material branch, so the loop cannot tell
                    ' which source produced the row.
                    tmpdt = tmpdt & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    tmpdt = tmpdt & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    tmpdt = tmpdt & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                ' Order-line amount for the voucher, with tlamt again a zero placeholder so this
                ' half lines up with the adjustment half.
                tmpdt = tmpdt & " (select sum(amount) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as amt,0 as tlamt"
                If ReportFilters(5) = "Due" Then
                    ' The order half of this source keeps the voucher-type list and, a few lines
                    ' below, the same tran1 test as the raw-material branch.
                    tmpdt = tmpdt & "  from vchitemref where  method=1 and rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and vchtype in(" & allvchType & ")  and duedate>=" & Get_DateForDB(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & Get_DateForDB(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    tmpdt = tmpdt & "  from vchitemref where  method=1 and rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and vchtype in(" & allvchType & ")  and dated>=" & Get_DateForDB(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & Get_DateForDB(CDate(ReportFilters(4)), 0, False) & ""
                End If
                ' Item and party codes are matched on itemcode and partycode, the columns this
                ' table uses for the same roles.
                tmpdt = tmpdt + " and itemcode = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & "  "
                tmpdt = tmpdt + " and partycode = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ""
                ' The job reference is matched against refno, with quotes doubled as before.
                tmpdt = tmpdt & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & refCodeFilter & "  and rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ")"
                ' Same tran1 restriction on which vouchers count as order lines.
                tmpdt = tmpdt & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(" & vchNatureType.Material_Issue & ",4) or (t.matissrectype=12 and t.type=11))"
                If ParaConfig.ParameterConfigType = MasterConfig.udtMasterItemGrp.ParameterConfigTypes.Normal Then
                    If CStr(ReportFilters.Item(10)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(10)), 1, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(11)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(11)), 2, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(12)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(12)), 3, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(13)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(13)), 4, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(14)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(14)), 5, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '@#@#@#" & paraid & "'"
                        End If
                    End If
                Else
                    paraGrpCode = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0))
                    If CStr(ReportFilters.Item(10)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(10)), 1, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(11)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(11)), 2, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(12)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(12)), 3, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(13)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(13)), 4, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(14)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(14)), 5, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '@#@#@#" & paraid & "'"
                        End If
                    End If
                End If
                ' GROUP BY lists the table's own column names refno and duedate, not their
                ' select-list aliases jobid and duedated.
                tmpdt = tmpdt + lotPWiseFilter & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"

                tmpdt = tmpdt & " union all "
                ' Adjustment half of this source, with the same aliases so its columns line up by
                ' position with the order half.
                tmpdt = tmpdt & " select dated,refcode,refno as jobid,duedate as duedated,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,"
                tmpdt = tmpdt + "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                tmpdt = tmpdt + "(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                tmpdt = tmpdt + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters(6) = "All" Then
                    ' The text after t_para starts with "and" and no space; the space added to
                    ' t_para earlier is what separates it from the para5 comparison.
                    tmpdt = tmpdt & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as mqty1,"
                    ' Window-wide ordered main quantity in this source, not tied to the voucher,
                    ' just as tlmqty1 is in the raw-material branch.
                    tmpdt = tmpdt & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlmqty1,"
                    tmpdt = tmpdt & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pmqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                    tmpdt = tmpdt & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as aqty1,"
                    tmpdt = tmpdt & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlaqty1,"
                    tmpdt = tmpdt & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as paqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                    tmpdt = tmpdt & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as sqty1,"
                    tmpdt = tmpdt & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlsqty1,"
                    tmpdt = tmpdt & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as psqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    tmpdt = tmpdt & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as qty1,"
                    tmpdt = tmpdt & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlqty1,"
                    tmpdt = tmpdt & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    tmpdt = tmpdt & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as qty1,"
                    tmpdt = tmpdt & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlqty1,"
                    tmpdt = tmpdt & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    tmpdt = tmpdt & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as qty1,"
                    tmpdt = tmpdt & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlqty1,"
                    tmpdt = tmpdt & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                    tmpdt = tmpdt & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                ' Negated adjusted amount for the voucher, followed by the window-wide ordered
                ' amount used for the average rate.
                tmpdt = tmpdt & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2) as amt,"
                tmpdt = tmpdt & " (select sum(amount) from vchitemref as ip where ip.rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and ip.itemcode=vchitemref.itemcode  " & t_para & " and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1) as tlamt"
                If ReportFilters(5) = "Due" Then
                    ' As in the raw-material branch, the adjustment half has no voucher-type list
                    ' and no tran1 test on its outer rows.
                    tmpdt = tmpdt & "  from vchitemref where method=2 and rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and duedate>=" & Get_DateForDB(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & Get_DateForDB(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    tmpdt = tmpdt & "  from vchitemref where method=2 and rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ") and dated>=" & Get_DateForDB(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & Get_DateForDB(CDate(ReportFilters(4)), 0, False) & ""
                End If

                tmpdt = tmpdt + " and itemcode = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & "  "
                tmpdt = tmpdt + " and partycode = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ""
                ' lotPWiseFilter again carries the conditions from the order half, and this
                ' source's second pass appends them once more.
                tmpdt = tmpdt & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & refCodeFilter & "  and rectype in(" & vchNatureType.Material_Issue & "," & vchNatureType.Material_Issue & "," & vchNatureType.VchPurcExp & ")"
                If ParaConfig.ParameterConfigType = MasterConfig.udtMasterItemGrp.ParameterConfigTypes.Normal Then
                    If CStr(ReportFilters.Item(10)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(10)), 1, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(11)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(11)), 2, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(12)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(12)), 3, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(13)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(13)), 4, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(14)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(14)), 5, 0, -1)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '@#@#@#" & paraid & "'"
                        End If
                    End If
                Else
                    paraGrpCode = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0))
                    If CStr(ReportFilters.Item(10)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(10)), 1, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para1 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(11)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(11)), 2, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para2 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(12)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(12)), 3, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para3 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(13)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(13)), 4, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para4 = '@#@#@#" & paraid & "'"
                        End If
                    End If

                    If CStr(ReportFilters.Item(14)) <> "" Then
                        paraid = AppGlobals.MasterData.MasterParaName2Code(CStr(ReportFilters.Item(14)), 5, 0, paraGrpCode)
                        If paraid = 0 Then
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            lotPWiseFilter = lotPWiseFilter + " and para5 = '@#@#@#" & paraid & "'"
                        End If
                    End If
                End If
                ' The closing sort over both halves, by date, job id and method, which the running
                ' balance in the loop depends on.
                tmpdt = tmpdt + lotPWiseFilter & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"
            End If
            ' Running state for the whole recordset. tqty1, maqty1, taqty1 and tsqty1 are 0/1
            ' flags that turn 1 at the first adjustment row. tqty2, maqty2, taqty2 and tsqty2 hold
            ' the signed pending balances. None is reset inside the loop, so one balance per unit
            ' runs through every adjustment row of the report.
            Dim tqty2 As Double = 0
            Dim tqty1 As Double = 0
            Dim tmpqty As Double = 0
            Dim tlqty1 As Double = 0
            ' tlamt holds the absolute window-wide ordered amount of the current adjustment row,
            ' and amt1 the absolute amount of the current order row.
            Dim tlamt As Double = 0
            Dim amt1 As Double = 0
            Dim maqty2 As Double = 0
            Dim maqty1 As Double = 0
            Dim tmpMqty As Double = 0
            Dim tlmqty1 As Double = 0
            Dim taqty2 As Double = 0
            Dim taqty1 As Double = 0
            Dim tmpAqty As Double = 0
            Dim tlaqty1 As Double = 0
            Dim tsqty2 As Double = 0
            Dim tsqty1 As Double = 0
            Dim tmpSqty As Double = 0
            Dim tlsqty1 As Double = 0

            With MastList
                Dim rsPartyBook As New ADODB.Recordset
                ' RunSqlQueryReturn runs the finished SQL with a second argument of 1. The
                ' recordset it returns replaces the new one created on the line above and is read
                ' forward once with MoveNext.
                rsPartyBook = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpdt, 1)
                Dim m_ProgressBarCounter As Integer
                m_ProgressBarCounter = 1
                Do While rsPartyBook.EOF <> True
                    ' The flag is read before each row, and this method only ever sets it True, in
                    ' the refresh path and at the end. It must therefore be False on entry for any
                    ' row to be added.
                    If reportAbort = True Then
                        Exit Do
                    End If
                    ' The counter starts at 1, so with a RecordCount of 3 the values are 33.3,
                    ' 66.7 and 100, stored as 33, 67 and 100 after conversion to Integer. This
                    ' needs RecordCount to be the real row count, since a result outside the bar's
                    ' Minimum to Maximum range makes the ProgressBar raise an error.
                    PrgressBar.Value = (m_ProgressBarCounter / rsPartyBook.RecordCount * 100)
                    m_ProgressBarCounter = m_ProgressBarCounter + 1
                    ' Rowdata is reused for each row. Cells written only when a value exists, such
                    ' as unit names, would otherwise keep the previous row's text, so slots 0 to
                    ' 37 are blanked first.
                    Rowdata(0) = ""
                    Rowdata(1) = ""
                    Rowdata(2) = ""
                    Rowdata(3) = ""
                    Rowdata(4) = ""
                    Rowdata(5) = ""
                    Rowdata(6) = ""
                    Rowdata(7) = ""
                    Rowdata(8) = ""
                    Rowdata(9) = ""
                    Rowdata(10) = ""
                    Rowdata(11) = ""
                    Rowdata(12) = ""
                    Rowdata(13) = ""
                    Rowdata(14) = ""
                    Rowdata(15) = ""
                    Rowdata(16) = ""
                    Rowdata(17) = ""
                    Rowdata(18) = ""
                    Rowdata(19) = ""
                    Rowdata(20) = ""
                    Rowdata(21) = ""
                    Rowdata(22) = ""
                    Rowdata(23) = ""
                    Rowdata(24) = ""
                    Rowdata(25) = ""
                    Rowdata(26) = ""
                    Rowdata(27) = ""
                    Rowdata(28) = ""
                    Rowdata(29) = ""
                    Rowdata(30) = ""
                    Rowdata(31) = ""
                    Rowdata(32) = ""
                    Rowdata(33) = ""
                    Rowdata(34) = ""
                    Rowdata(35) = ""
                    Rowdata(36) = ""
                    Rowdata(37) = ""
                    ' j is the column cursor: each cell written advances it by one. The same j
                    ' indexes Throw_Total_Footer, so every total lands under the column it belongs
                    ' to.
                    Dim j As Integer = 0
                    ' Method 1 rows are order lines, and every other method goes to the adjustment
                    ' branch. Both branches fill the same six leading cells.
                    If rsPartyBook.Fields("method").Value = 1 Then
                        ' amt1 is the order amount with its sign dropped and NULL taken as 0, so
                        ' -500 and 500 both give 500.
                        If IsDBNull(rsPartyBook.Fields("amt").Value) Then
                            amt1 = 0
                        Else
                            If rsPartyBook.Fields("amt").Value < 0 Then
                                amt1 = rsPartyBook.Fields("amt").Value * -1
                            Else
                                amt1 = rsPartyBook.Fields("amt").Value
                            End If
                        End If
                        ' jobid is copied as is; with the vchitemref source it is refno under that
                        ' alias.
                        Rowdata(j) = rsPartyBook.Fields("jobid").Value
                        j = j + 1
                        ' Dates follow the same company setting as the header range.
                        If Comp_CompanyDateType = CompanyDateType_YYYYMMDD Then
                            Rowdata(j) = get_DateINYMD(CDate(rsPartyBook.Fields("dated").Value))
                        Else
                            Rowdata(j) = Format(rsPartyBook.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        j = j + 1
                        If Comp_CompanyDateType = CompanyDateType_YYYYMMDD Then
                            Rowdata(j) = get_DateINYMD(CDate(rsPartyBook.Fields("duedated").Value))
                        Else
                            Rowdata(j) = Format(rsPartyBook.Fields("duedated").Value, "dd-MM-yyyy")
                        End If
                        j = j + 1
                        Rowdata(j) = Trim(rsPartyBook.Fields("vchno").Value)
                        j = j + 1
                        ' The numeric voucher type is shown as its short name, and the raw number
                        ' goes into the Tag at the end of the row.
                        Rowdata(j) = AppGlobals.MasterData.Vchtype2ShortName((rsPartyBook.Fields("vchtype").Value))
                        j = j + 1
                        Rowdata(j) = rsPartyBook.Fields("pname").Value
                        j = j + 1
                        ' Order row in "All" mode: for each unit, the unit name, the ordered
                        ' quantity (added to that column's footer total), blank Adj. and Pending
                        ' cells, and then the price when prices are enabled.
                        If ReportFilters(6) = "All" Then
                            If IsDBNull(rsPartyBook.Fields("munit").Value) = False Then Rowdata(j) = rsPartyBook.Fields("munit").Value
                            j = j + 1
                            Rowdata(j) = FormatValue(rsPartyBook.Fields("mqty1").Value, 2)
                            ' A blank footer slot is seeded with 0 so CDbl has a number to parse.
                            ' The running total is kept as the string FormatValue returns and
                            ' converted again with CDbl on each addition.
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("mqty1").Value), 2)
                            j = j + 1
                            ' Order rows leave Adj. Qty and Pending Qty empty; only adjustment
                            ' rows fill them.
                            Rowdata(j) = ""
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            ' The price is the absolute order amount divided by this unit's
                            ' ordered quantity. Example: amount 500 over 20 main units gives 25,
                            ' and the same amount over 40 alternate units gives 12.5.
                            If ReportFilters(7) = "Y" Then
                                Rowdata(j) = FormatValue((amt1 / rsPartyBook.Fields("mqty1").Value), 2)
                                j = j + 1
                            End If
                            If IsDBNull(rsPartyBook.Fields("aunit").Value) = False Then Rowdata(j) = rsPartyBook.Fields("aunit").Value
                            j = j + 1
                            Rowdata(j) = FormatValue(rsPartyBook.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("aqty1").Value), 2)
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1

                            If ReportFilters(7) = "Y" Then
                                Rowdata(j) = FormatValue((amt1 / rsPartyBook.Fields("aqty1").Value), 2)
                                j = j + 1
                            End If
                            If IsDBNull(rsPartyBook.Fields("sunit").Value) = False Then Rowdata(j) = rsPartyBook.Fields("sunit").Value
                            j = j + 1
                            Rowdata(j) = FormatValue(rsPartyBook.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("sqty1").Value), 2)
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            ' Amount appears only once, after the sub-unit price, and is summed
                            ' into the last footer column.
                            If ReportFilters(7) = "Y" Then
                                Rowdata(j) = FormatValue((amt1 / rsPartyBook.Fields("sqty1").Value), 2)
                                j = j + 1
                                Rowdata(j) = FormatValue(amt1, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(amt1), 2)
                                j = j + 1
                            End If
                        Else
                            ' Single-unit order row: unit, ordered quantity added to its footer
                            ' total, two blank cells, then price and amount when enabled.
                            If IsDBNull(rsPartyBook.Fields("unit").Value) = False Then Rowdata(j) = rsPartyBook.Fields("unit").Value
                            j = j + 1
                            Rowdata(j) = FormatValue(rsPartyBook.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("qty1").Value), 2)
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            If ReportFilters(7) = "Y" Then
                                Rowdata(j) = FormatValue((amt1 / rsPartyBook.Fields("qty1").Value), 2)
                                j = j + 1
                                Rowdata(j) = FormatValue(amt1, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(amt1), 2)
                                j = j + 1
                            End If
                        End If

                        ' ListViewItem copies the Rowdata strings into its subitems, so refilling
                        ' the array for the next record does not change this row.
                        Dim lvItemE As New ListViewItem(Rowdata)
                        ' The Tag packs voucher code, series code and voucher type, each followed
                        ' by a semicolon; for example, voucher 1045, series 3 and type 11 give
                        ' "1045;3;11;".
                        lvItemE.Tag = rsPartyBook.Fields("vchcode").Value & ";" & rsPartyBook.Fields("series").Value & ";" & rsPartyBook.Fields("vchtype").Value & ";"
                        .Items.Add(lvItemE)
                    Else
                        ' tlamt is the window-wide ordered amount for this row's parameter set,
                        ' with its sign dropped and NULL taken as 0. It is the numerator of the
                        ' average rate on adjustment rows.
                        If IsDBNull(rsPartyBook.Fields("tlamt").Value) Then
                            tlamt = 0
                        Else
                            If rsPartyBook.Fields("tlamt").Value < 0 Then
                                tlamt = rsPartyBook.Fields("tlamt").Value * -1
                            Else
                                tlamt = rsPartyBook.Fields("tlamt").Value
                            End If
                        End If
                        Rowdata(j) = rsPartyBook.Fields("jobid").Value
                        j = j + 1
                        If Comp_CompanyDateType = CompanyDateType_YYYYMMDD Then
                            Rowdata(j) = get_DateINYMD(CDate(rsPartyBook.Fields("dated").Value))
                        Else
                            Rowdata(j) = Format(rsPartyBook.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        j = j + 1
                        If Comp_CompanyDateType = CompanyDateType_YYYYMMDD Then
                            Rowdata(j) = get_DateINYMD(CDate(rsPartyBook.Fields("duedated").Value))
                        Else
                            Rowdata(j) = Format(rsPartyBook.Fields("duedated").Value, "dd-MM-yyyy")
                        End If
                        j = j + 1
                        Rowdata(j) = Trim(rsPartyBook.Fields("vchno").Value)
                        j = j + 1
                        Rowdata(j) = AppGlobals.MasterData.Vchtype2ShortName((rsPartyBook.Fields("vchtype").Value))
                        j = j + 1
                        Rowdata(j) = rsPartyBook.Fields("pname").Value
                        j = j + 1
                        ' Adjustment row in "All" mode: for each unit, the unit name, a blank Ord.
                        ' cell, the adjusted quantity, the pending balance, and the average price;
                        ' Amount comes last.
                        If ReportFilters(6) = "All" Then
                            If IsDBNull(rsPartyBook.Fields("munit").Value) = False Then Rowdata(j) = rsPartyBook.Fields("munit").Value
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            ' The adjusted quantity is shown and totalled as a magnitude whatever
                            ' sign the query produced. Example: 30 or -30 both show 30 and add 30
                            ' to the Adj. column footer.
                            If rsPartyBook.Fields("mqty1").Value < 0 Then
                                Rowdata(j) = FormatValue(rsPartyBook.Fields("mqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("mqty1").Value * -1), 2)
                                j = j + 1
                            Else
                                Rowdata(j) = FormatValue(rsPartyBook.Fields("mqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("mqty1").Value), 2)
                                j = j + 1
                            End If
                            ' tlmqty1 is the window-wide ordered main quantity, with NULL taken as
                            ' 0, used only when this is the first adjustment row.
                            If IsDBNull(rsPartyBook.Fields("tlmqty1").Value) Then
                                tlmqty1 = 0
                            Else
                                tlmqty1 = rsPartyBook.Fields("tlmqty1").Value
                            End If
                            ' The field is flipped back to the un-negated sum and written into the
                            ' current record, then read straight back below. Example: the query
                            ' gave 30, so the field now holds -30.
                            rsPartyBook.Fields("mqty1").Value = rsPartyBook.Fields("mqty1").Value * -1

                            ' On the first adjustment row the balance is seeded from the total
                            ' ordered plus this row's flipped quantity. Later rows only add their
                            ' own flipped quantity, whatever voucher or date they belong to.
                            ' Example: tlmqty1 100 with rows returning 30 and then 20 gives
                            ' balances 70, then 50.
                            If maqty1 = 0 Then
                                maqty2 = tlmqty1 + rsPartyBook.Fields("mqty1").Value
                                maqty1 = 1
                            Else
                                tmpMqty = maqty2 + rsPartyBook.Fields("mqty1").Value
                                maqty2 = tmpMqty
                            End If

                            ' Pending is shown as a magnitude, while maqty2 keeps its sign for the
                            ' next row and for the Amount cell at the end of this row; a balance
                            ' of -5 shows as 5.
                            If maqty2 < 0 Then
                                Rowdata(j) = FormatValue((maqty2 * -1), 2)
                                j = j + 1
                            Else
                                Rowdata(j) = FormatValue(maqty2, 2)
                                j = j + 1
                            End If

                            ' The adjustment price is the average ordered rate, tlamt divided by
                            ' tlmqty1; for example, 1000 over 100 gives 10. The cell stays blank
                            ' when tlmqty1 is NULL.
                            If ReportFilters(7) = "Y" Then
                                If Not IsDBNull(rsPartyBook.Fields("tlmqty1").Value) Then Rowdata(j) = FormatValue((tlamt / rsPartyBook.Fields("tlmqty1").Value), 2)
                                j = j + 1
                            End If

                            If IsDBNull(rsPartyBook.Fields("aunit").Value) = False Then Rowdata(j) = rsPartyBook.Fields("aunit").Value
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            ' Same magnitude display and footer total for the alternate unit's
                            ' adjusted quantity.
                            If rsPartyBook.Fields("aqty1").Value < 0 Then
                                Rowdata(j) = FormatValue(rsPartyBook.Fields("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("aqty1").Value * -1), 2)
                                j = j + 1
                            Else
                                Rowdata(j) = FormatValue(rsPartyBook.Fields("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("aqty1").Value), 2)
                                j = j + 1
                            End If
                            If IsDBNull(rsPartyBook.Fields("tlaqty1").Value) Then
                                tlaqty1 = 0
                            Else
                                tlaqty1 = rsPartyBook.Fields("tlaqty1").Value
                            End If
                            rsPartyBook.Fields("aqty1").Value = rsPartyBook.Fields("aqty1").Value * -1
                            ' The alternate balance has its own first-row flag, taqty1, and is
                            ' seeded from tlaqty1, independent of the main balance.
                            If taqty1 = 0 Then
                                taqty2 = tlaqty1 + rsPartyBook.Fields("aqty1").Value
                                taqty1 = 1
                            Else
                                tmpAqty = taqty2 + rsPartyBook.Fields("aqty1").Value
                                taqty2 = tmpAqty
                            End If
                            If taqty2 < 0 Then
                                Rowdata(j) = FormatValue(taqty2 * -1, 2)
                                j = j + 1
                            Else
                                Rowdata(j) = FormatValue(taqty2, 2)
                                j = j + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                If Not IsDBNull(rsPartyBook.Fields("tlaqty1").Value) Then Rowdata(j) = FormatValue((tlamt / rsPartyBook.Fields("tlaqty1").Value), 2)
                                j = j + 1
                            End If
                            If IsDBNull(rsPartyBook.Fields("sunit").Value) = False Then Rowdata(j) = rsPartyBook.Fields("sunit").Value
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            If rsPartyBook.Fields("sqty1").Value < 0 Then
                                Rowdata(j) = FormatValue(rsPartyBook.Fields("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("sqty1").Value * -1), 2)
                                j = j + 1
                            Else
                                Rowdata(j) = FormatValue(rsPartyBook.Fields("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("sqty1").Value), 2)
                                j = j + 1
                            End If

                            If IsDBNull(rsPartyBook.Fields("tlsqty1").Value) Then
                                tlsqty1 = 0
                            Else
                                tlsqty1 = rsPartyBook.Fields("tlsqty1").Value
                            End If
                            rsPartyBook.Fields("sqty1").Value = rsPartyBook.Fields("sqty1").Value * -1
                            ' The sub-unit balance follows the same pattern with its own flag
                            ' tsqty1 and seed tlsqty1.
                            If tsqty1 = 0 Then
                                tsqty2 = tlsqty1 + rsPartyBook.Fields("sqty1").Value
                                tsqty1 = 1
                            Else
                                tmpSqty = tsqty2 + rsPartyBook.Fields("sqty1").Value
                                tsqty2 = tmpSqty
                            End If
                            ' Only the shown sub-unit balance is made positive. tsqty2 keeps its
                            ' sign for the next adjustment row, as the main-unit balance does.
                            If tsqty2 < 0 Then
                                Rowdata(j) = FormatValue(tsqty2 * -1, 2)
                                j = j + 1
                            Else
                                Rowdata(j) = FormatValue((tsqty2), 2)
                                j = j + 1
                            End If
                            ' The sub-unit price uses tlsqty1. The Amount cell after it uses the
                            ' main-unit rate times maqty2, so in "All" mode the amount follows the
                            ' main-unit pending balance. Example: tlamt 1000, tlmqty1 100 and
                            ' maqty2 70 give 700, which is added to the Amount footer.
                            If ReportFilters(7) = "Y" Then
                                If Not IsDBNull(rsPartyBook.Fields("tlsqty1").Value) Then Rowdata(j) = FormatValue((tlamt / rsPartyBook.Fields("tlsqty1").Value), 2)
                                j = j + 1
                                ' The signed balance is used here, so a negative main balance
                                ' gives a negative amount and lowers the footer total.
                                If Not IsDBNull(rsPartyBook.Fields("tlmqty1").Value) Then Rowdata(j) = FormatValue(((tlamt / rsPartyBook.Fields("tlmqty1").Value) * maqty2), 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                If Not IsDBNull(rsPartyBook.Fields("tlmqty1").Value) Then Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((tlamt / rsPartyBook.Fields("tlmqty1").Value) * maqty2), 2)
                                j = j + 1
                            End If
                        Else
                            ' Single-unit adjustment row, filled in the same order as one block of
                            ' the "All" layout.
                            If IsDBNull(rsPartyBook.Fields("unit").Value) = False Then Rowdata(j) = rsPartyBook.Fields("unit").Value
                            j = j + 1
                            Rowdata(j) = ""
                            j = j + 1
                            If rsPartyBook.Fields("qty1").Value < 0 Then
                                Rowdata(j) = FormatValue(rsPartyBook.Fields("qty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("qty1").Value * -1), 2)
                                j = j + 1
                            Else
                                Rowdata(j) = FormatValue(rsPartyBook.Fields("qty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(rsPartyBook.Fields("qty1").Value), 2)
                                j = j + 1
                            End If
                            ' tlqty1 seeds the single-unit balance on the first adjustment row,
                            ' with NULL taken as 0.
                            If IsDBNull(rsPartyBook.Fields("tlqty1").Value) Then
                                tlqty1 = 0
                            Else
                                tlqty1 = rsPartyBook.Fields("tlqty1").Value
                            End If
                            ' Same flip and carried balance as in "All" mode, held in tqty2 with
                            ' tqty1 as the first-row flag.
                            rsPartyBook.Fields("qty1").Value = rsPartyBook.Fields("qty1").Value * -1
                            If tqty1 = 0 Then
                                tqty2 = tlqty1 + rsPartyBook.Fields("qty1").Value
                                tqty1 = 1
                            Else
                                tmpqty = tqty2 + rsPartyBook.Fields("qty1").Value
                                tqty2 = tmpqty
                            End If
                            ' Only the shown balance is made positive. tqty2 keeps its sign for
                            ' later rows and the amount at the end of this branch.
                            If tqty2 < 0 Then
                                Rowdata(j) = FormatValue(tqty2 * -1, 2)
                                j = j + 1
                            Else
                                Rowdata(j) = FormatValue((tqty2), 2)
                                j = j + 1
                            End If
                            ' Price is the average ordered rate tlamt / tlqty1, and the amount is
                            ' that rate times the signed balance tqty2. Example: tlamt 1000,
                            ' tlqty1 100 and a balance of 70 give price 10 and amount 700; a
                            ' balance of -5 gives -50.
                            If ReportFilters(7) = "Y" Then
                                If Not IsDBNull(rsPartyBook.Fields("tlqty1").Value) Then Rowdata(j) = FormatValue((tlamt / rsPartyBook.Fields("tlqty1").Value), 2)
                                j = j + 1
                                If Not IsDBNull(rsPartyBook.Fields("tlqty1").Value) Then Rowdata(j) = FormatValue(((tlamt / rsPartyBook.Fields("tlqty1").Value) * tqty2), 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                If Not IsDBNull(rsPartyBook.Fields("tlqty1").Value) Then Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((tlamt / rsPartyBook.Fields("tlqty1").Value) * tqty2), 2)
                                j = j + 1
                            End If
                        End If
                        ' The row is added with the same Tag layout as order rows, so any handler
                        ' reading the Tag gets the same format from either kind of row.
                        Dim lvItemE As New ListViewItem(Rowdata)
                        lvItemE.Tag = rsPartyBook.Fields("vchcode").Value & ";" & rsPartyBook.Fields("series").Value & ";" & rsPartyBook.Fields("vchtype").Value & ";"
                        .Items.Add(lvItemE)
                    End If
                    ' Moving on only after the row is added keeps the ORDER BY sequence, which the
                    ' running balances rely on.
                    rsPartyBook.MoveNext()
                Loop
            End With
        End With
        End If
        ' These lines run after both paths, including the early refresh path, so the details view,
        ' grid lines and full-row selection are set even when no rows were rebuilt.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags end True on every path, with the same values the refresh path sets. A later
        ' rebuild needs reportAbort set back to False before its loop will add rows.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form repaint the list and the hidden progress bar before control
        ' returns to the caller.
        Application.DoEvents()
    End Sub
End Class
