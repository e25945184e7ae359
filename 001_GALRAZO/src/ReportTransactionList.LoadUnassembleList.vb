' Depending on the refresh checkbox and the reload flag, either raises abort flags on the shared
' report state or empties the list view so a report can be loaded again.
Imports GALRAZO.Core
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Net.Mail
Imports System.Data.SQLite
Imports System.drawing
Imports System.text
Imports System.data
Imports System.io
Imports System.math
Imports System.diagnostics
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' Every parameter is ByRef, so setting ReportReload here changes the caller's own variable.
    ''' </summary>
    Public Sub LoadUnassembleList(ByRef LableHading As Label,
                           ByRef PrgressBar As ProgressBar,
                           ByRef MastList As ListView,
                           ByRef ReportFilters As ArrayList,
                           ByRef Throw_Total_Footer() As String,
                           ByRef Lbl_Header2 As Label,
                           ByRef Lbl_Header3 As Label,
                           ByRef Lbl_Header4 As Label,
                           ByRef Lbl_Header5 As Label,
                           ByRef Lbl_Footer1 As Label,
                           ByRef Lbl_Footer2 As Label,
                           ByRef Lbl_Footer3 As Label,
                           ByRef Lbl_Footer4 As Label,
                           ByRef SelectedMaster() As String,
                           ByRef RefreshReport As CheckBox,
                           ByRef ReportReload As Boolean)
        ' Both conditions must hold: the box is checked and a load was already marked as started.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            ' Processes pending window messages so that hiding the progress bar takes effect on
            ' screen right away.
            Application.DoEvents()
        Else
            ' Once set, the next call with the box checked takes the abort branch instead.
            ReportReload = True
            MastList.Items.Clear()
            MastList.Refresh()
            ' Columns are cleared after the items, leaving a list view with no rows and no
            ' headers.
            MastList.Columns.Clear()
        End If
    End Sub

End Class
