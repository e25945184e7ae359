' Looks up text values for printing a party, contact or account (name, print name, alias, parent
' group and the first two address lines) and returns each as a string that is empty when nothing
' is found. Most methods choose their source by the voucher code. A non-zero code reads MASTER1
' through the voucher's TRAN1 or TRAN2 rows. Zero reads BulkUBCPrint by serial number through
' QueryExecutor. Every MASTER1 query reuses CacheRecordset on CacheConnection, closing it first if
' open, so each call overwrites the previous call's rows and only the returned string survives.
' The contact and group-alias methods have no bulk branch and always query by voucher code.
Partial Public Class PrintFuntions
    Public Function Party_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Starting from an empty string means a missing row or a NULL field returns "" rather than
        ' Nothing.
        Party_Name = ""


        ' A non-zero voucher code selects the master lookup; zero means the values come from
        ' BulkUBCPrint keyed by serial number.
        If (TMPVCHCODE <> 0) Then
            ' The subquery maps the voucher's TRAN1.V1 to a MASTER1 code; voucher 42 gives
            ' "...WHERE VCHCODE=42) ". Because of IN, several matching codes give several rows,
            ' and only the first row read is used.
            Dim StrSQL As String = "SELECT NAME  FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            ' State 1 is adStateOpen; ADO raises an error when Open is called on a recordset that
            ' is already open, so rows left by an earlier call are closed first.
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Indsss As String = ""
            If CacheRecordset.RecordCount > 0 Then
                ' Only the current record, the first after Open, is read, and its value is
                ' converted to String on assignment.
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Party_Name = CacheRecordset.Fields(0).Value
            End If
        Else
            ' Serial number 7 gives "...where SrNo=7"; the appended empty string adds nothing to
            ' the text.
            Dim StrSQL As String = "select IName from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            ' The bulk branch works on the recordset returned by QueryExecutor rather than
            ' CacheRecordset, so the shared recordset is left as it was.
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("IName").Value) Then Party_Name = rs.Fields("IName").Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads NAME of the MASTER1 row whose code is the voucher's TRAN1.contactcode. TMPSRNO is not
    ''' used and there is no bulk branch, so a zero voucher code simply queries VCHCODE=0.
    ''' </summary>
    Public Function Contact_Master_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Contact_Master_Name = ""

        Dim StrSQL As String = "SELECT NAME  FROM MASTER1 WHERE CODE IN (SELECT contactcode FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If (CacheRecordset.State = 1) Then CacheRecordset.Close()
        CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Indsss As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Contact_Master_Name = CacheRecordset.Fields(0).Value
        End If


    End Function
    ''' <summary>
    ''' Same lookup as Contact_Master_Name but returns column T18 of the contact's MASTER1 row. The
    ''' result is empty when no row matches or T18 is NULL.
    ''' </summary>
    Public Function Contact_Master_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Contact_Master_No = ""

        Dim StrSQL As String = "SELECT T18  FROM MASTER1 WHERE CODE IN (SELECT contactcode FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If (CacheRecordset.State = 1) Then CacheRecordset.Close()
        CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Indsss As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Contact_Master_No = CacheRecordset.Fields(0).Value
        End If


    End Function
    ''' <summary>
    ''' Unlike the party methods, which take one code per voucher from TRAN1, the account lookup
    ''' needs both keys. It selects TRAN2.mastercode1 for that serial number with trantype=0, so
    ''' voucher 42 and serial 3 read the account on that line only.
    ''' </summary>
    Public Function Account_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Name = ""

        If (TMPVCHCODE <> 0) Then
            Dim StrSQL As String = "SELECT NAME  FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and  VCHCODE=" & TMPVCHCODE & ") "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Indsss As String = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Account_Name = CacheRecordset.Fields(0).Value
            End If
        Else
            ' In the bulk branch the account name comes from the same IName column as Party_Name,
            ' so both return the same text for a given serial number.
            Dim StrSQL As String = "select IName from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("IName").Value) Then Account_Name = rs.Fields("IName").Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Mirrors Party_Name but returns MASTER1.PrintName; the bulk branch reads IPrintName instead
    ''' of IName.
    ''' </summary>
    Public Function Party_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Print_Name = ""

        If (TMPVCHCODE <> 0) Then
            Dim StrSQL As String = "SELECT PrintName  FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Indsss As String = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Party_Print_Name = CacheRecordset.Fields(0).Value
            End If
        Else
            Dim StrSQL As String = "select IPrintName from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("IPrintName").Value) Then Party_Print_Name = rs.Fields("IPrintName").Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Mirrors Account_Name, keyed by serial number, trantype=0 and voucher code, but returns
    ''' PrintName. The bulk branch shares IPrintName with Party_Print_Name.
    ''' </summary>
    Public Function Account_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Print_Name = ""

        If (TMPVCHCODE <> 0) Then
            Dim StrSQL As String = "SELECT PrintName  FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Indsss As String = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Account_Print_Name = CacheRecordset.Fields(0).Value
            End If
        Else
            Dim StrSQL As String = "select IPrintName from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("IPrintName").Value) Then Account_Print_Name = rs.Fields("IPrintName").Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Mirrors Party_Name but returns MASTER1.Alias, or IAlias from BulkUBCPrint when the voucher
    ''' code is zero.
    ''' </summary>
    Public Function Party_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Alias = ""

        If (TMPVCHCODE <> 0) Then
            Dim StrSQL As String = "SELECT Alias  FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Indsss As String = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Party_Alias = CacheRecordset.Fields(0).Value
            End If
        Else
            Dim StrSQL As String = "select IAlias from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("IAlias").Value) Then Party_Alias = rs.Fields("IAlias").Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same keys as Account_Name, written in a different order in the WHERE clause. The order does
    ''' not change which rows are selected.
    ''' </summary>
    Public Function Account_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Alias = ""

        If (TMPVCHCODE <> 0) Then
            Dim StrSQL As String = "SELECT Alias  FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Indsss As String = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Account_Alias = CacheRecordset.Fields(0).Value
            End If
        Else
            Dim StrSQL As String = "select IAlias from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("IAlias").Value) Then Account_Alias = rs.Fields("IAlias").Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns the name of the party's parent group rather than of the party itself.
    ''' </summary>
    Public Function Party_Group(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Group = ""

        If (TMPVCHCODE <> 0) Then
            ' The lookup has two levels. The inner queries find the party's MASTER1 row and its
            ' PARENTGRP code, and the outer query returns NAME from the MASTER1 row with that
            ' code. If the parent code matches no row, the result is empty.
            Dim StrSQL As String = " SELECT NAME FROM MASTER1 WHERE CODE IN ( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Indsss As String = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Party_Group = CacheRecordset.Fields(0).Value
            End If
        Else
            ' PGrp is returned as stored; the bulk branch does no second lookup through MASTER1.
            Dim StrSQL As String = "select PGrp from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("PGrp").Value) Then Party_Group = rs.Fields("PGrp").Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Walks up the same parent-group link as Party_Group, but starts from the TRAN2 line chosen by
    ''' serial number with trantype=0. The bulk branch returns the same PGrp value as Party_Group.
    ''' </summary>
    Public Function Account_Group(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Group = ""

        If (TMPVCHCODE <> 0) Then
            Dim StrSQL As String = " SELECT NAME FROM MASTER1 WHERE CODE IN ( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ")) "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Indsss As String = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Account_Group = CacheRecordset.Fields(0).Value
            End If
        Else
            Dim StrSQL As String = "select PGrp from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("PGrp").Value) Then Account_Group = rs.Fields("PGrp").Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Follows the same parent-group walk as Party_Group but returns ALIAS. There is no bulk
    ''' branch, so TMPSRNO is ignored.
    ''' </summary>
    Public Function Party_Group_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Group_Alias = ""

        Dim StrSQL As String = " SELECT ALIAS FROM MASTER1 WHERE CODE IN ( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
        If (CacheRecordset.State = 1) Then CacheRecordset.Close()
        CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Indsss As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Party_Group_Alias = CacheRecordset.Fields(0).Value
        End If

    End Function
    ''' <summary>
    ''' Uses both keys like Account_Group. With a zero voucher code it still queries TRAN2 for
    ''' VCHCODE=0 rather than reading BulkUBCPrint.
    ''' </summary>
    Public Function Account_Group_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Group_Alias = ""


        Dim StrSQL As String = " SELECT ALIAS FROM MASTER1 WHERE CODE IN ( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ")) "
        If (CacheRecordset.State = 1) Then CacheRecordset.Close()
        CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Indsss As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Account_Group_Alias = CacheRecordset.Fields(0).Value
        End If

    End Function
    ''' <summary>
    ''' Returns column t2 of a MASTER1 row. That row is reached from the voucher's TRAN1.V1, or in
    ''' the bulk branch from the ItemCode stored on the BulkUBCPrint row.
    ''' </summary>
    Public Function Party_Add_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim StrSQL As String
        Dim Indsss As String
        Party_Add_Line1 = ""


        ' Unlike the other bulk branches, this one does not read the text from BulkUBCPrint
        ' itself; it reads a code there and then looks the code up in MASTER1.
        If (TMPVCHCODE <> 0) Then
            StrSQL = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Indsss = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then _
                    Party_Add_Line1 = CacheRecordset.Fields(0).Value
            End If
        Else
            Dim rs As New ADODB.Recordset
            StrSQL = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            ' Item_Code starts at 0, so a missing row or a NULL ItemCode still produces a
            ' well-formed numeric query in the next step.
            Dim Item_Code As Long = 0
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("ItemCode").Value) Then _
                Item_Code = rs.Fields("ItemCode").Value
            End If
            ' ItemCode 120 gives "SELECT t2 FROM MASTER1 WHERE CODE IN (120) ". When the bulk row
            ' is missing this becomes CODE IN (0), and the result is t2 of a MASTER1 row with code
            ' 0 if one exists, otherwise empty.
            StrSQL = "SELECT t2 FROM MASTER1 WHERE CODE IN (" & Item_Code & ") "
            ' The second step goes back to the shared CacheRecordset, which may still be open from
            ' an earlier call, so it is closed before this Open.
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then _
                    Party_Add_Line1 = CacheRecordset.Fields(0).Value
            End If
        End If


    End Function
    ''' <summary>
    ''' Same two-path lookup as Party_Add_Line1 but reads column t3; the two methods are kept in
    ''' step, so a change to one usually belongs in both.
    ''' </summary>
    Public Function Party_Add_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim StrSQL As String
        Dim Indsss As String
        Party_Add_Line2 = ""

        If (TMPVCHCODE <> 0) Then
            StrSQL = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Indsss = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then _
                    Party_Add_Line2 = CacheRecordset.Fields(0).Value
            End If
        Else
            Dim rs As New ADODB.Recordset
            StrSQL = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rs = QueryExecutor.RunTmpSqlQueryReturn(StrSQL, 1)
            ' Defaults to 0 for the same reason as in Party_Add_Line1: the next query needs a
            ' number even when BulkUBCPrint has no usable ItemCode.
            Dim Item_Code As Long = 0
            If (rs.RecordCount > 0) Then
                If Not IsDBNull(rs.Fields("ItemCode").Value) Then
                    Item_Code = rs.Fields("ItemCode").Value
                End If
            End If
            ' ItemCode 120 gives "SELECT t3 FROM MASTER1 WHERE CODE IN (120) "; with no bulk row
            ' the query becomes CODE IN (0).
            StrSQL = "SELECT t3 FROM MASTER1 WHERE CODE IN (" & Item_Code & ") "
            If (CacheRecordset.State = 1) Then CacheRecordset.Close()
            CacheRecordset.Open(StrSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                ' As in every method here, only the first record's value is taken, and the result
                ' stays empty when that field is NULL.
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then _
                    Party_Add_Line2 = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

End Class
