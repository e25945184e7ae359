' Clears the list view and the report headers and footers for a ledger report, then has one filler
' method build it: a single-party ledger when the first filter is "ONE", otherwise the general
' ledger.
Partial Public Class AccRepModule
    Public Sub loadLedgerAccWise(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' If the refresh box is checked and ReportReload is already True, the call sets the abort
        ' flags, hides the progress bar and returns without building anything; otherwise it sets
        ' ReportReload so the next checked call aborts.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        Else : ReportReload = True : End If

        LableHading.Text = "Ledger"

        ' Columns are cleared as well as items, so the chosen filler must lay out its own columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ClearAllReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Any first filter other than "ONE" goes to FillLedgerReport.
        If ReportFilters(0) = "ONE" Then
            OnePartyAccountLedger(LableHading, Label11, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        Else
            FillLedgerReport(LableHading, Label11, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If
    End Sub
End Class
