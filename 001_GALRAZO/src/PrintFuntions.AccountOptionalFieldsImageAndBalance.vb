' Looks up text for printing a voucher: optional-field values for the party and for individual
' line accounts, and formatted account balances. Each method builds a SQL string from the voucher
' code, and for line-level lookups the serial number. It runs that string on the shared
' DatabaseHandles.CacheRecordset over CacheConnection and reads only the first fields of the row
' the recordset is positioned on. Every method closes and reopens that one recordset, so a call
' discards whatever an earlier call left there, and callers must take each result before the next
' call. Optional-field codes pass through MasterOptFldCode2Name, and balances come from
' GetAccountBalance formatted by NumberToWords.FormatAmount, with an empty string when no usable
' row is found.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Voucher-level lookup: reads MASTER1 column t70 for the account code(s) stored in TRAN1.V1 of
    ''' voucher TMPVCHCODE. TMPSRNO is accepted but never used in the query. If the subquery yields
    ''' several codes, only the row the recordset is positioned on is read.
    ''' </summary>
    Public Function Party_Optional_Field20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim rsOptFld As String = ""
        ' The voucher code is a Long, so it is concatenated as a bare numeric literal; the
        ' subquery filters TRAN1 on VCHCODE alone, with no trantype or srno condition.
        Dim SQLSTR As String = "SELECT t70 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        ' State 1 is the ADO open state; opening an already open recordset raises an error, so any
        ' result left by a previous call is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' This sets the function-name value, but the Return below yields rsOptFld instead, which
        ' is also "" unless a non-null value is found.
        Party_Optional_Field20 = ""
        ' With no matching master row the body is skipped and the empty string is returned.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The stored value is a code, and MasterOptFldCode2Name turns it into the text
                ' that is returned.
                rsOptFld = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return rsOptFld
    End Function
    ''' <summary>
    ''' Line-level lookup: reads MASTER1.t51 for the account in TRAN2.mastercode1 of the row with
    ''' trantype=0 and the given srno within the voucher. Account_Optional_Field1 through 20 differ
    ''' only in the column, which is t(50+N): Field1 reads t51, Field9 reads t59 and Field20 reads
    ''' t70.
    ''' </summary>
    Public Function Account_Optional_Field1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' The result goes back through the function name, so this "" is what the caller gets when
        ' no row matches or the column is null.
        Account_Optional_Field1 = ""
        Dim rsOptFld As String
        ' Both numbers are inserted as literals. For example, VCHCODE 1205 and srno 3 give a
        ' subquery ending "srno=3 and VCHCODE=1205) ".
        Dim SQLSTR As String = "SELECT t51 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        ' This close must come before Open on every call, because the recordset is shared by all
        ' methods here and may still hold another method's result.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Only the current row's first field is read; a null column leaves the "" default in
            ' place.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field1 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Account_Optional_Field1 for the line at TMPSRNO, reading column t52.
    ''' </summary>
    Public Function Account_Optional_Field2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field2 = ""
        Dim rsOptFld As String
        ' The doubled space before VCHCODE makes no difference to the SQL text's meaning.
        Dim SQLSTR As String = "SELECT t52 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field2 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t53; an empty voucher or unknown srno gives "".
    ''' </summary>
    Public Function Account_Optional_Field3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field3 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t53 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field3 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t54.
    ''' </summary>
    Public Function Account_Optional_Field4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field4 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t54 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field4 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t55; only TRAN2 rows with trantype=0 can supply the account.
    ''' </summary>
    Public Function Account_Optional_Field5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field5 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t55 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field5 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t56.
    ''' </summary>
    Public Function Account_Optional_Field6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field6 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t56 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field6 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t57; the returned text is the name mapped from the stored
    ''' code, not the raw column value.
    ''' </summary>
    Public Function Account_Optional_Field7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field7 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t57 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field7 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t58.
    ''' </summary>
    Public Function Account_Optional_Field8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field8 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t58 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field8 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t59.
    ''' </summary>
    Public Function Account_Optional_Field9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field9 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t59 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field9 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t60; here the field number and column suffix differ by 50, so
    ''' Field10 maps to t60.
    ''' </summary>
    Public Function Account_Optional_Field10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field10 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t60 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t61.
    ''' </summary>
    Public Function Account_Optional_Field11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field11 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t61 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field11 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t62.
    ''' </summary>
    Public Function Account_Optional_Field12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field12 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t62 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field12 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t63.
    ''' </summary>
    Public Function Account_Optional_Field13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field13 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t63 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field13 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t64.
    ''' </summary>
    Public Function Account_Optional_Field14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field14 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t64 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field14 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t65.
    ''' </summary>
    Public Function Account_Optional_Field15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field15 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t65 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field15 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t66.
    ''' </summary>
    Public Function Account_Optional_Field16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field16 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t66 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field16 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t67.
    ''' </summary>
    Public Function Account_Optional_Field17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field17 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t67 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field17 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t68.
    ''' </summary>
    Public Function Account_Optional_Field18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field18 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t68 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field18 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same line-level lookup, column t69.
    ''' </summary>
    Public Function Account_Optional_Field19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field19 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t69 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field19 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Reads t70, the same column as Party_Optional_Field20, but takes the account from
    ''' TRAN2.mastercode1 of the given line rather than from TRAN1.V1. The two can therefore return
    ''' different names for the same voucher.
    ''' </summary>
    Public Function Account_Optional_Field20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field20 = ""
        Dim rsOptFld As String
        Dim SQLSTR As String = "SELECT t70 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsOptFld = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Because the recordset stays open after this returns, the next method to run closes
            ' it before opening its own query.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then Account_Optional_Field20 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Both arguments are ignored and no database access happens; every call returns the same fixed
    ''' text.
    ''' </summary>
    Public Function Party_Image(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Image = "PENDING******"
    End Function
    ''' <summary>
    ''' Like Party_Image, it returns that fixed text on every call regardless of voucher or line.
    ''' </summary>
    Public Function Account_Image(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Image = "PENDING******"
    End Function
    ''' <summary>
    ''' Finds the voucher's party in TRAN1.V1 and passes that code and the voucher's dated value to
    ''' GetAccountBalance with 0 as the third argument. The sign of the result selects a Dr or Cr
    ''' suffix. TMPSRNO is not used.
    ''' </summary>
    Public Function Party_Balance(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Tmpvar As Double
        Dim SQLSTR As String
        Party_Balance = ""
        ' The NOT IN subquery drops any V1 whose MASTER1 row has parentgrp 111. If several TRAN1
        ' rows remain, the one the recordset is positioned on is used.
        SQLSTR = "SELECT  V1,dated FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & " and v1 not in ( select code from master1 where parentgrp = 111) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' No remaining row leaves the result as "".
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The branch runs when at least one of V1 and dated is non-null, and both values are
            ' then passed on exactly as read.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Or Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                Tmpvar = GetAccountBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, 0)
                ' A negative balance is shown as its absolute value with " Dr.", while zero or
                ' positive gets " Cr.". For example, -1500.5 becomes FormatAmount(1500.5, 2)
                ' followed by " Dr.", and 0 gives the formatted zero followed by " Cr.".
                If Tmpvar < 0 Then
                    Party_Balance = NumberToWords.FormatAmount(Tmpvar * -1, 2) & " Dr."
                Else
                    Party_Balance = NumberToWords.FormatAmount(Tmpvar, 2) & " Cr."
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Balance of one line's account. The TRAN2 row with trantype=0 at TMPSRNO in the voucher
    ''' supplies mastercode1 and dated for GetAccountBalance, called with third argument 0 as in
    ''' Party_Balance.
    ''' </summary>
    Public Function Account_Balance(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Tmpvar As Double
        Dim SQLSTR As String
        'BY TRAN2
        Account_Balance = ""
        ' Unlike Party_Balance there is no parentgrp filter; the srno condition narrows the query
        ' to the chosen line.
        SQLSTR = "SELECT mastercode1,dated FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' As in Party_Balance, one non-null field is enough to proceed, and the two values are
            ' passed on as read.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Or Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                Tmpvar = GetAccountBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, 0)
                ' Same sign rule as Party_Balance, but the text is wrapped in parentheses with a
                ' "Cur. Balance." prefix and no period after Dr or Cr. For example, 250 gives
                ' "(Cur. Balance. " plus FormatAmount(250, 2) plus " Cr)", and -80 gives the
                ' formatted 80 followed by " Dr)".
                If Tmpvar < 0 Then
                    Account_Balance = "(Cur. Balance. " & NumberToWords.FormatAmount(Tmpvar * -1, 2) & " Dr)"
                Else
                    Account_Balance = "(Cur. Balance. " & NumberToWords.FormatAmount(Tmpvar, 2) & " Cr)"
                End If
            End If
        End If
    End Function
End Class
