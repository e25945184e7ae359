' Clears the report list view and hands the stock summary report to a loader chosen by the
' grouping text in ReportFilters(3). A guard first checks the refresh checkbox and the ByRef
' ReportReload flag. When both are set, the call raises the global abort flags instead of loading.
Imports System.Data.SQLite
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Windows.Forms

Partial Public Class MixReport

    ''' <summary>
    ''' ReportReload is ByRef, so when a loader sets it, the caller's flag changes too. For example,
    ''' "UBC Wise" passes every control and array unchanged to LoadPSTSummaryWithStock_UBCWise.
    ''' </summary>
    Public Sub LoadPSTSummaryWithStock(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and ReportReload is still True from an earlier call, no
        ' reload happens. The method sets AppGlobals.tmpentercnt and AppGlobals.reportAbort, hides
        ' the progress bar, and lets DoEvents process pending UI messages before it returns.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        ' Both items and columns are cleared before dispatch, so a grouping text that matches no
        ' loader leaves the list empty.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Each grouping view checks and sets ReportReload itself, so it is cleared for it here.
        ReportReload = False
        ' Matching is on the exact grouping text, and each matched branch returns as soon as its
        ' loader finishes.
        If ReportFilters(3) = "Item Wise" Then
            LoadPSTSummaryWithStock_ItemWise(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
            Exit Sub
        ElseIf ReportFilters(3) = "Parameter Wise" Then
            LoadPSTSummaryWithStock_ParameterWise(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
            Exit Sub
        ElseIf ReportFilters(3) = "UBC Wise" Then
            LoadPSTSummaryWithStock_UBCWise(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
            Exit Sub
        ElseIf ReportFilters(3) = "Parameter Batch Wise" Then
            LoadPSTSummaryWithStock_ParameterBatchWise(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
            Exit Sub
        ElseIf ReportFilters(3) = "Serial No Wise" Then
        ElseIf ReportFilters(3) = "Batch No Wise" Then
        ElseIf ReportFilters(3) = "MRP Wise" Then
        End If
    End Sub

End Class
