' Looks up identity, tax and bank details of the master record behind a voucher and returns each
' one as a String. Each lookup builds a SELECT against MASTER1 and opens it on the class-level
' Recordset2 over Connection2. It then returns the first column of the current row, or an empty
' string when no row comes back or the value is NULL. Party_ methods reach the master code through
' TRAN1.V1 for the voucher alone. Account_ methods reach it through the TRAN2 row with trantype 0
' for the given serial, and a few methods read the code from BulkUBCPrint when the voucher code is
' zero. Every query method reuses Recordset2, so a caller must read one result before calling the
' next lookup.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing.Printing
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns MASTER1.T19 for the master code held in mastercode1 of the TRAN2 row with trantype
    ''' 0, this serial and this voucher, or an empty string if there is no such row or the value is
    ''' NULL.
    ''' </summary>
    Public Function Account_Shipping_Mobile_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_Mobile_Number = ""
        Dim SqlStr As String
        Dim OrderNo As String
        ' Both numbers are concatenated straight into the SQL text, so they arrive as plain
        ' integers. For example, voucher 1205 and serial 3 give "...srno=3 and VCHCODE=1205".
        SqlStr = "SELECT T19 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        ' State 1 is the ADO open state; Recordset2 is shared by every lookup here, so it has to
        ' be closed before it can be opened on a new query.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        OrderNo = ""
        ' If nothing matches, the function keeps the empty string set at its start. If the
        ' subquery yields several codes, only the value on the first row is returned.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' The field value is converted implicitly to String on assignment.
                Account_Shipping_Mobile_Number = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T10 for the voucher's party. It uses TRAN1.V1 when a voucher code is given,
    ''' and otherwise uses the ItemCode stored on the BulkUBCPrint row for the serial.
    ''' </summary>
    Public Function Party_GSTNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_GSTNo = ""
        Dim SqlStr As String
        Dim partycode As Long
        Dim rs1 As ADODB.Recordset
        ' A zero voucher code selects the bulk-print path. Any other value ignores TMPSRNO,
        ' because TRAN1 is matched on the voucher alone.
        If TMPVCHCODE <> 0 Then
            SqlStr = "SELECT T10 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim PartyName As String
            PartyName = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    Party_GSTNo = Recordset2.Fields(0).Value
                End If
            End If
        Else
            ' Reads the master code for a bulk print from the temporary table through
            ' QueryExecutor rather than through Recordset2, so the shared recordset is not yet
            ' disturbed.
            SqlStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rs1 = New ADODB.Recordset
            rs1 = QueryExecutor.RunTmpSqlQueryReturn(SqlStr, 1)
            ' Starts at zero, so a missing BulkUBCPrint row or a NULL ItemCode still leads to a
            ' MASTER1 query, this time for code 0.
            partycode = 0
            If rs1.RecordCount > 0 Then
                If Not IsDBNull(rs1.Fields("ItemCode").Value) Then
                    partycode = rs1.Fields("ItemCode").Value
                End If
            End If
            ' The code is placed inside IN (...) as a single literal. For example, ItemCode 57
            ' gives "WHERE CODE IN (57)".
            SqlStr = "SELECT T10 FROM MASTER1 WHERE CODE IN (" & partycode & ") "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    Party_GSTNo = Recordset2.Fields(0).Value
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the account GST number (T10). The voucher branch reads the TRAN2 account row with
    ''' trantype 0 for this serial. The bulk-print branch uses the BulkUBCPrint row for the serial.
    ''' </summary>
    Public Function Account_GSTNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_GSTNo = ""
        Dim SqlStr As String
        Dim partycode As Long
        Dim rs1 As ADODB.Recordset
        ' With a voucher code, the serial picks the TRAN2 account row. With code zero, only the
        ' serial is used, to find the BulkUBCPrint row.
        If TMPVCHCODE <> 0 Then
            SqlStr = "SELECT T10 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim PartyName As String
            PartyName = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    Account_GSTNo = Recordset2.Fields(0).Value
                End If
            End If
        Else
            SqlStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rs1 = New ADODB.Recordset
            rs1 = QueryExecutor.RunTmpSqlQueryReturn(SqlStr, 1)
            ' As in Party_GSTNo, a missing or NULL ItemCode leaves the code at 0, and MASTER1 is
            ' then queried for code 0.
            partycode = 0
            If rs1.RecordCount > 0 Then
                If Not IsDBNull(rs1.Fields("ItemCode").Value) Then
                    partycode = rs1.Fields("ItemCode").Value
                End If
            End If
            ' The bulk path is identical to Party_GSTNo, so for a zero voucher code the party and
            ' account GST lookups return the same value.
            SqlStr = "SELECT T10 FROM MASTER1 WHERE CODE IN (" & partycode & ") "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    Account_GSTNo = Recordset2.Fields(0).Value
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T7 for the master code in TRAN1.V1 of the voucher. TMPSRNO is accepted but
    ''' takes no part in the query.
    ''' </summary>
    Public Function Party_TINNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_TINNo = ""
        Dim SqlStr As String
        SqlStr = "SELECT T7 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim OrderNo As String
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Party_TINNo = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    Public Function Type_Of_Dealer(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Type_Of_Dealer = "Pending********"

    End Function
    ''' <summary>
    ''' Returns MASTER1.T7 for the master code of the TRAN2 row with trantype 0 for this serial and
    ''' voucher. There is no bulk-print path, so a zero voucher code simply searches TRAN2 for
    ''' VCHCODE=0.
    ''' </summary>
    Public Function Account_TINNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_TINNo = ""
        Dim SqlStr As String
        Dim OrderNo As String
        SqlStr = "SELECT T7 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Account_TINNo = Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns MASTER1.T1 for the voucher's party. It follows the same two-path scheme as
    ''' Party_GSTNo: TRAN1.V1 for a real voucher, and the BulkUBCPrint ItemCode when the voucher
    ''' code is 0.
    ''' </summary>
    Public Function Party_AadharNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_AadharNo = ""
        Dim SqlStr As String
        Dim partycode As Long
        Dim rs1 As ADODB.Recordset
        If TMPVCHCODE <> 0 Then
            SqlStr = "SELECT T1 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim PartyName As String
            PartyName = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    Party_AadharNo = Recordset2.Fields(0).Value
                End If
            End If
        Else
            ' The serial is the only key into BulkUBCPrint. If the table holds several rows with
            ' this SrNo, the first row returned supplies the code.
            SqlStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rs1 = New ADODB.Recordset
            rs1 = QueryExecutor.RunTmpSqlQueryReturn(SqlStr, 1)
            partycode = 0
            If rs1.RecordCount > 0 Then
                If Not IsDBNull(rs1.Fields("ItemCode").Value) Then
                    partycode = rs1.Fields("ItemCode").Value
                End If
            End If
            SqlStr = "SELECT T1 FROM MASTER1 WHERE CODE IN (" & partycode & ") "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    Party_AadharNo = Recordset2.Fields(0).Value
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T1 for the account row. With a voucher code, it uses TRAN2 with trantype 0
    ''' and this serial; with code zero, it uses the BulkUBCPrint ItemCode for the serial.
    ''' </summary>
    Public Function Account_AadharNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_AadharNo = ""
        Dim SqlStr As String
        Dim partycode As Long
        Dim rs1 As ADODB.Recordset
        If TMPVCHCODE <> 0 Then
            SqlStr = "SELECT T1 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim PartyName As String
            PartyName = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    Account_AadharNo = Recordset2.Fields(0).Value
                End If
            End If
        Else
            SqlStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            rs1 = New ADODB.Recordset
            rs1 = QueryExecutor.RunTmpSqlQueryReturn(SqlStr, 1)
            partycode = 0
            If rs1.RecordCount > 0 Then
                If Not IsDBNull(rs1.Fields("ItemCode").Value) Then
                    partycode = rs1.Fields("ItemCode").Value
                End If
            End If
            ' For a zero voucher code this query is identical to the bulk path of Party_AadharNo,
            ' so both return the same value.
            SqlStr = "SELECT T1 FROM MASTER1 WHERE CODE IN (" & partycode & ") "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    Account_AadharNo = Recordset2.Fields(0).Value
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T11 for the master code in TRAN1.V1 of the voucher. The serial is not used.
    ''' </summary>
    Public Function Party_IEC_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_IEC_Code = ""
        Dim SqlStr As String
        SqlStr = "SELECT T11 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim OrderNo As String
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Party_IEC_Code = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T11 for the master code of the TRAN2 row with trantype 0 for this serial and
    ''' voucher.
    ''' </summary>
    Public Function Account_IEC_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_IEC_Code = ""
        Dim SqlStr As String
        Dim OrderNo As String
        SqlStr = "SELECT T11 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Account_IEC_Code = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T12 for the master code in TRAN1.V1 of the voucher. The serial is not used.
    ''' </summary>
    Public Function Party_IT_PAN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_IT_PAN = ""
        Dim SqlStr As String
        SqlStr = "SELECT T12 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim OrderNo As String
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Party_IT_PAN = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T12 for the master code of the TRAN2 row with trantype 0 for this serial and
    ''' voucher.
    ''' </summary>
    Public Function Account_IT_PAN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_IT_PAN = ""
        Dim SqlStr As String
        Dim OrderNo As String
        SqlStr = "SELECT T12 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Account_IT_PAN = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T17 for the master code in TRAN1.V1 of the voucher. The serial is not used.
    ''' </summary>
    Public Function Party_IT_Ward(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_IT_Ward = ""
        Dim SqlStr As String
        SqlStr = "SELECT T17 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim OrderNo As String
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Party_IT_Ward = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T17 for the master code of the TRAN2 row with trantype 0 for this serial and
    ''' voucher. Only the order of the conditions in the WHERE clause differs from Account_IT_PAN.
    ''' </summary>
    Public Function Account_IT_Ward(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_IT_Ward = ""
        Dim SqlStr As String
        Dim OrderNo As String
        SqlStr = "SELECT T17 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Account_IT_Ward = Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns the numeric code in MASTER1.V36 of the voucher's party into a text label. Codes 0 to
    ''' 11 each map to one label, and any other number returns an empty string.
    ''' </summary>
    Public Function Party_Payee_Catogery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Payee_Catogery = ""
        Dim SqlStr As String
        SqlStr = "SELECT V36 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim OrderNo As String
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' Each branch compares the raw field value with a number, relying on implicit
                ' conversion. For example, V36 = 3 fails the first three tests and yields
                ' "Individual - Non Residents", while V36 = 12 matches no branch and leaves "".
                If Recordset2.Fields(0).Value = 0 Then
                    Party_Payee_Catogery = "Domestic Company"
                ElseIf Recordset2.Fields(0).Value = 1 Then
                    Party_Payee_Catogery = "Partnership Firm"
                ElseIf Recordset2.Fields(0).Value = 2 Then
                    Party_Payee_Catogery = "Individual - Residents"
                ElseIf Recordset2.Fields(0).Value = 3 Then
                    Party_Payee_Catogery = "Individual - Non Residents"
                ElseIf Recordset2.Fields(0).Value = 4 Then
                    Party_Payee_Catogery = "Co-operative Society"
                ElseIf Recordset2.Fields(0).Value = 5 Then
                    Party_Payee_Catogery = "Govt. Body"
                ElseIf Recordset2.Fields(0).Value = 6 Then
                    Party_Payee_Catogery = "Foreign Company"
                ElseIf Recordset2.Fields(0).Value = 7 Then
                    Party_Payee_Catogery = "Body of Individuals"
                ElseIf Recordset2.Fields(0).Value = 8 Then
                    Party_Payee_Catogery = "Association of Persons"
                ElseIf Recordset2.Fields(0).Value = 9 Then
                    Party_Payee_Catogery = "Hindu Undivided Family"
                ElseIf Recordset2.Fields(0).Value = 10 Then
                    Party_Payee_Catogery = "Trust"
                ElseIf Recordset2.Fields(0).Value = 11 Then
                    Party_Payee_Catogery = "Others"
                End If

            End If
        End If
    End Function
    Public Function Account_Payee_Catogery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Payee_Catogery = ""
        Dim SqlStr As String
        Dim OrderNo As String
        SqlStr = "SELECT V36 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' V36 holds a category code from 0 to 11, mapped to the same labels as
                ' Party_Payee_Catogery. Any other value leaves the result as an empty string.
                ' CDbl raises an exception if the field holds non-numeric text.
                Dim Labels() As String = {"Domestic Company", "Partnership Firm", "Individual - Residents", "Individual - Non Residents", "Co-operative Society", "Govt. Body", "Foreign Company", "Body of Individuals", "Association of Persons", "Hindu Undivided Family", "Trust", "Others"}
                Dim CatCode As Double = CDbl(Recordset2.Fields(0).Value)
                ' The Fix test rejects fractional codes. For example, 4.0 passes and indexes
                ' Labels(4), giving "Co-operative Society", while 2.5 or -1 leaves the result
                ' empty.
                If CatCode >= 0 And CatCode <= 11 And CatCode = Fix(CatCode) Then Account_Payee_Catogery = Labels(CInt(CatCode))
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the name of the MASTER1 record whose code equals V37 of the voucher's party, found
    ''' through TRAN1.V1.
    ''' </summary>
    Public Function Party_Bank_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Bank_Name = ""
        Dim SqlStr As String
        ' The correlated subquery yields NULL when V37 matches no MASTER1 code, and that NULL
        ' reaches the IsDBNull check below and becomes an empty string. Its alias mnb is not read;
        ' the value is taken by position.
        SqlStr = "SELECT (select  name from master1  as  m  where m.code = master1.v37 ) as mnb FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim OrderNo As String
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Party_Bank_Name = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same as Party_Bank_Name, except that the record whose V37 is followed is the account from
    ''' the TRAN2 row with trantype 0 for this serial and voucher.
    ''' </summary>
    Public Function Account_Bank_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Bank_Name = ""
        Dim SqlStr As String
        Dim OrderNo As String
        SqlStr = "SELECT (select  name from master1  as  m  where m.code = master1.v37 ) as mnb FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Account_Bank_Name = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns MASTER1.T37 for the master code in TRAN1.V1 of the voucher. The serial is not used,
    ''' and a NULL or missing row gives an empty string.
    ''' </summary>
    Public Function Party_Bank_Account_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Bank_Account_Number = ""
        Dim SqlStr As String
        SqlStr = "SELECT T37 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim OrderNo As String
        OrderNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Party_Bank_Account_Number = Recordset2.Fields(0).Value
            End If
        End If
    End Function

End Class
