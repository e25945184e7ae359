' Each function here looks up one printable text value for a voucher or a bulk-print line and
' returns it as a string. The values are a party's or an account's city, state or country name, a
' party's telephone field, an account's credit limit, or one field of the voucher's
' opening-reference row. Every query runs through the shared DatabaseHandles.CacheRecordset, which
' each function closes if it is open and then reopens, so a caller must finish reading one result
' before calling the next function. The geographic lookups take two hops inside MASTER1: the
' starting master row holds a code in V18, V19 or V20, and the returned text is the NAME of the
' row with that code. When the voucher code is zero, the starting master is taken from
' BulkUBCPrint by serial number instead of from TRAN1 or TRAN2. Every function returns an empty
' string when no row comes back or the value is NULL.
Imports System.Drawing.Printing
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Reads V24 from the master row named by TRAN2.mastercode1 on the voucher line with this
    ''' serial number and trantype 0. Unlike the city, state and country functions it has no branch
    ''' for a zero voucher code, so zero is placed into the query as it stands.
    ''' </summary>
    Function Account_Credit_Limit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPval As String = "" : Dim TMPSRNOSTring As String

        TMPSRNOSTring = "SELECT V24 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "

        ' ADO will not Open a recordset that is already open, and this recordset is shared by
        ' every function in the class, so any earlier result is closed first.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Tmp As String = ""
        ' Only the first row is read, so if the IN subquery matches several master rows, the
        ' others are ignored.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Assigning a DBNull to a String would throw, so a NULL column is skipped and the
            ' function returns the empty string it started with.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' A non-NULL value is returned through NumberToWords.FormatAmount2 with 2 as its
                ' second argument, not as the raw column text.
                TMPval = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
        Return TMPval
    End Function
    ''' <summary>
    ''' Starts from TRAN1.V1 of the voucher, so TMPSRNO is used only in the zero-voucher branch,
    ''' where it selects the BulkUBCPrint line.
    ''' </summary>
    Function Party_City(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPval As String = ""
        Dim TMPSRNOSTring As String
        ' A zero voucher code selects the bulk-print path, which finds the starting master through
        ' BulkUBCPrint instead of through voucher tables.
        If TMPVCHCODE <> 0 Then
            ' First hop: the master whose code is TRAN1.V1 gives its V18 value. Second hop: the
            ' NAME of the MASTER1 row whose CODE equals that value.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V18 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Tmp As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            ' For example, SrNo 5 with ItemCode 1200 in BulkUBCPrint makes 1200 the starting
            ' master, and the result is the NAME of the row coded by master 1200's V18.
            TMPSRNOSTring = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Rs As ADODB.Recordset = New ADODB.Recordset
            ' This query goes through AppGlobals.QueryExecutor with 1 as its second argument, not
            ' through the cache connection. The recordset it returns replaces the one created on
            ' the line above.
            Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSRNOSTring, 1)
            Dim Tmpcode As Long = 0
            ' If no BulkUBCPrint row matches, or its ItemCode is NULL, Tmpcode stays 0, the next
            ' query becomes CODE IN (0), and the result is whatever master code 0 resolves to, or
            ' empty.
            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    Tmpcode = Rs.Fields("ItemCode").Value
                End If
            End If
            ' The code is concatenated as a number, so the IN list always holds exactly one value
            ' in this branch.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V18 FROM MASTER1 WHERE CODE IN (" & Tmpcode & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return TMPval
    End Function

    ''' <summary>
    ''' Same two-hop lookup through V18 as Party_City. The starting master is TRAN2.mastercode1 on
    ''' the line with this srno and trantype 0, so TMPSRNO matters in both branches.
    ''' </summary>
    Function Account_City(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' The query and fallback match Party_City except for the first hop, so a change to the
        ' lookup shape usually has to be made in both.
        Dim TMPval As String = ""
        Dim TMPSRNOSTring As String
        If TMPVCHCODE <> 0 Then
            ' trantype=0 together with srno pins a single TRAN2 line of the voucher, and that
            ' line's mastercode1 is the starting master.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V18 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Tmp As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            ' In the zero-voucher branch TMPSRNO is a BulkUBCPrint serial number, not a TRAN2
            ' serial number, and the starting master is the same one Party_City uses.
            TMPSRNOSTring = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Rs As ADODB.Recordset = New ADODB.Recordset
            Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSRNOSTring, 1)
            Dim Tmpcode As Long = 0
            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    Tmpcode = Rs.Fields("ItemCode").Value
                End If
            End If
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V18 FROM MASTER1 WHERE CODE IN  (" & Tmpcode & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return TMPval
    End Function
    ''' <summary>
    ''' Same shape as Party_City, but the first hop reads V20 instead of V18. Both branches must use
    ''' the same column or the two paths would print different fields.
    ''' </summary>
    Function Party_Country(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPval As String = ""
        Dim TMPSRNOSTring As String
        If TMPVCHCODE <> 0 Then
            ' Starting master is TRAN1.V1 of the voucher, as in Party_City.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V20 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Tmp As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            TMPSRNOSTring = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Rs As ADODB.Recordset = New ADODB.Recordset
            Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSRNOSTring, 1)
            Dim Tmpcode As Long = 0
            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    Tmpcode = Rs.Fields("ItemCode").Value
                End If
            End If
            ' The bulk-print path resolves through V20 as well, matching the voucher path above.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V20 FROM MASTER1 WHERE CODE IN  (" & Tmpcode & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return TMPval
    End Function

    ''' <summary>
    ''' The account counterpart of Party_Country. It starts from TRAN2.mastercode1 on the trantype 0
    ''' line with this serial number and follows V20 to a NAME.
    ''' </summary>
    Function Account_Country(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPval As String = ""
        Dim TMPSRNOSTring As String
        If TMPVCHCODE <> 0 Then
            ' The string is split across two lines, and the leading space of the second part keeps
            ' "TRAN2" and "WHERE" apart in the SQL.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V20 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 " &
                " WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Tmp As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            TMPSRNOSTring = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Rs As ADODB.Recordset = New ADODB.Recordset
            Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSRNOSTring, 1)
            Dim Tmpcode As Long = 0
            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    Tmpcode = Rs.Fields("ItemCode").Value
                End If
            End If
            ' The fallback is the same as in Party_Country, so in the zero-voucher case the party
            ' and account versions return the same value.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V20 FROM MASTER1 WHERE CODE IN (" & Tmpcode & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return TMPval
    End Function
    ''' <summary>
    ''' Same two-hop shape as Party_City, with V19 as the first-hop column in both branches.
    ''' </summary>
    Function Party_State(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPval As String = ""
        Dim TMPSRNOSTring As String
        If TMPVCHCODE <> 0 Then
            ' Starting master is TRAN1.V1 for the voucher, and then NAME of the row coded by its
            ' V19.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V19 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Tmp As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            TMPSRNOSTring = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Rs As ADODB.Recordset = New ADODB.Recordset
            Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSRNOSTring, 1)
            Dim Tmpcode As Long = 0
            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    Tmpcode = Rs.Fields("ItemCode").Value
                End If
            End If
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V19 FROM MASTER1 WHERE CODE IN (" & Tmpcode & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return TMPval
    End Function

    ''' <summary>
    ''' The account counterpart of Party_State. It follows V19 from TRAN2.mastercode1 on the
    ''' trantype 0 line with this serial number.
    ''' </summary>
    Function Account_State(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPval As String = ""
        Dim TMPSRNOSTring As String
        If TMPVCHCODE <> 0 Then
            ' srno, trantype and VCHCODE all narrow the TRAN2 line. Dropping any of them could
            ' match several lines, and then only the first returned row would be used.
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V19 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Tmp As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            TMPSRNOSTring = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Rs As ADODB.Recordset = New ADODB.Recordset
            Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSRNOSTring, 1)
            Dim Tmpcode As Long = 0
            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    Tmpcode = Rs.Fields("ItemCode").Value
                End If
            End If
            TMPSRNOSTring = "SELECT m1.NAME FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT V19 FROM MASTER1 WHERE CODE IN (" & Tmpcode & ")) "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return TMPval
    End Function

    ''' <summary>
    ''' A single hop: the text is MASTER1.T14 of the starting master itself, with no second lookup
    ''' by code.
    ''' </summary>
    Function Party_Tel_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPval As String = ""
        Dim TMPSRNOSTring As String
        If TMPVCHCODE <> 0 Then
            ' Starting master is TRAN1.V1 of the voucher, as in the other Party functions.
            TMPSRNOSTring = "SELECT T14 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Tmp As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            TMPSRNOSTring = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Rs As ADODB.Recordset = New ADODB.Recordset
            Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSRNOSTring, 1)
            Dim Tmpcode As Long = 0
            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    Tmpcode = Rs.Fields("ItemCode").Value
                End If
            End If
            ' If no BulkUBCPrint row is found, Tmpcode is 0 and this reads T14 of master code 0,
            ' if such a row exists.
            TMPSRNOSTring = "SELECT T14 FROM MASTER1 WHERE CODE IN (" & Tmpcode & ") "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSRNOSTring, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TMPval = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return TMPval
    End Function

    ''' <summary>
    ''' The six Ref functions each read one column of the first masteropening row for this voucher
    ''' and differ only in the column and how it is formatted.
    ''' </summary>
    Function Ref_No_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim TMPVAl As String = ""
        ' TOP 1 limits the result to one row, so a voucher with several masteropening rows yields
        ' only one value here.
        Dim SrnoQuery As String = "SELECT top 1 refno FROM masteropening WHERE VCHCODE=" & TMPVCHCODE
        ' 1 is the numeric value of ADODB adStateOpen, so this is the same close-before-reopen
        ' check used above.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SrnoQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Tmp As String = ""
        ' No row for the voucher gives an empty string, the same as a NULL refno.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVAl = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVAl
    End Function
    ''' <summary>
    ''' Returns the method column of the same TOP 1 masteropening row, as raw column text with no
    ''' mapping.
    ''' </summary>
    Function Ref_Method_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim TMPVAl As String = ""
        Dim SrnoQuery As String = "SELECT top 1 method FROM masteropening WHERE VCHCODE=" & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SrnoQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Tmp As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVAl = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVAl
    End Function
    ''' <summary>
    ''' Returns the amount formatted by NumberToWords.FormatAmount2 with 2 as its second argument.
    ''' The sign is always removed.
    ''' </summary>
    Function Ref_Amount_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim TMPVAl As String = ""
        Dim SrnoQuery As String = "SELECT top 1 amount FROM masteropening WHERE VCHCODE=" & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SrnoQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Tmp As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVAl = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                ' A negative amount is reformatted from its negated value, so -1500 and 1500
                ' produce the same text. Debit or credit is reported separately by Ref_Type_Acc
                ' from the dc column.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                    TMPVAl = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
                End If
            End If
        End If
        Return TMPVAl
    End Function
    ''' <summary>
    ''' Maps the dc column of the first masteropening row to a short label.
    ''' </summary>
    Function Ref_Type_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim TMPVAl As String = ""
        Dim SrnoQuery As String = "SELECT top 1 dc FROM masteropening WHERE VCHCODE=" & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SrnoQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Tmp As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Only 1 and 2 are mapped. Any other non-NULL value matches neither test and
                ' leaves the result empty.
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    TMPVAl = "Dr."
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    TMPVAl = "Cr."
                End If
            End If
        End If
        Return TMPVAl
    End Function
    ''' <summary>
    ''' Returns the duedate of the first masteropening row as text, or empty when it is NULL or no
    ''' row exists.
    ''' </summary>
    Function Ref_DueDate_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim TMPVAl As String = ""
        Dim SrnoQuery As String = "SELECT top 1 duedate FROM masteropening WHERE VCHCODE=" & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SrnoQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Tmp As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The pattern gives a two-digit day, a two-digit month and a four-digit year,
                ' separated by hyphens, whatever the machine's regional date settings are.
                TMPVAl = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        Return TMPVAl
    End Function
    ''' <summary>
    ''' Returns a name instead of a code by resolving masteropening.currcode against MASTER1.
    ''' </summary>
    Function Ref_Currency_Acc(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim TMPVAl As String = ""
        ' The correlated subquery yields NULL when no MASTER1 row has that code. The IsDBNull test
        ' below then leaves the result empty.
        Dim SrnoQuery As String = "SELECT top 1 (select name from master1 where code = masteropening.currcode ) FROM masteropening WHERE VCHCODE=" & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SrnoQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Tmp As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVAl = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVAl
    End Function

End Class
