' Looks up text for a voucher, given its VCHCODE, for printing: the captions of optional fields 10
' to 20, the value of an optional field (either stored directly or resolved to a master name), and
' the voucher's narration. Every lookup starts from tran1. Some read the narration straight from
' it, and others fetch the voucher's seriescode, which then selects masteroptional rows by srno.
' All functions reuse the shared DatabaseHandles.Recordset2 on DatabaseHandles.Connection2,
' closing it if it is open before each query and leaving it open afterwards, so a call here
' discards whatever another caller had in that recordset. When a query finds no row, the function
' returns a single space rather than an empty string.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the caption of optional field 10 for the voucher's series. tran1 maps VCHCODE to
    ''' seriescode, and the first masteroptional row with that Mastercode and srno supplies the
    ''' caption. The srno is fixed at 10 in the second query, so this function always reads the
    ''' tenth slot.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        ' A fresh client-side recordset is created on each call; with a client cursor ADO reports
        ' the true RecordCount, which the > 0 test below depends on.
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        ' A single space, not an empty string, is the result whenever the series or its caption
        ' row is not found, or the caption is null.
        TMPData = " "
        ' VCHCODE is concatenated straight into the SQL text; as a Long it renders as digits, so
        ' 1001 gives WHERE VCHCODE = 1001.
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        ' Recordset2 is shared across the class, so any earlier result held in it is closed before
        ' reuse; opening an already open ADO recordset raises an error.
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' No tran1 row for the voucher skips the caption lookup entirely; if several rows match,
        ' only the current first row's seriescode is used.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The seriescode value is spliced in without quotes, so it must read as a literal the
            ' database accepts unquoted; for seriescode 5 the text becomes Mastercode = 5 and srno
            ' = 10.
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 10 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                ' A null caption keeps the single-space default instead of assigning DBNull to the
                ' String.
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            ' TMPRS is closed here, but Recordset2 stays open on the tran1 row until the next
            ' function in this class closes it.
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name10 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 11, following the same tran1-then-masteroptional path as field 10
    ''' with srno fixed at 11 in the second query.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' For a voucher whose tran1 seriescode is 7, this asks masteroptional for Mastercode =
            ' 7 and srno = 11.
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 11 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name11 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 12; it differs from the other caption functions only in the srno
    ''' literal, so a change to the lookup must be copied to every sibling to keep them consistent.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 12 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name12 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 13, read with srno = 13; a voucher with no tran1 row returns a
    ''' single space without querying masteroptional.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 13 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name13 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 14, read with srno = 14; the function name and the srno literal
    ''' must stay in step, since nothing else ties this function to slot 14.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 14 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name14 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 15, read with srno = 15 from the first matching masteroptional row
    ''' for the voucher's series.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 15 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name15 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 16 (srno = 16); like its siblings, it reopens Recordset2 and
    ''' leaves it open on the tran1 row when it returns.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 16 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name16 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 17 (srno = 17); a null caption column yields a single space, the
    ''' same as a missing row.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 17 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name17 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 18 (srno = 18); each call runs two queries, one against tran1 and
    ''' one against masteroptional.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 18 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name18 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 19 (srno = 19); callers printing several captions for one voucher
    ''' repeat the tran1 lookup on every call.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 19 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name19 = TMPData
    End Function

    ''' <summary>
    ''' Caption of optional field 20 (srno = 20), the highest slot with its own caption function
    ''' here.
    ''' </summary>
    Public Function Voucher_Optional_Field_Name20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        TMPRS = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno = 20 "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields(0).Value) Then TMPData = TMPRS.Fields(0).Value
            End If
            TMPRS.Close()
        End If
        Voucher_Optional_Field_Name20 = TMPData
    End Function

    ''' <summary>
    ''' Returns the value of optional field TMPSRNO for the voucher, read according to
    ''' masteroptional.maintaindata for the voucher's series. When maintaindata is -1, column
    ''' OP&lt;srno&gt; of VCHOTHERINFO is treated as a master1 code and the matching master1 name is
    ''' returned. When it is 0, the OP&lt;srno&gt; value itself is returned. Any other value, or any
    ''' missing row, leaves the single-space default.
    ''' </summary>
    Public Function Vch_Opt_Field(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        ' TMPRS holds the masteroptional setting and TMPRS1 the value query, so the setting stays
        ' readable while the second query runs.
        Dim TMPRS1 As ADODB.Recordset
        Dim TMPSQL1 As String
        Dim TMPSQL2 As String
        TMPRS = New ADODB.Recordset
        TMPRS1 = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPRS1.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Unlike the caption functions, srno comes from TMPSRNO; for example, series 5 and
            ' srno 3 ask for maintaindata where Mastercode = 5 and srno = 3.
            TMPDataFinal = "SELECT maintaindata FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno =  " & TMPSRNO & " "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                ' maintaindata decides how the OP column is read; -1 sends it through master1, so
                ' the returned text is a name rather than a code.
                If TMPRS.Fields(0).Value = -1 Then
                    ' The OP column name is built from TMPSRNO, so srno 3 reads column OP3;
                    ' TMPSRNO must name an existing OPn column in VCHOTHERINFO or the query fails.
                    ' The subquery also has to yield at most one row for the = comparison.
                    TMPSQL1 = "select name from master1 where code = (SELECT OP" & TMPSRNO & " FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ") "
                    If TMPRS1.State = ObjectStateEnum.adStateOpen Then TMPRS1.Close()
                    TMPRS1.Open(TMPSQL1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                    If TMPRS1.RecordCount > 0 Then
                        ' If no master1 row matches the code, including when the voucher has no
                        ' VCHOTHERINFO row, the single-space default is kept.
                        TMPData = TMPRS1.Fields(0).Value
                    End If
                ElseIf TMPRS.RecordCount > 0 Then
                    ' Only 0 returns the raw OP value; maintaindata values other than -1 and 0
                    ' fall through and return a single space.
                    If TMPRS.Fields(0).Value = 0 Then
                        TMPSQL2 = "SELECT OP" & TMPSRNO & " FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & " "
                        If TMPRS1.State = ObjectStateEnum.adStateOpen Then TMPRS1.Close()
                        TMPRS1.Open(TMPSQL2, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                        If TMPRS1.RecordCount > 0 Then
                            ' The raw OP value is converted to String on assignment; a null value
                            ' keeps the default.
                            If Not IsDBNull(TMPRS1.Fields(0).Value) Then TMPData = TMPRS1.Fields(0).Value
                        End If
                    End If
                End If
            End If
        End If
        ' Both local recordsets are closed on every path that reaches here, while Recordset2
        ' remains open on the tran1 row.
        If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
        If TMPRS1.State = ObjectStateEnum.adStateOpen Then TMPRS1.Close()
        Vch_Opt_Field = TMPData
    End Function

    ''' <summary>
    ''' Performs the same lookup as Vch_Opt_Field, written with a plain Else. maintaindata -1 yields
    ''' the master1 name for the code stored in VCHOTHERINFO column OP&lt;srno&gt;, 0 yields that
    ''' column's own value, and anything else a single space. For example, with srno 2 and
    ''' maintaindata 0, the result is VCHOTHERINFO.OP2 for the voucher.
    ''' </summary>
    Public Function Voucher_Optional_Field(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPSQL As String
        Dim TMPData As String
        Dim TMPDataFinal As String
        Dim TMPRS1 As ADODB.Recordset
        Dim TMPSQL1 As String
        Dim TMPSQL2 As String
        TMPRS = New ADODB.Recordset
        TMPRS1 = New ADODB.Recordset
        TMPRS.CursorLocation = CursorLocationEnum.adUseClient
        TMPRS1.CursorLocation = CursorLocationEnum.adUseClient
        TMPData = " "
        TMPSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPDataFinal = "SELECT maintaindata FROM masteroptional WHERE Mastercode = " & DatabaseHandles.Recordset2.Fields(0).Value & " and  srno =  " & TMPSRNO & " "
            If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
            TMPRS.Open(TMPDataFinal, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If TMPRS.RecordCount > 0 Then
                If TMPRS.Fields(0).Value = -1 Then
                    TMPSQL1 = "select name from master1 where code = (SELECT OP" & TMPSRNO & " FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ") "
                    If TMPRS1.State = ObjectStateEnum.adStateOpen Then TMPRS1.Close()
                    TMPRS1.Open(TMPSQL1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                    If TMPRS1.RecordCount > 0 Then
                        TMPData = TMPRS1.Fields(0).Value
                    End If
                Else
                    ' This is the only test between the Else and the raw-value query, so a
                    ' maintaindata such as 1 or 2 returns a single space.
                    If TMPRS.Fields(0).Value = 0 Then
                        TMPSQL2 = "SELECT OP" & TMPSRNO & " FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & " "
                        If TMPRS1.State = ObjectStateEnum.adStateOpen Then TMPRS1.Close()
                        TMPRS1.Open(TMPSQL2, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                        If TMPRS1.RecordCount > 0 Then
                            If Not IsDBNull(TMPRS1.Fields(0).Value) Then TMPData = TMPRS1.Fields(0).Value
                        End If
                    End If
                End If
            End If
        End If
        ' Closing both recordsets here rather than in each branch also covers paths where TMPRS1
        ' was never opened; the State checks make those closes no-ops.
        If TMPRS.State = ObjectStateEnum.adStateOpen Then TMPRS.Close()
        If TMPRS1.State = ObjectStateEnum.adStateOpen Then TMPRS1.Close()
        Voucher_Optional_Field = TMPData
    End Function

    ''' <summary>
    ''' Returns the voucher's two narration columns from tran1 as one string. The query joins
    ''' Narration1, an empty literal and Narration2 with &amp;, so no separator appears between
    ''' them; 'Paid' and 'cash' would come back as 'Paidcash'.
    ''' </summary>
    Function Narration(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPDATA As String
        Dim TMPSQL As String
        TMPDATA = " "
        ' Unlike the optional-field functions, no seriescode step is needed, because the narration
        ' sits on the tran1 row itself.
        TMPSQL = "SELECT Narration1 & '' & Narration2 FROM Tran1 WHERE VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' If the database returns null for the joined column, the default space is kept.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TMPDATA = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Narration = TMPDATA
    End Function

    ''' <summary>
    ''' Returns only Narration1 for the voucher, with a single space when the tran1 row is missing
    ''' or the column is null.
    ''' </summary>
    Function Narration1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPDATA As String
        Dim TMPSQL As String
        TMPDATA = " "
        TMPSQL = "SELECT Narration1 FROM Tran1 WHERE VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TMPDATA = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Narration1 = TMPDATA
    End Function

    ''' <summary>
    ''' Returns only Narration2; it runs the same single query as Narration1 with the column name
    ''' changed, so printing both takes two round trips to tran1.
    ''' </summary>
    Function Narration2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPDATA As String
        Dim TMPSQL As String
        TMPDATA = " "
        TMPSQL = "SELECT Narration2 FROM Tran1 WHERE VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TMPDATA = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Narration2 = TMPDATA
    End Function

End Class
