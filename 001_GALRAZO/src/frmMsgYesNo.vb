''' <summary>
''' A confirmation dialog that records the answer in Index34, setting it to 1 for OK and to 0 for
''' Cancel, the close label or Escape, and then disposes itself.
''' </summary>
Public Class frmMsgYesNo
    Public tmpImageIndex As Integer
    Public tmpfocusNo As Boolean
    Public tmpYesNo As Boolean
    Private Sub frmMsgYesNo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Both flags are read each time the form activates, so set them before showing it.
        If tmpfocusNo = True Then
            Me.CancelButton.Focus()
        End If
        If tmpYesNo = True Then
            Me.OkButton.Text = "Yes"
            Me.CancelButton.Text = "No"
        End If
    End Sub
    Private Sub frmMsgYesNo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape counts as a negative answer, just like Cancel.
        If e.KeyCode = Keys.Escape Then
            Index34 = 0
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Index34 = 1
        Me.Dispose()
    End Sub

    Private Sub cmdcancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Index34 = 0
        Me.Dispose()
    End Sub

    Private Sub lblClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseLabel.Click
        Index34 = 0
        Me.Dispose()
    End Sub
End Class
