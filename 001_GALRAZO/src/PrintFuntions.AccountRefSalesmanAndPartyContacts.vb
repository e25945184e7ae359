' Looks up values for a printed document by voucher code and returns each as a string, or an empty
' string when nothing is found. Three functions read the first masteropening row for a voucher: a
' currency amount (always shown as a positive number), and the names of a reference group and a
' salesman taken from master1. The contact functions each read one MASTER1 column for a party or
' an account. When the voucher code is non-zero they find the master through TRAN1 or TRAN2; when
' it is zero they go through BulkUBCPrint by serial number instead. All of them reuse the shared
' DatabaseHandles.Recordset2 on Connection2, so calls must not overlap, and the recordset stays
' open on the last query's rows after each call returns.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the masteropening multiamount of the voucher, formatted by
    ''' NumberToWords.FormatAmount2 with 2 as its second argument, or "" when there is no row or the
    ''' value is NULL. TMPItmSRNO does not enter the query, so every item of one voucher gets the
    ''' same text.
    ''' </summary>
    Function Ref_Currency_Amount_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String

        Dim TmpStr2 As String = ""
        ' The voucher code is joined into the SQL as a number. TOP 1 has no ORDER BY, so if
        ' several masteropening rows share the code, the row used is whichever one the database
        ' returns first.
        Dim tmpsql1 As String = "SELECT top 1 multiamount FROM masteropening WHERE VCHCODE=" & TMPVCHCODE

        ' Recordset2 is shared by every function here. State 1 is adStateOpen, so a result left
        ' open by an earlier call is closed before Open, which would otherwise fail on an already
        ' open recordset.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()

        DatabaseHandles.Recordset2.Open(tmpsql1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Ref_Currency_Amount_Acc = ""

        ' The value is read only when the count is above zero and the field is not NULL. In any
        ' other case TmpStr2 keeps its empty initial value.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                TmpStr2 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                ' A negative amount is formatted again from its negation, replacing the first
                ' result, so the sign never reaches the output. For example, -1250.5 is formatted
                ' as 1250.5, and 1250.5 is formatted as it is.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    TmpStr2 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * (-1)), 2)
                End If
            End If
        End If
        ' The formatted text is returned. Recordset2 is left open and is closed by the next
        ' function that uses it.
        Return TmpStr2
    End Function
    ''' <summary>
    ''' Returns the master1 name of the reference group recorded on the voucher's first
    ''' masteropening row, or "" when there is no row or no name.
    ''' </summary>
    Function Ref_Group_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String

        Dim TmpStr2 As String = ""
        ' The correlated subquery turns masteropening.refgrp into master1.name. If no master1 row
        ' has that code, the column is NULL, and the NULL check below turns that into "".
        Dim tmpsql1 As String = "SELECT top 1 (select name from master1 where code = masteropening.refgrp ) FROM masteropening WHERE VCHCODE=" & TMPVCHCODE

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()

        DatabaseHandles.Recordset2.Open(tmpsql1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Ref_Group_Acc = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' The field value is assigned straight to a String, relying on an implicit
                ' conversion to text.
                TmpStr2 = DatabaseHandles.Recordset2.Fields(0).Value

            End If
        End If
        Return TmpStr2
    End Function
    ''' <summary>
    ''' Returns the master1 name of the salesman recorded on the voucher's first masteropening row,
    ''' or "" when nothing matches. It follows the same steps as Ref_Group_Acc.
    ''' </summary>
    Function Ref_SalesMan_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String

        Dim TmpStr2 As String = ""
        ' saleman1 is resolved to a name through the same correlated subquery pattern used for
        ' refgrp.
        Dim tmpsql1 As String = "SELECT top 1 (select name from master1 where code = masteropening.saleman1 ) FROM masteropening WHERE VCHCODE=" & TMPVCHCODE

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()

        DatabaseHandles.Recordset2.Open(tmpsql1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Ref_SalesMan_Acc = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                TmpStr2 = DatabaseHandles.Recordset2.Fields(0).Value

            End If
        End If
        Return TmpStr2
    End Function
    ''' <summary>
    ''' Returns MASTER1.T14 for the account on a given line of a voucher. When TMPVCHCODE is 0, it
    ''' uses the master whose code is stored as ItemCode in the BulkUBCPrint row with that serial
    ''' number. When nothing matches, the result is "".
    ''' </summary>
    Function Account_Tel_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Account_Tel_Number = ""
        Dim StrGetDistinctcode As String = ""

        ' The branch depends only on the voucher code. Any non-zero code, including a negative
        ' one, takes the voucher path. Zero means the caller is printing from BulkUBCPrint, and
        ' TMPSRNO then means that table's SrNo rather than a line number.
        If TMPVCHCODE <> 0 Then
            ' The TRAN2 row is chosen by line number (srno), trantype 0 and voucher code. The IN
            ' subquery can match several masters, but only the first row returned is read.
            StrGetDistinctcode = "SELECT T14 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ' Only Fields(0) of the current row is read. After Open, that is the first row
                    ' of a non-empty result.
                    Account_Tel_Number = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            ' First lookup of the bulk path: the master code is stored in BulkUBCPrint.ItemCode
            ' for the given SrNo.
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            ' This query goes through AppGlobals.QueryExecutor.RunTmpSqlQueryReturn with argument
            ' 1, not through Recordset2. Its result is held in a separate recordset, so it does
            ' not disturb the shared one.
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' If BulkUBCPrint has no row or ItemCode is NULL, vTmpDistinctcode stays 0 and the
            ' query becomes CODE IN (0). The result is then whatever MASTER1 holds for code 0, or
            ' "" if there is no such row.
            StrGetDistinctcode = "SELECT T14 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Account_Tel_Number = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        ' The function-name variable already holds either the column text or "". Returning it
        ' explicitly gives the same value.
        Return Account_Tel_Number
    End Function
    ''' <summary>
    ''' Returns MASTER1.T18 for the voucher's party, which is the master named in TRAN1.V1. On the
    ''' bulk path it uses BulkUBCPrint.ItemCode instead. TMPSRNO is used only on the bulk path.
    ''' </summary>
    Function Party_Mobile_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Party_Mobile_Number = ""
        Dim StrGetDistinctcode As String = ""

        If TMPVCHCODE <> 0 Then
            ' The party is found through TRAN1 by voucher code alone, with no line filter, unlike
            ' the Account_ functions, which go through TRAN2 lines.
            StrGetDistinctcode = "SELECT T18 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_Mobile_Number = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' On the bulk path this query is the same as the one in Account_Mobile_Number. The two
            ' functions can give different results only when a voucher code is given.
            StrGetDistinctcode = "SELECT T18 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_Mobile_Number = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        Return Party_Mobile_Number
    End Function
    ''' <summary>
    ''' Returns the same MASTER1.T18 column as Party_Mobile_Number. For a voucher, however, it reads
    ''' the master on TRAN2 line TMPSRNO with trantype 0, not the TRAN1 party.
    ''' </summary>
    Function Account_Mobile_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Account_Mobile_Number = ""
        Dim StrGetDistinctcode As String = ""

        If TMPVCHCODE <> 0 Then
            ' The line filter matches Account_Tel_Number's, so both functions resolve the same
            ' master for the same arguments.
            StrGetDistinctcode = "SELECT T18 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Account_Mobile_Number = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' The bulk path resolves the master exactly as Party_Mobile_Number does, so ItemCode 0
            ' or a missing row behaves the same way.
            StrGetDistinctcode = "SELECT T18 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Account_Mobile_Number = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        Return Account_Mobile_Number
    End Function
    ''' <summary>
    ''' Returns MASTER1.T6 for the voucher's TRAN1.V1 party, or for the BulkUBCPrint ItemCode when
    ''' the voucher code is 0. Any failed lookup gives "".
    ''' </summary>
    Function Party_Contact_Person(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Party_Contact_Person = ""
        Dim StrGetDistinctcode As String = ""

        If TMPVCHCODE <> 0 Then
            ' If TRAN1 holds several rows for the voucher with different V1 values, CODE IN
            ' matches several masters, and only the first returned row is used.
            StrGetDistinctcode = "SELECT T6 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_Contact_Person = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' ItemCode is joined into the SQL as a Long, so it always produces a single numeric
            ' code inside IN.
            StrGetDistinctcode = "SELECT T6 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_Contact_Person = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        Return Party_Contact_Person
    End Function
    ''' <summary>
    ''' Returns MASTER1.T9 for the voucher's TRAN1.V1 party, or for the BulkUBCPrint ItemCode when
    ''' the voucher code is 0. There is no Account_ counterpart reading T9 in this class.
    ''' </summary>
    Function Party_Contact_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Party_Contact_Number = ""
        Dim StrGetDistinctcode As String = ""

        If TMPVCHCODE <> 0 Then
            ' This uses the same party lookup as the other Party_ functions, changing only the
            ' selected column.
            StrGetDistinctcode = "SELECT T9 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_Contact_Number = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' The bulk path ignores party and account, so it returns T9 of the printed item's
            ' master.
            StrGetDistinctcode = "SELECT T9 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_Contact_Number = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        Return Party_Contact_Number
    End Function
    ''' <summary>
    ''' Returns MASTER1.T6 for the master on TRAN2 line TMPSRNO of the voucher with trantype 0, or
    ''' for the BulkUBCPrint ItemCode when the voucher code is 0.
    ''' </summary>
    Function Account_Contact_Person(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Account_Contact_Person = ""
        Dim StrGetDistinctcode As String = ""

        If TMPVCHCODE <> 0 Then
            ' The conditions are written in a different order than in Account_Tel_Number, but the
            ' filter is the same, so the same TRAN2 line is chosen.
            StrGetDistinctcode = "SELECT T6 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Account_Contact_Person = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' Same column as Party_Contact_Person, so both return identical text on the bulk path.
            StrGetDistinctcode = "SELECT T6 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Account_Contact_Person = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        Return Account_Contact_Person
    End Function
    ''' <summary>
    ''' Returns MASTER1.T8 for the voucher's TRAN1.V1 party, or for the BulkUBCPrint ItemCode when
    ''' the voucher code is 0. NULL or a missing row gives "".
    ''' </summary>
    Function Party_Email(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Party_Email = ""
        Dim StrGetDistinctcode As String = ""

        If TMPVCHCODE <> 0 Then
            ' Apart from the column, this is the same party lookup used by Party_Mobile_Number and
            ' Party_Contact_Person.
            StrGetDistinctcode = "SELECT T8 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_Email = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' Recordset2 is closed and reopened here as well, so after this call it holds the T8
            ' row, not the BulkUBCPrint lookup.
            StrGetDistinctcode = "SELECT T8 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_Email = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        Return Party_Email
    End Function
    ''' <summary>
    ''' Returns MASTER1.T8 for the master on TRAN2 line TMPSRNO of the voucher with trantype 0, or
    ''' for the BulkUBCPrint ItemCode when the voucher code is 0.
    ''' </summary>
    Function Account_Email(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Account_Email = ""
        Dim StrGetDistinctcode As String = ""

        If TMPVCHCODE <> 0 Then
            ' The trantype 0 filter means only TRAN2 rows of that type are considered. A line
            ' whose rows all have other types returns "".
            StrGetDistinctcode = "SELECT T8 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Account_Email = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' On the bulk path this query is the same as Party_Email's.
            StrGetDistinctcode = "SELECT T8 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Account_Email = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        Return Account_Email
    End Function
    ''' <summary>
    ''' Returns MASTER1.V24 for the voucher's TRAN1.V1 party, or for the BulkUBCPrint ItemCode when
    ''' the voucher code is 0. This is the only contact function here that reads a V column rather
    ''' than a T column.
    ''' </summary>
    Function Party_SkypeID(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Party_SkypeID = ""
        Dim StrGetDistinctcode As String = ""

        If TMPVCHCODE <> 0 Then
            ' The lookup matches the other Party_ functions, and only the selected column differs.
            StrGetDistinctcode = "SELECT V24 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim TmpStr2 As String = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_SkypeID = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            StrGetDistinctcode = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim TmprsGetDistinctcode1 As New ADODB.Recordset
            TmprsGetDistinctcode1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(StrGetDistinctcode, 1)
            Dim vTmpDistinctcode As Long = 0
            If TmprsGetDistinctcode1.RecordCount > 0 Then
                If IsDBNull(TmprsGetDistinctcode1.Fields("ItemCode").Value) = False Then
                    vTmpDistinctcode = TmprsGetDistinctcode1.Fields("ItemCode").Value
                End If
            End If
            ' A missing ItemCode again falls back to code 0.
            StrGetDistinctcode = "SELECT V24 FROM MASTER1 WHERE CODE IN (" & vTmpDistinctcode & ") "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(StrGetDistinctcode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    Party_SkypeID = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        End If
        ' Recordset2 stays open on the V24 result until the next function in this class closes it.
        Return Party_SkypeID
    End Function

End Class
