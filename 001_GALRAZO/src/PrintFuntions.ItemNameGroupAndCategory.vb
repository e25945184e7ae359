' Looks up printable text for one invoice line or one item from MASTER1, TRAN2, MasterCategory and
' BulkUBCPrint: item name, print name, alias, parent group, category names and main unit, plus
' group-wide quantity and amount totals. Every function takes the same pair of arguments, a
' voucher code and a serial number, and returns an empty string when no row or only a NULL comes
' back. Most branches run their query through the shared DatabaseHandles.CacheRecordset on
' CacheConnection and close it first, so each call replaces whatever the previous call left open.
' A caller must therefore finish reading that recordset before calling another function here. A
' negative serial number switches to item mode, where the voucher code argument is used directly
' as a MASTER1 code.
Imports ADODB
Partial Public Class PrintFuntions

    '       F U N C T I O N   R E L A T E D   T O  D A T A B A S E   B A S E D   P R I N T I N G  ****

    Public Function Item_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String
        Dim rsTMP As Recordset
        ' A nonzero voucher code selects voucher mode. The item code comes from the TRAN2 line
        ' with the given SRNO and VCHCODE whose TRANTYPE is 1 or 5, and MASTER1 supplies that
        ' item's NAME. If several items match, the IN subquery can return several rows, but only
        ' the first one is read.
        If (TMPVCHCODE <> 0) Then
            TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
            ' A negative serial number bypasses TRAN2 entirely and treats TMPVCHCODE as the
            ' MASTER1 code itself. For example, Item_Name(250, -1) runs SELECT NAME FROM MASTER1
            ' WHERE CODE = 250.
            If TMPSRNO < 0 Then
                TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
            End If
            ' ADO will not Open a recordset that is already open, and the shared CacheRecordset is
            ' normally left open by the previous lookup, so it is closed first.
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TMPINAME As String = ""
            ' The first field is read only when RecordCount is positive, and a NULL value leaves
            ' str at its empty default.
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    str = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else

            ' With a zero voucher code the text comes from BulkUBCPrint, keyed only by SrNo, and
            ' the IName column is read by name rather than by position.
            TMPSTR = "select IName from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rsTMP = New Recordset
            rsTMP = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            ' This branch reads its own recordset returned by the executor and does not close or
            ' reopen CacheRecordset.
            If rsTMP.RecordCount > 0 Then
                If Not IsDBNull(rsTMP.Fields("IName").Value) Then
                    str = rsTMP.Fields("IName").Value
                End If
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Follows the same three-way lookup as Item_Name but returns PRINTNAME. Its TRAN2 filter also
    ''' accepts TRANTYPE 1001, so a line whose only matching TRAN2 row has type 1001 gets a print
    ''' name here but no name from Item_Name.
    ''' </summary>
    Public Function Item_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String
        Dim rsTMP As Recordset
        If (TMPVCHCODE <> 0) Then

            TMPSTR = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5,1001) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
            If TMPSRNO < 0 Then
                TMPSTR = "SELECT PRINTNAME FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
            End If
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TMPINAME As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    str = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else

            ' The bulk-print branch reads IPrintName with the same SrNo key.
            TMPSTR = "select IPrintName from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rsTMP = New Recordset
            rsTMP = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If rsTMP.RecordCount > 0 Then
                If Not IsDBNull(rsTMP.Fields("IPrintName").Value) Then
                    str = rsTMP.Fields("IPrintName").Value
                End If
            End If
        End If
        Return str
    End Function


    ''' <summary>
    ''' Returns the Alias column under the same rules. Its TRAN2 filter lists types 1, 1001 and 5,
    ''' which matches Item_Print_Name rather than Item_Name.
    ''' </summary>
    Public Function Item_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String
        Dim rsTMP As Recordset
        If (TMPVCHCODE <> 0) Then
            TMPSTR = "SELECT Alias FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,1001,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
            If TMPSRNO < 0 Then
                TMPSTR = "SELECT Alias FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
            End If
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TMPINAME As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    str = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else

            ' The bulk-print branch reads IAlias with the same SrNo key.
            TMPSTR = "select IAlias from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rsTMP = New Recordset
            rsTMP = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If rsTMP.RecordCount > 0 Then
                If Not IsDBNull(rsTMP.Fields("IAlias").Value) Then
                    str = rsTMP.Fields("IAlias").Value
                End If
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Returns the name of the item's parent group. MASTER1 is read twice: once to take the item's
    ''' PARENTGRP and once to turn that code into a NAME.
    ''' </summary>
    Public Function Item_Group(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String
        Dim rsTMP As Recordset
        If (TMPVCHCODE <> 0) Then
            ' The nested IN chain runs from the TRAN2 line to MASTERCODE1, from that item row to
            ' PARENTGRP, and from the group row to NAME. A NULL PARENTGRP matches nothing, so the
            ' result is an empty string.
            TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
            If TMPSRNO < 0 Then
                TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT PARENTGRP FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
            End If
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TMPINAME As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    str = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else

            ' The bulk-print table stores the group name directly in PGrp, so no second lookup is
            ' needed.
            TMPSTR = "select PGrp from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rsTMP = New Recordset
            rsTMP = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If rsTMP.RecordCount > 0 Then
                If Not IsDBNull(rsTMP.Fields("PGrp").Value) Then
                    str = rsTMP.Fields("PGrp").Value
                End If
            End If
        End If

        Return str
    End Function
    ''' <summary>
    ''' Sums v145 across a self-join and formats the total with two decimals. There is no item mode
    ''' and no bulk-print branch, so a zero voucher code returns an empty string and a negative SrNo
    ''' goes into the WHERE clause unchanged.
    ''' </summary>
    Public Function Item_Group_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String
        If (TMPVCHCODE <> 0) Then


            ' t is the requested line and m1 is its item. m2 ranges over the items that share m1's
            ' parentgrp. t2 must be a TRAN2 row of type 1 or 5, on the same SRNO and VCHCODE,
            ' whose item is one of those m2. Each surviving t and t2 pairing adds one copy of
            ' t.v145. With a single qualifying row that matches only itself, the sum equals that
            ' row's v145. If parentgrp is NULL the equality fails, nothing joins and SUM yields
            ' NULL.
            TMPSTR = " SELECT SUM(t.v145) AS qty FROM tran2 as  t INNER JOIN master1 as  m1  ON t.mastercode1 = m1.code"
            TMPSTR = TMPSTR & " INNER JOIN master1 as  m2   ON m1.parentgrp = m2.parentgrp  INNER JOIN tran2 as  t2  ON t2.mastercode1 = m2.code"
            TMPSTR = TMPSTR & " AND t2.TRANTYPE IN (1,5) AND t2.SRNO = t.srno   AND t2.VCHCODE = t.vchcode"
            TMPSTR = TMPSTR & " WHERE t.TRANTYPE IN (1,5) AND t.SRNO = " & TMPSRNO & " AND t.VCHCODE= " & TMPVCHCODE & ""

            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TMPINAME As String = ""
            ' An aggregate without GROUP BY returns one row even when nothing matched, so it is
            ' the NULL check, not RecordCount, that catches an empty join.
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    str = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                    ' Negative totals are formatted without their sign. A sum of -12.5 is passed
                    ' to FormatAmount2 as 12.5, exactly as a positive 12.5 would be.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then str = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)

                End If
            End If
        End If


        Return str
    End Function
    ''' <summary>
    ''' Uses the same join as Item_Group_Qty but sums v151. The NULL and sign handling are
    ''' identical, so totals of -300 and 300 both format as 300 with two decimals.
    ''' </summary>
    Public Function Item_Group_Amt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String
        If (TMPVCHCODE <> 0) Then

            TMPSTR = " SELECT SUM(t.v151) AS amt FROM tran2 as  t INNER JOIN master1 as  m1  ON t.mastercode1 = m1.code"
            TMPSTR = TMPSTR & " INNER JOIN master1 as  m2   ON m1.parentgrp = m2.parentgrp  INNER JOIN tran2 as  t2  ON t2.mastercode1 = m2.code"
            TMPSTR = TMPSTR & " AND t2.TRANTYPE IN (1,5) AND t2.SRNO = t.srno   AND t2.VCHCODE = t.vchcode"
            TMPSTR = TMPSTR & " WHERE t.TRANTYPE IN (1,5) AND t.SRNO = " & TMPSRNO & " AND t.VCHCODE= " & TMPVCHCODE & ""


            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TMPINAME As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    str = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then str = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
                End If
            End If

        End If


        Return str
    End Function

    ''' <summary>
    ''' Returns the parent group's ALIAS. Unlike Item_Group, there is no zero-voucher branch: a zero
    ''' code runs the TRAN2 query with VCHCODE = 0, while a negative SrNo still switches to item
    ''' mode.
    ''' </summary>
    Public Function Item_Group_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            ' In item mode TMPVCHCODE is the item's own code, so only the PARENTGRP and ALIAS
            ' steps remain.
            TMPSTR = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT PARENTGRP FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Returns the name of the MasterCategory entry in slot sno = 1 for the line's item. The query
    ''' and the result are the same as in Item_Category1.
    ''' </summary>
    Public Function Item_Catogery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "select name from master1 where code in (select catecode from MasterCategory  where sno =  1  and mastercode in  (select mastercode1 from tran2 where TRANTYPE in (1,5) and srno=" & TMPSRNO & " and vchcode =" & TMPVCHCODE & " ))"
        If TMPSRNO < 0 Then
            ' In item mode the category is taken from the item's own v46 column, not from
            ' MasterCategory.
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT v46 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Reads slot 1 of MasterCategory, and the function body matches Item_Catogery exactly.
    ''' </summary>
    Public Function Item_Category1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "select name from master1 where code in (select catecode from MasterCategory  where sno =  1  and mastercode in  (select mastercode1 from tran2 where TRANTYPE in (1,5) and srno=" & TMPSRNO & " and vchcode =" & TMPVCHCODE & " ))"
        If TMPSRNO < 0 Then
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT v46 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Reads slot 2 of MasterCategory for a voucher line. The negative-SrNo branch runs the same
    ''' v46 query as slot 1, so in item mode Item_Category1 through Item_Category5 all return the
    ''' same text.
    ''' </summary>
    Public Function Item_Category2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "select name from master1 where code in (select catecode from MasterCategory  where sno =  2  and mastercode in  (select mastercode1 from tran2 where TRANTYPE in (1,5) and srno=" & TMPSRNO & " and vchcode =" & TMPVCHCODE & " ))"
        If TMPSRNO < 0 Then
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT v46 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Reads slot 3 of MasterCategory, and item mode behaves as described for Item_Category2.
    ''' </summary>
    Public Function Item_Category3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "select name from master1 where code in (select catecode from MasterCategory  where sno =  3  and mastercode in  (select mastercode1 from tran2 where TRANTYPE in (1,5) and srno=" & TMPSRNO & " and vchcode =" & TMPVCHCODE & " ))"
        If TMPSRNO < 0 Then
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT v46 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function
    ''' <summary>
    ''' Reads slot 4 of MasterCategory, and item mode behaves as described for Item_Category2.
    ''' </summary>
    Public Function Item_Category4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "select name from master1 where code in (select catecode from MasterCategory  where sno = 4  and mastercode in  (select mastercode1 from tran2 where TRANTYPE in (1,5) and srno=" & TMPSRNO & " and vchcode =" & TMPVCHCODE & " ))"
        If TMPSRNO < 0 Then
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT v46 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Reads slot 5 of MasterCategory, and item mode behaves as described for Item_Category2.
    ''' </summary>
    Public Function Item_Category5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "select name from master1 where code in (select catecode from MasterCategory  where sno =  5  and mastercode in  (select mastercode1 from tran2 where TRANTYPE in (1,5) and srno=" & TMPSRNO & " and vchcode =" & TMPVCHCODE & " ))"
        If TMPSRNO < 0 Then
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT v46 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Joins every category name linked to the line's item into one string, with no sno filter, so
    ''' entries from all slots appear together.
    ''' </summary>
    Public Function Item_Category_Continues(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "select name from master1 where code in (select catecode from MasterCategory  where   mastercode in  (select mastercode1 from tran2 where TRANTYPE in (1,5) and srno=" & TMPSRNO & " and vchcode =" & TMPVCHCODE & " ))"
        If TMPSRNO < 0 Then
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT v46 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Each non-NULL name is appended, with " , " placed before it once str already holds
            ' text. For example, names A, NULL and B give "A , B". The order is whatever the
            ' server returns, because the query has no ORDER BY.
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If Not str = "" Then str = str & " , "
                    str = str & DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
                ' MoveNext must run for NULL rows too; otherwise EOF is never reached and the loop
                ' does not end.
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        Return str
    End Function

    ''' <summary>
    ''' Returns the name of the parent group of the master row that the item references through v46.
    ''' Voucher mode accepts only TRANTYPE 1, so a line of type 5 returns an empty string.
    ''' </summary>
    Public Function Item_Catogery_Group(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        ' Three nested lookups run from the TRAN2 line to the item, from the item's v46 to that
        ' master row, and from its parentgrp to the group name. A NULL at any step empties the
        ' result.
        TMPSTR = "select name from master1 where code in (select parentgrp from master1 where code in (select v46 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode =" & TMPVCHCODE & " )))"
        If TMPSRNO < 0 Then
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (select parentgrp from master1 where code in (SELECT v46 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " ))"
        End If
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function

    ''' <summary>
    ''' Returns the name of the master row that the item references through its V1 column. Voucher
    ''' mode accepts TRANTYPE 1, 5 and 1001, like Item_Print_Name, and item mode reads V1 of the
    ''' code passed in.
    ''' </summary>
    Public Function Item_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str As String = ""
        Dim TMPSTR As String

        TMPSTR = "SELECT  NAME FROM  MASTER1 WHERE CODE IN (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5 , 1001) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            TMPSTR = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT V1 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPINAME As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                str = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return str
    End Function

End Class
