''' <summary>
''' Holds one private ADODB connection, created with each instance.
''' </summary>
Public Class WebReporting

    Dim so As New ADODB.Connection

End Class
