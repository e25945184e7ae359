' Reads second-language text for accounts, items and item units from the MasterSecondLang table,
' returning an empty string whenever no row is found or the column is null. Each function reads
' one fixed column and reaches the master code in one of a few ways: through the TRAN2 row for a
' voucher code and serial number, through the BulkUBCPrint table when the voucher code is zero,
' or, in the item and unit functions, straight from the voucher code when the serial number is
' negative. The unit functions add one more hop through a MASTER1 column to reach the unit's own
' master code. Every function reopens the shared DatabaseHandles.Recordset2 on Connection2,
' closing it first if it is open, so a caller must be done with that recordset before calling any
' of them, and afterwards it holds the last lookup.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns column T5 of the account's MasterSecondLang row. With a nonzero voucher code, the
    ''' account is the mastercode1 of the TRAN2 row with trantype 0 and the given serial number.
    ''' With a zero voucher code, the serial number instead selects a BulkUBCPrint row, and that
    ''' row's ItemCode is used as the master code.
    ''' </summary>
    Function Account_Add_Line2_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Assigning the function name first means every path that finds no row or only a null
        ' value falls through and returns an empty string.
        Account_Add_Line2_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        Dim TMP6ac As Long
        If TMPVCHCODE <> 0 Then
            TMP1 = "SELECT T5  FROM MasterSecondLang WHERE Mastercode IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            ' State 1 means the shared recordset is still open from an earlier lookup. ADO raises
            ' an error when Open is called on an open recordset, so it is closed here, which
            ' discards whatever the previous user of Recordset2 was reading.
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Only the first row is read. If the subquery matches several master codes, which text
            ' comes back depends on the order the rows are returned in. The field value is
            ' converted implicitly to String on assignment.
            TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Account_Add_Line2_AL = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            ' On the zero-voucher path the serial number is a BulkUBCPrint SrNo, not a TRAN2
            ' serial, so TRAN2 is not consulted at all.
            TMP1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim RSTMPDEN1 As New ADODB.Recordset
            RSTMPDEN1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMP1, 1)
            ' If no BulkUBCPrint row matches or its ItemCode is null, TMP6ac stays 0 and the next
            ' query asks for Mastercode 0. For example, SrNo 7 whose ItemCode is 1042 produces
            ' "Mastercode IN (1042)".
            TMP6ac = 0 : If RSTMPDEN1.RecordCount > 0 Then If IsDBNull(RSTMPDEN1.Fields("ItemCode").Value) = False Then TMP6ac = RSTMPDEN1.Fields("ItemCode").Value
            TMP1 = "SELECT T5  FROM MasterSecondLang WHERE Mastercode IN (" & TMP6ac & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Account_Add_Line2_AL = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same two lookup paths as Account_Add_Line2_AL, but reads column T6.
    ''' </summary>
    Function Account_Add_Line3_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Add_Line3_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        Dim TMP6ac As Long
        If TMPVCHCODE <> 0 Then
            ' This uses the same trantype 0 row as the T5 and T7 lookups, so the three lines come
            ' from the same account.
            TMP1 = "SELECT T6  FROM MasterSecondLang WHERE Mastercode IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Account_Add_Line3_AL = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            TMP1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim RSTMPDEN1 As New ADODB.Recordset
            RSTMPDEN1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMP1, 1)
            TMP6ac = 0 : If RSTMPDEN1.RecordCount > 0 Then If IsDBNull(RSTMPDEN1.Fields("ItemCode").Value) = False Then TMP6ac = RSTMPDEN1.Fields("ItemCode").Value
            TMP1 = "SELECT T6  FROM MasterSecondLang WHERE Mastercode IN (" & TMP6ac & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Account_Add_Line3_AL = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same two lookup paths as Account_Add_Line2_AL, but reads column T7.
    ''' </summary>
    Function Account_Add_Line4_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Add_Line4_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        Dim TMP6ac As Long
        If TMPVCHCODE <> 0 Then
            TMP1 = "SELECT T7  FROM MasterSecondLang WHERE Mastercode IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Account_Add_Line4_AL = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            TMP1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim RSTMPDEN1 As New ADODB.Recordset
            RSTMPDEN1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMP1, 1)
            TMP6ac = 0 : If RSTMPDEN1.RecordCount > 0 Then If IsDBNull(RSTMPDEN1.Fields("ItemCode").Value) = False Then TMP6ac = RSTMPDEN1.Fields("ItemCode").Value
            TMP1 = "SELECT T7  FROM MasterSecondLang WHERE Mastercode IN (" & TMP6ac & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Account_Add_Line4_AL = DatabaseHandles.Recordset2.Fields(0).Value
        End If

    End Function

    ''' <summary>
    ''' Returns column T1 for an item line, meaning a TRAN2 row with TRANTYPE 1 or 5. Unlike the
    ''' other functions, the nonzero-voucher path falls back to the name column of master1 for the
    ''' same code when MasterSecondLang has no row for it.
    ''' </summary>
    Function Item_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Name_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        Dim TMP6ac As Long
        If TMPVCHCODE <> 0 Then
            TMP1 = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
            ' A negative serial number means TMPVCHCODE already holds the item's master code, so
            ' TRAN2 is skipped. For example, (250, -1) queries Mastercode = 250 directly.
            If TMPSRNO < 0 Then TMP1 = "SELECT T1  FROM MasterSecondLang WHERE Mastercode = " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMP2 = ""
            ' The master1 fallback only runs when no MasterSecondLang row exists. A row that
            ' exists but has a null T1 still returns an empty string without trying master1.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Name_AL = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                TMP1 = "SELECT name from master1 where code IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
                ' Applies the same negative-serial shortcut to the fallback, so both queries look
                ' up the same code.
                If TMPSRNO < 0 Then TMP1 = "SELECT name  FROM master1 WHERE code = " & TMPVCHCODE & " "
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Name_AL = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        Else
            ' The zero-voucher path reads the item code from BulkUBCPrint and has no master1
            ' fallback; a missing translation returns an empty string.
            TMP1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim RSTMPDEN1 As New ADODB.Recordset
            RSTMPDEN1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMP1, 1)
            TMP6ac = 0 : If RSTMPDEN1.RecordCount > 0 Then If IsDBNull(RSTMPDEN1.Fields("ItemCode").Value) = False Then TMP6ac = RSTMPDEN1.Fields("ItemCode").Value
            TMP1 = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (" & TMP6ac & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Name_AL = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same lookup paths as Item_Name_AL, reading column T3, but without the master1 fallback, so a
    ''' missing row simply yields an empty string.
    ''' </summary>
    Function Item_Print_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Print_Name_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        Dim TMP6ac As Long
        If TMPVCHCODE <> 0 Then
            TMP1 = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
            ' With a negative serial number, TMPVCHCODE is treated as the item's master code
            ' itself.
            If TMPSRNO < 0 Then TMP1 = "SELECT T3  FROM MasterSecondLang WHERE Mastercode = " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Print_Name_AL = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            TMP1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim RSTMPDEN1 As New ADODB.Recordset
            RSTMPDEN1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMP1, 1)
            TMP6ac = 0 : If RSTMPDEN1.RecordCount > 0 Then If IsDBNull(RSTMPDEN1.Fields("ItemCode").Value) = False Then TMP6ac = RSTMPDEN1.Fields("ItemCode").Value
            TMP1 = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (" & TMP6ac & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Print_Name_AL = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same lookup paths as Item_Print_Name_AL, reading column T2 instead of T3.
    ''' </summary>
    Function Item_Alias_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Alias_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        Dim TMP6ac As Long
        If TMPVCHCODE <> 0 Then
            TMP1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
            If TMPSRNO < 0 Then TMP1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode = " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Alias_AL = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            TMP1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim RSTMPDEN1 As New ADODB.Recordset
            RSTMPDEN1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMP1, 1)
            TMP6ac = 0 : If RSTMPDEN1.RecordCount > 0 Then If IsDBNull(RSTMPDEN1.Fields("ItemCode").Value) = False Then TMP6ac = RSTMPDEN1.Fields("ItemCode").Value
            TMP1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (" & TMP6ac & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Alias_AL = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Returns column T1 of MasterSecondLang for the code stored in MASTER1 column V4 of the item
    ''' reached through TRAN2. There is no zero-voucher branch here: a zero voucher code is used as
    ''' is and only matches TRAN2 rows whose VCHCODE is 0.
    ''' </summary>
    Function Item_Alt_Unit_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Alt_Unit_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        TMP1 = "SELECT  T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        ' For a negative serial number only the MASTER1 hop remains, with TMPVCHCODE taken as the
        ' item code. For example, (250, -1) reads V4 of MASTER1 code 250 and then T1 for that
        ' value.
        If TMPSRNO < 0 Then TMP1 = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT V4 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The result is empty when the item's V4 is null or points at a code with no
        ' MasterSecondLang row, because the IN subquery then matches nothing.
        TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Alt_Unit_AL = DatabaseHandles.Recordset2.Fields(0).Value
    End Function
    ''' <summary>
    ''' Same two-hop lookup as Item_Alt_Unit_AL, but goes through MASTER1 column V1 and reads T1.
    ''' </summary>
    Function Item_Main_Unit_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Main_Unit_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        TMP1 = "SELECT  T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        ' The negative-serial shortcut works the same way as in the other unit functions.
        If TMPSRNO < 0 Then TMP1 = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Main_Unit_AL = DatabaseHandles.Recordset2.Fields(0).Value
    End Function
    ''' <summary>
    ''' Same two-hop lookup as Item_Alt_Unit_AL, but goes through MASTER1 column V8 and reads T1.
    ''' </summary>
    Function Item_Sub_Unit_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Sub_Unit_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        TMP1 = "SELECT  T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT V8 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then TMP1 = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT V8 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Sub_Unit_AL = DatabaseHandles.Recordset2.Fields(0).Value
    End Function

    ''' <summary>
    ''' Uses the same V1 hop as Item_Main_Unit_AL but reads column T2, so both return text from the
    ''' same MasterSecondLang row.
    ''' </summary>
    Function Item_Main_Unit_Alias_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Main_Unit_Alias_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        TMP1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then TMP1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Main_Unit_Alias_AL = DatabaseHandles.Recordset2.Fields(0).Value
    End Function
    ''' <summary>
    ''' Uses the same V8 hop as Item_Sub_Unit_AL but reads column T2, so both return text from the
    ''' same MasterSecondLang row.
    ''' </summary>
    Function Item_Sub_Unit_Alias_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Sub_Unit_Alias_AL = ""
        Dim TMP1 As String
        Dim TMP2 As String
        TMP1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT V8 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        ' As in the other unit functions, a negative serial number takes TMPVCHCODE as the MASTER1
        ' code and skips TRAN2.
        If TMPSRNO < 0 Then TMP1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT V8 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMP1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMP2 = "" : If DatabaseHandles.Recordset2.RecordCount > 0 Then If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Item_Sub_Unit_Alias_AL = DatabaseHandles.Recordset2.Fields(0).Value
    End Function

End Class
