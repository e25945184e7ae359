' Appends time-stamped progress lines to a text log file.
Imports DenEngin.DenEngin
Imports DenEngin.DateTimeExtensions
Imports DenEngin.SharedClass
Imports DenEngin.GetSystem365
Imports DenEngin.BajajExtract
Imports DenEngin.ReconcileClass
Imports DenEngin.InvntryVchDifference
Imports DenEngin.BillOutstanding
Imports DenEngin.ChqBounceVch
Imports DenEngin.PartyLedgrVchDiff
Imports DenEngin.DayBook
Imports System.Runtime.CompilerServices

Partial Public Class InventryVchRegenrate

    ''' <summary>
    ''' Keeps this method from being inlined or optimized, so it stays a separate call.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Public Sub LogStep(stepText As String)
        ' Any write failure, such as a missing folder or a locked file, is swallowed, so logging
        ' never stops the caller.
        Try
            Dim logFilePath As String = f.Info.DirectoryPath & "\Log_File.txt"
            ' Creates the file if absent; each line starts with 24-hour time, e.g. "14:05:09 -
            ' Start".
            IO.File.AppendAllText(logFilePath, DateTime.Now.ToString("HH:mm:ss") & " - " & stepText & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub

End Class
