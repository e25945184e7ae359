' Fills a list view with a labour-charge report that has one row per voucher, worker, process and
' item line, and sets the caller's header, footer and progress controls to match it. The filter
' choices in ReportFilters set both the header label texts and the WHERE clause of one grouped SQL
' query. Each result row becomes a list item, and running quantity and amount totals build up in
' Throw_Total_Footer. When the parameter flag is on, each row is followed by a green marker row
' and one row per matching item-parameter record. The ReportReload flag and the shared AppGlobals
' abort flag decide whether a call rebuilds the list or returns at once.
Option Strict Off
Option Explicit On
Partial Public Class ProdRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the worker mode (ONE, ALL or GROUP), 1 is the
    ''' worker group and 2 the worker name. Index 3 is the process mode, 4 the process group and 5
    ''' the process name. Indexes 6 and 7 are the date range, and 8 is Y to list item parameters.
    ''' Throw_Total_Footer needs at least eight entries because the totals go into indices 5 and 7.
    ''' </summary>
    Public Sub loadLabourChargesReport(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const BaseDateWA As String = CompanyDateTypeAD
        Dim tmpCnt As Long

        Dim Qry As String
        Dim LastGodown As Long
        Dim LastAccount As Long
        Dim LastVchCode As Long
        Dim rs As ADODB.Recordset
        Dim rs1 As ADODB.Recordset
        Dim ParaRS As ADODB.Recordset
        Dim ListItem As ListViewItem
        Dim ColIndx As Integer
        Dim EntryData() As String
        Dim FromDate As Long
        Dim Qty As Double
        Dim worker As String
        Dim Paraqry As String


            ' When the refresh box is ticked and the report has already loaded once, the call only
            ' sets the shared flags, hides the progress bar and returns, so the list is left as it
            ' is. Otherwise ReportReload is marked true, which makes the next ticked call take
            ' that early return.
            If RefreshReport.Checked And ReportReload = True Then
                AppGlobals.tmpentercnt = True
                AppGlobals.reportAbort = True
                PrgressBar.Visible = False
                Application.DoEvents()
                Exit Sub
            Else
                ReportReload = True
            End If

            LableHading.Text = "Worker Wise Process Wise Report"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' This runs before the filter labels are written below, so the texts set here for
            ' headers 2, 4 and 5 are replaced whenever a filter mode matches.
            setReportHedingLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            rs = New ADODB.Recordset
            rs1 = New ADODB.Recordset
            ParaRS = New ADODB.Recordset

            ' This gives 51 slots, but each row only clears and fills indices 0 to 11. The nine
            ' columns map to indices 0 to 8.
            ReDim EntryData(50)

            'Master Columns
            Qty = 0
            ColIndx = 0
            ' Column positions matter: Total Qty is index 5 and Total Amount is index 7, and those
            ' are the same indices used for the running totals in Throw_Total_Footer.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Voucher No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Tracking ID", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Worker", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Process", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 250, HorizontalAlignment.Left)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            setINIParameters("LabourChargesReport", MastList)

            ' A mode value other than ONE, ALL or GROUP matches none of these tests and leaves the
            ' header as setReportHedingLabels set it.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Worker Name : " & ReportFilters(2)
            End If
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Worker Name   : All"
            End If
            If ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Worker Group : " & ReportFilters(1)
            End If


            If ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "ALL Processes"
            End If
            If ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "Proces Group : " & ReportFilters(4)
            End If
            If ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "Proces Name : " & ReportFilters(5)
            End If


            ' If the company date type equals the BaseDateWA constant, the range is shown through
            ' FormatBaseDate; otherwise both dates are shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = BaseDateWA Then
                Lbl_Header5.Text = "From : " & FormatBaseDate(CDate(ReportFilters(6))) & " To : " & FormatBaseDate(CDate(ReportFilters(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            ' The inner query sums v3 into mqty and v6 into amt for each group, and looks up the
            ' worker and process names in master1 by codes v1 and v2. Wrapping it in an outer
            ' select lets the ORDER BY use the process and worker aliases.
            Qry = "select * from (select dated,vchcode,vchno,vchtype,v1,itemsrno,Remarks,TrackingID,sum(v3) as mqty,sum(v6) as amt,(select name from master1 as m where m.code=LabourCharges.v2) as process,(select name from master1 as m where m.code=LabourCharges.v1) as worker"
            ' Only rows whose vchtype is one of the three listed values are reported.
            Qry = Qry & " from LabourCharges where vchtype in(" & 8 & "," & 6 & " ," & 41 & ") "
            ' Both ends of the date range are inclusive.
            Qry = Qry & "  and dated >= " & FormatDateVB2ADO(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & FormatDateVB2ADO(CDate(ReportFilters(7)), 0, False) & "  "
            ' Worker filtering uses v1: one worker code, or every master1 code whose parentgrp is
            ' the chosen group. ALL adds no condition.
            If ReportFilters(0) = "ONE" Then
                Qry = Qry & " and v1 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 210, 0) & ")"
            End If
            If ReportFilters(0) = "ALL" Then
                Qry = Qry & " "
            End If
            If ReportFilters(0) = "GROUP" Then
                Qry = Qry & " and v1 in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 209, 0) & "))"
            End If
            If ReportFilters(3) = "ALL" Then
                Qry = Qry & ""

            End If
            ' Process filtering uses v2 in the same way: a group through parentgrp, or a single
            ' code when ONE is chosen.
            If ReportFilters(3) = "GROUP" Then
                Qry = Qry & " and v2 in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(4)), 207, 0) & "))"
            End If
            If ReportFilters(3) = "ONE" Then
                Qry = Qry & " and v2=" & MasterData.MasterName2Code(CStr(ReportFilters(5)), 206, 0) & ""
            End If
            ' The loop blanks the date and voucher number only when a row's vchcode equals the
            ' vchcode of the row just before it. This sort order therefore decides which rows show
            ' them.
            Qry = Qry & " group by dated,vchcode,vchno,vchtype,v1,v2,itemsrno,Remarks,TrackingID ) as v order by dated,vchno,vchcode,process,worker"

            ' A vchcode of -1 cannot match the first row, so the first row always shows its date
            ' and voucher number.
            LastVchCode = -1
            LastAccount = -1
            LastGodown = -1
            FromDate = -1
            worker = ""
            rs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
            tmpCnt = 1
            Do While rs.EOF = False

                ' If the shared abort flag is already true, the recordset is closed and the method
                ' returns, leaving only the rows added so far. This method sets that flag true
                ' itself when it finishes, so it must be false when the loop starts.
                If AppGlobals.reportAbort Then
                    rs.Close()
                    Exit Sub
                End If

                ' The progress value is the row position as a percentage of the record count. For
                ' example, the 3rd of 12 rows gives 25.
                PrgressBar.Value = (tmpCnt / rs.RecordCount) * 100
                tmpCnt = tmpCnt + 1

                ' Each row starts from blanks, so a price skipped for a zero quantity does not
                ' carry over from the previous row.
                EntryData(0) = ""
                EntryData(1) = ""
                EntryData(2) = ""
                EntryData(3) = ""
                EntryData(4) = ""
                EntryData(5) = ""
                EntryData(6) = ""
                EntryData(7) = ""
                EntryData(8) = ""
                EntryData(9) = ""
                EntryData(10) = ""
                EntryData(11) = ""

                ' When the worker name is null, the worker is left blank.
                If IsDBNull(rs.Fields("worker").Value) = False Then
                    worker = rs.Fields("worker").Value
                Else
                    worker = ""
                End If

                ' A negative summed quantity is shown as positive: an mqty of -4 becomes 4. The
                ' amount keeps its sign.
                If rs.Fields("mqty").Value < 0 Then
                    Qty = rs.Fields("mqty").Value * -1
                Else

                    Qty = rs.Fields("mqty").Value
                End If

                ColIndx = 0
                ' Only the first row of each voucher shows the date and voucher number. Later rows
                ' of the same voucher leave those two cells blank but fill every other cell the
                ' same way.
                If LastVchCode <> rs.Fields("vchcode").Value Then

                    If AppGlobals.Comp_CompanyDateType = BaseDateWA Then
                        EntryData(ColIndx) = FormatBaseDate(CDate(rs.Fields("dated").Value))
                    Else
                        EntryData(ColIndx) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = Trim(rs.Fields("vchno").Value)
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = Trim(Convert.ToString(rs.Fields("TrackingID").Value))
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = worker
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = Convert.ToString(rs.Fields("process").Value)
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = GetPrintableNumString(Qty, 2)
                    ' A blank footer slot is seeded with 0, then the quantity is added and stored
                    ' back as a formatted string. For example, a running total of 10 plus a
                    ' quantity of 4 gives 14.00.
                    If Len(Trim(Throw_Total_Footer(ColIndx))) = 0 Then Throw_Total_Footer(ColIndx) = 0
                    Throw_Total_Footer(ColIndx) = GetPrintableNumString(Throw_Total_Footer(ColIndx) + Qty, 2)

                    ColIndx = ColIndx + 1
                    ' The unit price is the amount divided by the positive quantity. For example,
                    ' an amt of 100 with an mqty of -4 gives 25.00. When the quantity is zero the
                    ' cell stays blank, so no division takes place.
                    If Qty <> 0 Then EntryData(ColIndx) = GetPrintableNumString(rs.Fields("amt").Value / Qty, 2)
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = GetPrintableNumString((rs.Fields("amt").Value), 2)
                    ' The amount total builds up the same way, converting the stored string back
                    ' to Double before adding the row's amt.
                    If Len(Trim(Throw_Total_Footer(ColIndx))) = 0 Then Throw_Total_Footer(ColIndx) = 0
                    Throw_Total_Footer(ColIndx) = GetPrintableNumString((CDbl(Throw_Total_Footer(ColIndx)) + CDbl(rs.Fields("amt").Value)), 2)
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = Trim(Convert.ToString(rs.Fields("Remarks").Value))

                    ColIndx = ColIndx + 1

                Else

                    EntryData(ColIndx) = ""
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = ""
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = Trim(Convert.ToString(rs.Fields("TrackingID").Value))
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = worker
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = Convert.ToString(rs.Fields("process").Value)
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = GetPrintableNumString(Qty, 2)
                    If Len(Trim(Throw_Total_Footer(ColIndx))) = 0 Then Throw_Total_Footer(ColIndx) = 0
                    Throw_Total_Footer(ColIndx) = GetPrintableNumString(Throw_Total_Footer(ColIndx) + Qty, 2)
                    ColIndx = ColIndx + 1
                    If Qty <> 0 Then EntryData(ColIndx) = GetPrintableNumString(((rs.Fields("amt").Value) / Qty), 2)
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = GetPrintableNumString((rs.Fields("amt").Value), 2)
                    If Len(Trim(Throw_Total_Footer(ColIndx))) = 0 Then Throw_Total_Footer(ColIndx) = 0
                    Throw_Total_Footer(ColIndx) = GetPrintableNumString((CDbl(Throw_Total_Footer(ColIndx)) + CDbl(rs.Fields("amt").Value)), 2)
                    ColIndx = ColIndx + 1
                    EntryData(ColIndx) = Trim(Convert.ToString(rs.Fields("Remarks").Value))
                    ColIndx = ColIndx + 1

                End If

                ' This is stored after each row so the next row can tell whether it belongs to the
                ' same voucher.
                LastVchCode = rs.Fields("vchcode").Value


                ListItem = New ListViewItem(EntryData)

                ' The tag is a semicolon-separated string that holds the report name, ONE for both
                ' worker and process, the worker name, the process name and the two range dates.
                ListItem.Tag = "VoucherLabourChargesReport;ONE;;" & worker & ";ONE;;" & rs.Fields("process").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"

                MastList.Items.Add(ListItem)

                ' With the parameter flag set to Y, each report row is followed by a green header
                ' row and then one row for each item-parameter record.
                If ReportFilters(8) = "Y" Then

                    EntryData(0) = ""
                    EntryData(1) = ""
                    EntryData(2) = ""
                    EntryData(3) = ""
                    EntryData(4) = ""
                    EntryData(5) = ""
                    EntryData(6) = ""
                    EntryData(7) = ""
                    EntryData(8) = ""
                    EntryData(9) = ""
                    EntryData(10) = ""
                    EntryData(11) = ""

                    EntryData(0) = "Paramters"
                    EntryData(1) = ""
                    EntryData(2) = ""
                    EntryData(3) = ""
                    EntryData(4) = ""
                    EntryData(5) = ""
                    EntryData(6) = ""
                    EntryData(7) = ""
                    EntryData(8) = ""
                    EntryData(9) = ""
                    EntryData(10) = ""
                    EntryData(11) = ""

                    ListItem = New ListViewItem(EntryData)
                    ListItem.ForeColor = Color.Green
                    MastList.Items.Add(ListItem)

                    ' The parameter lookup matches both the voucher code and the item serial
                    ' number of the current grouped row.
                    Paraqry = "select para1,para2,para3,para4,para5 from itemparameterdetails where vchcode=" & rs.Fields("vchcode").Value & " and itemsrno=" & rs.Fields("itemsrno").Value & ""

                    ParaRS = QueryExecutor.RunSqlQueryReturn(Paraqry, 1)
                    Do While ParaRS.EOF = False

                        EntryData(0) = ""
                        EntryData(1) = ""
                        EntryData(2) = ""
                        EntryData(3) = ""
                        EntryData(4) = ""
                        EntryData(5) = ""
                        EntryData(6) = ""
                        EntryData(7) = ""
                        EntryData(8) = ""
                        EntryData(9) = ""
                        EntryData(10) = ""
                        EntryData(11) = ""

                        ' The five parameter codes are converted to names and placed in the first
                        ' five columns. Columns 5 to 11 were cleared above and stay blank.
                        EntryData(0) = MasterData.MasterParameterCode2Name(ParaRS.Fields("para1").Value)
                        EntryData(1) = MasterData.MasterParameterCode2Name(ParaRS.Fields("para2").Value)
                        EntryData(2) = MasterData.MasterParameterCode2Name(ParaRS.Fields("para3").Value)
                        EntryData(3) = MasterData.MasterParameterCode2Name(ParaRS.Fields("para4").Value)
                        EntryData(4) = MasterData.MasterParameterCode2Name(ParaRS.Fields("para5").Value)

                        ListItem = New ListViewItem(EntryData)
                        ListItem.ForeColor = Color.Chocolate
                        MastList.Items.Add(ListItem)

                        ParaRS.MoveNext()
                    Loop
                    ParaRS.Close()
                End If

                rs.MoveNext()
            Loop
            rs.Close()
            ' The shared flags are set and the progress bar is hidden in the same way as the
            ' early-return path at the top.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub

    End Sub

End Class
