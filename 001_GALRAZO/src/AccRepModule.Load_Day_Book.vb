' Builds the Day Book report in a ListView. It skips a repeat load, then clears the list, fills
' the header and footer labels, and adds the columns. It then passes all arguments to a
' full-voucher or single-account loader chosen by ReportFilters(7), and finally recomputes the
' footer totals. ReportReload, passed ByRef, carries state between calls.
Partial Public Class AccRepModule

    Public Sub Load_Day_Book(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When the refresh box is ticked and a load has already run, no rows are rebuilt; this
        ' path only sets the state flags and hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True : ReportState.reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
            Exit Sub
        End If
        ' Set before loading, so a later call with refresh ticked takes the early exit above.
        ReportReload = True

        LableHading.Text = "Day Book"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

        Call fill_header_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' A "Y" in ReportFilters(8) adds a narrow blank first column, which shifts every later
        ' column index by one.
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 70, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Account", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 260, HorizontalAlignment.Left)

        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        Call FilterCrt_fill("DayBook", MastList)

        ' Any other ReportFilters(7) value leaves the columns in place with no rows added here.
        If ReportFilters(7) = "Full Voucher Details" Then
            Load_Day_Book_FullVoucher(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        ElseIf ReportFilters(7) = "Single Account (Auto)" Then
            Load_Day_Book_SingleAccount(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If
        Throw_Total_Footer = footer_total(MastList, Throw_Total_Footer)

        ' Both exit paths end by setting these two flags to True and hiding the progress bar.
        ReportState.tmpentercnt = True : ReportState.reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
