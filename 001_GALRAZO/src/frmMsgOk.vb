''' <summary>
''' A one-button message dialog that reports how it was closed through the shared AppGlobals.Index34
''' value, 1 for OK and 0 for Escape or the close label, then disposes itself.
''' </summary>
Public Class frmMsgOk
    Public tmpImageIndex As Integer
    Public tmpfocusNo As Boolean
    Public tmpYesNo As Boolean
    Private Sub frmMsgYesNo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    End Sub

    Private Sub frmMsgOk_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Escape counts as a dismissal, giving the same 0 result as the close label.
            AppGlobals.Index34 = 0
            Me.Dispose()
        End If
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        ' The value is set before Dispose so the caller can read it after the dialog closes.
        AppGlobals.Index34 = 1
        Me.Dispose()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        AppGlobals.Index34 = 0
        Me.Dispose()
    End Sub

    Private Sub lblClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseLabel.Click
        AppGlobals.Index34 = 0
        Me.Dispose()
    End Sub


    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BodyPicture.Click

    End Sub

End Class
