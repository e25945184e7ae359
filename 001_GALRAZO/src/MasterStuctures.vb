' Builds pieces of SQL text and logs queries, and holds a few small shared types: a column
' name/value pair and an account balance structure kept in one module-level instance. KP_DateQry
' and KP_StringValue return values already wrapped in their delimiters, ready to be joined into a
' query, and TestingQuery appends a query to a text file beside the program.
Imports System.IO
Module MasterStuctures

    Public Class Galaxy
        Public Property ColumnName As String
        Public Property ColumnValue As String
        Public Sub New(ByVal ColumnName As String, ByVal ColumnValue As String)
            Me.ColumnName = ColumnName
            Me.ColumnValue = ColumnValue
        End Sub
    End Class
    Public Structure udtAccBalance
        Dim AccountBalance As Double
        Dim AccountCurrBalance As Double
    End Structure
    ''' <summary>
    ''' A single shared instance of the balance structure serves the whole program.
    ''' </summary>
    Public udtAccBalanceDetails As udtAccBalance
    Public QueryTest As Boolean

    ''' <summary>
    ''' Returns -1 for True and 0 for False, the integer forms of VB Booleans.
    ''' </summary>
    Public Function KP_TrueFalse(ByVal tmpStringValue As Boolean) As Integer
        If tmpStringValue = True Then KP_TrueFalse = True
        If tmpStringValue = False Then KP_TrueFalse = False
    End Function

    Public Function KP_DateQry(ByRef KPDate As Date, Optional ByVal dbtype As Integer = 0, Optional ByVal DateWithTime As Boolean = False) As String
        KP_DateQry = ""
        ' KPDate is ByRef, so a caller's Date.MinValue variable is itself changed to 1 April 1900,
        ' not only formatted.
        If KPDate = Date.MinValue Then KPDate = "01-Apr-1900"

        If DateWithTime = False Then
            ' KP_Model selects the delimiter: "Acc_Model" gets #...#, anything else gets single
            ' quotes, and the surrounding spaces let the result be concatenated straight into SQL.
            If KP_Model = "Acc_Model" Then
                KP_DateQry = " #" & Format(KPDate, "dd-MMM-yyyy") & "# "
            Else
                KP_DateQry = " '" & Format(KPDate, "dd-MMM-yyyy") & "' "
            End If
        ElseIf DateWithTime = True Then
            ' The hour, minute and second are compared as numbers, so a value with any non-zero
            ' time part keeps its own time; a value at exactly midnight gets the current time of
            ' day appended instead.
            If Format(KPDate, "HH") > 0 Or Format(KPDate, "mm") > 0 Or Format(KPDate, "ss") > 0 Then
                If KP_Model = "Acc_Model" Then
                    KP_DateQry = " #" & Format(KPDate, "General Date") & "# "
                Else
                    KP_DateQry = " '" & Format(KPDate, "General Date") & "' "
                End If
            Else
                If KP_Model = "Acc_Model" Then
                    KP_DateQry = " #" & Format(KPDate & Format(Now, " hh:mm:ss tt"), "General Date") & "# "
                Else
                    KP_DateQry = " '" & Format(KPDate & Format(Now, " hh:mm:ss tt"), "General Date") & "' "
                End If
            End If
        End If
    End Function

    Public Function KP_StringValue(ByVal tmpStringValue As String) As String
        On Error GoTo err
        If tmpStringValue = Nothing Or Len(tmpStringValue) = 0 Then
            tmpStringValue = ""
        End If


        ' Every embedded single quote is doubled and the result wrapped in quotes, so it's becomes
        ' 'it''s', and empty or Nothing input becomes ''.
        KP_StringValue = "'" & Replace(tmpStringValue, "'", "''", 1, -1, vbBinaryCompare) & "'"

        Exit Function
err:
        KP_StringValue = ""
    End Function


    'FOR QUERY TESTING
    Public Sub TestingQuery(ByRef qry As String)
        On Error Resume Next
        Dim sw As StreamWriter
        ' The file is opened for appending, so each call adds one timestamped line; under On Error
        ' Resume Next, a failure to open or write the file is passed over without any error
        ' reaching the caller.
        sw = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\" & "TestingQuery.txt", True)
        sw.WriteLine(Now() & " :" & qry)
        Dim tmpQuery As String = "select mastercode,blockmaster from masterhelp where mastercode=5158"
        If tmpQuery = Mid(qry, 1, Len(tmpQuery)) Then
            qry = qry
        End If
        sw.Close()
    End Sub

    ''' <summary>
    ''' CompanyInfo traces each step of opening a company (the paths, the connection strings, then
    ''' "Done") here; it reaches the query log only while IsActive is on.
    ''' </summary>
    Public Sub FormatDatabaseOpenString(ByRef qry As String)
        If IsActive = True Then TestingQuery(qry)
    End Sub


End Module
