''' <summary>
''' GALRAZO's frmMsgYesNo under the name this program asks by: Caption and MSG fill its title and
''' message, and the answer it leaves in Index34 (1 for Yes) is handed on in YesNoID when the
''' dialog closes itself.
''' </summary>
Public Class FrmAskYesNo
    Inherits GALRAZO.frmMsgYesNo

    Public Sub New()
        tmpYesNo = True
        tmpfocusNo = True
    End Sub

    Public Property Caption As String
        Get
            Return Controls("lblTitle").Text
        End Get
        Set(ByVal value As String)
            Controls("lblTitle").Text = value
        End Set
    End Property

    Public Property MSG As String
        Get
            Return Controls("lblMsg").Text
        End Get
        Set(ByVal value As String)
            Controls("lblMsg").Text = value
        End Set
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        YesNoID = GALRAZO.AppGlobals.Index34
        MyBase.Dispose(disposing)
    End Sub
End Class
