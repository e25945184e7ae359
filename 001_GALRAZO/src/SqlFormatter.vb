Imports System.IO

Module SqlFormatter
    Public Offset As DoubleRange
    Public IsActive As Boolean

    ''' <summary>
    ''' Returns -1 for True, the value Visual Basic gives True as an Integer, and 0 for False.
    ''' </summary>
    Public Function BooleanToInt(ByVal flag As Boolean) As Integer
        Dim result As Integer = 0
        If flag = True Then
            result = -1
        End If
        If flag = False Then
            result = 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' value is ByRef, so a Date.MinValue argument is also changed to 1 April 1900 in the caller.
    ''' </summary>
    Public Function FormatDateLiteral(ByRef value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Dim result As String = ""
        If DateTime.Compare(value, DateTime.MinValue) = 0 Then
            value = CDate("01-Apr-1900")
        End If
        If includeTime = False Then
            ' Acc_Model gets # delimiters and anything else gets single quotes. Each literal has a
            ' space on both sides.
            If DatabaseHandles.TextValue9 = "Acc_Model" Then
                result = " #" & Format(value, "dd-MMM-yyyy") & "# "
            Else
                result = " '" & Format(value, "dd-MMM-yyyy") & "' "
            End If

        ElseIf includeTime = True Then
            If ((CDbl(Format(value, "HH")) > 0) Or (CDbl(Format(value, "mm")) > 0) Or (CDbl(Format(value, "ss")) > 0)) Then
                If DatabaseHandles.TextValue9 = "Acc_Model" Then
                    result = " #" & Format(value, "General Date") & "# "
                Else
                    result = " '" & Format(value, "General Date") & "' "
                End If
            Else
                ' A date with no time of day gets the current clock time appended.
                If DatabaseHandles.TextValue9 = "Acc_Model" Then
                    result = " #" & Format(value & Format(Now, " HH:mm:ss tt"), "General Date") & "# "
                Else
                    result = " '" & Format(value & Format(Now, " HH:mm:ss tt"), "General Date") & "' "
                End If
            End If
        End If
        Return result
    End Function

    Public Function QuoteSqlString(ByVal text As String) As String
        On Error GoTo ErrorHandler

        If text = vbNullString Or Len(text) = 0 Then
            text = ""
        End If
        ' Embedded quotes are doubled, so it's becomes 'it''s'. Empty text gives ''.
        Return "'" & Replace(text, "'", "''") & "'"

ErrorHandler:
        Return ""
    End Function

    Public Sub WriteTestingLog(ByRef query As String)
        ' Appends to TestingQuery.txt beside the executable. Any failure is ignored, so logging
        ' never stops the caller.
        Try
            Dim writer As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\TestingQuery.txt", True)
            writer.WriteLine(Now & " :" & query)
            writer.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Structure DoubleRange
        Dim Minimum As Double
        Dim Maximum As Double
    End Structure

    Public Class StringPair
        Public Property Key As String
        Public Property Value As String

        Sub New(keyText As String, valueText As String)
            Key = keyText
            Value = valueText
        End Sub
    End Class
End Module
