' Fetches per-voucher terms text for printing: each public function here reads the NotesTerms
' column of table vchnotesterms for one voucher code and one serial number fixed in its own query,
' from 4 to 26, and returns it as a string. Every function uses the shared
' DatabaseHandles.Recordset2 and Connection2. It closes the recordset if it is open, reopens it
' with its own query and leaves it open on return, so the next call that uses it closes it again.
' Any other code still reading Recordset2 loses its rows when one of these runs. A missing row, a
' NULL value or text that is blank after trimming all come back as an empty string.
Partial Public Class PrintFuntions


#Region "Getting Voucher Terms 4 to 26"

    ''' <summary>
    ''' Returns the terms text stored under serial number 4 for voucher TMPVCHCODE, or an empty
    ''' string when there is no usable value.
    ''' </summary>
    Public Function Voucher_Terms_4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        ' The voucher code is joined in as a number, so for TMPVCHCODE = 1042 the finished query
        ' reads select  NotesTerms  from vchnotesterms where vchcode=1042 and srno= 4 order by
        ' srno.
        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 4 order by srno "

        ' State 1 is the ADO open state. Opening a recordset that is already open raises an error,
        ' so one left open by an earlier call must be closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Opens a dynamic cursor with optimistic locking over Connection2. The rows are only read
        ' here, never edited.
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        ' Resetting before the loop means that no rows, or only NULL values, leave the result
        ' empty.
        TMPTERMS = ""
        I = 1
        ' Rows are read only when RecordCount is positive. With zero, the loop is skipped and the
        ' empty default in NTV is returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' NULL values are skipped rather than converted, so a NULL row read after a filled
                ' one keeps the filled text. For example, rows "Net 30" then NULL give "Net 30".
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' Each non-NULL row overwrites the previous one, so when several rows match,
                    ' the last one read wins. They all share the same srno, so the order by clause
                    ' does not decide which row that is.
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Whitespace-only text such as three spaces gives Len(Trim(...)) = 0 and yields "".
        ' Non-blank text is returned as stored, including any leading or trailing spaces.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Same lookup as Voucher_Terms_4 but fixed to serial number 5. For voucher 7 the query filters
    ''' on vchcode=7 and srno= 5.
    ''' </summary>
    Public Function Voucher_Terms_5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 5 order by srno "

        ' Closing first matters because each function here leaves Recordset2 open after returning.
        ' Calling them in sequence for one voucher works only because each one closes what the
        ' previous one left open.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' A stored value of a single space counts as absent, so callers get "" and cannot tell a
        ' blank entry from a missing row.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Returns the serial number 6 text for the voucher, or "" when it finds no row, only NULLs, or
    ''' only blank text.
    ''' </summary>
    Public Function Voucher_Terms_6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 6 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        ' When the voucher has no srno 6 row, RecordCount is 0 and the empty NTV set at
        ' declaration is returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 7 variant. The returned string is the raw column value converted to String on
    ''' assignment, with no trimming applied to it.
    ''' </summary>
    Public Function Voucher_Terms_7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 7 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' TMPTERMS is a String, so a non-text value in NotesTerms would be converted
                    ' to its text form here.
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 8 variant. Like the others, it needs DatabaseHandles.Connection2 to be usable
    ''' at call time, because Open runs the query directly on it.
    ''' </summary>
    Public Function Voucher_Terms_8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 8 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' A stored value of "  Due on receipt" passes this check and is returned with its two
        ' leading spaces intact.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 9 variant. Nothing is cached, so every call runs a fresh query and reflects
    ''' the table as it stands at that moment.
    ''' </summary>
    Public Function Voucher_Terms_9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 9 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Only the trimmed length is tested. The trimmed text itself is discarded and the
        ' untrimmed TMPTERMS is what gets returned.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 11 variant. It takes the same voucher code argument as its neighbours and
    ''' differs only in the srno literal in the query.
    ''' </summary>
    Public Function Voucher_Terms_11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 11 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' When the voucher has rows "X" and then "Y" under srno 11, the loop first
                    ' stores "X" and then replaces it with "Y".
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 12 variant. For voucher 250 with rows NULL, "A", "B" read in that order, the
    ''' result is "B".
    ''' </summary>
    Public Function Voucher_Terms_12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 12 order by srno "

        ' Any caller that was stepping through Recordset2 when this runs finds it closed and
        ' reopened on the srno 12 rows instead.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 13 variant. A voucher code of 0 or a negative number is inserted as it stands,
    ''' for example vchcode=-5, and matches whatever rows carry that code.
    ''' </summary>
    Public Function Voucher_Terms_13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 13 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Blank text under srno 13 is reported the same way as no row at all.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 14 variant. The result is "" in three cases the caller cannot distinguish: no
    ''' row, only NULL values, or only blank text.
    ''' </summary>
    Public Function Voucher_Terms_14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 14 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' If the srno 14 row holds "Net 45", Len(Trim("Net 45")) is 6, so "Net 45" is returned.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 15 variant. As with the rest, an error raised by Close or Open reaches the
    ''' caller, because nothing here catches it.
    ''' </summary>
    Public Function Voucher_Terms_15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 15 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' The result depends only on the last non-NULL value read. An earlier non-blank row
        ' followed by a later blank one yields "".
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 16 variant. It reads one column, so Fields(0) is always NotesTerms for the
    ''' query built here.
    ''' </summary>
    Public Function Voucher_Terms_16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 16 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' TMPTERMS starts empty on every call, so nothing carries over from an earlier call for
        ' another voucher.
        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 17 variant. It returns the same kind of result as Voucher_Terms_4: the srno 17
    ''' text or "".
    ''' </summary>
    Public Function Voucher_Terms_17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 17 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Example: a NotesTerms value of a tab and a space trims to nothing, so the function
        ' returns "".
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 18 variant. When a voucher has both srno 17 and srno 18 rows, each is
    ''' reachable only through its own function, because the srno filter is fixed per function.
    ''' </summary>
    Public Function Voucher_Terms_18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 18 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' NTV stays "" unless this test passes, which makes "" the single value for "nothing to
        ' print".
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 19 variant. Rows for other vouchers never affect the result, because both
    ''' vchcode and srno are in the where clause.
    ''' </summary>
    Public Function Voucher_Terms_19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 19 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' A NULL under srno 19 leaves TMPTERMS at its reset value of "".
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 20 variant. It returns the untrimmed text when at least one non-whitespace
    ''' character is present.
    ''' </summary>
    Public Function Voucher_Terms_20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 20 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        ' With no rows for srno 20, the function skips straight to the blank check and returns "".
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 21 variant. It reopens Recordset2 and so must not be called while another
    ''' routine is looping over that recordset.
    ''' </summary>
    Public Function Voucher_Terms_21(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 21 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' A stored "  " (two spaces) trims to a length of 0, so the caller gets "".
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 22 variant. It builds its query with the same voucher code as the others, so a
    ''' printout that needs several serial numbers calls several of these functions one after
    ''' another.
    ''' </summary>
    Public Function Voucher_Terms_22(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 22 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' The assignment runs once per non-NULL row, so two filled srno 22 rows mean
                    ' the second replaces the first.
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 23 variant. A call costs one query round trip on Connection2 and returns at
    ''' most one string.
    ''' </summary>
    Public Function Voucher_Terms_23(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 23 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Text such as "See attached" passes this check unchanged and becomes the return value.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 24 variant. Its result follows the same rules as the rest: last non-NULL value
    ''' read, or "" when that is blank or absent.
    ''' </summary>
    Public Function Voucher_Terms_24(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 24 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        ' RecordCount gates the loop, so with zero srno 24 rows no field is ever read.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Serial number 25 variant. It closes whatever Recordset2 held from the previous call before
    ''' running its own query.
    ''' </summary>
    Public Function Voucher_Terms_25(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 25 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Only non-blank srno 25 text replaces the empty default held in NTV.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

    ''' <summary>
    ''' Last serial number in the series, 26. On return it leaves Recordset2 open on the srno 26
    ''' rows, so the next user of Recordset2 must close it before opening it again, as these
    ''' functions do.
    ''' </summary>
    Public Function Voucher_Terms_26(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim NTV As String = ""
        Dim I As Integer
        Dim SQLSTRING, TMPTERMS As String

        SQLSTRING = "select  NotesTerms "
        SQLSTRING += " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 26 order by srno "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        TMPTERMS = ""
        I = 1
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPTERMS = DatabaseHandles.Recordset2.Fields(0).Value
                End If
                I += 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' A result of "" here means srno 26 held nothing printable for this voucher.
        If Len(Trim(TMPTERMS)) > 0 Then
            NTV = TMPTERMS
        End If
        Return NTV
    End Function

#End Region
End Class
