' Looks up one text column (T1 to T20) of a single TRAN2 row for printing, keyed by a voucher code
' and a serial number, with TRANTYPE fixed at 1. Each function builds its own SELECT, closes the
' shared DatabaseHandles.CacheRecordset if it is open, reopens it on
' DatabaseHandles.CacheConnection and reads field 0 of the current row. All of them reuse that one
' recordset, so a call discards whatever another routine had open in it and leaves it open on its
' own query afterwards. No caller should be walking CacheRecordset while one of these runs. The
' _If_Any functions differ only in returning a {REMOVE_BLANK_ROW} marker when the row exists but
' the column is null.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Reads T15 with three possible results: an empty string when no row matches, the marker
    ''' {REMOVE_BLANK_ROW} when a row matches but T15 is null, and otherwise the stored value
    ''' converted to String, which may itself be an empty string.
    ''' </summary>
    Public Function Item_Desccription15_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        ' Default for the no-row case; it remains the result unless the record check below finds a
        ' row.
        Item_Desccription15_If_Any = ""

        ' Both keys are Longs, so they are concatenated unquoted as numbers, and a negative key
        ' simply appears with its minus sign. SRNO is written before VCHCODE even though the
        ' parameters arrive in the opposite order. For TMPVCHCODE=502 and TMPSRNO=3 the text is
        ' SELECT T15 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = 3 AND VCHCODE= 502 followed by a
        ' trailing space.
        SQLQUERY = "SELECT T15 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' ADO raises an error when Open is called on a recordset that is already open, so whatever
        ' result set a previous caller left here must be closed first and is lost.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        ' If the query fails, the error propagates out of the function unhandled, no result is
        ' returned and the recordset stays closed.
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        ' Only the row the recordset is positioned on right after Open is read; any further rows
        ' matching the same keys are ignored.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The null test has to come before the assignment, because converting DBNull to String
            ' raises an InvalidCastException.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The field value is converted implicitly from Object to String, which compiles
                ' only with Option Strict off.
                Item_Desccription15_If_Any = DatabaseHandles.CacheRecordset.Fields(0).Value
            Else
                ' A present row with a null column gets this marker instead of the empty default,
                ' so a caller can tell it apart from the no-row result.
                Item_Desccription15_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If


    End Function
    ''' <summary>
    ''' Same three-outcome lookup as the T15 version, reading column T16: empty string for no row,
    ''' {REMOVE_BLANK_ROW} for a null value, otherwise the stored text.
    ''' </summary>
    Public Function Item_Desccription16_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Desccription16_If_Any = ""

        ' With TMPVCHCODE=10 and TMPSRNO=1 this yields SELECT T16 FROM TRAN2 WHERE TRANTYPE=1 AND
        ' SRNO = 1 AND VCHCODE= 10 plus a trailing space.
        SQLQUERY = "SELECT T16 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' The shared recordset must be closed before it can be reopened; the previous contents are
        ' discarded.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Desccription16_If_Any = DatabaseHandles.CacheRecordset.Fields(0).Value
            Else
                ' The null case returns the marker rather than an empty string, keeping it
                ' distinct from a missing row.
                Item_Desccription16_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If


    End Function
    ''' <summary>
    ''' Three-outcome lookup of column T17 for the given voucher code and serial number, identical
    ''' in flow to the T15 version.
    ''' </summary>
    Public Function Item_Desccription17_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Desccription17_If_Any = ""

        ' Keys are inserted as bare numbers, for example SRNO = 7 AND VCHCODE= 1200 when TMPSRNO=7
        ' and TMPVCHCODE=1200.
        SQLQUERY = "SELECT T17 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' A non-null value is returned as stored, so an empty T17 string comes back as
                ' empty, not as the marker.
                Item_Desccription17_If_Any = DatabaseHandles.CacheRecordset.Fields(0).Value
            Else
                ' Only a database null reaches this branch; it signals that the row exists but has
                ' no T17 value.
                Item_Desccription17_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If


    End Function
    ''' <summary>
    ''' Three-outcome lookup of column T18: no row gives an empty string, a null T18 gives
    ''' {REMOVE_BLANK_ROW}, anything else is returned as text.
    ''' </summary>
    Public Function Item_Desccription18_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Desccription18_If_Any = ""

        SQLQUERY = "SELECT T18 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' Closing first avoids the error ADO raises when opening an already open recordset.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        ' When the query matches nothing, RecordCount is not positive and the empty default set
        ' above stays as the result.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Desccription18_If_Any = DatabaseHandles.CacheRecordset.Fields(0).Value
            Else
                Item_Desccription18_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If


    End Function
    ''' <summary>
    ''' Three-outcome lookup of column T19, following the same steps and shared-recordset rules as
    ''' the other _If_Any functions.
    ''' </summary>
    Public Function Item_Desccription19_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Desccription19_If_Any = ""

        ' For TMPVCHCODE=33 and TMPSRNO=2 the text reads SELECT T19 FROM TRAN2 WHERE TRANTYPE=1
        ' AND SRNO = 2 AND VCHCODE= 33 with a trailing space.
        SQLQUERY = "SELECT T19 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Desccription19_If_Any = DatabaseHandles.CacheRecordset.Fields(0).Value
            Else
                ' A null T19 on an existing row is reported with the marker, not with the empty
                ' default.
                Item_Desccription19_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If


    End Function
    ''' <summary>
    ''' Three-outcome lookup of column T20. The plain Item_DescriptionN functions here read only T1
    ''' to T19, so T20 is looked up only by this function.
    ''' </summary>
    Public Function Item_Desccription20_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Desccription20_If_Any = ""

        ' Only the column name T20 differs from the other lookups; filter and key order are the
        ' same.
        SQLQUERY = "SELECT T20 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Desccription20_If_Any = DatabaseHandles.CacheRecordset.Fields(0).Value
            Else
                ' Marker returned for an existing row whose T20 is null.
                Item_Desccription20_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If


    End Function
    ''' <summary>
    ''' Reads T1 with only two outcomes: the stored value when a row matches and T1 is non-null,
    ''' otherwise an empty string, so a missing row and a null column give the same result.
    ''' </summary>
    Public Function Item_Description1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description1 = ""

        ' With TMPVCHCODE=502 and TMPSRNO=1 this gives SELECT T1 FROM TRAN2 WHERE TRANTYPE=1 AND
        ' SRNO = 1 AND VCHCODE= 502 followed by a space.
        SQLQUERY = "SELECT T1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' The shared recordset has to be closed before reopening; any result set another routine
        ' left open is discarded.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        ' There is no marker branch here; a null T1 simply leaves the empty default in place.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T2: the stored text, or an empty string when there is no row or the
    ''' value is null.
    ''' </summary>
    Public Function Item_Description2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description2 = ""

        ' Only the column differs from the T1 lookup; for TMPSRNO=4 and TMPVCHCODE=90 the filter
        ' reads SRNO = 4 AND VCHCODE= 90.
        SQLQUERY = "SELECT T2 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description2 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T3 on the shared recordset, leaving it open on this query afterwards.
    ''' </summary>
    Public Function Item_Description3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description3 = ""

        SQLQUERY = "SELECT T3 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description3 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T4; an empty string result does not say whether the row was missing or
    ''' the column was null.
    ''' </summary>
    Public Function Item_Description4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description4 = ""

        SQLQUERY = "SELECT T4 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description4 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T5 for the given voucher code and serial number.
    ''' </summary>
    Public Function Item_Description5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description5 = ""

        SQLQUERY = "SELECT T5 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description5 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T6; a failing query raises out of the function, as in the other
    ''' lookups.
    ''' </summary>
    Public Function Item_Description6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description6 = ""

        SQLQUERY = "SELECT T6 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description6 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T7 using the same TRANTYPE=1 filter.
    ''' </summary>
    Public Function Item_Description7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description7 = ""

        SQLQUERY = "SELECT T7 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description7 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T8; if several rows match, only the first one's T8 is returned.
    ''' </summary>
    Public Function Item_Description8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description8 = ""

        SQLQUERY = "SELECT T8 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description8 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T9 on the shared recordset.
    ''' </summary>
    Public Function Item_Description9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description9 = ""

        SQLQUERY = "SELECT T9 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T10; for TMPVCHCODE=77 and TMPSRNO=5 the query selects T10 where SRNO
    ''' = 5 AND VCHCODE= 77.
    ''' </summary>
    Public Function Item_Description10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description10 = ""

        SQLQUERY = "SELECT T10 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description10 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T11.
    ''' </summary>
    Public Function Item_Description11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description11 = ""

        SQLQUERY = "SELECT T11 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description11 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T12.
    ''' </summary>
    Public Function Item_Description12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description12 = ""

        SQLQUERY = "SELECT T12 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description12 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T13.
    ''' </summary>
    Public Function Item_Description13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description13 = ""

        SQLQUERY = "SELECT T13 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description13 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Two-outcome lookup of T14.
    ''' </summary>
    Public Function Item_Description14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description14 = ""

        SQLQUERY = "SELECT T14 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description14 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads the same T15 column with the same keys as Item_Desccription15_If_Any, but turns the
    ''' null case into an empty string. The two results differ only when the row exists and T15 is
    ''' null.
    ''' </summary>
    Public Function Item_Description15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description15 = ""

        SQLQUERY = "SELECT T15 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description15 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' T16 counterpart of Item_Desccription16_If_Any without the {REMOVE_BLANK_ROW} marker; a null
    ''' becomes an empty string.
    ''' </summary>
    Public Function Item_Description16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description16 = ""

        SQLQUERY = "SELECT T16 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description16 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' T17 counterpart of Item_Desccription17_If_Any without the marker; no row and null both give
    ''' an empty string.
    ''' </summary>
    Public Function Item_Description17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description17 = ""

        SQLQUERY = "SELECT T17 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description17 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' T18 counterpart of Item_Desccription18_If_Any without the marker.
    ''' </summary>
    Public Function Item_Description18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description18 = ""

        SQLQUERY = "SELECT T18 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description18 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' T19 counterpart of Item_Desccription19_If_Any without the marker.
    ''' </summary>
    Public Function Item_Description19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLQUERY As String
        Dim TMPSTR2 As String

        Item_Description19 = ""

        SQLQUERY = "SELECT T19 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLQUERY, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPSTR2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description19 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

    End Function


End Class
