Partial Public Class InvRepModule
    ''' <summary>
    ''' Keys are case-sensitive; null keys and reads of missing keys throw.
    ''' </summary>
    Dim map As New Dictionary(Of String, Integer)
End Class
