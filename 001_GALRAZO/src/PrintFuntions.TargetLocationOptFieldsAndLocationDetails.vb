' Looks up text values for printing from master records tied to a voucher. Each function takes the
' voucher code and finds the TRAN1 rows with that VCHCODE. The Target_ functions follow each row's
' V1 into MASTER1, and the Location_ functions follow V2. Each then reads one MASTER1 column, or a
' parent record's name, from the first matching row. Every function shares
' DatabaseHandles.Recordset2 on Connection2, closing and reopening it on each call, so calls run
' one at a time and each one discards whatever the recordset held before.
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Math
Imports ADODB
Imports System.Runtime.InteropServices
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns column t56 of the master record reached through V1 on the voucher's TRAN1 rows. For
    ''' example, voucher 101 whose TRAN1 row has V1 = 7 gives t56 of MASTER1 code 7. The numbered
    ''' Target functions map field N to column t(50+N), so 6 gives t56 and 20 gives t70. The result
    ''' is an empty string when nothing matches or the column is NULL.
    ''' </summary>
    Public Function Target_Location_Optional_Field6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        ' The voucher code is a Long, so concatenation can only insert digits (and a leading minus
        ' sign) into the text. The IN subquery lets several TRAN1 rows point at the same or at
        ' different masters.
        TQ = "SELECT t56 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        ' Recordset2 is shared by every function in this class. Calling Open on an ADO recordset
        ' that is already open raises an error, so an open one (State 1) is closed first. Any
        ' caller still reading Recordset2 loses its rows when one of these functions runs.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Opens the query with a dynamic, optimistic cursor. The value is only read here, and the
        ' recordset is left open after return until the next call closes it.
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        ' When there are no matching rows, the read below is skipped and the empty-string default
        ' is returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' Only field 0 of the current row, which is the first row after Open, is read. If the
            ' subquery matches several masters, the value comes from whichever row the database
            ' returns first, since there is no ORDER BY. A NULL column keeps the default instead
            ' of failing the String assignment.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Same steps as Field6, reading column t57 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t57 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t58 of the V1 master. The shape is identical, so a change to the lookup path has to be
    ''' repeated in every function here.
    ''' </summary>
    Public Function Target_Location_Optional_Field8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t58 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t59 of the V1 master, with the same empty-string result when nothing is found.
    ''' </summary>
    Public Function Target_Location_Optional_Field9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t59 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function

    ''' <summary>
    ''' Reads t60, the midpoint of the t56 to t70 range these Target functions cover.
    ''' </summary>
    Public Function Target_Location_Optional_Field10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t60 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t61 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t61 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t62 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t62 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t63 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t63 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t64 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t64 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t65 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t65 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function

    ''' <summary>
    ''' Reads t66 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t66 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t67 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t67 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t68 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t68 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t69 of the V1 master.
    ''' </summary>
    Public Function Target_Location_Optional_Field19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t69 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t70 of the V1 master, the last column in the t(50+N) mapping, reached at N = 20.
    ''' </summary>
    Public Function Target_Location_Optional_Field20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""


        TQ = "SELECT t70 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function


    ''' <summary>
    ''' From here on, the lookups follow V2 on the voucher's TRAN1 rows rather than V1. This one
    ''' returns that master's NAME.
    ''' </summary>
    Public Function Location_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        ' This default is a single space, not an empty string, so a missing location name comes
        ' back as " ". Callers testing for "" will not see it as empty.
        TRESULT$ = " "


        TQ = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Returns the ALIAS column of the V2 master, or an empty string when there is no row or the
    ''' value is NULL.
    ''' </summary>
    Public Function Location_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Returns the PrintName column of the V2 master, with the same empty-string fallback.
    ''' </summary>
    Public Function Location_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT PrintName FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Resolves a name one level up from the V2 master. The inner query finds the V2 codes, the
    ''' middle query takes their ParentGrp, and the outer query returns that parent's NAME. For
    ''' example, V2 = 15 and ParentGrp 4 give the NAME of MASTER1 code 4.
    ''' </summary>
    Public Function Location_Group(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        ' If ParentGrp is NULL or points at no MASTER1 code, the outer query returns no rows and
        ' the result stays empty.
        TQ = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT ParentGrp FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Like Location_Group, but it follows the V1 column stored on the V2 master record itself, not
    ''' ParentGrp, and returns the NAME of the record that V1 points to.
    ''' </summary>
    Public Function Location_Stock_Account(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "select name from master1 where code in (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Returns t1 of the V2 master. Location_Add1 to Location_Add4 read columns t1 to t4 in order.
    ''' </summary>
    Public Function Location_Add1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t2 of the V2 master.
    ''' </summary>
    Public Function Location_Add2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t3 of the V2 master.
    ''' </summary>
    Public Function Location_Add3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t4 of the V2 master.
    ''' </summary>
    Public Function Location_Add4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Generalises the numbered Location_Optional_Field functions. TMPSRNO picks one column out of
    ''' T51 to T70; a value outside 1 to 20 asks for all twenty columns joined into one string.
    ''' </summary>
    Public Function Location_Optional_Field(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$, FLD$
        ' This default is used only inside the in-range branch, where it is always replaced, so an
        ' out-of-range TMPSRNO never selects T51 alone.
        FLD = "T51"
        ' Field number N maps to column T(50+N). For example, TMPSRNO 3 gives "T53" and TMPSRNO 20
        ' gives "T70". Zero, negative numbers and numbers above 20 fail this test.
        If TMPSRNO > 0 And TMPSRNO <= 20 Then
            FLD = "T" & (50 + TMPSRNO)
        End If
        TRESULT$ = ""
        ' The same range test as above decides the query, so the column name and the query stay in
        ' step.
        If TMPSRNO > 0 And TMPSRNO <= 20 Then
            TQ = "SELECT " & FLD & " FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        Else
            ' The select list joins T51 through T70 with ' ; ' between them using the & operator,
            ' so field 0 holds the whole combined text. If the database yields NULL for the
            ' expression, the empty default is returned.
            TQ = "SELECT T51 & ' ; ' & T52 & ' ; ' & T53& ' ; ' & T54& ' ; ' & T55& ' ; ' & T56& ' ; ' & T57& ' ; ' & T58& ' ; ' & T59& ' ; ' & T60& ' ; ' & T61& ' ; ' & T62& ' ; ' & T63& ' ; ' & T64& ' ; ' & T65& ' ; ' & T66& ' ; ' & T67& ' ; ' & T68& ' ; ' & T69& ' ; ' & T70  FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        End If
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function


    ''' <summary>
    ''' Reads t51 of the V2 master, giving the same value as Location_Optional_Field with TMPSRNO 1.
    ''' </summary>
    Public Function Location_Optional_Field1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT t51 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t52 of the V2 master, matching Location_Optional_Field with TMPSRNO 2.
    ''' </summary>
    Public Function Location_Optional_Field2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT t52 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t53 of the V2 master, matching Location_Optional_Field with TMPSRNO 3.
    ''' </summary>
    Public Function Location_Optional_Field3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT t53 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function
    ''' <summary>
    ''' Reads t54 of the V2 master, matching Location_Optional_Field with TMPSRNO 4. Like every
    ''' function here, it leaves Recordset2 open for the next call to close.
    ''' </summary>
    Public Function Location_Optional_Field4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TP$, TQ$, TRESULT$
        TRESULT$ = ""

        TQ = "SELECT t54 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TQ, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TRESULT = DatabaseHandles.Recordset2.Fields(0).Value

        End If

        Return TRESULT
    End Function

End Class
