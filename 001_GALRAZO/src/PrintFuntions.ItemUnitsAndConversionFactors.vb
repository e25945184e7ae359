' Reads display text for one line of a voucher from MASTER1. It starts from the row that line
' points to in TRAN2 (MASTERCODE1), and either returns that row's own V5, V9, T1, T2 or T3 columns
' or follows its V1, V4 or V8 code to a second MASTER1 row and returns that row's NAME, ALIAS,
' PRINTNAME or T1. Every method builds one SQL string, opens it on the shared
' DatabaseHandles.CacheRecordset and returns field 0 of the current row, or an empty string when
' nothing is found or the value is null. Because all of them reuse that one recordset, each call
' closes and replaces whatever an earlier call left open. A caller must not keep reading the
' recordset after calling another method here.
Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns NAME of the MASTER1 row whose CODE is the V8 value of the line's MASTERCODE1 row,
    ''' for a TRAN2 line with TRANTYPE 1 or 5. TMPVCHCODE and TMPSRNO together select the line.
    ''' </summary>
    Public Function Item_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Sub_Unit = ""
        Dim strSql1 As String
        ' The query resolves three levels. TRAN2 gives MASTERCODE1 for the line. MASTER1 then
        ' gives that row's V8. A second MASTER1 lookup gives the NAME for that V8 code.
        strSql1 = "SELECT  NAME FROM  MASTER1 WHERE CODE IN (SELECT V8 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        ' A negative TMPSRNO skips TRAN2, and TMPVCHCODE is then taken as the MASTER1 code itself.
        ' For example, TMPSRNO = -1 and TMPVCHCODE = 250 read V8 from row 250 and then the NAME of
        ' the row with that V8 code.
        If TMPSRNO < 0 Then
            strSql1 = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT V8 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        ' State 1 is an open recordset. Closing it first is required before Open can run again on
        ' the same shared object, which the previous call in this class may have left open.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        ' When no row matches or the column is null, the empty string set at the start is
        ' returned. When the subquery yields several rows, only the current record's value is
        ' read.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Sub_Unit = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Sub_Unit
    End Function
    ''' <summary>
    ''' Returns NAME of the row named by the item's V4 code. TMPVCHCODE chooses where the item comes
    ''' from: a TRAN2 line when it is nonzero, or a BulkUBCPrint row keyed by TMPSRNO when it is
    ''' zero.
    ''' </summary>
    Public Function Item_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' There is no Return statement, so the value last assigned to the function-name variable
        ' is what End Function hands back.
        Item_Alt_Unit = ""
        Dim strSql1 As String
        ' A Long used as a condition is True for any nonzero value. A zero TMPVCHCODE therefore
        ' goes to the BulkUBCPrint branch, whatever TMPSRNO is.
        If TMPVCHCODE Then
            strSql1 = "SELECT  NAME FROM  MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
            ' The negative-TMPSRNO shortcut applies only inside the nonzero branch. With
            ' TMPVCHCODE = 0, a negative TMPSRNO is looked up as a SrNo in BulkUBCPrint instead.
            If TMPSRNO < 0 Then
                strSql1 = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
            End If
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
            Dim Item_Sale_Main_Unit As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    Item_Alt_Unit = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            Dim ItmCode As Long
            ' The item code is taken from BulkUBCPrint by SrNo through AppGlobals.QueryExecutor
            ' rather than through the shared cache connection. This result lives in its own
            ' recordset, rs_Check.
            strSql1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs_Check As ADODB.Recordset = New ADODB.Recordset
            rs_Check = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(strSql1, 1)

            ' ItmCode stays 0 when BulkUBCPrint has no row for TMPSRNO or its ItemCode is null.
            ' The next query then looks up CODE 0, and the result is empty unless MASTER1 holds
            ' such a row.
            ItmCode = 0
            If rs_Check.RecordCount > 0 Then
                If Not IsDBNull(rs_Check.Fields("ItemCode").Value) Then
                    ItmCode = rs_Check.Fields("ItemCode").Value
                End If
            End If

            ' This is the same V4-to-NAME lookup as the nonzero branch, but keyed by the item code
            ' found in BulkUBCPrint instead of a TRAN2 line.
            strSql1 = "SELECT name FROM MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE IN (" & ItmCode & ")) "

            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            ' The shared cache recordset is reopened here, so anything an earlier method left in
            ' it is discarded.
            DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    Item_Alt_Unit = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If



    End Function
    ''' <summary>
    ''' Returns the alias of the unit in V1, for a TRANTYPE 1 or 5 line.
    ''' </summary>
    Public Function Item_Main_Unit_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Main_Unit_Alias = ""
        Dim strSql1 As String
        ' ALIAS is read from the row named by V1. TRANTYPE 1 and 5 lines both qualify, matching
        ' the filter used by the sub-unit name and alias lookups.
        strSql1 = "SELECT ALIAS FROM  MASTER1 WHERE CODE IN (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        ' With a negative TMPSRNO, TMPVCHCODE is used directly as the MASTER1 code whose V1 is
        ' followed.
        If TMPSRNO < 0 Then
            strSql1 = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT V1 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Main_Unit_Alias = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Main_Unit_Alias
    End Function

    ''' <summary>
    ''' Returns the alias of the unit in V8, for a TRANTYPE 1 or 5 line as Item_Sub_Unit reads it.
    ''' </summary>
    Public Function Item_Sub_Unit_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Sub_Unit_Alias = ""
        Dim strSql1 As String
        ' Identical in shape to Item_Sub_Unit except that ALIAS is selected instead of NAME. Both
        ' start from V8 and filter TRANTYPE in (1,5).
        strSql1 = "SELECT ALIAS FROM  MASTER1 WHERE CODE IN (SELECT V8 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT V8 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        ' The recordset is closed first because it is shared with every other lookup in this
        ' class.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Sub_Unit_Alias = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Sub_Unit_Alias
    End Function
    ''' <summary>
    ''' Returns ALIAS of the row named by V4. The TRAN2 filter here is TRANTYPE=1 alone, so a
    ''' TRANTYPE 5 line that Item_Alt_Unit would resolve yields an empty string here.
    ''' </summary>
    Public Function Item_Alt_Unit_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Alt_Unit_Alias = ""
        Dim strSql1 As String
        strSql1 = "SELECT ALIAS FROM  MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        ' A negative TMPSRNO treats TMPVCHCODE as the MASTER1 code. There is no BulkUBCPrint
        ' fallback when TMPVCHCODE is zero.
        If TMPSRNO < 0 Then
            strSql1 = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Alt_Unit_Alias = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Alt_Unit_Alias
    End Function
    ''' <summary>
    ''' Returns PRINTNAME of the row named by V1 for a TRANTYPE 1 line. An empty string comes back
    ''' when the line, the V1 row or its PRINTNAME is missing.
    ''' </summary>
    Public Function Item_Main_Unit_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Main_Unit_Print_Name = ""
        Dim strSql1 As String
        strSql1 = "SELECT PRINTNAME FROM  MASTER1 WHERE CODE IN (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT V1 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Main_Unit_Print_Name = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Main_Unit_Print_Name
    End Function
    ''' <summary>
    ''' Returns PRINTNAME of the row named by V8, with the same TRANTYPE=1 filter and negative-SrNo
    ''' shortcut as the other print-name lookups.
    ''' </summary>
    Public Function Item_Sub_Unit_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Sub_Unit_Print_Name = ""
        Dim strSql1 As String
        strSql1 = "SELECT PRINTNAME FROM  MASTER1 WHERE CODE IN (SELECT V8 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT V8 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Sub_Unit_Print_Name = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Sub_Unit_Print_Name
    End Function
    ''' <summary>
    ''' Returns PRINTNAME of the row named by V4. A zero TMPVCHCODE is simply queried as VCHCODE 0
    ''' in TRAN2 here.
    ''' </summary>
    Public Function Item_Alt_Unit_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Alt_Unit_Print_Name = ""
        Dim strSql1 As String
        strSql1 = "SELECT PRINTNAME FROM  MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Alt_Unit_Print_Name = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Alt_Unit_Print_Name
    End Function

    ''' <summary>
    ''' Returns T1 of the row reached through V1. This is one level further than
    ''' Item_Description1_Master, which reads T1 from the line's own MASTER1 row.
    ''' </summary>
    Public Function Item_Main_Unit_UQC(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Main_Unit_UQC = ""
        Dim strSql1 As String
        strSql1 = "SELECT T1 FROM  MASTER1 WHERE CODE IN (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT T1 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Main_Unit_UQC = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Main_Unit_UQC
    End Function

    ''' <summary>
    ''' Returns T1 of the row reached through V8 for a TRANTYPE 1 line, or directly from code
    ''' TMPVCHCODE when TMPSRNO is negative.
    ''' </summary>
    Public Function Item_Sub_Unit_UQC(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Sub_Unit_UQC = ""
        Dim strSql1 As String
        strSql1 = "SELECT T1 FROM  MASTER1 WHERE CODE IN (SELECT V8 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT T1 FROM MASTER1 WHERE CODE IN (SELECT V8 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Sub_Unit_UQC = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Sub_Unit_UQC
    End Function
    ''' <summary>
    ''' Returns T1 of the row reached through V4. It follows the same pattern as the V1 and V8
    ''' versions above.
    ''' </summary>
    Public Function Item_Alt_Unit_UQC(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Alt_Unit_UQC = ""
        Dim strSql1 As String
        strSql1 = "SELECT T1 FROM  MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT T1 FROM MASTER1 WHERE CODE IN (SELECT V4 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Sale_Main_Unit As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Alt_Unit_UQC = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Alt_Unit_UQC
    End Function


    ''' <summary>
    ''' Returns V5 of the line's own MASTER1 row, not of a row it points to, formatted through
    ''' NumberToWords.FormatAmount. Like Item_Alt_Unit, it falls back to BulkUBCPrint when
    ''' TMPVCHCODE is zero.
    ''' </summary>
    Public Function Item_Con_Factor_Main_Alt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Con_Factor_Main_Alt = ""
        Dim strSql1 As String
        ' Any nonzero TMPVCHCODE takes this branch, including negative ones. Only 0 selects the
        ' BulkUBCPrint path.
        If TMPVCHCODE Then
            strSql1 = "SELECT V5 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
            If TMPSRNO < 0 Then
                strSql1 = "SELECT V5 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
            End If
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
            Dim Item_Con_Factor_Main_Alt1 As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    ' The raw V5 value is not returned. For example, a stored V5 of 12 comes back
                    ' as whatever FormatAmount(12, 2) produces, and a null V5 leaves the result
                    ' empty.
                    Item_Con_Factor_Main_Alt = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                End If
            End If
        Else
            Dim ItmCode As Long
            ' The item code comes from BulkUBCPrint by SrNo. A missing row or null ItemCode leaves
            ' ItmCode at 0 for the next query.
            strSql1 = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs_Check As ADODB.Recordset = New ADODB.Recordset
            rs_Check = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(strSql1, 1)

            ItmCode = 0
            If rs_Check.RecordCount > 0 Then
                If Not IsDBNull(rs_Check.Fields("ItemCode").Value) Then
                    ItmCode = rs_Check.Fields("ItemCode").Value
                End If
            End If

            ' The V5 value is read straight from the item row found in BulkUBCPrint, with no TRAN2
            ' step.
            strSql1 = "SELECT V5 FROM MASTER1 WHERE CODE IN (" & ItmCode & ") "

            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    Item_Con_Factor_Main_Alt = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns V9 of the line's own MASTER1 row through FormatAmount with 2. Unlike
    ''' Item_Con_Factor_Main_Alt, it has no BulkUBCPrint branch, so a zero TMPVCHCODE is looked up
    ''' as VCHCODE 0.
    ''' </summary>
    Public Function Item_Con_Factor_Alt_Sub(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Con_Factor_Alt_Sub = ""

        Dim strSql1 As String
        strSql1 = "SELECT V9 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        ' A negative TMPSRNO reads V9 from MASTER1 code TMPVCHCODE directly.
        If TMPSRNO < 0 Then
            strSql1 = "SELECT V9 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Con_Factor_Main_Alt As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Con_Factor_Alt_Sub = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns T1 of the line's own MASTER1 row. The unit-row step used by the lookups above is
    ''' skipped, so only TRAN2 and one MASTER1 read are involved.
    ''' </summary>
    Public Function Item_Description1_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Description1_Master = ""
        Dim strSql1 As String
        strSql1 = "SELECT T1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        ' A negative TMPSRNO means TMPVCHCODE already is the MASTER1 code to read.
        If TMPSRNO < 0 Then
            strSql1 = "SELECT T1 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Description1_Master1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description1_Master = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Description1_Master
    End Function
    ''' <summary>
    ''' Returns T2 of the line's own MASTER1 row, following the same rules as
    ''' Item_Description1_Master.
    ''' </summary>
    Public Function Item_Description2_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Description2_Master = ""
        Dim strSql1 As String
        strSql1 = "SELECT T2 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT T2 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Description1_Master1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description2_Master = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Description2_Master
    End Function
    ''' <summary>
    ''' Returns T3 of the line's own MASTER1 row. Like the other lookups, it leaves the shared cache
    ''' recordset open for the next call to close.
    ''' </summary>
    Public Function Item_Description3_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Description3_Master = ""
        Dim strSql1 As String
        strSql1 = "SELECT T3 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        If TMPSRNO < 0 Then
            strSql1 = "SELECT T3 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        Dim Item_Description3_Master3 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Item_Description3_Master = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return Item_Description3_Master
    End Function
End Class
