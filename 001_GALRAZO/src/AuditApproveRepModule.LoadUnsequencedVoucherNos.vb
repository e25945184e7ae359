' Builds the "Unsequenced Voucher Nos" audit report in a ListView. It resets the list and the
' header and footer labels, picks the columns by series filter, and queries tran1 for vouchers of
' the chosen type or series within a date range. It then adds one row for each returned record.
' ReportFilters carries the voucher type name at index 0, a series name or "--All Series--" at 1,
' and the from and to dates at 4 and 5. ReportReload is passed by reference and set True once a
' build starts, so a later call with RefreshReport checked skips the rebuild. Both paths finish by
' ending the list update, setting AppGlobals.tmpentercnt and AppGlobals.reportAbort to True,
' hiding the progress bar and pumping messages.
Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' Of the labels passed in, only LableHading, Lbl_Header4 and Lbl_Header5 get text here; the
    ''' others and Throw_Total_Footer go only to empty_values_array. LineCount is assigned but never
    ''' read.
    ''' </summary>
    Public Sub LoadUnsequencedVoucherNos(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim LineCount As Long
        ' Short path: when the refresh box is checked and a report was already loaded, nothing is
        ' queried and control drops straight to the shared closing steps at the end. Because And
        ' is used rather than AndAlso, both operands are always evaluated.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' The flag is set before any query runs, so the caller sees True even if later steps
            ' fail. With the refresh box checked, the next call then takes the short path.
            ReportReload = True
            LableHading.Text = "Unsequenced Voucher Nos"
            ' BeginUpdate suspends list redraw until the EndUpdate call after the End If, so the
            ' clearing and the row loop repaint only once.
            MastList.BeginUpdate()
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The remaining header and footer labels and the footer total array are handed to
            ' empty_values_array before this report writes its own header text into Lbl_Header4
            ' and Lbl_Header5.
            empty_values_array(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' In the all-series layout a leading "Vch Series" column shifts Date, Vch No. and
            ' Reason one place right. The row loop at the bottom fills values in the matching
            ' order for each layout, so both places must change together.
            If ReportFilters.Item(1) = "--All Series--" Then
                MastList.Columns.Add("Vch Series", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Reason", 300, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Reason", 300, HorizontalAlignment.Left)
            End If

            ' The array has nine slots, but only indexes 0 to 3 are written, and each is reset per
            ' record. A ListViewItem built from it takes slot 0 as its text and the rest as
            ' subitems; subitems beyond the defined columns are not shown in Details view.
            Dim values(8) As String
            ' Called after the columns exist, with the report key and the list, and before the
            ' view settings below are applied.
            DesignDataTable("UnsequencedVoucherNos", MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The header echoes the raw filter strings, so the all-series case reads "Series :
            ' --All Series--".
            Lbl_Header4.Text = "Voucher Type : " & ReportFilters(0) & " ;Series : " & ReportFilters(1)
            ' The date format follows the company date type. Navigate is used for AssessmentYear
            ' companies, and otherwise the date is shown as dd-MM-yyyy, e.g. 1 April →
            ' "01-04-yyyy" with the year. The row loop applies the same choice to each voucher
            ' date.
            If AppGlobals.Comp_CompanyDateType = AssessmentYear Then
                Lbl_Header5.Text = "From : " + Navigate(ReportFilters(4)) + " To : " + Navigate(ReportFilters(5))
            Else
                Lbl_Header5.Text = "From : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy") + " To : " + _
                    Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            Dim litm As ListViewItem
            ' The query pulls each voucher's date, type, codes and number from tran1, and resolves
            ' the series name and party name from master1 through correlated subqueries on
            ' seriescode and v1.
            Dim tststr As String = "select dated,vchtype,vchcode,vchno,"
            tststr = tststr & "seriescode,(select name from master1 as m where m.code=tran1.seriescode) as series,"
            tststr = tststr & "(select name from master1 as m where m.code=tran1.v1)as party from tran1 "
            tststr = tststr & "where"
            ' Both ends of the date range are inclusive (>= and <=), so vouchers dated on the from
            ' or to date are included.
            tststr = tststr & "  dated>=" & FormatedSQLDate(CDate(ReportFilters(4)), 0, False) & "  and dated<=" & FormatedSQLDate(CDate(ReportFilters(5)), 0, False)
            Dim rssearch As ADODB.Recordset
            ' With all series selected, the voucher type name is mapped to a numeric vchtype code,
            ' e.g. "Sales" appends " and vchtype=9". A type name not in this chain appends
            ' nothing, leaving only the date condition, so every voucher type in the range is
            ' returned.
            If ReportFilters.Item(1) = "--All Series--" Then
                If ReportFilters.Item(0) = "Payment" Then
                    tststr = tststr & " and vchtype=" & CStr(19) & " "
                ElseIf ReportFilters.Item(0) = "Receipt" Then
                    tststr = tststr & " and vchtype=" & CStr(14) & "  "
                ElseIf ReportFilters.Item(0) = "Contra" Then
                    tststr = tststr & " and vchtype=" & CStr(15) & "  "
                ElseIf ReportFilters.Item(0) = "Journal" Then
                    tststr = tststr & " and vchtype=" & CStr(16) & "  "
                ElseIf ReportFilters.Item(0) = "Credit Note" Then
                    tststr = tststr & " and vchtype=" & CStr(18) & "  "
                ElseIf ReportFilters.Item(0) = "Debit Note" Then
                    tststr = tststr & " and vchtype=" & CStr(17) & "  "
                ElseIf ReportFilters.Item(0) = "Sales" Then
                    tststr = tststr & " and vchtype=" & CStr(9) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase" Then
                    tststr = tststr & " and vchtype=" & CStr(2) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Return" Then
                    tststr = tststr & " and vchtype=" & CStr(10) & "  "
                ElseIf ReportFilters.Item(0) = "Sale Return" Then
                    tststr = tststr & " and vchtype=" & CStr(3) & "  "
                ElseIf ReportFilters.Item(0) = "Sale Quotation" Then
                    tststr = tststr & " and vchtype=" & CStr(26) & "  "
                ElseIf ReportFilters.Item(0) = "Sale Order" Then
                    tststr = tststr & " and vchtype=" & CStr(12) & "  "
                ElseIf ReportFilters.Item(0) = "Delivery Note" Then
                    tststr = tststr & " and vchtype=" & CStr(11) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Quotation" Then
                    tststr = tststr & " and vchtype=" & CStr(27) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Order" Then
                    tststr = tststr & " and vchtype=" & CStr(13) & "  "
                ElseIf ReportFilters.Item(0) = "Material Receipt Note" Then
                    tststr = tststr & " and vchtype=" & CStr(4) & "  "
                ElseIf ReportFilters.Item(0) = "Job Work Transfer" Then
                    tststr = tststr & " and vchtype=" & CStr(39) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Requisition" Then
                    tststr = tststr & " and vchtype=" & CStr(32) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Transfer" Then
                    tststr = tststr & " and vchtype=" & CStr(5) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Journal" Then
                    tststr = tststr & " and vchtype=" & CStr(8) & "  "
                ElseIf ReportFilters.Item(0) = "Production" Then
                    tststr = tststr & " and vchtype=" & CStr(6) & "  "
                ElseIf ReportFilters.Item(0) = "Unassemble" Then
                    tststr = tststr & " and vchtype=" & CStr(7) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Verification" Then
                    tststr = tststr & " and vchtype=" & CStr(36) & "  "
                ElseIf ReportFilters.Item(0) = "Packing List" Then
                    tststr = tststr & " and vchtype=" & CStr(35) & "  "
                ElseIf ReportFilters.Item(0) = "Gate Pass In" Then
                    tststr = tststr & " and vchtype=" & CStr(28) & "  "
                ElseIf ReportFilters.Item(0) = "Gate Pass Out" Then
                    tststr = tststr & " and vchtype=" & CStr(29) & "  "
                ElseIf ReportFilters.Item(0) = "QC Material In" Then
                    tststr = tststr & " and vchtype=" & CStr(33) & "  "
                ElseIf ReportFilters.Item(0) = "QC Material Out" Then
                    tststr = tststr & " and vchtype=" & CStr(34) & "  "
                ElseIf ReportFilters.Item(0) = "Indent" Then
                    tststr = tststr & " and vchtype=" & CStr(31) & "  "
                ElseIf ReportFilters.Item(0) = "Work Order" Then
                    tststr = tststr & " and vchtype=" & CStr(30) & "  "
                ElseIf ReportFilters.Item(0) = "Internal Challan Out (ICO)" Then
                    tststr = tststr & " and vchtype=" & CStr(40) & "  "
                ElseIf ReportFilters.Item(0) = "Internal Challan In (ICI)" Then
                    tststr = tststr & " and vchtype=" & CStr(41) & "  "
                ElseIf ReportFilters.Item(0) = "Job Card" Then
                    tststr = tststr & " and vchtype=" & CStr(42) & "  "
                End If
            Else
                ' With a specific series, the same name-to-code mapping is passed to
                ' MasterClass.MasterSeriesName2Code together with the series name, e.g. "Sales"
                ' with series S filters on seriescode = MasterSeriesName2Code(S, 9). No vchtype
                ' condition is added in this branch. A new voucher type must be added to both
                ' chains with the same code.
                If ReportFilters.Item(0) = "Payment" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 19) & ""
                ElseIf ReportFilters.Item(0) = "Receipt" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 14) & ""
                ElseIf ReportFilters.Item(0) = "Contra" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 15) & ""
                ElseIf ReportFilters.Item(0) = "Journal" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 16) & ""
                ElseIf ReportFilters.Item(0) = "Credit Note" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 18) & ""
                ElseIf ReportFilters.Item(0) = "Debit Note" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 17) & ""
                ElseIf ReportFilters.Item(0) = "Sales" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 9) & ""
                ElseIf ReportFilters.Item(0) = "Purchase" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 2) & ""
                ElseIf ReportFilters.Item(0) = "Purchase Return" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 10) & ""
                ElseIf ReportFilters.Item(0) = "Sale Return" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 3) & ""
                ElseIf ReportFilters.Item(0) = "Sale Quotation" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 26) & "  "
                ElseIf ReportFilters.Item(0) = "Sale Order" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 12) & "  "
                ElseIf ReportFilters.Item(0) = "Delivery Note" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 11) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Quotation" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 27) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Order" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 13) & "  "
                ElseIf ReportFilters.Item(0) = "Material Receipt Note" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 4) & "  "
                ElseIf ReportFilters.Item(0) = "Job Work Transfer" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 39) & "  "
                ElseIf ReportFilters.Item(0) = "Purchase Requisition" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 32) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Transfer" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 5) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Journal" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 8) & "  "
                ElseIf ReportFilters.Item(0) = "Production" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 6) & "  "
                ElseIf ReportFilters.Item(0) = "Unassemble" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 7) & "  "
                ElseIf ReportFilters.Item(0) = "Stock Verification" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 36) & "  "
                ElseIf ReportFilters.Item(0) = "Packing List" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 35) & "  "
                ElseIf ReportFilters.Item(0) = "Gate Pass In" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 28) & "  "
                ElseIf ReportFilters.Item(0) = "Gate Pass Out" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 29) & "  "
                ElseIf ReportFilters.Item(0) = "QC Material In" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 33) & "  "
                ElseIf ReportFilters.Item(0) = "QC Material Out" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 34) & "  "
                ElseIf ReportFilters.Item(0) = "Indent" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 31) & "  "
                ElseIf ReportFilters.Item(0) = "Work Order" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 30) & "  "
                ElseIf ReportFilters.Item(0) = "Internal Challan Out (ICO)" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 40) & "  "
                ElseIf ReportFilters.Item(0) = "Internal Challan In (ICI)" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 41) & "  "
                ElseIf ReportFilters.Item(0) = "Job Card" Then
                    tststr = tststr & " and seriescode = " & MasterClass.MasterSeriesName2Code(ReportFilters.Item(1), 42) & "  "
                End If
            End If
            rssearch = New ADODB.Recordset
            rssearch = QueryExecutor.RunSqlQueryReturn(tststr, 1)
            LineCount = 1
            Dim tempvchno As String
            ' The comparison value is set once and never changes inside the loop, so every
            ' record's vchno is tested against this same fixed string.
            tempvchno = "3333333333"

            ' Each record adds exactly one ListView row, whether or not it passes the test below.
            Do While rssearch.EOF = False
                ' Clearing the slots first makes a record that fails the test produce a row of
                ' empty strings rather than repeat the previous record's values.
                values(0) = ""
                values(1) = ""
                values(2) = ""
                values(3) = ""
                ' AndAlso skips the comparison when vchno is DBNull. With text voucher numbers the
                ' comparison is character by character, so "125" is less than "3333333333" and
                ' passes, while "4" is greater and leaves the row blank.
                If IsDBNull(rssearch.Fields.Item("vchno").Value) = False AndAlso tempvchno > rssearch.Fields.Item("vchno").Value Then
                    If ReportFilters.Item(1) = "--All Series--" Then
                        ' A null series name leaves the series column empty rather than failing
                        ' the string assignment.
                        If IsDBNull(rssearch.Fields.Item("series").Value) = False Then
                            values(0) = rssearch.Fields.Item("series").Value
                        End If
                        If AppGlobals.Comp_CompanyDateType = AssessmentYear Then
                            values(1) = Navigate(rssearch.Fields.Item("dated").Value)
                        Else
                            values(1) = Format(rssearch.Fields.Item("dated").Value, "dd-MM-yyyy")
                        End If
                        If IsDBNull(rssearch.Fields.Item("vchno").Value) = False Then
                            values(2) = Trim(rssearch.Fields.Item("vchno").Value)
                        End If
                        ' The reason text uses the raw dated value as the recordset returns it,
                        ' not the formatted date shown in the Date column, so the two can be
                        ' written differently.
                        values(3) = "Due to Vch No. " & Trim(rssearch.Fields.Item("vchno").Value) & " on Date " & rssearch.Fields.Item("dated").Value
                    Else
                        ' Single-series layout: the same values as above, each moved one slot left
                        ' because there is no series column. values(3) stays empty.
                        If AppGlobals.Comp_CompanyDateType = AssessmentYear Then
                            values(0) = Navigate(rssearch.Fields.Item("dated").Value)
                        Else
                            values(0) = Format(rssearch.Fields.Item("dated").Value, "dd-MM-yyyy")
                        End If
                        If IsDBNull(rssearch.Fields.Item("vchno").Value) = False Then
                            values(1) = Trim(rssearch.Fields.Item("vchno").Value)
                        End If
                        values(2) = "Due to Vch No. " & Trim(rssearch.Fields.Item("vchno").Value) & " on Date " & rssearch.Fields.Item("dated").Value
                    End If
                End If
                ' The item is added outside the If, so blank rows from failing records appear in
                ' the list too.
                litm = New ListViewItem(values)
                MastList.Items.Add(litm)
                rssearch.MoveNext()
            Loop
            ' The recordset is closed here only on the build path; the short path never opens one.
            rssearch.Close()
        End If
        ' These closing steps run on both paths. On the short path EndUpdate runs without a
        ' matching BeginUpdate in this call.
        MastList.EndUpdate()
        ' Both globals are set True however the method exits normally, the same values the short
        ' path sets before reaching here.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
