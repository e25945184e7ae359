' Supplies the text values that voucher printing fills in, each function taking a voucher code and
' looking up one value for it. Terms 27 to 38 each read one numbered entry from vchnotesterms. The
' instrument functions read one tran2 row picked by voucher code and serial number, and the CR and
' DR functions resolve an account in master1 through the voucher's first qualifying tran2 line.
' Every lookup builds its SQL by joining the numeric codes into the text and runs it on the shared
' DatabaseHandles.CacheRecordset over CacheConnection. Because that recordset is shared, each call
' closes whatever it holds before reopening, so calls must run one after another, and any earlier
' result on it is gone once the next function starts. When no row or only a null value is found, a
' function returns an empty string or a fixed placeholder.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns the voucher's note or term stored under serial number 27 in vchnotesterms, or an
    ''' empty string when there is none or it is blank.
    ''' </summary>
    Public Function Voucher_Terms_27(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        ' The voucher code and the serial number 27 are written straight into the SQL text, so a
        ' voucher code of 1050 gives the filter vchcode=1050 and srno= 27; every matched row has
        ' the same srno, so the order by clause does not fix which matching row comes last.
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 27 order by srno "
        ' State 1 means the shared recordset is still open from an earlier lookup; opening an ADO
        ' recordset that is already open raises an error, so it is closed first, which also
        ' discards what the previous call left on it.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rstVchTerms = ""
        ii = 1
        ' Rows are only walked when the recordset reports a positive count; otherwise rstVchTerms
        ' stays empty and the function returns an empty string.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                ' Each non-null value overwrites the previous one, so if several rows match, the
                ' last one read wins, while a null NotesTerms leaves the earlier value in place.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Text made only of spaces counts as empty and yields an empty string, but a value with
        ' real content is returned as stored, surrounding spaces included.
        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_27 = retv
    End Function
    ''' <summary>
    ''' Same lookup as Voucher_Terms_27 for serial number 28, with the same last-row-wins loop and
    ''' blank check.
    ''' </summary>
    Public Function Voucher_Terms_28(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        ' The serial number 28 fixed in this string is what separates this function from its
        ' neighbours; the rest of the body is the shared pattern.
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
    ''' Same lookup as Voucher_Terms_27 for serial number 29, returning an empty string when the
    ''' entry is missing, null or blank.
    ''' </summary>
    Public Function Voucher_Terms_29(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 29 order by srno "
        ' Closing before opening keeps this call from failing when a previous lookup left the
        ' shared recordset open.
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
    ''' Same lookup as Voucher_Terms_27 for serial number 30.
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
        ' A voucher without an entry at serial number 30 skips the loop and returns an empty
        ' string.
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
    ''' Same lookup as Voucher_Terms_27 for serial number 31.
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
                ' A later non-null row replaces an earlier one, so the last matching value read is
                ' returned.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_31 = retv
    End Function
    ''' <summary>
    ''' Same lookup as Voucher_Terms_27 for serial number 32.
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

        ' Only the blank test trims; the returned string keeps its original spacing.
        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_32 = retv
    End Function
    ''' <summary>
    ''' Same lookup as Voucher_Terms_27 for serial number 33.
    ''' </summary>
    Public Function Voucher_Terms_33(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        ' Only the vchcode value varies between calls; the serial number is part of the fixed
        ' text.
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
    ''' Same lookup as Voucher_Terms_27 for serial number 34.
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
                ' Null values are skipped rather than turned into text, so a null entry gives an
                ' empty result.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstVchTerms = DatabaseHandles.CacheRecordset.Fields(0).Value
                ii = ii + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_34 = retv
    End Function
    ''' <summary>
    ''' Same lookup as Voucher_Terms_27 for serial number 35.
    ''' </summary>
    Public Function Voucher_Terms_35(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ii As Integer
        Dim rstVchTerms As String
        Dim tq1 As String
        Dim retv As String = ""
        tq1 = "select  NotesTerms "
        tq1 = tq1 & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno= 35 order by srno "
        ' The recordset is shared with every other function here, so this close also ends any
        ' result a caller was still reading.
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
    ''' Same lookup as Voucher_Terms_27 for serial number 36.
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

        ' A value of three spaces, for example, has trimmed length 0 and gives an empty string.
        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_36 = retv
    End Function
    ''' <summary>
    ''' Same lookup as Voucher_Terms_27 for serial number 37.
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
        ' Without a positive count the loop is skipped and the empty default is returned.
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
    ''' Same lookup as Voucher_Terms_27 for serial number 38, the last numbered terms function.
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

        ' Entries that are missing, null or blank all come back as an empty string, so a caller
        ' cannot tell these cases apart.
        If Len(Trim(rstVchTerms)) > 0 Then retv = rstVchTerms
        Voucher_Terms_38 = retv
    End Function
    ''' <summary>
    ''' Turns the numeric instrument code in column v4 of the tran2 row for this voucher and serial
    ''' number into a short payment instrument label.
    ''' </summary>
    Public Function Instrument_Name(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim retv As String = ""
        Dim rstInst As Integer
        Dim qry As String
        ' Unlike the terms lookups, the serial number here comes from the SrNo argument, so the
        ' caller chooses which tran2 line is read.
        qry = "select v4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(qry, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Zero is kept when no row comes back or v4 is null, and zero matches none of the codes
        ' below, so it ends in the placeholder.
        rstInst = 0
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Only the first returned row is read, and its value is converted to Integer as it is
            ' assigned.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then rstInst = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        ' Any code outside 1 to 8, including the zero default, keeps this placeholder; for example
        ' v4 = 3 fails every test but the third and gives "CHQ", while v4 = 9 gives "--N.A.--".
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
    ''' Returns the text in column T2 of the tran2 row for this voucher and serial number, or an
    ''' empty string when there is no row or the value is null.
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
            ' Only the first row is read, and its value is returned as stored, with no trimming or
            ' placeholder.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If

        Instrument_Number = retv
    End Function

    ''' <summary>
    ''' Returns the master1 Name of the credit-side account, taken from the voucher's first tran2
    ''' line with trantype 0 and a positive v8.
    ''' </summary>
    Public Function CR_Account_Name_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT NAME  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8>0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' An empty string comes back when the voucher has no such line, the account code is
            ' not found in master1, or Name is null.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        CR_Account_Name_First = retv
    End Function
    ''' <summary>
    ''' Picks the same credit-side account as CR_Account_Name_First and returns its Alias column
    ''' instead.
    ''' </summary>
    Public Function CR_Account_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT Alias  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8>0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A null Alias gives an empty string, the same result as when no account is found.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        CR_Account_Alias_First = retv
    End Function
    ''' <summary>
    ''' Picks the same credit-side account as CR_Account_Name_First and returns its PrintName
    ''' column.
    ''' </summary>
    Public Function CR_Account_PrintName_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT PrintName  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8>0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Only the first returned row is read.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        CR_Account_PrintName_First = retv
    End Function

    ''' <summary>
    ''' Debit-side counterpart of CR_Account_Name_First: the query differs only by v8&lt;0, so the
    ''' first trantype 0 line with a negative v8 supplies the account.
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
    ''' Picks the same debit-side account as DR_Account_Name_First and returns its Alias column.
    ''' </summary>
    Public Function DR_Account_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        ' Only the selected column differs from DR_Account_Name_First, so the two always describe
        ' the same account.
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
    ''' Picks the same debit-side account as DR_Account_Name_First and returns its PrintName column.
    ''' </summary>
    Public Function DR_Account_PrintName_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""
        Dim rst As String
        Dim tq2 As String = "SELECT PrintName  FROM MASTER1 WHERE CODE IN (SELECT top 1 mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and v8<0 order by srno asc) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tq2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' No such line, no match in master1, or a null PrintName all give an empty string.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then retv = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        DR_Account_PrintName_First = retv
    End Function

    ''' <summary>
    ''' Always returns an empty string without querying the database or touching the shared
    ''' recordset, so calling it does not disturb a result another function left open.
    ''' </summary>
    Public Function Custom_Info(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retv As String = ""

        Custom_Info = retv
    End Function

End Class
