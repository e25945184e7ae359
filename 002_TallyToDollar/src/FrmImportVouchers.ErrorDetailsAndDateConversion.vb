' Formats exceptions as messages with a line number and converts loosely typed values to dates,
' falling back to the current time.
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Math
Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    Private Function GetErrorDetails(ByVal ex As Exception) ' Generating Error Message

        On Error Resume Next
        Dim str As String, LineNo As String
        str = ex.StackTrace  'Trace Line

        LineNo = ""
        If Not String.IsNullOrEmpty(str) Then
            ' The first "line N" in the trace gives the number; if none is found, the message
            ' shows an empty line number.
            Dim match As Match = Regex.Match(str, "line (\d+)")
            If match.Success Then
                LineNo = match.Groups(1).Value  'Line No
            End If
        End If
        Return ("Error at line no. " & LineNo & " , " & "Error : " & ex.Message)


    End Function

    Private Function ConvertStrToDate(ByVal P_Str) As Date
        On Error Resume Next

        ConvertStrToDate = Now
        ' If P_Str cannot convert, On Error Resume Next skips this assignment, so the function
        ' returns Now from the line above.
        ConvertStrToDate = P_Str

    End Function

End Class
