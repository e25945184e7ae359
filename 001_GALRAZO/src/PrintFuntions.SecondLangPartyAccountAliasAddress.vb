' Looks up second-language text columns in MasterSecondLang, either for the party or account of a
' voucher or for the item code of a BulkUBCPrint row, and returns them as strings for printing.
' Every function takes a voucher code and a serial number. A non-zero voucher code resolves the
' master code through a TRAN1 or TRAN2 subquery. A zero voucher code first reads ItemCode from
' BulkUBCPrint and uses it directly as the master code. Each function then opens the shared
' CacheRecordset on CacheConnection and copies one or two columns of the first row into its
' result, leaving an empty string when no row or a null first column comes back. Because every
' call closes and reopens that one CacheRecordset, any other code still reading it loses its rows
' when one of these functions runs.
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ADODB

Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns column T2 for the voucher's party. On the voucher path the master code comes from
    ''' TRAN1.V1 for that voucher, and TMPSRNO is not used. On the zero-voucher path TMPSRNO selects
    ''' a BulkUBCPrint row instead.
    ''' </summary>
    Public Function Party_Alias_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Assigning to the function name sets the default return value, so every path that finds
        ' no row or a null value ends with an empty string.
        Party_Alias_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        ' Zero is the only switch between the two lookup paths; any other value, negative ones
        ' included, takes the voucher path.
        If TMPVCHCODE <> 0 Then
            ' The voucher code is concatenated as a number; for voucher 1203 the text ends with
            ' "VCHCODE=1203) ". The IN form accepts several TRAN1 rows for one voucher, and a
            ' MasterSecondLang row matching any of them may be the one returned.
            SQL1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            ' State 1 is the ADO open state. Opening a recordset that is already open raises an
            ' error, so it is closed first, which also discards whatever an earlier caller left in
            ' it.
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            ' Only the first row is read, even when the subquery matched several master codes.
            If CacheRecordset.RecordCount > 0 Then
                ' A null T2 leaves the empty default in place instead of being converted to
                ' String.
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Alias_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            ' On this path TMPSRNO is matched against the SrNo column of BulkUBCPrint, not against
            ' any serial number in TRAN1 or TRAN2.
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            ' The ItemCode lookup goes through QueryExecutor with the argument 1 instead of
            ' through CacheRecordset, which is opened afterwards for the text lookup.
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            ' Zero is the fallback master code when no BulkUBCPrint row matches or ItemCode is
            ' null. The next query then runs as "IN (0)" and returns whatever MasterSecondLang
            ' holds for code 0, or nothing.
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    ' ItemCode is converted to Long on assignment, so the value must be numeric
                    ' for this line to succeed.
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            ' ItemCode is used as the master code without any further mapping; for ItemCode 57 the
            ' query reads "WHERE Mastercode IN (57) ".
            SQL1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Alias_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Reads the same T2 column as Party_Alias_AL. On the voucher path, however, the master code
    ''' comes from TRAN2.mastercode1 for the row with trantype 0 and the given srno, so TMPSRNO
    ''' matters on both paths here.
    ''' </summary>
    Public Function Account_Alias_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Alias_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        If TMPVCHCODE <> 0 Then
            ' For voucher 1203 and srno 2, the subquery filters TRAN2 on trantype=0, VCHCODE=1203
            ' and srno=2. A line with any other trantype matches nothing and yields an empty
            ' result.
            SQL1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Account_Alias_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            ' This zero-voucher path is the same as Party_Alias_AL's, so for the same TMPSRNO both
            ' functions return identical text.
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            SQL1 = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Account_Alias_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Follows Party_Alias_AL step for step but selects column T4.
    ''' </summary>
    Public Function Party_Add_Line1_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Add_Line1_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        If TMPVCHCODE <> 0 Then
            ' Uses the same TRAN1.V1 subquery as the other Party_ functions; only the selected
            ' column differs. A change to how the party is resolved has to be repeated in each of
            ' them to keep them consistent.
            SQL1 = "SELECT T4  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_Line1_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            ' Reads T4 for the master code taken from BulkUBCPrint.ItemCode, falling back to code
            ' 0 as described above.
            SQL1 = "SELECT T4  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_Line1_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' The T5 counterpart of Party_Add_Line1_AL. T4 and T5 are the two columns that
    ''' Party_Add_2Line_Line1_AL joins into one line.
    ''' </summary>
    Public Function Party_Add_Line2_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Add_Line2_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        If TMPVCHCODE <> 0 Then
            SQL1 = "SELECT T5  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_Line2_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            ' As in every function here, the empty default survives a missing row or a null T5.
            SQL1 = "SELECT T5  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_Line2_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Joins T4 and T5 with a single space, packing what Party_Add_Line1_AL and Party_Add_Line2_AL
    ''' return separately into one string.
    ''' </summary>
    Public Function Party_Add_2Line_Line1_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Add_2Line_Line1_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        If TMPVCHCODE <> 0 Then
            ' Two columns are selected, so Fields(0) is T4 and Fields(1) is T5, by position.
            SQL1 = "SELECT T4,T5  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            If CacheRecordset.RecordCount > 0 Then
                ' Only T4 is tested for null; when T4 is null the result stays empty even if T5
                ' holds text. With T4 "A" and T5 "B", the result is "A B".
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_2Line_Line1_AL = CacheRecordset.Fields(0).Value & " " & CacheRecordset.Fields(1).Value
                End If
            End If
        Else
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            ' The same two-column query, keyed by the item code from BulkUBCPrint.
            SQL1 = "SELECT T4,T5  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    ' Builds the string exactly as the voucher path does, with the same null test
                    ' on the first column only.
                    Party_Add_2Line_Line1_AL = CacheRecordset.Fields(0).Value & " " & CacheRecordset.Fields(1).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Performs the same join for T6 and T7, matching the separate results of Party_Add_Line3_AL
    ''' and Party_Add_Line4_AL.
    ''' </summary>
    Public Function Party_Add_2Line_Line2_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Add_2Line_Line2_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        If TMPVCHCODE <> 0 Then
            ' Fields(0) is T6 and Fields(1) is T7, by their position in this column list.
            SQL1 = "SELECT T6,T7  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    ' When T6 is null the result is empty whatever T7 holds; with T6 "C" and T7
                    ' "D" it is "C D".
                    Party_Add_2Line_Line2_AL = CacheRecordset.Fields(0).Value & " " & CacheRecordset.Fields(1).Value
                End If
            End If
        Else
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            ' On the zero-voucher path, T6 and T7 are read for the BulkUBCPrint item code.
            SQL1 = "SELECT T6,T7  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_2Line_Line2_AL = CacheRecordset.Fields(0).Value & " " & CacheRecordset.Fields(1).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Selects column T6, either through the voucher's TRAN1.V1 or through the BulkUBCPrint item
    ''' code, and returns an empty string when no row or a null value is found.
    ''' </summary>
    Public Function Party_Add_Line3_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Add_Line3_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        If TMPVCHCODE <> 0 Then
            ' Matches the first half of what Party_Add_2Line_Line2_AL joins.
            SQL1 = "SELECT T6  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_Line3_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            SQL1 = "SELECT T6  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_Line3_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Selects column T7, the last column read by these party functions and the second half of
    ''' Party_Add_2Line_Line2_AL's output.
    ''' </summary>
    Public Function Party_Add_Line4_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Add_Line4_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        If TMPVCHCODE <> 0 Then
            ' Same party subquery as the others; TMPSRNO plays no part on this path.
            SQL1 = "SELECT T7  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_Line4_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            SQL1 = "SELECT T7  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Party_Add_Line4_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Works like Account_Alias_AL with T4 in place of T2. The voucher path resolves the master
    ''' code through TRAN2 (trantype 0, given srno), and the zero-voucher path resolves it through
    ''' BulkUBCPrint.
    ''' </summary>
    Public Function Account_Add_Line1_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Add_Line1_AL = ""
        Dim SQL1 As String
        Dim TMPSRNO1 As Long
        If TMPVCHCODE <> 0 Then
            ' Party_Add_Line1_AL reads T4 for the voucher's TRAN1.V1, whereas this reads T4 for
            ' the account on the given TRAN2 line, so the two results can differ for the same
            ' voucher.
            SQL1 = "SELECT T4  FROM MasterSecondLang WHERE Mastercode IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim DbFld As String
            DbFld = ""
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Account_Add_Line1_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            ' The zero-voucher path makes no distinction between party and account: for the same
            ' TMPSRNO it returns the same text as Party_Add_Line1_AL.
            SQL1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Temprs As New ADODB.Recordset
            Temprs = QueryExecutor.RunTmpSqlQueryReturn(SQL1, 1)
            TMPSRNO1 = 0
            If Temprs.RecordCount > 0 Then
                If IsDBNull(Temprs.Fields("ItemCode").Value) = False Then
                    TMPSRNO1 = Temprs.Fields("ItemCode").Value
                End If
            End If
            ' Closes and reopens the shared CacheRecordset one last time, so after any of these
            ' calls it holds only this single-column result.
            SQL1 = "SELECT T4  FROM MasterSecondLang WHERE Mastercode IN (" & TMPSRNO1 & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQL1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                    Account_Add_Line1_AL = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function
End Class
