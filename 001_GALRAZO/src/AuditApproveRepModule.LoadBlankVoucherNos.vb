' Builds a report that lists vouchers whose number is blank within a chosen date range, either for
' one voucher type across all its series or for one named series. The single method clears and
' relabels the list view, sets the header lines from the filters, builds a SQL query against
' tran1, and adds one list row per returned record while advancing the progress bar. The
' ReportFilters list is read by position: 0 is the voucher type name, 1 is the series name or
' "--All Series--", and 2 and 3 are the from and to dates. ReportReload and the shared AppGlobals
' flags carry state between calls, and a running loop watches the abort flag.
Imports System.Windows.Forms
Imports ADODB

Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' Fills MastList with every tran1 row in the date range whose vchno is empty or only spaces.
    ''' ReportReload is passed ByRef and set True once a load starts, so while RefreshReport is
    ''' checked, a later call takes the short first branch and does not query again. When
    ''' RefreshReport is unchecked, every call rebuilds the report. The header and footer labels and
    ''' Throw_Total_Footer are reset before new header text is written.
    ''' </summary>
    Public Sub LoadBlankVoucherNos(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
            ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
            ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
            ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Position of the current record, counted from 1. Divided by the record count, it gives
        ' the progress percentage.
        Dim slnoM As Long

        Dim sno As Integer
        Dim laagirlMaster() As String
        Dim lvitm As ListViewItem

        ' Short path: with refresh on and a report already loaded, only the stop flags are raised
        ' and the bar hidden. The same four steps run again at the end of the method.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the query runs, so the next call with RefreshReport checked does not
            ' rebuild the report.
            ReportReload = True

            LableHading.Text = "Blank Voucher Nos"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            resetHeadersFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The series column is shown only when all series are listed, because a single-series
            ' report would repeat the same value on every row. The row-filling code below must
            ' keep the same column order for each layout.
            If ReportFilters.Item(1) = "--All Series--" Then
                MastList.Columns.Add("Voucher Series", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Party", 200, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Party", 200, HorizontalAlignment.Left)
            End If
            ' Nine slots, 0 to 8. At most the first three are filled for a row, and slots 0 to 3
            ' are cleared on every pass.
            ReDim laagirlMaster(8)


            ShowGridGetMasters("BlankVoucherNos", MastList)

            lvitm = New ListViewItem

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Both header lines come straight from the filter positions, so they show what was
            ' asked for even if the query returns no rows.
            Lbl_Header4.Text = "Voucher Type : " & ReportFilters.Item(0) & " ;Series : " & ReportFilters.Item(1)
            ' The range follows the company date setting, using FormatAltDate or the fixed
            ' dd-MM-yyyy pattern. Each row's date below follows the same choice.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header5.Text = "From : " + FormatAltDate(CDate(ReportFilters.Item(2))) + " To : " + FormatAltDate(CDate(ReportFilters.Item(3)))
            Else
                Lbl_Header5.Text = "From : " + Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If

            ' The series and party names come from correlated subqueries on master1, matched by
            ' code against seriescode and v1. If no match is found, the column is null, and
            ' Convert.ToString turns that into an empty cell.
            Dim sql As String = "select dated,vchtype,vchcode,vchno,"
            sql = sql & "seriescode,(select name from master1 as m where m.code=tran1.seriescode) as series,"
            sql = sql & "(select name from master1 as m where m.code=tran1.v1)as party from tran1 "

            ' Trimming before the length test also counts numbers made only of spaces as blank.
            sql = sql & " where len(trim(vchno))=0 "
            ' Both bounds are inclusive, and each filter date goes through SqlDate before being
            ' placed in the SQL text.
            sql = sql & " and dated>=" & SqlDate(CDate(ReportFilters.Item(2)), 0, False) & " and dated<=" & SqlDate(CDate(ReportFilters.Item(3)), 0, False) & ""
            ' For all series, the type name is mapped to a fixed vchtype number; for example
            ' "Sales" adds "and vchtype=9". A name that matches no branch adds no type filter, so
            ' blank numbers of every type in the range are listed.
            If ReportFilters.Item(1) = "--All Series--" Then
                If ReportFilters.Item(0) = "Payment" Then
                    sql = sql & " and vchtype=" & 19 & " "
                ElseIf ReportFilters.Item(0) = "Receipt" Then
                    sql = sql & " and vchtype=" & 14 & "  "
                ElseIf ReportFilters.Item(0) = "Contra" Then
                    sql = sql & " and vchtype=" & 15 & "  "
                ElseIf ReportFilters.Item(0) = "Journal" Then
                    sql = sql & " and vchtype=" & 16 & "  "
                ElseIf ReportFilters.Item(0) = "Credit Note" Then
                    sql = sql & " and vchtype=" & 18 & "  "
                ElseIf ReportFilters.Item(0) = "Debit Note" Then
                    sql = sql & " and vchtype=" & 17 & "  "
                ElseIf ReportFilters.Item(0) = "Sales" Then
                    sql = sql & " and vchtype=" & 9 & "  "
                ElseIf ReportFilters.Item(0) = "Purchase" Then
                    sql = sql & " and vchtype=" & 2 & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Return" Then
                    sql = sql & " and vchtype=" & 10 & "  "
                ElseIf ReportFilters.Item(0) = "Sale Return" Then
                    sql = sql & " and vchtype=" & 3 & "  "
                ElseIf ReportFilters.Item(0) = "Sale Quotation" Then
                    sql = sql & " and vchtype=" & 26 & "  "
                ElseIf ReportFilters.Item(0) = "Sale Order" Then
                    sql = sql & " and vchtype=" & 12 & "  "
                ElseIf ReportFilters.Item(0) = "Delivery Note" Then
                    sql = sql & " and vchtype=" & 11 & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Quotation" Then
                    sql = sql & " and vchtype=" & 27 & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Order" Then
                    sql = sql & " and vchtype=" & 13 & "  "
                ElseIf ReportFilters.Item(0) = "Material Receipt Note" Then
                    sql = sql & " and vchtype=" & 4 & "  "
                ElseIf ReportFilters.Item(0) = "Job Work Transfer" Then
                    sql = sql & " and vchtype=" & 39 & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Requisition" Then
                    sql = sql & " and vchtype=" & 32 & "  "
                ElseIf ReportFilters.Item(0) = "Stock Transfer" Then
                    sql = sql & " and vchtype=" & 5 & "  "
                ElseIf ReportFilters.Item(0) = "Stock Journal" Then
                    sql = sql & " and vchtype=" & 8 & "  "
                ElseIf ReportFilters.Item(0) = "Production" Then
                    sql = sql & " and vchtype=" & 6 & "  "
                ElseIf ReportFilters.Item(0) = "Unassemble" Then
                    sql = sql & " and vchtype=" & 7 & "  "
                ElseIf ReportFilters.Item(0) = "Stock Verification" Then
                    sql = sql & " and vchtype=" & 36 & "  "
                ElseIf ReportFilters.Item(0) = "Packing List" Then
                    sql = sql & " and vchtype=" & 35 & "  "
                ElseIf ReportFilters.Item(0) = "Gate Pass In" Then
                    sql = sql & " and vchtype=" & 28 & "  "
                ElseIf ReportFilters.Item(0) = "Gate Pass Out" Then
                    sql = sql & " and vchtype=" & 29 & "  "
                ElseIf ReportFilters.Item(0) = "QC Material In" Then
                    sql = sql & " and vchtype=" & 33 & "  "
                ElseIf ReportFilters.Item(0) = "QC Material Out" Then
                    sql = sql & " and vchtype=" & 34 & "  "
                ElseIf ReportFilters.Item(0) = "Indent" Then
                    sql = sql & " and vchtype=" & 31 & "  "
                ElseIf ReportFilters.Item(0) = "Work Order" Then
                    sql = sql & " and vchtype=" & 30 & "  "
                ElseIf ReportFilters.Item(0) = "Internal Challan Out (ICO)" Then
                    sql = sql & " and vchtype=" & 40 & "  "
                ElseIf ReportFilters.Item(0) = "Internal Challan In (ICI)" Then
                    sql = sql & " and vchtype=" & 41 & "  "
                ElseIf ReportFilters.Item(0) = "Job Card" Then
                    sql = sql & " and vchtype=" & 42 & "  "
                End If

            Else
                ' For a single series, the same type number is passed to MasterSeriesName2Code
                ' together with the series name, and only the returned seriescode is filtered. For
                ' example, "Purchase" with series S gives "seriescode = MasterSeriesName2Code(S,
                ' 2)". No vchtype condition is added on this path, and an unmatched type name adds
                ' no series filter.
                If ReportFilters.Item(0) = "Payment" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 19) & ""
                ElseIf ReportFilters.Item(0) = "Receipt" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 14) & ""
                ElseIf ReportFilters.Item(0) = "Contra" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 15) & ""
                ElseIf ReportFilters.Item(0) = "Journal" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 16) & ""
                ElseIf ReportFilters.Item(0) = "Credit Note" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 18) & ""
                ElseIf ReportFilters.Item(0) = "Debit Note" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 17) & ""
                ElseIf ReportFilters.Item(0) = "Sales" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 9) & ""
                ElseIf ReportFilters.Item(0) = "Purchase" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 2) & ""
                ElseIf ReportFilters.Item(0) = "Purchase Return" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 10) & ""
                ElseIf ReportFilters.Item(0) = "Sale Return" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 3) & ""
                ElseIf ReportFilters.Item(0) = "Sale Quotation" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 26) & "  "
                ElseIf ReportFilters.Item(0) = "Sale Order" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 12) & "  "
                ElseIf ReportFilters.Item(0) = "Delivery Note" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 11) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Quotation" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 27) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Order" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 13) & "  "
                ElseIf ReportFilters.Item(0) = "Material Receipt Note" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 4) & "  "
                ElseIf ReportFilters.Item(0) = "Job Work Transfer" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 39) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Requisition" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 32) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Transfer" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 5) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Journal" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 8) & "  "
                ElseIf ReportFilters.Item(0) = "Production" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 6) & "  "
                ElseIf ReportFilters.Item(0) = "Unassemble" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 7) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Verification" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 36) & "  "
                ElseIf ReportFilters.Item(0) = "Packing List" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 35) & "  "
                ElseIf ReportFilters.Item(0) = "Gate Pass In" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 28) & "  "
                ElseIf ReportFilters.Item(0) = "Gate Pass Out" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 29) & "  "
                ElseIf ReportFilters.Item(0) = "QC Material In" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 33) & "  "
                ElseIf ReportFilters.Item(0) = "QC Material Out" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 34) & "  "
                ElseIf ReportFilters.Item(0) = "Indent" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 31) & "  "
                ElseIf ReportFilters.Item(0) = "Work Order" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 30) & "  "
                ElseIf ReportFilters.Item(0) = "Internal Challan Out (ICO)" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 40) & "  "
                ElseIf ReportFilters.Item(0) = "Internal Challan In (ICI)" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 41) & "  "
                ElseIf ReportFilters.Item(0) = "Job Card" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), 42) & "  "
                End If
            End If
            Dim rs As New Recordset
            ' The second argument 1 is passed unchanged to the query helper. The recordset's
            ' RecordCount is used below as the progress denominator.
            rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            slnoM = 1
            ' Rows are added in the order the recordset returns them, since the SQL has no ORDER
            ' BY.
            While (Not rs.EOF)
                ' The abort flag is checked before each row, so another part of the program can
                ' stop a long load. Rows already added stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit While
                Else
                    ' Percentage done, counting this row. With 4 records, the value goes 25, 50,
                    ' 75 and then 100 on the last row. slnoM is raised only on rows that are not
                    ' aborted.
                    PrgressBar.Value = ((slnoM / rs.RecordCount) * 100)
                    slnoM = slnoM + 1
                End If
                ' Clearing these slots keeps values from the previous row out of this one, since
                ' the array is reused for every row.
                laagirlMaster(0) = ""
                laagirlMaster(1) = ""
                laagirlMaster(2) = ""
                laagirlMaster(3) = ""

                ' The slot order must match the columns added above: series, date, party when
                ' listing all series, or date, party otherwise.
                If ReportFilters.Item(1) = "--All Series--" Then
                    laagirlMaster(0) = Convert.ToString(rs.Fields("series").Value)
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        laagirlMaster(1) = FormatAltDate(CDate(rs.Fields("dated").Value))
                    Else
                        laagirlMaster(1) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    laagirlMaster(2) = Convert.ToString(rs.Fields("party").Value)
                Else
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        laagirlMaster(0) = FormatAltDate(CDate(rs.Fields("dated").Value))
                    Else
                        laagirlMaster(0) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    laagirlMaster(1) = Convert.ToString(rs.Fields("party").Value)
                End If

                ' A new item is built from the array for each row, so the array can be overwritten
                ' on the next pass.
                lvitm = New ListViewItem(laagirlMaster)
                MastList.Items.Add(lvitm)
                rs.MoveNext()
            End While
            ' Closed only after the loop ends, whether it reached EOF or was stopped by the abort
            ' flag.
            rs.Close()
        End If
        ' Both paths end here. They leave tmpentercnt and reportAbort True, hide the progress bar,
        ' and let pending UI messages be processed.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
