' These functions total numeric columns of the TRAN2 rows that have TRANTYPE=1 and a given
' VCHCODE, and return each total as a string from NumberToWords.FormatAmount with 2 as its second
' argument. Item_Description12_Total through Item_Description20_Total each sum one column, t12 to
' t20. Item_Desccription_Grand_Total adds T1 through T20 of every matching row into one figure.
' All of them reuse the shared Recordset2 over Connection2: each call closes whatever Recordset2
' had open and leaves it at EOF on its own query. So none of them should be called while other
' code is still walking Recordset2.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class PrintFuntions


    ''' <summary>
    ''' Adds up column t12 over every type-1 row of the voucher. For example, rows holding 10.5,
    ''' NULL and 4 give 14.5, which is then passed to FormatAmount.
    ''' </summary>
    Public Function Item_Description12_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T12 As Double

        Dim Item_Name, SQL_String As String

        ' The return value starts as an empty string and is only replaced by the formatted total
        ' at the end. An exception from Open propagates to the caller instead of returning a
        ' value.
        Item_Description12_Total = ""

        ' The Long voucher code is concatenated into the SQL text as digits, so 42 yields "... AND
        ' VCHCODE= 42 ". Rows of every other TRANTYPE are excluded.
        SQL_String = "SELECT t12 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        ' A State of 1 means the recordset is open. Opening an already open ADO recordset raises
        ' an error, so any earlier result set is closed first.
        If Recordset2.State = 1 Then Recordset2.Close()
        ' The recordset is opened with a dynamic cursor and optimistic locking on Connection2.
        ' Only the first field, t12, is read below.
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T12 = 0

        ' If no rows match, the loop is skipped and zero is formatted. If the provider reports -1
        ' because the count is unknown, as ADO may for a dynamic cursor, the loop is also skipped
        ' and the result is the formatted zero even when rows exist.
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                ' NULL values are skipped before IsNumeric is tried. Text that IsNumeric rejects
                ' is skipped too, so neither kind changes the sum.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T12 = TMP_T12 + CDbl(Recordset2.Fields(0).Value)
                End If
                ' Advancing the cursor is what ends the loop at EOF. Without it the same row would
                ' be added forever.
                Recordset2.MoveNext()
            End While
        End If

        ' The Double sum is formatted only once, after every row has been read, so per-row
        ' rounding never enters the total.
        Item_Description12_Total = NumberToWords.FormatAmount(TMP_T12, 2)

    End Function


    ''' <summary>
    ''' Follows the same steps as Item_Description12_Total, applied to column t13. Rows whose t13 is
    ''' NULL or non-numeric add nothing.
    ''' </summary>
    Public Function Item_Description13_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T13 As Double

        Dim Item_Name, SQL_String As String

        Item_Description13_Total = ""

        ' Only VCHCODE and TRANTYPE filter the rows. Every row of the voucher with TRANTYPE=1
        ' contributes its t13.
        SQL_String = "SELECT t13 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T13 = 0

        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T13 = TMP_T13 + CDbl(Recordset2.Fields(0).Value)
                End If
                Recordset2.MoveNext()
            End While
        End If

        Item_Description13_Total = NumberToWords.FormatAmount(TMP_T13, 2)

    End Function


    ''' <summary>
    ''' Follows the same steps as Item_Description12_Total, summing column t14 for the voucher.
    ''' </summary>
    Public Function Item_Description14_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T14 As Double

        Dim Item_Name, SQL_String As String

        Item_Description14_Total = ""

        SQL_String = "SELECT t14 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        ' Closing here also discards any recordset left open by one of the sibling total
        ' functions.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T14 = 0

        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T14 = TMP_T14 + CDbl(Recordset2.Fields(0).Value)
                End If
                Recordset2.MoveNext()
            End While
        End If

        Item_Description14_Total = NumberToWords.FormatAmount(TMP_T14, 2)

    End Function


    ''' <summary>
    ''' Totals column t15 for the voucher's type-1 rows and formats the sum with FormatAmount. An
    ''' empty result formats zero.
    ''' </summary>
    Public Function Item_Description15_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T15 As Double

        Dim Item_Name, SQL_String As String

        Item_Description15_Total = ""

        SQL_String = "SELECT t15 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T15 = 0

        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T15 = TMP_T15 + CDbl(Recordset2.Fields(0).Value)
                End If
                Recordset2.MoveNext()
            End While
        End If

        Item_Description15_Total = NumberToWords.FormatAmount(TMP_T15, 2)

    End Function


    ''' <summary>
    ''' Totals column t16 in the same way. For example, values 3, "x" and 7 give 10, because "x"
    ''' fails IsNumeric.
    ''' </summary>
    Public Function Item_Description16_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T16 As Double

        Dim Item_Name, SQL_String As String

        Item_Description16_Total = ""

        SQL_String = "SELECT t16 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T16 = 0

        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T16 = TMP_T16 + CDbl(Recordset2.Fields(0).Value)
                End If
                Recordset2.MoveNext()
            End While
        End If

        Item_Description16_Total = NumberToWords.FormatAmount(TMP_T16, 2)

    End Function


    ''' <summary>
    ''' Totals column t17 with the same null and non-numeric skipping as the other per-column
    ''' totals.
    ''' </summary>
    Public Function Item_Description17_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T17 As Double

        Dim Item_Name, SQL_String As String

        Item_Description17_Total = ""

        SQL_String = "SELECT t17 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T17 = 0

        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T17 = TMP_T17 + CDbl(Recordset2.Fields(0).Value)
                End If
                Recordset2.MoveNext()
            End While
        End If

        Item_Description17_Total = NumberToWords.FormatAmount(TMP_T17, 2)

    End Function


    ''' <summary>
    ''' Totals column t18 for the voucher's type-1 rows.
    ''' </summary>
    Public Function Item_Description18_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T18 As Double

        Dim Item_Name, SQL_String As String

        Item_Description18_Total = ""

        SQL_String = "SELECT t18 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T18 = 0

        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T18 = TMP_T18 + CDbl(Recordset2.Fields(0).Value)
                End If
                Recordset2.MoveNext()
            End While
        End If

        Item_Description18_Total = NumberToWords.FormatAmount(TMP_T18, 2)

    End Function


    ''' <summary>
    ''' Totals column t19 for the voucher's type-1 rows. On return the shared recordset stays open
    ''' at EOF.
    ''' </summary>
    Public Function Item_Description19_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T19 As Double

        Dim Item_Name, SQL_String As String

        Item_Description19_Total = ""

        SQL_String = "SELECT t19 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T19 = 0

        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T19 = TMP_T19 + CDbl(Recordset2.Fields(0).Value)
                End If
                Recordset2.MoveNext()
            End While
        End If

        Item_Description19_Total = NumberToWords.FormatAmount(TMP_T19, 2)

    End Function


    ''' <summary>
    ''' Totals column t20, the last of the per-column sums in this group.
    ''' </summary>
    Public Function Item_Description20_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_T20 As Double

        Dim Item_Name, SQL_String As String

        Item_Description20_Total = ""

        SQL_String = "SELECT t20 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        ' Like the other totals, this replaces the contents of the shared Recordset2 for any later
        ' caller.
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_T20 = 0

        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then TMP_T20 = TMP_T20 + CDbl(Recordset2.Fields(0).Value)
                End If
                Recordset2.MoveNext()
            End While
        End If

        Item_Description20_Total = NumberToWords.FormatAmount(TMP_T20, 2)

    End Function


    ''' <summary>
    ''' Adds every T1 to T20 value of every matching row into one Double. For example, two rows
    ''' whose columns sum to 12 and 8 give 20. It adds the same values that per-column totals would,
    ''' but into a single running sum.
    ''' </summary>
    Public Function Item_Desccription_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMP_Total As Double

        Dim Item_Name, SQL_String As String

        Item_Desccription_Grand_Total = ""

        '-----------------select which column
        SQL_String = "SELECT T1,T2,T3,T4,T5,T6,T7,T8,T9,T10,T11,T12,T13,T14,T15,T16,T17,T18,T19,T20 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "

        ' The shared recordset is closed first, because Open on an already open ADO recordset
        ' raises an error.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQL_String, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Item_Name = ""
        TMP_Total = 0

        ' The same RecordCount guard as in the single-column totals applies. A count of zero or -1
        ' returns the formatted zero.
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF = True
                ' Columns are read by name, and each is checked on its own, so a NULL T1 does not
                ' stop T2 onward from being added. A row with T1=2, T2 NULL, T3 "abc" and T4=3
                ' contributes 5 before T5 is looked at.
                If Not IsDBNull(Recordset2.Fields("T1").Value) Then
                    If IsNumeric(Recordset2.Fields("T1").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T1").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T2").Value) Then
                    If IsNumeric(Recordset2.Fields("T2").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T2").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T3").Value) Then
                    If IsNumeric(Recordset2.Fields("T3").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T3").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T4").Value) Then
                    If IsNumeric(Recordset2.Fields("T4").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T4").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T5").Value) Then
                    If IsNumeric(Recordset2.Fields("T5").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T5").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T6").Value) Then
                    If IsNumeric(Recordset2.Fields("T6").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T6").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T7").Value) Then
                    If IsNumeric(Recordset2.Fields("T7").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T7").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T8").Value) Then
                    If IsNumeric(Recordset2.Fields("T8").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T8").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T9").Value) Then
                    If IsNumeric(Recordset2.Fields("T9").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T9").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T10").Value) Then
                    If IsNumeric(Recordset2.Fields("T10").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T10").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T11").Value) Then
                    If IsNumeric(Recordset2.Fields("T11").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T11").Value)
                End If

                ' Columns T12 to T20 follow with the same test. Their sums match the individual
                ' Item_Description totals apart from the order in which the Double additions
                ' happen.
                If Not IsDBNull(Recordset2.Fields("T12").Value) Then
                    If IsNumeric(Recordset2.Fields("T12").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T12").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T13").Value) Then
                    If IsNumeric(Recordset2.Fields("T13").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T13").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T14").Value) Then
                    If IsNumeric(Recordset2.Fields("T14").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T14").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T15").Value) Then
                    If IsNumeric(Recordset2.Fields("T15").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T15").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T16").Value) Then
                    If IsNumeric(Recordset2.Fields("T16").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T16").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T17").Value) Then
                    If IsNumeric(Recordset2.Fields("T17").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T17").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T18").Value) Then
                    If IsNumeric(Recordset2.Fields("T18").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T18").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T19").Value) Then
                    If IsNumeric(Recordset2.Fields("T19").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T19").Value)
                End If

                If Not IsDBNull(Recordset2.Fields("T20").Value) Then
                    If IsNumeric(Recordset2.Fields("T20").Value) Then TMP_Total = TMP_Total + CDbl(Recordset2.Fields("T20").Value)
                End If

                ' The cursor moves only after all twenty columns of the current row have been
                ' added, so each row is counted exactly once.
                Recordset2.MoveNext()

            End While
        End If

        ' The grand total is formatted once with the same FormatAmount call and precision argument
        ' as the per-column totals.
        Item_Desccription_Grand_Total = NumberToWords.FormatAmount(TMP_Total, 2)


    End Function



End Class
