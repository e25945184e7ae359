Imports System.Data.SQLite
Imports System.Net.Mail

Partial Public Class BatchRepModule

    ''' <summary>
    ''' Empty body, so construction runs nothing beyond any field initializers.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
