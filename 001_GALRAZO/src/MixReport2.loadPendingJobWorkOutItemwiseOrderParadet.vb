' Fills a ListView with a pending-quantity report for one item, one name matched to mastercode2
' and one job reference. The data comes from a single SQL string that unions order rows (method 1)
' with adjustment rows (method 2), read from either vchjobdetails or vchitemref. Both tables are
' given the same column aliases, so one read loop serves either source. The loop writes order rows
' with their ordered quantity and price, and adjustment rows with the adjusted quantity and a
' running pending balance. Column headers, RowData positions and Throw_Total_Footer positions all
' advance through the same index sequence, which keeps cells and footer totals under their
' headers. ReportReload and the AppGlobals flags decide whether a call rebuilds the list or only
' hides the progress bar.
Partial Public Class MixReport2


    ''' <summary>
    ''' Builds header labels and columns, runs one query and adds a ListView row per record, adding
    ''' numeric cells into Throw_Total_Footer by column index. ReportFilters is read by position: 0
    ''' the name matched to mastercode2 (master type 2), 1 the text matched to jobid or refno, 2 the
    ''' item name, 3 and 4 the from and to dates, 5 "Due" to filter on due date instead of voucher
    ''' date, 6 the unit mode (All, Main, Alternate, Sub), 7 "Y" for price and amount columns, 8 the
    ''' numeric refcode, 10 to 14 the five parameter filters, 15 "Raw Material" to choose
    ''' vchjobdetails.
    ''' </summary>
    Sub loadPendingJobWorkOutItemwiseOrderParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Voucher types that the order half and every total-order subquery are limited to; the
        ' text is spliced into each IN list as it stands.
        Dim vchfilter As String
        Dim MastConfig As GALRAZO.MasterConfig.udtMasterItemGrp
        Dim i, parano As Integer
        Dim RowData() As String
        Dim lvitem As System.Windows.Forms.ListViewItem
        Dim pparano As Integer
        Dim parentparano, paraConfig, grpcode, parancfg As Long
        Dim duedtcond As String
        Dim paraIncond As String
        Dim columnname As String
        ' balqtyN receives the total ordered quantity for main, alternate or sub units. fbalqtyN
        ' is the running pending balance carried from one adjustment row to the next. tlqty3 is
        ' the positive total order amount of the current adjustment row.
        Dim balqty1, balqty2, balqty3, tlqty3, fbalqty1, fbalqty2, fbalqty3 As Double
        Dim primAmt As Double
        ' Per-unit flags that stay 0 until the first adjustment row seeds its balance from the
        ' total ordered quantity, then stay 1 for the rest of the call, so later rows subtract
        ' from the carried balance instead of restarting it.
        Dim tmpcurbalqty1, tmpcurbalqty2, tmpcurbalqty3 As Double
        Dim tmpbal1, tmpbal2, tmpbal3 As Double
        Dim Runsql As ADODB.Recordset
        Dim refcodeCond As String
        ' When the refresh box is checked and an earlier call already set ReportReload, no query
        ' runs. The method only sets the two global flags and hides the bar, then falls through to
        ' the list-style lines at the end, leaving the existing rows in place.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it before any work means the caller sees True even
            ' if the query below throws. The next call with the refresh box checked then takes the
            ' skip path above.
            ReportReload = True
            vchfilter = "11,4,13,39"
            LableHading.Text = "Pending Job Work Out Item wise Order Parameters details"
            ' Items and columns are both cleared because the column set depends on filters 6 and 7
            ' and can differ from the previous call.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' AccountsListExtFormat gets the header and footer labels and Throw_Total_Footer. It
            ' is called twice in a row with the same arguments, before any columns exist or any
            ' totals are added.
            AccountsListExtFormat(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            AccountsListExtFormat(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Loads the parameter-group settings for the item named in filter 2. Its
            ' ParameterConfigType decides below whether parameter names are resolved with group -1
            ' or with the item's own group code.
            MastConfig = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0)))

            ' The six fixed columns take indices 0 to 5. The loop writes RowData in exactly this
            ' order, so a column added or moved here has to be matched in both the order-row and
            ' adjustment-row branches of the loop, including their footer indices.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In All mode each unit gets unit, ordered, adjusted and pending columns plus an
            ' optional price. With filter 7 "Y" that is indices 6 to 21, amount last at 21;
            ' without it, 6 to 17. Any single-unit mode gives one block at 6 to 9, with price at
            ' 10 and amount at 11.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Price and amount columns appear only for the exact string "Y". The row loop
                ' tests the same string, so headers and cells switch together.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Header 3 names all five parameter filters through MasterParameterCode2Name,
            ' including empty ones.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(14))
            ' When the company date type is ADbasic the range is passed through AD2BS; otherwise
            ' it is shown as dd-MM-yyyy. The loop formats each row's dates the same way.
            If AppGlobals.Comp_CompanyDateType = ADbasic Then
                Lbl_Header2.Text = "From : " & AD2BS(ReportFilters(3)) & " To : " & AD2BS(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

            ' RowData has 41 slots (0 to 40) and the widest layout uses 22 of them. The loop
            ' blanks 0 to 37 before each record, so a cell that a branch skips doesn't keep the
            ' previous row's text.
            ReDim RowData(40)
            ' Passing filter 8 through CLng and back means only an integer reaches the SQL text. A
            ' non-numeric value throws here before any query runs, and a fractional one is
            ' rounded.
            refcodeCond = CStr(CLng(ReportFilters(8)))
            parentparano = -1
            ' paraIncond is filled once per query half and is not cleared between the halves. The
            ' second half therefore appends its conditions after the first half's text, and an
            ' identical equality test repeated selects the same rows.
            paraIncond = ""
            ' duedtcond is appended inside every correlated subquery (alias ip). It keeps the
            ' inner rows in the same date window as the outer query: due date when filter 5 is
            ' "Due", voucher date otherwise. It also ties them to the outer row's five parameter
            ' values, so each sum covers only that parameter combination.
            If ReportFilters(5) = "Due" Then
                duedtcond = " and ip.duedated>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and ip.duedated<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5 "
            Else
                duedtcond = " and ip.dated>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5 "
            End If
            ' Filter 15 chooses the source table. "Raw Material" reads vchjobdetails with rectype
            ' 801 or 800; any other value reads vchitemref under the same aliases, so the loop
            ' below needs no branch on the table.
            If ReportFilters(15) = "Raw Material" Then
                ' The leading fields, the series code from tran1 and the item and mastercode2
                ' names from master1 form the same list in both halves. Both GROUP BY lists repeat
                ' the plain fields, so a field added here has to go into all four places.
                columnname = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                columnname = columnname & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters(6) = "All" Then
                    ' The order half reads method=1 rows. The quantity is summed over this
                    ' voucher's order rows for the item and reference in the date window.
                    ' The zeros for the tl and p columns keep the column list the same as in the
                    ' adjustment half, which UNION ALL needs. The loop also reads both halves by
                    ' the same field names.
                    columnname = columnname & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    ' Unit names come from the item's own master1 row with mastertype 6: field v1
                    ' holds the main unit code, v4 the alternate and v8 the sub. Each code is
                    ' looked up again in master1 for its name.
                    columnname = columnname & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                    ' Alternate and sub quantities are summed from v8 and v13 of vchjobdetails,
                    ' under the same filters as the main sum on v3.
                    columnname = columnname & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                    columnname = columnname & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    ' In a single-unit mode the quantity is aliased qty1, tlqty1 and pqty1, and
                    ' the unit name is aliased unit, whichever unit was chosen. The loop's non-All
                    ' branch therefore reads one set of names for all three modes.
                    columnname = columnname & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    columnname = columnname & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    columnname = columnname & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                End If
                ' The amount is the v15 sum over the same voucher rows. tlamt is a literal 0 in
                ' this half, so an order row never supplies a total amount.
                columnname = columnname & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as amt,0 as tlamt"
                If ReportFilters(5) = "Due" Then
                    ' The outer query keeps method 1 rows of the listed rectypes and voucher types
                    ' within the date window. It filters on the same date column that duedtcond
                    ' uses inside the subqueries.
                    columnname = columnname & "  from vchjobdetails where  method=1 and rectype in(" & 801 & "," & 800 & ") and vchtype in(" & vchfilter & ")  and duedated>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    columnname = columnname & "  from vchjobdetails where  method=1 and rectype in(" & 801 & "," & 800 & ") and vchtype in(" & vchfilter & ")  and dated>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & ""
                End If
                ' Item and mastercode2 names are turned into codes and spliced as numbers. The job
                ' reference is quoted with each single quote doubled, so text containing an
                ' apostrophe still forms a valid SQL literal.
                columnname = columnname & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
                columnname = columnname & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
                columnname = columnname & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & refcodeCond & "  and rectype in(" & 801 & "," & 800 & ")"
                ' Order vouchers are listed only if their tran1 row has matissrectype 4 or 3, or
                ' 12 with type 11. The adjustment half has neither this voucher restriction nor a
                ' voucher-type filter on its outer query.
                columnname = columnname & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3) or (t.matissrectype=12 and t.type=11))"
                ' With ParameterConfigType 0 each parameter name is resolved with group -1.
                ' Otherwise the item's parameter group code is passed, so the same name can
                ' resolve to a different code in each group.
                If MastConfig.ParameterConfigType = 0 Then
                    ' An empty filter adds no condition. A lookup result of 0 matches the column
                    ' against the typed text, with quotes doubled. Any other result matches it
                    ' against the fixed prefix followed by the code number, so code 7 compares
                    ' para1 with that prefix and then 7.
                    If ReportFilters(10) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para1 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para2 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para3 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para4 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para5 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                Else
                    ' grpcode is the value already passed to LoadItemGrpMaster at the top, fetched
                    ' again for this half.
                    grpcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                    If ReportFilters(10) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para1 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para2 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para3 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para4 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para5 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                End If
                ' GROUP BY collapses a voucher's several rows for one parameter combination into
                ' one row. The quantities come from the correlated subqueries rather than from the
                ' grouping, so each grouped row carries the voucher-wide sum for its combination.
                columnname = columnname & paraIncond & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
                ' UNION ALL needs both halves to have the same columns in the same order, which
                ' the zero placeholders in the order half supply. ALL keeps duplicates, so an
                ' order row and an adjustment row with equal values are not merged.
                columnname = columnname & " union all "
                columnname = columnname & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                columnname = columnname & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters(6) = "All" Then
                    ' In the adjustment half the voucher's method 2 sum is negated with *-1.
                    ' Unlike the order half, this sum is not limited to the vchfilter voucher
                    ' types, only to vchtype <> 0.
                    columnname = columnname & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as mqty1,"
                    ' tlmqty1 has no vchcode condition. It is the ordered quantity for the item
                    ' and refcode summed over every method 1 voucher in the window and parameter
                    ' combination, and the loop seeds the main pending balance from it.
                    columnname = columnname & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlmqty1,"
                    ' pmqty1 sums rows of every method within this voucher, without negation.
                    columnname = columnname & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as pmqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                    columnname = columnname & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as aqty1,"
                    columnname = columnname & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlaqty1,"
                    columnname = columnname & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as paqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                    columnname = columnname & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as sqty1,"
                    columnname = columnname & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlsqty1,"
                    columnname = columnname & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as psqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    columnname = columnname & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as qty1,"
                    columnname = columnname & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlqty1,"
                    columnname = columnname & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    columnname = columnname & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as qty1,"
                    columnname = columnname & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlqty1,"
                    columnname = columnname & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    columnname = columnname & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as qty1,"
                    columnname = columnname & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlqty1,"
                    columnname = columnname & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                End If
                ' The amount is the negated method 2 sum for the voucher. tlamt is the method 1
                ' amount over all vouchers; the loop divides it by the total ordered quantity to
                ' price pending cells.
                columnname = columnname & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as amt,"
                columnname = columnname & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlamt"
                If ReportFilters(5) = "Due" Then
                    ' The outer adjustment query keeps method 2 rows of the listed rectypes in the
                    ' window, for this item, mastercode2, job reference and refcode, whatever
                    ' their voucher type.
                    columnname = columnname & "  from vchjobdetails where method=2 and rectype in(" & 801 & "," & 800 & ") and duedated>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    columnname = columnname & "  from vchjobdetails where method=2 and rectype in(" & 801 & "," & 800 & ") and dated>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & ""
                End If
                columnname = columnname & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
                columnname = columnname & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
                columnname = columnname & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & refcodeCond & "  and rectype in(" & 801 & "," & 800 & ")"
                ' paraIncond still holds the first half's conditions here, so this block appends a
                ' second copy of each one after them.
                If MastConfig.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para1 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para2 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para3 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para4 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para5 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                Else
                    grpcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                    If ReportFilters(10) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para1 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para2 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para3 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para4 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para5 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                End If
                ' Rows are sorted by date, then job reference, then method, so on a shared date
                ' and reference the order row comes before its adjustments. The loop builds the
                ' running pending balance in this order.
                columnname = columnname & paraIncond & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"

            Else
                ' Rewrites the condition for vchitemref: the correlation prefix and the due-date
                ' column name change, while the parameter columns keep their names.
                duedtcond = Replace(Replace(duedtcond, "vchjobdetails.", "vchitemref."), "ip.duedated", "ip.duedate")

                ' vchitemref counts rectype 801 or 20, where vchjobdetails uses 801 or 800. The
                ' outer filters name this table's own refno and duedate.
                columnname = "select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                columnname = columnname & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters(6) = "All" Then
                    ' vchitemref keeps quantities in mainqty, altqty and subqty and the value in
                    ' amount, where vchjobdetails uses v3, v8, v13 and v15.
                    columnname = columnname & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                    columnname = columnname & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                    columnname = columnname & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    columnname = columnname & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    columnname = columnname & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    columnname = columnname & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                columnname = columnname & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as amt,0 as tlamt"
                If ReportFilters(5) = "Due" Then
                    columnname = columnname & "  from vchitemref where  method=1 and rectype in(" & 801 & "," & 20 & ") and vchtype in(" & vchfilter & ")  and duedate>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    columnname = columnname & "  from vchitemref where  method=1 and rectype in(" & 801 & "," & 20 & ") and vchtype in(" & vchfilter & ")  and dated>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & ""
                End If
                columnname = columnname & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
                columnname = columnname & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
                ' refno is matched against filter 1 in the same way jobid is in vchjobdetails.
                columnname = columnname & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & refcodeCond & "  and rectype in(" & 801 & "," & 20 & ")"
                columnname = columnname & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3) or (t.matissrectype=12 and t.type=11))"
                If MastConfig.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para1 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para2 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para3 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para4 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para5 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                Else
                    grpcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                    If ReportFilters(10) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para1 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para2 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para3 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para4 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para5 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                End If
                ' This GROUP BY names the vchitemref source columns (refno, duedate, itemcode,
                ' partycode) rather than their aliases.
                columnname = columnname & paraIncond & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
                columnname = columnname & " union all "
                columnname = columnname & " select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                columnname = columnname & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters(6) = "All" Then
                    ' As in the vchjobdetails half, the voucher's method 2 sum is negated, the tl
                    ' columns total method 1 rows over all vouchers, and the p columns sum every
                    ' method within the voucher.
                    columnname = columnname & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as mqty1,"
                    columnname = columnname & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlmqty1,"
                    columnname = columnname & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as pmqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                    columnname = columnname & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as aqty1,"
                    columnname = columnname & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlaqty1,"
                    columnname = columnname & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as paqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                    columnname = columnname & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as sqty1,"
                    columnname = columnname & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlsqty1,"
                    columnname = columnname & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as psqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    columnname = columnname & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as qty1,"
                    columnname = columnname & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlqty1,"
                    columnname = columnname & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    columnname = columnname & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as qty1,"
                    columnname = columnname & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlqty1,"
                    columnname = columnname & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    columnname = columnname & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as qty1,"
                    columnname = columnname & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlqty1,"
                    columnname = columnname & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & ") as pqty1,"
                    columnname = columnname & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                columnname = columnname & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=2) as amt,"
                columnname = columnname & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchfilter & ")  and ip.rectype in(" & 801 & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & duedtcond & " and ip.vchtype<>0     and ip.refcode=" & refcodeCond & "  and ip.method=1) as tlamt"
                If ReportFilters(5) = "Due" Then
                    ' The adjustment half's outer query has no voucher-type or tran1 filter, only
                    ' method 2, rectype and the date window.
                    columnname = columnname & "  from vchitemref where method=2 and rectype in(" & 801 & "," & 20 & ") and duedate>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    columnname = columnname & "  from vchitemref where method=2 and rectype in(" & 801 & "," & 20 & ") and dated>=" & ADJustDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ADJustDate(CDate(ReportFilters(4)), 0, False) & ""
                End If
                columnname = columnname & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
                columnname = columnname & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
                columnname = columnname & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & refcodeCond & "  and rectype in(" & 801 & "," & 20 & ")"
                If MastConfig.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para1 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para2 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para3 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para4 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para5 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                Else
                    grpcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                    If ReportFilters(10) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para1 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para2 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para3 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para4 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        parano = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, grpcode)
                        If parano = 0 Then
                            paraIncond = paraIncond & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            paraIncond = paraIncond & " and para5 = '" & "@#@#@#" & parano & "'"
                        End If
                    End If
                End If
                ' The sort uses refno here, the column aliased to jobid.
                columnname = columnname & paraIncond & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,refno,method"
            End If

            ' Running values start at zero on each call. Zero balance flags make the first
            ' adjustment row of this call seed each pending balance.
            primAmt = 0
            fbalqty1 = 0
            fbalqty2 = 0
            fbalqty3 = 0
            balqty1 = 0
            balqty2 = 0
            balqty3 = 0
            tlqty3 = 0

            tmpcurbalqty1 = 0
            tmpcurbalqty2 = 0
            tmpcurbalqty3 = 0

            tmpbal1 = 0
            tmpbal2 = 0
            tmpbal3 = 0
            Runsql = New ADODB.Recordset
            ' RunSqlQueryReturn gets the full UNION text with option 1 and returns the Recordset
            ' the loop reads; the one created on the line above is replaced.
            Runsql = QueryExecutor.RunSqlQueryReturn(columnname, 1)
            Dim tmpabsloopcnt As Integer
            tmpabsloopcnt = 1
            Do While (Runsql.EOF = False)
                ' reportAbort is tested before each record. It is set True on both normal exit
                ' paths of this method, so it must be False on entry or the loop stops before the
                ' first row.
                If AppGlobals.reportAbort Then Exit Do
                ' Progress is the 1-based record number over RecordCount times 100: record 5 of 20
                ' gives 25. The division relies on RecordCount holding the real row count.
                PrgressBar.Value = (tmpabsloopcnt / Runsql.RecordCount) * 100
                tmpabsloopcnt = tmpabsloopcnt + 1
                RowData(0) = ""
                RowData(1) = ""
                RowData(2) = ""
                RowData(3) = ""
                RowData(4) = ""
                RowData(5) = ""
                RowData(6) = ""
                RowData(7) = ""
                RowData(8) = ""
                RowData(9) = ""
                RowData(10) = ""
                RowData(11) = ""
                RowData(12) = ""
                RowData(13) = ""
                RowData(14) = ""
                RowData(15) = ""
                RowData(16) = ""
                RowData(17) = ""
                RowData(18) = ""
                RowData(19) = ""
                RowData(20) = ""
                RowData(21) = ""
                RowData(22) = ""
                RowData(23) = ""
                RowData(24) = ""
                RowData(25) = ""
                RowData(26) = ""
                RowData(27) = ""
                RowData(28) = ""
                RowData(29) = ""
                RowData(30) = ""
                RowData(31) = ""
                RowData(32) = ""
                RowData(33) = ""
                RowData(34) = ""
                RowData(35) = ""
                RowData(36) = ""
                RowData(37) = ""
                ' i is the column cursor. Each cell write is followed by i + 1, and cells a branch
                ' leaves empty still advance it, so i matches the header column index in each
                ' branch.
                i = 0
                ' Order rows (method 1) and adjustment rows (method 2) fill the same first six
                ' cells. They differ in which of the ordered, adjusted and pending cells they
                ' fill.
                If Runsql!method = 1 Then
                    ' primAmt is the order amount as a positive number, 0 when null: an amt of
                    ' -1250 becomes 1250.
                    If IsDBNull(Runsql!amt.Value) Then
                        primAmt = 0
                    Else
                        If Runsql!amt < 0 Then
                            primAmt = Runsql!amt * -1
                        Else
                            primAmt = Runsql!amt
                        End If
                    End If
                    ' jobid is the alias in both tables, taken from refno in vchitemref.
                    RowData(i) = Runsql!jobid
                    i = i + 1
                    If AppGlobals.Comp_CompanyDateType = ADbasic Then
                        RowData(i) = AD2BS(Runsql!dated)
                    Else
                        RowData(i) = Format(Runsql!dated, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    If AppGlobals.Comp_CompanyDateType = ADbasic Then
                        RowData(i) = AD2BS(Runsql!duedated)
                    Else
                        RowData(i) = Format(Runsql!duedated, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    RowData(i) = Trim(Runsql!vchno)
                    i = i + 1
                    ' The voucher type code is shown as the short name that Vchtype2ShortName
                    ' returns.
                    RowData(i) = MasterData.Vchtype2ShortName(Runsql!vchtype)
                    i = i + 1
                    RowData(i) = Runsql!pname
                    i = i + 1
                    ' Order row in All mode: each unit block gets its unit name, the ordered
                    ' quantity and two blank cells for adjusted and pending.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(Runsql!munit.Value) Then
                            RowData(i) = Runsql!munit
                        End If
                        i = i + 1

                        ' Footer totals are kept as formatted strings. An empty slot is first set
                        ' to 0, then each add parses it with CDbl, adds the cell value and formats
                        ' it again with GetNumeral; 60 plus a row of 40 leaves GetNumeral's form
                        ' of 100.
                        RowData(i) = GetNumeral(Runsql!mqty1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!mqty1), 2)
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        If ReportFilters(7) = "Y" Then
                            ' The price is the order amount over this unit's quantity: 1250 over
                            ' 50 gives 25. With prices on, each unit block gets its own price from
                            ' the same amount.
                            RowData(i) = GetNumeral(primAmt / Runsql!mqty1, 2)
                            i = i + 1
                        End If
                        If Not IsDBNull(Runsql!aunit.Value) Then
                            RowData(i) = Runsql!aunit
                        End If
                        i = i + 1

                        RowData(i) = GetNumeral(Runsql!aqty1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!aqty1), 2)
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        If ReportFilters(7) = "Y" Then
                            RowData(i) = GetNumeral(primAmt / Runsql!aqty1, 2)
                            i = i + 1
                        End If
                        If Not IsDBNull(Runsql!sunit.Value) Then
                            RowData(i) = Runsql!sunit
                        End If
                        i = i + 1
                        RowData(i) = GetNumeral(Runsql!sqty1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!sqty1), 2)
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        If ReportFilters(7) = "Y" Then
                            RowData(i) = GetNumeral(primAmt / Runsql!sqty1, 2)
                            i = i + 1
                            ' The amount cell sits at index 21, and its footer slot sums order
                            ' amounts here and pending amounts from adjustment rows.
                            RowData(i) = GetNumeral(primAmt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + primAmt, 2)
                            i = i + 1
                        End If
                    Else
                        ' Single-unit order row: unit name, ordered quantity, then blanks for
                        ' adjusted and pending, then price and amount at 10 and 11 when prices are
                        ' on.
                        If Not IsDBNull(Runsql!unit.Value) Then
                            RowData(i) = Runsql!unit
                        End If
                        i = i + 1
                        RowData(i) = GetNumeral(Runsql!qty1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!qty1), 2)
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        If ReportFilters(7) = "Y" Then
                            RowData(i) = GetNumeral(primAmt / Runsql!qty1, 2)
                            i = i + 1
                            RowData(i) = GetNumeral(primAmt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + primAmt, 2)
                            i = i + 1
                        End If

                    End If
                    ' ListViewItem takes the whole RowData array: the first element becomes the
                    ' item text and the rest its subitems.
                    lvitem = New ListViewItem(RowData)
                    ' The Tag joins voucher code, series code and voucher type, each followed by a
                    ' semicolon.
                    lvitem.Tag = Runsql!vchcode & ";" & Runsql!series & ";" & Runsql!vchtype & ";"
                    MastList.Items.Add(lvitem)
                Else
                    ' tlqty3 is the total order amount for the item and reference, made positive.
                    ' It is used only to price the pending cells of this row.
                    If IsDBNull(Runsql!tlamt.Value) Then
                        tlqty3 = 0
                    Else
                        If Runsql!tlamt < 0 Then
                            tlqty3 = (Runsql!tlamt) * -1
                        Else
                            tlqty3 = (Runsql!tlamt)
                        End If
                    End If
                    RowData(i) = Runsql!jobid
                    i = i + 1
                    If AppGlobals.Comp_CompanyDateType = ADbasic Then
                        RowData(i) = AD2BS(Runsql!dated)
                    Else
                        RowData(i) = Format(Runsql!dated, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    If AppGlobals.Comp_CompanyDateType = ADbasic Then
                        RowData(i) = AD2BS(Runsql!duedated)
                    Else
                        RowData(i) = Format(Runsql!duedated, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    RowData(i) = Trim(Runsql!vchno)
                    i = i + 1
                    RowData(i) = MasterData.Vchtype2ShortName(Runsql!vchtype)
                    i = i + 1
                    RowData(i) = Runsql!pname
                    i = i + 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(Runsql!munit.Value) Then
                            RowData(i) = Runsql!munit
                        End If
                        i = i + 1
                        ' The ordered cell stays blank. The adjustment quantity is shown as a
                        ' positive number whatever sign the query gave, and the footer adds the
                        ' same positive value.
                        RowData(i) = ""
                        i = i + 1
                        If Runsql!mqty1 < 0 Then
                            RowData(i) = GetNumeral(Runsql!mqty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!mqty1 * -1), 2)
                            i = i + 1
                        Else
                            RowData(i) = GetNumeral(Runsql!mqty1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!mqty1), 2)
                            i = i + 1
                        End If

                        ' The total ordered quantity is read on every adjustment row but only used
                        ' while tmpcurbalqty1 is still 0, that is, on the first adjustment row.
                        If IsDBNull(Runsql!tlmqty1.Value) Then
                            balqty1 = 0
                        Else
                            balqty1 = (Runsql!tlmqty1)
                        End If
                        ' The field is negated in the recordset after it is shown, and the balance
                        ' lines read the negated value. Trace: tlmqty1 100, first row mqty1 30, so
                        ' 30 is shown, the field becomes -30 and the balance is 100 - 30 = 70. A
                        ' next row with mqty1 20 gives 70 - 20 = 50. The balance carries across
                        ' all adjustment rows of the report, not per voucher.
                        Runsql!mqty1 = Runsql!mqty1 * -1
                        If tmpcurbalqty1 = 0 Then
                            fbalqty1 = balqty1 + (Runsql!mqty1)
                            tmpcurbalqty1 = 1
                        Else
                            tmpbal1 = fbalqty1 + (Runsql!mqty1)
                            fbalqty1 = tmpbal1
                        End If
                        ' Pending is shown as an absolute value, so a balance of -10 appears as
                        ' 10.
                        If fbalqty1 < 0 Then
                            RowData(i) = GetNumeral((fbalqty1 * -1), 2)
                            i = i + 1
                        Else
                            RowData(i) = GetNumeral(fbalqty1, 2)
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The price here is the total order amount over the total ordered
                            ' quantity: 5000 over 100 gives 50. When the total quantity is null
                            ' the cell stays blank, but i still advances.
                            If Not IsDBNull(Runsql!tlmqty1.Value) Then RowData(i) = GetNumeral(tlqty3 / Runsql!tlmqty1, 2)
                            i = i + 1
                        End If
                        If Not IsDBNull(Runsql!aunit.Value) Then
                            RowData(i) = Runsql!aunit
                        End If
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        If Runsql!aqty1 < 0 Then
                            RowData(i) = GetNumeral(Runsql!aqty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!aqty1 * -1), 2)
                            i = i + 1
                        Else
                            RowData(i) = GetNumeral(Runsql!aqty1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!aqty1), 2)
                            i = i + 1
                        End If
                        If IsDBNull(Runsql!tlaqty1.Value) Then
                            balqty2 = 0
                        Else
                            balqty2 = (Runsql!tlaqty1)
                        End If
                        ' Alternate-unit balance, worked the same way as the main one with tlaqty1
                        ' and its own flag.
                        Runsql!aqty1 = Runsql!aqty1 * -1
                        If tmpcurbalqty2 = 0 Then
                            fbalqty2 = balqty2 + (Runsql!aqty1)
                            tmpcurbalqty2 = 1
                        Else
                            tmpbal2 = fbalqty2 + (Runsql!aqty1)
                            fbalqty2 = tmpbal2
                        End If
                        If fbalqty2 < 0 Then
                            RowData(i) = GetNumeral(fbalqty2 * -1, 2)
                            i = i + 1
                        Else
                            RowData(i) = GetNumeral(fbalqty2, 2)
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(Runsql!tlaqty1.Value) Then RowData(i) = GetNumeral(tlqty3 / Runsql!tlaqty1, 2)
                            i = i + 1
                        End If
                        If Not IsDBNull(Runsql!sunit.Value) Then
                            RowData(i) = Runsql!sunit
                        End If
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        If Runsql!sqty1 < 0 Then
                            RowData(i) = GetNumeral(Runsql!sqty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!sqty1 * -1), 2)
                            i = i + 1
                        Else
                            RowData(i) = GetNumeral(Runsql!sqty1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!sqty1), 2)
                            i = i + 1
                        End If
                        If IsDBNull(Runsql!tlsqty1.Value) Then
                            balqty3 = 0
                        Else
                            balqty3 = (Runsql!tlsqty1)
                        End If
                        ' Sub-unit balance, worked the same way with tlsqty1 and tmpcurbalqty3.
                        Runsql!sqty1 = Runsql!sqty1 * -1
                        If tmpcurbalqty3 = 0 Then
                            fbalqty3 = balqty3 + (Runsql!sqty1)
                            tmpcurbalqty3 = 1
                        Else
                            tmpbal3 = fbalqty3 + (Runsql!sqty1)
                            fbalqty3 = tmpbal3
                        End If
                        If fbalqty3 < 0 Then
                            RowData(i) = GetNumeral(fbalqty3 * -1, 2)
                            i = i + 1
                        Else
                            RowData(i) = GetNumeral(fbalqty3, 2)
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(Runsql!tlsqty1.Value) Then RowData(i) = GetNumeral(tlqty3 / Runsql!tlsqty1, 2)
                            i = i + 1
                            ' In All mode the pending amount uses the main-unit price and main
                            ' balance: price 50 times fbalqty1 70 gives 3500. It goes into the
                            ' amount column after the sub block and into that footer slot.
                            If Not IsDBNull(Runsql!tlmqty1.Value) Then RowData(i) = GetNumeral(((tlqty3 / Runsql!tlmqty1) * fbalqty1), 2)
                            ' The footer slot is set to 0 even when the null check on the next
                            ' line skips the add.
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            If Not IsDBNull(Runsql!tlmqty1.Value) Then Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl((tlqty3 / Runsql!tlmqty1) * fbalqty1), 2)
                            i = i + 1
                        End If
                    Else
                        ' Single-unit adjustment row: the same steps as the All branch, using the
                        ' qty1, tlqty1 and unit aliases and the first balance set.
                        If Not IsDBNull(Runsql!unit.Value) Then
                            RowData(i) = Runsql!unit
                        End If
                        i = i + 1
                        RowData(i) = ""
                        i = i + 1
                        If Runsql!qty1 < 0 Then
                            RowData(i) = GetNumeral(Runsql!qty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!qty1 * -1), 2)
                            i = i + 1
                        Else
                            RowData(i) = GetNumeral(Runsql!qty1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl(Runsql!qty1), 2)
                            i = i + 1
                        End If
                        If IsDBNull(Runsql!tlqty1.Value) Then
                            balqty1 = 0
                        Else
                            balqty1 = (Runsql!tlqty1)
                        End If
                        Runsql!qty1 = Runsql!qty1 * -1
                        If tmpcurbalqty1 = 0 Then
                            fbalqty1 = balqty1 + (Runsql!qty1)
                            tmpcurbalqty1 = 1
                        Else
                            tmpbal1 = fbalqty1 + (Runsql!qty1)
                            fbalqty1 = tmpbal1
                        End If
                        If fbalqty1 < 0 Then
                            RowData(i) = GetNumeral(fbalqty1 * -1, 2)
                            i = i + 1
                        Else
                            RowData(i) = GetNumeral(fbalqty1, 2)
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(Runsql!tlqty1.Value) Then RowData(i) = GetNumeral(tlqty3 / Runsql!tlqty1, 2)
                            i = i + 1

                            ' The pending amount is the total-order price times the running
                            ' balance: 5000 over 100, times 70, gives 3500.
                            If Not IsDBNull(Runsql!tlqty1.Value) Then RowData(i) = GetNumeral(((tlqty3 / Runsql!tlqty1) * fbalqty1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            If Not IsDBNull(Runsql!tlqty1.Value) Then Throw_Total_Footer(i) = GetNumeral(CDbl(Throw_Total_Footer(i)) + CDbl((tlqty3 / Runsql!tlqty1) * fbalqty1), 2)
                            i = i + 1
                        End If

                    End If
                    lvitem = New ListViewItem(RowData)
                    lvitem.Tag = Runsql!vchcode & ";" & Runsql!series & ";" & Runsql!vchtype & ";"
                    MastList.Items.Add(lvitem)
                End If

                ' Moving to the next record after the row is added keeps the balance values of
                ' this record available to the next adjustment row.
                Runsql.MoveNext()

            Loop
        End If
        ' These lines run after both the rebuild and the skip path, so the list ends in Details
        ' view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both global flags are left True and the progress bar is hidden. DoEvents lets the form
        ' repaint before control returns to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
