' Fills a ListView with a job-work-out statement for one job: each issue voucher row from
' vchjobdetails (method 1) is followed by the receipt rows (method 2) that share its refcode. The
' filters array drives both the queries and the layout: indices 0 to 4 give party, item, process
' and the date range, 7 and 9 switch on the price/amount and tracking-ID columns, and 8 is the job
' refcode. Quantity and amount cells are summed into Throw_Total_Footer by column index as rows
' are added. The method reads and writes the shared AppGlobals abort flags and always ends by
' hiding the progress bar. The caller's refresh checkbox and ReportReload flag decide whether a
' call rebuilds the report or only stops it.
Imports ADODB

Partial Public Class MixReport2

    Public Sub loadJobWorkOutStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the company's date type equals this value, dates are shown through Convert_AD2BS;
        ' otherwise they are shown as dd-MM-yyyy.
        Const CompanyDateType2_Financial As String = CompanyDateTypeAD
        Dim prgessCnt As Integer
        ' When refresh is ticked and a report has already been loaded, the call only marks the
        ' report as aborted and hides the progress bar. Nothing is queried or cleared in that
        ' case.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Setting ReportReload here means that the next call with the refresh box ticked takes
            ' the abort branch above instead of rebuilding.
            ReportReload = True

            LableHading.Text = "Job Work Out Statements - Adjustment Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            LableReportFormat(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column order must match the order in which ItemV cells are filled below, including
            ' the two optional groups. Each optional column is added only when its filter is "Y",
            ' and the row code advances mCol under the same tests, so cells and footer slots stay
            ' aligned with the headers.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No./Vch Type", 100, HorizontalAlignment.Left)
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Party Name", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 160, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Remarks", 110, HorizontalAlignment.Left)

            ' The header first shows the raw refcode filter; the lookup below replaces it with the
            ' job's jobid when a matching method-1 row exists.
            Lbl_Header2.Text = "Job Id : " & ReportFilters(8)
            Lbl_Header3.Text = "From : " & ReportFilters(3) & " To : " & ReportFilters(4)
            Lbl_Header4.Text = "Process : " & ReportFilters(2)

            ' One cell buffer is reused for every row. Indices 0 to 39 are blanked before each
            ' row, so values from a wider previous row do not carry over.
            Dim ItemV(40) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim lvitem As ListViewItem
            Dim sql As String

            Dim mrs As New ADODB.Recordset
            Dim mrs1 As New ADODB.Recordset
            ' Reads a single method-1 row for the job refcode only to take its jobid for the
            ' header.
            sql = "select top 1  refcode,jobid from vchjobdetails where refcode=" & Val(ReportFilters(8)) & " and rectype in (" & 801 & ")  and method=1 "
            mrs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            While mrs.EOF = False
                Lbl_Header2.Text = "Job Id : " & mrs.Fields("jobid").Value
                mrs.MoveNext()
            End While
            ' Issue rows are voucher types 11 and 39 with method 1 for the selected job refcode.
            ' They are limited to the date range and to the party, item and process codes looked
            ' up from their names; sub-selects add the series code and the master names.
            sql = "select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid"
            sql += ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
            sql += ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
            sql += ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName  "
            sql += ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName ,V3,V17,v15"
            sql += " from vchjobdetails where vchtype in (11,39) and method=1 "
            sql += " and dated>= " & by_DateClause(ReportFilters(3), 0, False)
            sql += " and dated<= " & by_DateClause(ReportFilters(4), 0, False)
            sql += " and refcode=" & Val(ReportFilters(8)) & " and rectype in (" & 801 & ")  "
            sql += " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0)
            sql += " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0)
            sql += " and processid=" & MasterData.MasterName2Code(ReportFilters(2), 206, 0)

            sql += " order by dated,vchno,vchcode,refcode"
            mrs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            prgessCnt = 1
            Dim mCol As Integer = 0
            Dim mTotal_Qty As Double = 0
            While mrs.EOF = False
                ' Abort is checked once per issue row, so a stop takes effect before the next
                ' issue and its receipts, not in the middle of a receipts loop.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' Progress is the share of issue rows handled so far: the 3rd of 12 rows gives 25.
                ' The value is rounded when stored.
                PrgressBar.Value = (prgessCnt / mrs.RecordCount) * 100
                prgessCnt = prgessCnt + 1
                For i As Integer = 0 To 39
                    ItemV(i) = ""
                Next i
                mCol = 0
                mTotal_Qty = 0
                If AppGlobals.Comp_CompanyDateType = CompanyDateType2_Financial Then
                    ItemV(mCol) = Convert_AD2BS(mrs.Fields("dated").Value)
                Else
                    ItemV(mCol) = Format(mrs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                mCol = mCol + 1
                ItemV(mCol) = Trim(mrs.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName(mrs.Fields("vchtype").Value)
                mCol = mCol + 1
                If ReportFilters(9) = "Y" Then
                    If Not IsDBNull(mrs.Fields("trackingid").Value) Then
                        ItemV(mCol) = mrs.Fields("trackingid").Value
                    End If
                    mCol = mCol + 1
                End If
                If IsDBNull(mrs.Fields("PartyName").Value) = False Then
                    ItemV(mCol) = mrs.Fields("PartyName").Value
                End If
                mCol = mCol + 1
                If IsDBNull(mrs.Fields("ItemName").Value) = False Then
                    ItemV(mCol) = mrs.Fields("ItemName").Value
                End If
                mCol = mCol + 1
                If IsDBNull(mrs.Fields("UnitName").Value) = False Then
                    ItemV(mCol) = mrs.Fields("UnitName").Value
                End If
                mCol = mCol + 1
                ItemV(mCol) = FormatDecimal(mrs.Fields("V3").Value, 2)
                ' The issued quantity seeds the running pending balance that the receipt rows
                ' below reduce.
                mTotal_Qty = mrs.Fields("V3").Value
                ' Footer slots are strings. An empty slot is set to 0 first so CDbl can add to it,
                ' and the sum is stored back with two decimals, so "10.00" plus 2.5 becomes
                ' "12.50".
                If Len(Trim(Throw_Total_Footer(mCol))) = 0 Then
                    Throw_Total_Footer(mCol) = 0
                End If
                Throw_Total_Footer(mCol) = FormatDecimal(CDbl(Throw_Total_Footer(mCol)) + CDbl(mrs.Fields("V3").Value), 2)
                mCol = mCol + 1

                ' The issue row places V17 in the column after Qty and then leaves the next two
                ' cells blank.
                ItemV(mCol) = FormatDecimal(mrs.Fields("V17").Value, 2)
                If Len(Trim(Throw_Total_Footer(mCol))) = 0 Then
                    Throw_Total_Footer(mCol) = 0
                End If
                Throw_Total_Footer(mCol) = FormatDecimal(CDbl(Throw_Total_Footer(mCol)) + CDbl(mrs.Fields("V17").Value), 2)
                mCol = mCol + 1

                ItemV(mCol) = ""
                mCol = mCol + 1
                ItemV(mCol) = ""
                mCol = mCol + 1

                ' Price is derived as amount over quantity: v15 = 250 and V3 = 100 gives 2.50. A
                ' zero quantity shows 0.00 instead of dividing.
                If ReportFilters(7) = "Y" Then
                    If mrs.Fields("V3").Value <> 0 Then
                        ItemV(mCol) = FormatDecimal(mrs.Fields("v15").Value / mrs.Fields("V3").Value, 2)
                        mCol = mCol + 1
                    Else
                        ItemV(mCol) = FormatDecimal(0, 2)
                        mCol = mCol + 1
                    End If
                    ItemV(mCol) = FormatDecimal(mrs.Fields("v15").Value, 2)
                    If Len(Trim(Throw_Total_Footer(mCol))) = 0 Then
                        Throw_Total_Footer(mCol) = 0
                    End If
                    Throw_Total_Footer(mCol) = FormatDecimal(CDbl(Throw_Total_Footer(mCol)) + CDbl(mrs.Fields("v15").Value), 2)
                    mCol = mCol + 1
                End If

                ItemV(mCol) = ""
                mCol = mCol + 1
                lvitem = New ListViewItem(ItemV)
                ' The Tag holds vchcode, vchtype and series code joined by semicolons, with a
                ' trailing semicolon.
                lvitem.Tag = mrs.Fields("vchcode").Value & ";" & mrs.Fields("vchtype").Value & ";" & mrs.Fields("scode").Value & ";"
                MastList.Items.Add(lvitem)
                '----------------------------------------RECEIVIED
                sql = "select refcode,vchcode,vchtype,vchno,dated,jobid,remarks,trackingid"
                sql += ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
                sql += ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
                sql += ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
                sql += ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName ,V3,V17,v15"
                ' Receipts are matched to the issue only by refcode, method 2 and rectype 801.
                ' They are not limited by the date range or by the party, item and process
                ' filters.
                sql += " from vchjobdetails where method=2 and refcode=" & mrs.Fields("refcode").Value & ""
                sql += " and rectype in (" & 801 & ")  "
                sql += " order by dated,vchno,vchcode,refcode"
                mrs1 = QueryExecutor.RunSqlQueryReturn(sql, 1)
                While mrs1.EOF = False
                    For i As Integer = 0 To 39
                        ItemV(i) = ""
                    Next i
                    mCol = 0
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType2_Financial Then
                        ItemV(mCol) = Convert_AD2BS(mrs1.Fields("dated").Value)
                    Else
                        ItemV(mCol) = Format(mrs1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    mCol = mCol + 1

                    ItemV(mCol) = Trim(mrs1.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName(mrs1.Fields("vchtype").Value)
                    mCol = mCol + 1
                    If ReportFilters(9) = "Y" Then
                        If Not IsDBNull(mrs1.Fields("trackingid").Value) Then
                            ItemV(mCol) = mrs1.Fields("trackingid").Value
                        End If
                        mCol = mCol + 1
                    End If
                    If IsDBNull(mrs1.Fields("PartyName").Value) = False Then
                        ItemV(mCol) = mrs1.Fields("PartyName").Value
                    End If
                    mCol = mCol + 1
                    If IsDBNull(mrs1.Fields("ItemName").Value) = False Then
                        ItemV(mCol) = mrs1.Fields("ItemName").Value
                    End If
                    mCol = mCol + 1
                    If IsDBNull(mrs1.Fields("UnitName").Value) = False Then
                        ItemV(mCol) = mrs1.Fields("UnitName").Value
                    End If
                    mCol = mCol + 1
                    ' Receipt rows leave the Qty cell blank, show V3 negated in the next column
                    ' and put V17 after it.
                    ItemV(mCol) = ""
                    mCol = mCol + 1
                    ItemV(mCol) = FormatDecimal(mrs1.Fields("V3").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(mCol))) = 0 Then
                        Throw_Total_Footer(mCol) = 0
                    End If
                    Throw_Total_Footer(mCol) = FormatDecimal(CDbl(Throw_Total_Footer(mCol)) + CDbl(mrs1.Fields("V3").Value * -1), 2)
                    mCol = mCol + 1


                    ItemV(mCol) = FormatDecimal(mrs1.Fields("V17").Value, 2)

                    If Len(Trim(Throw_Total_Footer(mCol))) = 0 Then
                        Throw_Total_Footer(mCol) = 0
                    End If
                    Throw_Total_Footer(mCol) = FormatDecimal(CDbl(Throw_Total_Footer(mCol)) + CDbl(mrs1.Fields("V17").Value), 2)
                    mCol = mCol + 1


                    ' Each receipt adds its V3 and subtracts its V17 from the running balance.
                    ' With an issue V3 of 100, a receipt with V3 = -40 and V17 = 5 shows 40 and 5
                    ' and leaves 100 - 40 - 5 = 55; a second receipt continues from 55.
                    mTotal_Qty = mTotal_Qty + mrs1.Fields("V3").Value + mrs1.Fields("V17").Value * -1
                    ItemV(mCol) = FormatDecimal(mTotal_Qty, 2)
                    If Len(Trim(Throw_Total_Footer(mCol))) = 0 Then
                        Throw_Total_Footer(mCol) = 0
                    End If
                    ' This footer adds the running balance of every receipt row, so it sums the
                    ' balance after each receipt rather than holding only the final one.
                    Throw_Total_Footer(mCol) = FormatDecimal(CDbl(Throw_Total_Footer(mCol)) + mTotal_Qty, 2)
                    mCol = mCol + 1

                    If ReportFilters(7) = "Y" Then
                        ' The receipt price negates the ratio of v15 to V3; a zero quantity again
                        ' gives 0.00.
                        If mrs1.Fields("V3").Value <> 0 Then
                            ItemV(mCol) = FormatDecimal(mrs1.Fields("v15").Value / mrs1.Fields("V3").Value * -1, 2)
                            mCol = mCol + 1
                        Else
                            ItemV(mCol) = FormatDecimal(0, 2)
                            mCol = mCol + 1
                        End If
                        ItemV(mCol) = FormatDecimal(mrs1.Fields("v15").Value, 2)
                        If Len(Trim(Throw_Total_Footer(mCol))) = 0 Then
                            Throw_Total_Footer(mCol) = 0
                        End If
                        Throw_Total_Footer(mCol) = FormatDecimal(CDbl(Throw_Total_Footer(mCol)) + CDbl(mrs1.Fields("v15").Value), 2)
                        mCol = mCol + 1
                    End If

                    ' Appending an empty string turns a null remark into an empty cell.
                    ItemV(mCol) = mrs1.Fields("remarks").Value & ""

                    mCol = mCol + 1
                    lvitem = New ListViewItem(ItemV)
                    ' Receipt rows are drawn in chocolate to set them apart from their issue row.
                    lvitem.ForeColor = Color.Chocolate
                    lvitem.Tag = mrs1.Fields("vchcode").Value & ";" & mrs1.Fields("vchtype").Value & ";" & mrs1.Fields("scode").Value & ";"
                    MastList.Items.Add(lvitem)
                    mrs1.MoveNext()
                End While
                '----------------------------------------
                mrs.MoveNext()
            End While
        End If

        ' Both branches end here. The abort flags are left set and the progress bar hidden whether
        ' the report finished, stopped early or was only cancelled, and DoEvents lets the form
        ' repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
