' Looks up the labour charge price for an item, worker and process as of a given date, returning 0
' when no rate row matches. A configuration value picks which key the rate is filed under: the
' exact item, the item's parent group, the worker, or the worker's parent group. Both parent
' groups are read from Master1 first, so every branch has its key ready. The configuration and
' group lookups use the cache connection and the rate itself is read over the backup connection,
' with one recordset closed and reopened for each query in turn.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class MasterService

    '******************************************************************************************
    'Return 0 if Transaction not found
    '******************************************************************************************
    Public Function Labourcharges(ByVal ItemCode As Long, ByVal WorkerCode As Long, ByVal ProcessCode As Long, ByVal Dated As Date) As Double
        Dim rsGenerator As ADODB.Recordset
        Dim rstmp As ADODB.Recordset
        Labourcharges = 0
        Dim t As String
        Dim labstruc As Integer
        Dim Item As Long
        Dim GoldWorkGrp As Long
        rsGenerator = New ADODB.Recordset
        rsGenerator.CursorLocation = CursorLocationEnum.adUseClient
        ' These zero defaults stand when a configuration or Master1 row is missing, so a missing
        ' configuration row leads to the exact worker and item branch.
        labstruc = 0
        Item = 0
        GoldWorkGrp = 0
        rstmp = New ADODB.Recordset
        rstmp.CursorLocation = CursorLocationEnum.adUseClient
        t = "SELECT v6  FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If rsGenerator.State = 1 Then rsGenerator.Close()
        rsGenerator.Open(t, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' The v6 column of the configuration row with masterCode 6 and MasterType 5 chooses the
        ' rate structure.
        If rsGenerator.RecordCount > 0 Then labstruc = CInt(rsGenerator.Fields("v6").Value)
        t = "SELECT parentgrp  FROM Master1 where code = " & ItemCode & ""
        If rsGenerator.State = 1 Then rsGenerator.Close()
        rsGenerator.Open(t, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' The item's parent group is the key used by structures 1 and 3.
        If rsGenerator.RecordCount > 0 Then Item = CLng(rsGenerator.Fields("parentgrp").Value)
        t = "SELECT parentgrp  FROM Master1 where code = " & WorkerCode & ""
        If rsGenerator.State = 1 Then rsGenerator.Close()
        rsGenerator.Open(t, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' The worker's parent group is the key used by structures 5 to 7.
        If rsGenerator.RecordCount > 0 Then GoldWorkGrp = CLng(rsGenerator.Fields("parentgrp").Value)
        t = ""
        'Item
        If labstruc = 0 Then
            ' Each branch sorts matching rows by Dated descending and keeps the top 1, giving the
            ' newest rate that applies on or before the given date; the Type value marks which
            ' structure a row belongs to.
            t = "SELECT top 1 *  FROM LabourChargesStracture where Dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and WorkerCode=" & WorkerCode & " and ItemCode=" & ItemCode & " and ProcessCode=" & ProcessCode & "  and Type =1 order by Dated desc"
            'work Group
        ElseIf labstruc = 1 Then
            ' For example, with structure 1 and item 101 whose parentgrp is 20, rows are filtered
            ' on ItemCode=20 and Type=2.
            t = "SELECT top 1 *  FROM LabourChargesStracture where Dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and WorkerCode=" & WorkerCode & " and ItemCode=" & Item & " and ProcessCode=" & ProcessCode & "  and Type =2 order by Dated desc"
        ElseIf labstruc = 2 Then
            t = "SELECT top 1 *  FROM LabourChargesStracture where Dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and ItemCode=" & ItemCode & " and ProcessCode=" & ProcessCode & "  and Type =3 order by Dated desc"
        ElseIf labstruc = 3 Then
            t = "SELECT top 1 *  FROM LabourChargesStracture where Dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and ItemCode=" & Item & " and ProcessCode=" & ProcessCode & "  and Type =4 order by Dated desc"
        ElseIf labstruc = 4 Then
            t = "SELECT top 1 *  FROM LabourChargesStracture where Dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and WorkerCode=" & WorkerCode & " and ProcessCode=" & ProcessCode & "  and Type =5 order by Dated desc"
        ElseIf labstruc = 5 Then
            ' Structures 5, 6 and 7 build the same query, keyed on the worker group with Type 6.
            t = "SELECT top 1 *  FROM LabourChargesStracture where Dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and WorkerCode=" & GoldWorkGrp & " and ProcessCode=" & ProcessCode & "  and Type =6 order by Dated desc"
        ElseIf labstruc = 6 Then
            t = "SELECT top 1 *  FROM LabourChargesStracture where Dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and WorkerCode=" & GoldWorkGrp & " and ProcessCode=" & ProcessCode & "  and Type =6 order by Dated desc"
            'labstruc=7
        ElseIf labstruc = 7 Then
            t = "SELECT top 1 *  FROM LabourChargesStracture where Dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and WorkerCode=" & GoldWorkGrp & " and ProcessCode=" & ProcessCode & "  and Type =6 order by Dated desc"
        End If
        If rsGenerator.State = 1 Then rsGenerator.Close()
        ' Unlike the lookups above, the rate itself is read over the backup connection.
        rsGenerator.Open(t, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsGenerator.RecordCount > 0 Then
            ' Top 1 returns at most one row, so the loop sets the price at most once.
            While Not rsGenerator.EOF
                Labourcharges = CDbl(rsGenerator.Fields("Price").Value)
                rsGenerator.MoveNext()
            End While
        End If
        If rsGenerator.State = 1 Then rsGenerator.Close()

    End Function

End Class
