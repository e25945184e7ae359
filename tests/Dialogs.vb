Imports System.Windows.Forms

' The program's own message boxes and dialogs block under Xvfb until answered: a test that
' expects one opens an Answerer first, which records and closes them.
''' <summary>
''' Answers the dialogs a job opens, from a timer that ticks inside their message loops: a
''' message box is recorded and closed; FrmErrorList's rows are recorded and it is closed; any
''' other dialog goes to OnDialog once (and is closed when that returns False).
''' </summary>
Public Class Answerer
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly ErrorList As New List(Of String)
    Public OnDialog As Func(Of Form, Boolean) = Function(F) False
    Private ReadOnly Answered As New HashSet(Of Form)
    Private WithEvents Ticker As New Timer With {.Interval = 50}

    Public Sub New()
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not F.Modal OrElse Not F.Visible OrElse Answered.Contains(F) Then Continue For
            Answered.Add(F)
            Dim Text = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If Text IsNot Nothing Then
                Messages.Add(Text.GetValue(F))
                F.Close()
            ElseIf TypeOf F Is TallyToDollar.FrmErrorList Then
                For Each Row As ListViewItem In CType(F, TallyToDollar.FrmErrorList).ListView1.Items
                    ErrorList.Add(String.Join(" | ", Row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text)))
                Next
                F.Dispose()
            ElseIf Not OnDialog(F) Then
                F.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
