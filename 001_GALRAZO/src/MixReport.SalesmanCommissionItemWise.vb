' Builds a two-level salesman commission report in a ListView. LoadSalemanVchItemWise lists, for
' each salesman (master type 19) or for one chosen salesman, the commission earned on each item.
' It sums the three salesman slots of tran2 lines (codes v84–v86, commissions v93–v95). Each item
' row gets a Tag that names the OnEnterSalemanComReport report and carries the item name, "ONE",
' the salesman name and the date range. LoadOnEnterSalemanComReport then lists the individual
' tran2 lines for one item and one salesman. Both methods share the AppGlobals.reportAbort and
' tmpentercnt flags and the RefreshReport/ReportReload guard, and both end by setting those flags
' and hiding the progress bar.
Imports GALRAZO.CLS
Imports GALRAZO.Reports
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read as: 0 "ALL" or "ONE", 1 salesman name, 2 and 3 date from and to, 4 and
    ''' 5 "N" to exclude voucher types. ReportReload is ByRef, so setting it here changes the
    ''' caller's flag.
    ''' </summary>
    Public Sub LoadSalemanVchItemWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comparing Comp_CompanyDateType with this constant picks ConvertDate for the header
        ' dates; any other type formats them as dd-MM-yyyy.
        Const CompType_Financial As String = CompanyDateTypeAD
        Dim RecordsCount As Long

        ' With the refresh box checked and the report already loaded once, the call only resets
        ' the flags and hides the progress bar. The list keeps its current rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Saleman Wise Commission"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetBasicReportSettings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Particular", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Commission", 200, HorizontalAlignment.Right)
            ' ListViewItem(arr) turns every one of the nine slots into a subitem. Only slots 0 and
            ' 1 are filled in this report.
            Dim arr(8) As String
            buildColumns("SalemanVchItemWise", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' A first filter other than "ALL" or "ONE" leaves Lbl_Header4 as
            ' ResetBasicReportSettings left it.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "Salesman Name" & " : " & "All Salesman "
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Salesman Name" & "  :  " & ReportFilters(1)
            End If
            If AppGlobals.Comp_CompanyDateType = CompType_Financial Then
                Lbl_Header5.Text = "Date From : " & ConvertDate(CDate(ReportFilters(2))) & " To : " & ConvertDate(CDate(ReportFilters(3)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            Dim ListRowstr As ListViewItem, IntRows As Integer

            ' In "ONE" mode the salesman name is turned into a code and appended unquoted, so the
            ' query returns at most that salesman's master row.
            Dim str As String = "select code,name from master1 where mastertype=19 "
            If ReportFilters(0) = "ONE" Then
                str = str & " and code=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(1)), 19, 0)
            End If
            str = str & " order by name"
            Dim MasterRecordset As New ADODB.Recordset
            MasterRecordset = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
            ' The counter starts at 1 and grows after each assignment, so the bar ends at 100. For
            ' example, with 4 salesmen it shows 25, 50, 75, 100.
            RecordsCount = 1
            If MasterRecordset.RecordCount > 0 Then
                Do While MasterRecordset.EOF = False
                    ' reportAbort is checked once per salesman. Rows already added stay in the
                    ' list when the loop exits early.
                    If AppGlobals.reportAbort = True Then
                        Exit Do
                    End If
                    PrgressBar.Value = (RecordsCount / MasterRecordset.RecordCount) * 100
                    RecordsCount = RecordsCount + 1

                    ' IntRows stays 1 until the first item row for this salesman is written. Total
                    ' and spacer rows are only added once it is 2, so a salesman with no
                    ' commission lines adds nothing to the list.
                    IntRows = 1
                    Dim EachTotal As Double = 0
                    Dim strSql As String

                    ' Three union-all branches, one per salesman slot: v84 with commission v93,
                    ' v85 with v94, v86 with v95. A line where this salesman appears in two slots
                    ' counts in both. For example, v84 = X with v93 = 10 and v85 = X with v94 = 5
                    ' gives 15 for that item. Lines of vouchers whose tran1 row has adjrectype 25
                    ' or 8 and vchtype 2 or 9 are left out.
                    strSql = "select mastercode1,iname,sum(v93) as comm from" & _
                    " ( select mastercode1,(select name from master1 where code=tran2.mastercode1) as iname,v93 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v84=" & MasterRecordset.Fields("code").Value _
                    & "  and dated >= " & GetDateFormated(CDate(ReportFilters(2)), 0, False) & " and dated <= " & GetDateFormated(CDate(ReportFilters(3)), 0, False)
                    ' The optional voucher-type exclusions are appended inside each branch before
                    ' the next "union all", because each branch has its own WHERE clause. Filter 4
                    ' = "N" drops types 3, 12, 13, 26, 27, 31 and 32. Filter 5 = "N" drops 10 plus
                    ' the same list.
                    If ReportFilters(4) = "N" Then
                        strSql = strSql + " and  vchtype not in (3,12,13,26,27,31,32) "
                    End If
                    If ReportFilters(5) = "N" Then
                        strSql = strSql + " and  vchtype<>10 and vchtype not in (10,12,13,26,27,31,32) "
                    End If
                    strSql = strSql & " union all" & _
                    " select mastercode1,(select name from master1 where code=tran2.mastercode1) as iname,v94 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v85=" & MasterRecordset.Fields("code").Value _
                    & "  and dated >= " & GetDateFormated(CDate(ReportFilters(2)), 0, False) & " and dated <= " & GetDateFormated(CDate(ReportFilters(3)), 0, False)
                    If ReportFilters(4) = "N" Then
                        strSql = strSql + " and  vchtype not in (3,12,13,26,27,31,32) "
                    End If
                    If ReportFilters(5) = "N" Then
                        strSql = strSql + " and  vchtype<>10 and vchtype not in (10,12,13,26,27,31,32) "
                    End If
                    strSql = strSql & " union all" & _
                    " select mastercode1,(select name from master1 where code=tran2.mastercode1) as iname,v95 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v86=" & MasterRecordset.Fields("code").Value _
                    & " and dated >= " & GetDateFormated(CDate(ReportFilters(2)), 0, False) & " and dated <= " & GetDateFormated(CDate(ReportFilters(3)), 0, False)
                    If ReportFilters(4) = "N" Then
                        strSql = strSql + " and  vchtype not in (3,12,13,26,27,31,32) "
                    End If
                    If ReportFilters(5) = "N" Then
                        strSql = strSql + " and  vchtype<>10 and vchtype not in (10,12,13,26,27,31,32) "
                    End If
                    ' The derived table is grouped by item code and name, giving one row per item
                    ' with its summed commission, sorted by item name.
                    strSql = strSql & " ) as v group by mastercode1,iname order by iname"
                    Dim tmpRecordset As New ADODB.Recordset
                    tmpRecordset = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)

                    If tmpRecordset.RecordCount > 0 Then
                        Do While tmpRecordset.EOF = False

                            arr(0) = ""
                            arr(1) = ""
                            ' In "ALL" mode a coloured salesman heading row is written once, just
                            ' before that salesman's first item row.
                            If ReportFilters(0) <> "ONE" Then
                                If IntRows = 1 Then
                                    IntRows = 2

                                    arr(0) = "******* " & MasterRecordset.Fields("name").Value & " *******"
                                    arr(1) = ""
                                    ListRowstr = New ListViewItem(arr)
                                    ListRowstr.ForeColor = Color.Chocolate
                                    MastList.Items.Add(ListRowstr)
                                End If
                            End If
                            arr(0) = tmpRecordset.Fields("iname").Value
                            ' The list shows the amount formatted to two places, while EachTotal
                            ' adds the raw field value.
                            arr(1) = ConvDotToComma(CDbl(tmpRecordset.Fields("comm").Value), 2)
                            EachTotal = EachTotal + tmpRecordset.Fields("comm").Value
                            ' In "ONE" mode no heading or total rows are written. The running
                            ' total goes to footer slot 1, which lines up with the Commission
                            ' column.
                            If ReportFilters(0) = "ONE" Then
                                ' A blank footer is seeded with 0 first, because CDbl on an empty
                                ' string throws.
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = ConvDotToComma(CDbl(Throw_Total_Footer(1)) + CDbl(tmpRecordset.Fields("comm").Value), 2)
                            End If

                            ListRowstr = New ListViewItem(arr)
                            ' The Tag is a semicolon-separated string that ends with a semicolon:
                            ' report name, item name, "ONE", salesman name, date from, date to.
                            ListRowstr.Tag = "OnEnterSalemanComReport" & ";" & tmpRecordset.Fields("iname").Value & ";" & "ONE" & ";" & MasterRecordset.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";"

                            MastList.Items.Add(ListRowstr)
                            tmpRecordset.MoveNext()
                        Loop
                    End If
                    tmpRecordset.Close()

                    ' The Total and blank spacer rows are written only in "ALL" mode, and only
                    ' when at least one item row was written for this salesman.
                    If ReportFilters(0) <> "ONE" Then
                        If IntRows = 2 Then
                            arr(0) = "Total"
                            arr(1) = ConvDotToComma(EachTotal, 2)
                            ListRowstr = New ListViewItem(arr)
                            ListRowstr.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListRowstr)
                        End If

                        If IntRows = 2 Then
                            arr(0) = ""
                            arr(1) = ""
                            ListRowstr = New ListViewItem(arr)
                            MastList.Items.Add(ListRowstr)
                        End If
                    End If

                    MasterRecordset.MoveNext()
                Loop
            End If
        End If

        ' Both branches end here, so reportAbort is left True after every call and the progress
        ' bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists the individual tran2 lines for one item and one salesman. The headers read
    ''' ReportFilters 0 as item name, 3 as salesman name, and 4 and 5 as the date range. The refresh
    ''' guard works the same way as in LoadSalemanVchItemWise.
    ''' </summary>
    Public Sub LoadOnEnterSalemanComReport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const CompType_Financial As String = CompanyDateTypeAD
        Dim RecordsCount As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Item Wise Saleman Wise Commission"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetBasicReportSettings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Commissionable Amt", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Type", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Value", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Commission Amt", 200, HorizontalAlignment.Right)

            ' Seven columns are added, so slots 7 and 8 of the nine-slot array are blanked on each
            ' row and become extra empty subitems.
            Dim arr(8) As String
            buildColumns("OnEnterSalemanComReport", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Lbl_Header2.Text = "Item Name  :  " & ReportFilters(0)
            Lbl_Header4.Text = "Salesman Name" & "  :  " & ReportFilters(3)
            If AppGlobals.Comp_CompanyDateType = CompType_Financial Then
                Lbl_Header5.Text = "Date From : " & ConvertDate(CDate(ReportFilters(4))) & " To : " & ConvertDate(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If


            Dim ListRowstr As ListViewItem
            ' Names are turned into codes with master type 6 for the item and 19 for the salesman,
            ' then used unquoted in the WHERE clause.
            Dim EachItem As Long = AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(0)), 6, 0)
            Dim SalesmanItem As Long = AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(3)), 19, 0)
            Dim strSql As String

            strSql = ""
            ' For each of the three salesman slots, the query fetches the salesman code (v84–v86),
            ' commission type (v87–v89), rate or value (v90–v92) and commission (v93–v95). v11 is
            ' shown as the commissionable amount.
            strSql = " select dated,vchtype,vchcode,vchno,seriescode,v11, "
            strSql = strSql + "v84, v87, v90, v93,"
            strSql = strSql + "v85, v88, v91, v94,"
            strSql = strSql + "v86, v89, v92, v95"
            strSql = strSql & " from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) "
            ' A line qualifies if the salesman is in any of the three slots and the item matches.
            ' No voucher-type options are applied in this query.
            strSql = strSql + " and (v84=" & SalesmanItem & " or v85=" & SalesmanItem & " or v86=" & SalesmanItem & ") and mastercode1=" & EachItem & ""
            strSql = strSql + " and dated >= " & GetDateFormated(CDate(ReportFilters(4)), 0, False) & " and dated <= " & GetDateFormated(CDate(ReportFilters(5)), 0, False) & " "
            strSql = strSql & " order by dated,vchno,vchcode"

            Dim tmprecordset As New ADODB.Recordset
            tmprecordset = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)
            ' Progress works as in the summary: with 5 lines the bar reads 20, 40, 60, 80, 100.
            RecordsCount = 1
            If tmprecordset.RecordCount > 0 Then
                Do While tmprecordset.EOF = False
                    If AppGlobals.reportAbort = True Then
                        Exit Do
                    End If
                    PrgressBar.Value = (RecordsCount / tmprecordset.RecordCount) * 100
                    RecordsCount = RecordsCount + 1
                    arr(0) = ""
                    arr(1) = ""
                    arr(2) = ""
                    arr(3) = ""
                    arr(4) = ""
                    arr(5) = ""
                    arr(6) = ""
                    arr(7) = ""
                    arr(8) = ""
                    If AppGlobals.Comp_CompanyDateType = CompType_Financial Then
                        arr(0) = ConvertDate(CDate(tmprecordset.Fields("dated").Value))
                    Else
                        arr(0) = Format(tmprecordset.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    arr(1) = Trim(tmprecordset.Fields("vchno").Value)
                    arr(2) = AppGlobals.MasterData.Vchtype2ShortName(CLng(tmprecordset.Fields("vchtype").Value))
                    arr(3) = ConvDotToComma(CDbl(tmprecordset.Fields("v11").Value), 2)
                    ' Slots are tested in order and the first match wins. If the salesman fills
                    ' two slots on one line, only the first slot's type, value and commission are
                    ' shown and added to the footer.
                    If SalesmanItem = tmprecordset.Fields("v84").Value Then
                        ' Type codes 0, 1 and 2 map to the three labels. Any other code leaves the
                        ' Type column blank.
                        If tmprecordset.Fields("v87").Value = 0 Then
                            arr(4) = "Precentage"
                        ElseIf tmprecordset.Fields("v87").Value = 1 Then
                            arr(4) = "Lumpsum Amt"
                        ElseIf tmprecordset.Fields("v87").Value = 2 Then
                            arr(4) = "Per Main Qty"
                        End If
                        arr(5) = ConvDotToComma(CDbl(tmprecordset.Fields("v90").Value), 2)
                        arr(6) = ConvDotToComma(CDbl(tmprecordset.Fields("v93").Value), 2)

                        ' Footer slot 6 lines up with the Commission Amt column. It is seeded with
                        ' 0 when blank so that CDbl does not throw.
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = ConvDotToComma(CDbl(Throw_Total_Footer(6)) + CDbl(tmprecordset.Fields("v93").Value), 2)


                    ElseIf SalesmanItem = tmprecordset.Fields("v85").Value Then
                        If tmprecordset.Fields("v88").Value = 0 Then
                            arr(4) = "Precentage"
                        ElseIf tmprecordset.Fields("v88").Value = 1 Then
                            arr(4) = "Lumpsum Amt"
                        ElseIf tmprecordset.Fields("v88").Value = 2 Then
                            arr(4) = "Per Main Qty"
                        End If
                        arr(5) = ConvDotToComma(CDbl(tmprecordset.Fields("v91").Value), 2)
                        arr(6) = ConvDotToComma(CDbl(tmprecordset.Fields("v94").Value), 2)

                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = ConvDotToComma(CDbl(Throw_Total_Footer(6)) + CDbl(tmprecordset.Fields("v94").Value), 2)


                    ElseIf SalesmanItem = tmprecordset.Fields("v86").Value Then
                        If tmprecordset.Fields("v89").Value = 0 Then
                            arr(4) = "Precentage"
                        ElseIf tmprecordset.Fields("v89").Value = 1 Then
                            arr(4) = "Lumpsum Amt"
                        ElseIf tmprecordset.Fields("v89").Value = 2 Then
                            arr(4) = "Per Main Qty"
                        End If
                        arr(5) = ConvDotToComma(CDbl(tmprecordset.Fields("v92").Value), 2)
                        arr(6) = ConvDotToComma(CDbl(tmprecordset.Fields("v95").Value), 2)

                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = ConvDotToComma(CDbl(Throw_Total_Footer(6)) + CDbl(tmprecordset.Fields("v95").Value), 2)
                    End If
                    ListRowstr = New ListViewItem(arr)
                    ' The Tag holds vchcode, vchtype and seriescode separated by semicolons, which
                    ' identifies the voucher behind the row.
                    ListRowstr.Tag = tmprecordset.Fields("vchcode").Value & ";" & tmprecordset.Fields("vchtype").Value & ";" & tmprecordset.Fields("seriescode").Value & ";"

                    MastList.Items.Add(ListRowstr)
                    tmprecordset.MoveNext()
                Loop
            End If
        End If
        ' This is the same closing step as in the summary: reportAbort is set True and the
        ' progress bar is hidden whichever branch ran.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
