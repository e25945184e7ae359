' Looks up, for one voucher, the contact details and commission figures of up to three salesmen
' and returns each as a string for printing. Every function builds one SQL statement from the
' voucher code, reopens the shared DatabaseHandles.CacheRecordset on
' DatabaseHandles.CacheConnection, and returns the first field of the first row. The result is an
' empty string when there is no row or the field is NULL. Contact functions follow a salesman code
' held in a TRAN1 column (v7, v14 or v19 for salesmen 1, 2 and 3) into MASTER1, while the
' commission functions read TRAN1 columns directly. Because all of them share one recordset, each
' call closes whatever the previous call left open, so a caller must take each returned value
' before making the next call and must not interleave these functions with other code still
' reading that recordset.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns MASTER1.printname for the salesman whose code is stored in TRAN1.v7 of the voucher.
    ''' For voucher 1205 the statement ends "VCHCODE=1205) ", and if that TRAN1 row has v7 = 42 the
    ''' result is the printname of MASTER1 row 42. With no match or a NULL name the result is "".
    ''' </summary>
    Public Function Salesman1_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Printname As String = ""
        ' The voucher code is a Long, so it is concatenated as plain digits with no quotes. If the
        ' voucher has several TRAN1 rows with different v7 values, the IN subquery can match
        ' several MASTER1 rows. Only the first row the provider returns is read, and no ORDER BY
        ' fixes which row that is.
        Dim Sqlstr As String = "SELECT printname FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        ' State 1 is adStateOpen, and calling Open on a recordset that is already open raises an
        ' error, so whatever the previous lookup left open is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' This only sets the function's implicit return value; the explicit Return below decides
        ' what the caller receives.
        Salesman1_Print_Name = ""
        ' With zero rows Printname stays "", so a voucher with no TRAN1 row, or a salesman code
        ' with no MASTER1 row, prints blank instead of raising an error.
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                ' A DBNull value cannot be assigned to a String, so a NULL printname is skipped
                ' and "" is kept.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' Only Fields(0) of the current row is read, which is the first row right
                    ' after Open.
                    Printname = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Printname
    End Function

    ''' <summary>
    ''' Same lookup as Salesman1_Print_Name, but it follows TRAN1.v14, the column every
    ''' second-salesman contact function in this class uses.
    ''' </summary>
    Public Function Salesman2_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Printname As String = ""
        ' Only the subquery column differs from the first-salesman query. Changing v14 here
        ' without changing the other second-salesman functions would print a name that belongs to
        ' a different salesman than the address, mobile and email.
        Dim Sqlstr As String = "SELECT printname FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Print_Name = ""
        ' No row, or a v14 that matches no MASTER1 code, gives "".
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Printname = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Printname
    End Function

    ''' <summary>
    ''' Same name lookup for the third salesman through TRAN1.v19. A blank result can mean no
    ''' voucher row, no matching MASTER1 code, or a NULL printname; the caller cannot tell these
    ''' cases apart.
    ''' </summary>
    Public Function Salesman3_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Printname As String = ""
        Dim Sqlstr As String = "SELECT printname FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        ' The close must come before Open even when this function is called right after one of the
        ' others, because they all leave the shared recordset open.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Print_Name = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Printname = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Printname
    End Function

    ''' <summary>
    ''' Returns MASTER1.t1 for the first salesman (TRAN1.v7). The four Add_Line functions for each
    ''' salesman differ only in which of t1 to t4 they select, so printing a full address costs four
    ''' separate queries.
    ''' </summary>
    Public Function Salesman1_Add_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line1 As String = ""
        ' Column t1 is selected; the Add_Line2 to Add_Line4 functions read t2, t3 and t4 with the
        ' same subquery.
        Dim Sqlstr As String = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Add_Line1 = ""
        ' An empty result set leaves Add_Line1 as "", which prints as a blank line.
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line1 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line1
    End Function

    ''' <summary>
    ''' Second line of the first salesman's address, from MASTER1.t2 through TRAN1.v7; same empty
    ''' and NULL handling as Add_Line1.
    ''' </summary>
    Public Function Salesman1_Add_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line2 As String = ""
        Dim Sqlstr As String = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' Reopening discards the row read by Salesman1_Add_Line1, so that function's return value
        ' must already have been taken.
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Add_Line2 = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line2 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line2
    End Function

    ''' <summary>
    ''' Third line of the first salesman's address, from MASTER1.t3 through TRAN1.v7.
    ''' </summary>
    Public Function Salesman1_Add_Line3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line3 As String = ""
        Dim Sqlstr As String = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Add_Line3 = ""
        ' A NULL t3 and a missing row both give "", so a blank third line does not mean the
        ' salesman is missing.
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line3 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line3
    End Function

    ''' <summary>
    ''' Fourth line of the first salesman's address, from MASTER1.t4 through TRAN1.v7.
    ''' </summary>
    Public Function Salesman1_Add_Line4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line4 As String = ""
        Dim Sqlstr As String = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Add_Line4 = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' The field value is converted implicitly to String; a non-text column type is
                    ' turned into its default text form.
                    Add_Line4 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line4
    End Function

    ''' <summary>
    ''' First address line (MASTER1.t1) for the second salesman, found through TRAN1.v14.
    ''' </summary>
    Public Function Salesman2_Add_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line1 As String = ""
        ' The same t1 column as Salesman1_Add_Line1 is read, but for the MASTER1 row named by v14.
        ' When both salesmen share a code, both return the same text.
        Dim Sqlstr As String = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Add_Line1 = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line1 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line1
    End Function

    ''' <summary>
    ''' Second address line (MASTER1.t2) for the second salesman through TRAN1.v14.
    ''' </summary>
    Public Function Salesman2_Add_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line2 As String = ""
        Dim Sqlstr As String = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Add_Line2 = ""
        ' No TRAN1 row for the voucher, or no MASTER1 row for its v14 code, gives "".
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line2 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line2
    End Function

    ''' <summary>
    ''' Third address line (MASTER1.t3) for the second salesman through TRAN1.v14.
    ''' </summary>
    Public Function Salesman2_Add_Line3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line3 As String = ""
        Dim Sqlstr As String = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Add_Line3 = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                ' NULL is checked before the assignment because DBNull cannot be converted to
                ' String.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line3 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line3
    End Function

    ''' <summary>
    ''' Fourth address line (MASTER1.t4) for the second salesman through TRAN1.v14.
    ''' </summary>
    Public Function Salesman2_Add_Line4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line4 As String = ""
        Dim Sqlstr As String = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Add_Line4 = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line4 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line4
    End Function

    ''' <summary>
    ''' First address line (MASTER1.t1) for the third salesman, found through TRAN1.v19.
    ''' </summary>
    Public Function Salesman3_Add_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line1 As String = ""
        ' v19 is the third-salesman column used by every third-salesman contact function here;
        ' keep the columns consistent when editing.
        Dim Sqlstr As String = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Add_Line1 = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line1 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line1
    End Function

    ''' <summary>
    ''' Second address line (MASTER1.t2) for the third salesman through TRAN1.v19.
    ''' </summary>
    Public Function Salesman3_Add_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line2 As String = ""
        Dim Sqlstr As String = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Add_Line2 = ""
        ' Zero rows returns "" without touching Fields, so Fields(0) is never read on an empty
        ' result.
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line2 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line2
    End Function

    ''' <summary>
    ''' Third address line (MASTER1.t3) for the third salesman through TRAN1.v19.
    ''' </summary>
    Public Function Salesman3_Add_Line3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line3 As String = ""
        Dim Sqlstr As String = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Add_Line3 = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line3 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line3
    End Function

    ''' <summary>
    ''' Fourth address line (MASTER1.t4) for the third salesman through TRAN1.v19.
    ''' </summary>
    Public Function Salesman3_Add_Line4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Add_Line4 As String = ""
        Dim Sqlstr As String = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Add_Line4 = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                ' Only the first returned row is used, even when the subquery matches more than
                ' one MASTER1 code.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Line4 = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Add_Line4
    End Function

    ''' <summary>
    ''' Returns MASTER1.t6 for the first salesman through TRAN1.v7. Note that this function reads t6
    ''' while the Email functions read t5, so the column order is not the order of the function
    ''' names.
    ''' </summary>
    Public Function Salesman1_MobileNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MobileNo As String = ""
        ' Column t6 is read here; swapping it with t5 would exchange the mobile and email on every
        ' printout.
        Dim Sqlstr As String = "SELECT t6 FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_MobileNo = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    MobileNo = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return MobileNo
    End Function

    ''' <summary>
    ''' Mobile number (MASTER1.t6) for the second salesman through TRAN1.v14.
    ''' </summary>
    Public Function Salesman2_MobileNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MobileNo As String = ""
        Dim Sqlstr As String = "SELECT t6 FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_MobileNo = ""
        ' A missing voucher row or an unset salesman code gives "".
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    MobileNo = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return MobileNo
    End Function

    ''' <summary>
    ''' Mobile number (MASTER1.t6) for the third salesman through TRAN1.v19.
    ''' </summary>
    Public Function Salesman3_MobileNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MobileNo As String = ""
        Dim Sqlstr As String = "SELECT t6 FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_MobileNo = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    MobileNo = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return MobileNo
    End Function

    ''' <summary>
    ''' Returns MASTER1.t5 for the first salesman through TRAN1.v7; same close, open and NULL
    ''' handling as the other contact lookups.
    ''' </summary>
    Public Function Salesman1_Email(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Email As String = ""
        ' t5 is the email column in this class, one position before the mobile column t6.
        Dim Sqlstr As String = "SELECT t5 FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Email = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Email = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Email
    End Function

    ''' <summary>
    ''' Email (MASTER1.t5) for the second salesman through TRAN1.v14.
    ''' </summary>
    Public Function Salesman2_Email(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Email As String = ""
        Dim Sqlstr As String = "SELECT t5 FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Email = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Email = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Email
    End Function

    ''' <summary>
    ''' Email (MASTER1.t5) for the third salesman through TRAN1.v19.
    ''' </summary>
    Public Function Salesman3_Email(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Email As String = ""
        Dim Sqlstr As String = "SELECT t5 FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Email = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Email = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Email
    End Function

    ''' <summary>
    ''' Turns the commission mode code in TRAN1.v8 into a label: 0 gives "Precentage", 1 "Lumpsum
    ''' Amt" and 2 "Per Main Qty". The texts are returned exactly as written, so anything that
    ''' compares against them must use the same spelling. Any other code, such as 3 or -1, matches
    ''' no Case and the result stays "".
    ''' </summary>
    Public Function Salesman1_Commission_Mode(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Comission_Mode As String = ""
        ' This reads TRAN1 directly instead of going through MASTER1, because the mode is stored
        ' on the voucher row itself. If the voucher has several TRAN1 rows, only the first one
        ' returned is used.
        Dim Sqlstr As String = "SELECT v8 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Commission_Mode = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' Select Case compares the field's Object value with the integer literals, so
                    ' a stored 2 yields "Per Main Qty".
                    Select Case DatabaseHandles.CacheRecordset.Fields(0).Value
                        Case 0
                            Comission_Mode = "Precentage"
                        Case 1
                            Comission_Mode = "Lumpsum Amt"
                        Case 2
                            Comission_Mode = "Per Main Qty"
                    End Select
                End If
        End Select
        Return Comission_Mode
    End Function

    ''' <summary>
    ''' Second salesman's commission mode, from TRAN1.v15; the code-to-label mapping is the same as
    ''' for the first salesman.
    ''' </summary>
    Public Function Salesman2_Commission_Mode(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Comission_Mode As String = ""
        ' v15 sits right after v14, the second salesman's code column.
        Dim Sqlstr As String = "SELECT v15 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Commission_Mode = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' A NULL mode is filtered out above, and an unlisted code leaves "".
                    Select Case DatabaseHandles.CacheRecordset.Fields(0).Value
                        Case 0
                            Comission_Mode = "Precentage"
                        Case 1
                            Comission_Mode = "Lumpsum Amt"
                        Case 2
                            Comission_Mode = "Per Main Qty"
                    End Select
                End If
        End Select
        Return Comission_Mode
    End Function

    ''' <summary>
    ''' Third salesman's commission mode, from TRAN1.v20, using the same three labels.
    ''' </summary>
    Public Function Salesman3_Commission_Mode(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Comission_Mode As String = ""
        Dim Sqlstr As String = "SELECT v20 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Commission_Mode = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' The label text must match the first- and second-salesman versions, or
                    ' printed modes would differ between salesmen.
                    Select Case DatabaseHandles.CacheRecordset.Fields(0).Value
                        Case 0
                            Comission_Mode = "Precentage"
                        Case 1
                            Comission_Mode = "Lumpsum Amt"
                        Case 2
                            Comission_Mode = "Per Main Qty"
                    End Select
                End If
        End Select
        Return Comission_Mode
    End Function

    ''' <summary>
    ''' Returns TRAN1.v9 without formatting. The implicit conversion to String gives the value's
    ''' default text under the current culture, so 2.5 comes back as "2.5" or "2,5" and 10 comes
    ''' back as "10". The Commission_Amount functions, by contrast, pass their number through
    ''' NumberToWords.FormatAmount.
    ''' </summary>
    Public Function Salesman1_Commission_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Comission_Value As String = ""
        ' v9 follows v8, the first salesman's mode column; how the value is read depends on that
        ' mode, but this function does not check the mode.
        Dim Sqlstr As String = "SELECT v9 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Commission_Value = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' The value is copied as is, so whatever precision the stored number has is
                    ' what gets printed.
                    Comission_Value = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Comission_Value
    End Function

    ''' <summary>
    ''' Second salesman's commission value, from TRAN1.v16, returned as unformatted text.
    ''' </summary>
    Public Function Salesman2_Commission_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Comission_Value As String = ""
        Dim Sqlstr As String = "SELECT v16 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Commission_Value = ""
        ' No row, or a NULL v16, gives "", not "0".
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Comission_Value = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Comission_Value
    End Function

    ''' <summary>
    ''' Third salesman's commission value, from TRAN1.v21, returned as unformatted text.
    ''' </summary>
    Public Function Salesman3_Commission_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Comission_Value As String = ""
        Dim Sqlstr As String = "SELECT v21 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Commission_Value = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Comission_Value = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
        End Select
        Return Comission_Value
    End Function

    ''' <summary>
    ''' Returns the first salesman's commission amount from TRAN1.v10 as text produced by
    ''' NumberToWords.FormatAmount. A NULL or missing value gives "", not a formatted zero.
    ''' </summary>
    Public Function Salesman1_Commission_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Comission_Amount As String = ""
        Dim Sqlstr As String = "SELECT v10 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Commission_Amount = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' CDbl converts the field to Double before formatting, with a second argument
                    ' of 2. A non-NULL value that is not numeric would make CDbl throw before
                    ' anything is returned.
                    Comission_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
                End If
        End Select
        Return Comission_Amount
    End Function

    ''' <summary>
    ''' Second salesman's commission amount from TRAN1.v17, formatted the same way as the first
    ''' salesman's amount.
    ''' </summary>
    Public Function Salesman2_Commission_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Comission_Amount As String = ""
        Dim Sqlstr As String = "SELECT v17 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Commission_Amount = ""
        Select Case DatabaseHandles.CacheRecordset.RecordCount > 0
            Case True
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' The same CDbl conversion and FormatAmount call with 2 as in
                    ' Salesman1_Commission_Amount; change both together to keep the two amounts
                    ' printed alike.
                    Comission_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
                End If
        End Select
        Return Comission_Amount
    End Function

End Class
