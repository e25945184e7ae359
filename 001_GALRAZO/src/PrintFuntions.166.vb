Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns the notes or terms text stored at serial number 27 of the voucher. The serial is
    ''' fixed in the query and TMPSRNO does not change it. No row, a null, or text of only spaces
    ''' gives "".
    ''' </summary>
    Public Function Voucher_Terms_27(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 27 order by srno "
        ' State 1 means open. The shared cache recordset is closed before reopening, which
        ' discards whatever query another caller left on it.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                ' With several rows, the last non-null value wins, and a null row keeps the value
                ' read before it.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Text that is empty or only spaces gives "". Otherwise the value is returned untrimmed.
        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_27 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 28.
    ''' </summary>
    Public Function Voucher_Terms_28(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 28 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_28 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 29.
    ''' </summary>
    Public Function Voucher_Terms_29(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 29 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_29 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 30.
    ''' </summary>
    Public Function Voucher_Terms_30(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 30 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_30 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 31.
    ''' </summary>
    Public Function Voucher_Terms_31(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 31 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_31 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 32.
    ''' </summary>
    Public Function Voucher_Terms_32(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 32 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_32 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 33.
    ''' </summary>
    Public Function Voucher_Terms_33(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 33 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_33 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 34.
    ''' </summary>
    Public Function Voucher_Terms_34(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 34 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_34 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 35.
    ''' </summary>
    Public Function Voucher_Terms_35(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 35 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_35 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 36.
    ''' </summary>
    Public Function Voucher_Terms_36(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 36 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_36 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 37.
    ''' </summary>
    Public Function Voucher_Terms_37(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 37 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_37 = retv
    End Function
    ''' <summary>
    ''' Same as Voucher_Terms_27, for serial number 38.
    ''' </summary>
    Public Function Voucher_Terms_38(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 38 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_38 = retv
    End Function
    ''' <summary>
    ''' Maps the instrument code in column v4 of the given voucher row to a short label. Codes
    ''' outside 1 to 8, a null, or a missing row all give "--N.A.--".
    ''' </summary>
    Public Function Instrument_Name(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim retv As String = ""
        Dim rstInst As Integer
        Dim qry As String
        qry = "select v4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(qry, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstInst = 0
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The value is stored in an Integer, so a non-numeric value in v4 throws here.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstInst = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        retv = "--N.A.--"
        If rstInst = 1 Then retv = "RTGS"
        If rstInst = 2 Then retv = "NEFT"
        If rstInst = 3 Then retv = "CHQ"
        If rstInst = 4 Then retv = "P.O."
        If rstInst = 5 Then retv = "D.D."
        If rstInst = 6 Then retv = "ECS"
        If rstInst = 7 Then retv = "A2A"
        If rstInst = 8 Then retv = "Other"

        Instrument_Name = retv
    End Function
    ''' <summary>
    ''' Returns column T2 of the given voucher row as the instrument number. A missing row or a null
    ''' gives "".
    ''' </summary>
    Public Function Instrument_Number(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim retv As String = "" 'T2
        Dim rstInst As String
        Dim qry As String
        qry = "select T2 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(qry, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstInst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If

        Instrument_Number = retv
    End Function

    ''' <summary>
    ''' Name of the account on the lowest-srno row of the voucher with trantype 0 and a positive v8.
    ''' It returns "" when no row qualifies. Rows with v8 equal to 0 match neither the CR nor the DR
    ''' lookups.
    ''' </summary>
    Public Function CR_Account_Name_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        ' TOP 1 inside the IN limits the subquery to one code, so at most one MASTER1 row comes
        ' back.
        Dim tq2 As String = "SELECT NAME  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8>0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        CR_Account_Name_First = retv
    End Function
    ''' <summary>
    ''' Alias of the same first positive-v8 account chosen by CR_Account_Name_First, or "" when none
    ''' qualifies or the alias is null.
    ''' </summary>
    Public Function CR_Account_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT Alias  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8>0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        CR_Account_Alias_First = retv
    End Function
    ''' <summary>
    ''' Print name of the same first positive-v8 account chosen by CR_Account_Name_First, or "" when
    ''' none qualifies or the print name is null.
    ''' </summary>
    Public Function CR_Account_PrintName_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT PrintName  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8>0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        CR_Account_PrintName_First = retv
    End Function

    ''' <summary>
    ''' Name of the account on the lowest-srno row of the voucher with trantype 0 and a negative v8.
    ''' It returns "" when no row qualifies.
    ''' </summary>
    Public Function DR_Account_Name_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT NAME  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8<0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        DR_Account_Name_First = retv
    End Function
    ''' <summary>
    ''' Alias of the same first negative-v8 account chosen by DR_Account_Name_First, or "" when none
    ''' qualifies or the alias is null.
    ''' </summary>
    Public Function DR_Account_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT Alias  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8<0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        DR_Account_Alias_First = retv
    End Function
    ''' <summary>
    ''' Print name of the same first negative-v8 account chosen by DR_Account_Name_First, or "" when
    ''' none qualifies or the print name is null.
    ''' </summary>
    Public Function DR_Account_PrintName_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT PrintName  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8<0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        DR_Account_PrintName_First = retv
    End Function

    ''' <summary>
    ''' Always returns "", whatever the arguments.
    ''' </summary>
    Public Function Custom_Info(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""

        Custom_Info = retv
    End Function

End Class

Public Class RecalculateBalance
    Dim sl As String = ""

    ''' <summary>
    ''' Looks up the Nepali date stored for a Gregorian date. It returns "" when the table has no
    ''' row for it.
    ''' </summary>
    Public Function GetNepaliDate(ByVal dated As DateTime) As String
        Dim date1 As String = ""
        ' The # marks make the value a date literal. Its text comes from the current culture's
        ' date format, so a match depends on the database reading that format the same way.
        Dim sql As String = "select NepaliDate from Nepalidate where Romandate = #" & dated & "#"

        Dim rs As ADODB.Recordset = AppContext.QueryExecutor2.RunNepaliSqlQueryReturn(sql)
        If rs.RecordCount > 0 Then
            date1 = rs.Fields("NepaliDate").Value
        End If
        GetNepaliDate = date1
    End Function
    ''' <summary>
    ''' Runs a read-only, forward-only query. DB 0 uses the company connection and any other value
    ''' uses Connection2.
    ''' </summary>
    Public Function RunSqlQueryReturn(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ErrorSub
        Dim rs As ADODB.Recordset

        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount hold the real row count, which callers test
        ' before reading fields.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Logging happens before Open, so a query that fails is still written to the testing log.
        If SqlFormatter.IsActive = True Then
            SqlFormatter.WriteTestingLog(SQLQuery)
        End If
        If DB = 0 Then
            rs.Open(SQLQuery, Database.CompanyConnection, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        Else
            rs.Open(SQLQuery, Database.Connection2, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        End If
        ' This is reached only when Open succeeds.
        RunSqlQueryReturn = rs
RunSqlQuery_ExitSub:
        Exit Function
' Any error skips the assignment above, so the caller receives Nothing with no message and must
' check for it before touching RecordCount.
ErrorSub:
        GoTo RunSqlQuery_ExitSub
    End Function
    ''' <summary>
    ''' Converts a Nepali date string in day, month, year order into the Gregorian date stored in
    ''' the Nepalidate table, returned as text.
    ''' </summary>
    Public Function SetNepaliDate_2_RomanDate(ByVal NepaliDate As String) As String
        Dim nepd As Long
        Dim nepm As Long
        Dim nepy As Long
        Dim romrtn As String
        Dim nepdt As String
        Dim splerr As String()
        Dim rs As New ADODB.Recordset

        ' The two added slashes make sure the split gives at least three parts, so index 2 always
        ' exists. For "15/04" the parts are "15", "04", "", "", and CLng of the empty year part
        ' still throws.
        nepdt = NepaliDate & "//"
        'DD/MM/YYYY
        splerr = nepdt.Split(New Char() {"."c, "/"c, "-"c, " "c})
        ' Any of dot, slash, dash or space separates the parts. For example, "15.04.2080" gives
        ' day 15, month 4, year 2080. Two separators in a row leave an empty part, which either
        ' fails the conversion or moves the fields out of place.
        nepy = CLng(splerr(2))
        nepm = CLng(splerr(1))
        nepd = CLng(splerr(0))
        ' Taking the latest RomanDate whose NepaliDay is at or below the given day means a day
        ' past the month's end resolves to the last day stored for that month. For example, day 32
        ' in a month stored up to day 30 gives day 30's date.
        Dim sstr As String = "SELECT top 1 RomanDate FROM Nepalidate where NepaliDay <= " & nepd & " and NepaliMonth = " & nepm & " and NepaliYear = " & nepy & "  order by Romandate desc  "
        rs = AppContext.QueryExecutor2.RunNepaliSqlQueryReturn(sstr)
        If rs.RecordCount > 0 Then
            ' The stored date becomes text through the current culture's date format.
            romrtn = rs.Fields("RomanDate").Value
        Else
            ' When no row matches (unknown month or year, or a day below the first stored day),
            ' the input text comes back unchanged, so the result is text either way.
            romrtn = NepaliDate
        End If
        SetNepaliDate_2_RomanDate = romrtn
    End Function

End Class
