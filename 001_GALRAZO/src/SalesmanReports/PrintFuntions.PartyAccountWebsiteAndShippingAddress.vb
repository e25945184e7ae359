' Looks up one field of a MASTER1 record for a voucher line and returns it as a string for report
' printing. The Party functions find the record through TRAN1.V1 of the voucher, and the Account
' functions through TRAN2.mastercode1 of the row matching srno, VCHCODE and trantype 0.
' Account_SkypeID, Party_Website and Account_Website also handle a voucher code of 0 by taking
' ItemCode from BulkUBCPrint as the MASTER1 code. Every function reuses the shared CacheRecordset
' over CacheConnection: it closes it if open, reopens it with its own SQL, reads the first field
' of the first row, and leaves it open. Calls must therefore run one at a time, and each returns
' an empty string when no row or a null value comes back.
Imports GALRAZO
Imports BL

Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns V24 of the MASTER1 record for line TMPSRNO of voucher TMPVCHCODE. If TMPVCHCODE is
    ''' 0, TMPSRNO is instead the SrNo key into BulkUBCPrint.
    ''' </summary>
    Public Function Account_SkypeID(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_SkypeID = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset

        ' A nonzero voucher code resolves the record through TRAN2. Zero switches to the
        ' BulkUBCPrint lookup in the Else branch.
        If TMPVCHCODE <> 0 Then
            TmpSql = "SELECT V24 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
            ' ADO refuses Open on a recordset that is already open, and State 1 is adStateOpen.
            ' Any earlier call may have left CacheRecordset open, so it is closed first.
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            ' Cursor type 2 is adOpenDynamic and lock type 3 is adLockOptimistic. The recordset
            ' stays open after the function returns, until the next call closes it.
            CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
            HL1 = ""
            ' Only the current, first row is read. The IN subquery can match several TRAN2 rows,
            ' and with no ORDER BY the row returned among them is not fixed.
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Account_SkypeID = CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            ' With no voucher code, the SrNo row of BulkUBCPrint supplies ItemCode, which is then
            ' used directly as a MASTER1 CODE.
            TmpSql = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Reco As New ADODB.Recordset
            Reco = QueryExecutor.RunTmpSqlQueryReturn(TmpSql, 1)
            ' CODE starts at 0, so a missing BulkUBCPrint row or a null ItemCode still yields a
            ' valid query, "CODE IN (0)", rather than an empty IN list.
            CODE = 0
            If Reco.RecordCount > 0 Then

                If Not IsDBNull(Reco.Fields("ItemCode").Value) Then
                    CODE = Reco.Fields("ItemCode").Value
                End If
            End If
            ' Example: TMPSRNO 5 with an ItemCode of 1234 builds "SELECT V24 FROM MASTER1 WHERE
            ' CODE IN (1234) ". If that code has no row, the result stays "".
            TmpSql = "SELECT V24 FROM MASTER1 WHERE CODE IN (" & CODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Account_SkypeID = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns T21 of the voucher's party record. In the nonzero branch, TMPSRNO is ignored,
    ''' because the party comes from TRAN1.V1 for the whole voucher and not from a line.
    ''' </summary>
    Public Function Party_Website(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Website = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset

        If TMPVCHCODE <> 0 Then
            ' The TRAN1 subquery is filtered only by VCHCODE. If several TRAN1 rows share that
            ' code, each V1 is matched and only the first MASTER1 row read counts.
            TmpSql = "SELECT T21 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
            HL1 = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Party_Website = CacheRecordset.Fields(0).Value
                End If
            End If
        Else


            ' Uses the same BulkUBCPrint fallback as Account_SkypeID, so a bulk print row resolves
            ' to the same MASTER1 record in both functions.
            TmpSql = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Reco As New ADODB.Recordset
            Reco = QueryExecutor.RunTmpSqlQueryReturn(TmpSql, 1)
            CODE = 0
            If Reco.RecordCount > 0 Then

                If Not IsDBNull(Reco.Fields("ItemCode").Value) Then
                    CODE = Reco.Fields("ItemCode").Value
                End If
            End If
            TmpSql = "SELECT T21 FROM MASTER1 WHERE CODE IN (" & CODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Party_Website = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Reads the same column, T21, as Party_Website. The record here is the line's account from
    ''' TRAN2 rather than the voucher's party from TRAN1.
    ''' </summary>
    Public Function Account_Website(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Website = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset

        If TMPVCHCODE <> 0 Then
            ' Both srno and trantype=0 narrow the TRAN2 rows to one line of the voucher. Dropping
            ' either could return the code of a different line.
            TmpSql = "SELECT T21 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
            HL1 = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Account_Website = CacheRecordset.Fields(0).Value
                End If
            End If
        Else


            ' When VCHCODE is 0, this branch gives the same result as Party_Website, because both
            ' read T21 of the ItemCode record.
            TmpSql = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Reco As New ADODB.Recordset
            Reco = QueryExecutor.RunTmpSqlQueryReturn(TmpSql, 1)
            CODE = 0
            If Reco.RecordCount > 0 Then

                If Not IsDBNull(Reco.Fields("ItemCode").Value) Then
                    CODE = Reco.Fields("ItemCode").Value
                End If
            End If
            TmpSql = "SELECT T21 FROM MASTER1 WHERE CODE IN (" & CODE & ") "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Account_Website = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns t24 of the voucher's party record. TMPSRNO is not used, and there is no BulkUBCPrint
    ''' branch: a voucher code of 0 simply queries TRAN1 with VCHCODE=0.
    ''' </summary>
    Public Function Party_Shipping_Add_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_Add_Line1 = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset


        TmpSql = "SELECT t24 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_Add_Line1 = CacheRecordset.Fields(0).Value
            End If
        End If


    End Function
    ''' <summary>
    ''' Same lookup as Party_Shipping_Add_Line1, but reads t25.
    ''' </summary>
    Public Function Party_Shipping_Add_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_Add_Line2 = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset


        TmpSql = "SELECT t25 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_Add_Line2 = CacheRecordset.Fields(0).Value
            End If
        End If


    End Function
    ''' <summary>
    ''' Same party lookup, reading t26.
    ''' </summary>
    Public Function Party_Shipping_Add_Line3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_Add_Line3 = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset


        TmpSql = "SELECT t26 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_Add_Line3 = CacheRecordset.Fields(0).Value
            End If
        End If


    End Function
    Public Function Party_Shipping_Add_Line4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_Add_Line4 = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset


        TmpSql = "SELECT t27 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_Add_Line4 = CacheRecordset.Fields(0).Value
            End If
        End If


    End Function

    ''' <summary>
    ''' Returns t24 of the line's account record, found through TRAN2 by srno, VCHCODE and trantype
    ''' 0. It has no fallback for a voucher code of 0.
    ''' </summary>
    Public Function Account_Shipping_Add_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_Add_Line1 = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset


        TmpSql = "SELECT t24 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_Add_Line1 = CacheRecordset.Fields(0).Value
            End If
        End If


    End Function
    ''' <summary>
    ''' Account counterpart of Party_Shipping_Add_Line2, reading t25 from the TRAN2-selected record.
    ''' </summary>
    Public Function Account_Shipping_Add_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_Add_Line2 = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset


        TmpSql = "SELECT t25 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_Add_Line2 = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Account counterpart reading t26. The srno and trantype filters keep the lookup to the single
    ''' line passed in.
    ''' </summary>
    Public Function Account_Shipping_Add_Line3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_Add_Line3 = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset


        TmpSql = "SELECT t26 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_Add_Line3 = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Account counterpart reading t27, completing the four t24 to t27 columns for the account
    ''' record.
    ''' </summary>
    Public Function Account_Shipping_Add_Line4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_Add_Line4 = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset


        TmpSql = "SELECT t27 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_Add_Line4 = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' A two-level lookup. The party record's V21 is itself a MASTER1 code, and the NAME of that
    ''' second record is returned rather than V21 itself.
    ''' </summary>
    Public Function Party_Shipping_City(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_City = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        ' Example: voucher 77 has TRAN1.V1 = 300, and record 300 has V21 = 45. The query returns
        ' NAME of record 45. If V21 is null or matches no code, no row comes back and "" is
        ' returned.
        TmpSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V21 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_City = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Same two-level pattern as Party_Shipping_City, but follows V23 of the party record to a
    ''' MASTER1 NAME.
    ''' </summary>
    Public Function Party_Shipping_Country(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_Country = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V23 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_Country = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Same two-level pattern, following V22. City, state and country differ only in which of V21,
    ''' V22 and V23 is followed.
    ''' </summary>
    Public Function Party_Shipping_State(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_State = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V22 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_State = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function


    ''' <summary>
    ''' Returns T31 of the voucher's party record, found through TRAN1.V1. TMPSRNO is ignored.
    ''' </summary>
    Public Function Party_Shipping_skype_Id(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_skype_Id = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT T31 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_skype_Id = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns T31 of the line's account record through TRAN2. This is a different column from the
    ''' V24 that Account_SkypeID reads.
    ''' </summary>
    Public Function Account_Shipping_skype_Id(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_skype_Id = ""
        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT T31 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_skype_Id = CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns T28 of the voucher's party record, with the same single-level TRAN1 lookup as the
    ''' address lines.
    ''' </summary>
    Public Function Party_Shipping_Tel_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_Tel_Number = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT T28 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_Tel_Number = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns T19 of the voucher's party record. Only the column differs from
    ''' Party_Shipping_Tel_Number.
    ''' </summary>
    Public Function Party_Shipping_Mobile_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Shipping_Mobile_Number = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT T19 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_Shipping_Mobile_Number = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Account counterpart of Party_Shipping_City. The inner record comes from TRAN2 by srno,
    ''' VCHCODE and trantype 0, then its V21 code is resolved to a MASTER1 NAME.
    ''' </summary>
    Public Function Account_Shipping_City(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_City = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V21 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_City = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Follows V23 of the line's account record to a MASTER1 NAME, mirroring
    ''' Party_Shipping_Country.
    ''' </summary>
    Public Function Account_Shipping_Country(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_Country = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V23 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_Country = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Follows V22 of the line's account record to a MASTER1 NAME, mirroring Party_Shipping_State.
    ''' </summary>
    Public Function Account_Shipping_State(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_State = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V22 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)
        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_State = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns T28 of the line's account record through TRAN2. A voucher code of 0 has no fallback
    ''' here and normally yields "".
    ''' </summary>
    Public Function Account_Shipping_Tel_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Shipping_Tel_Number = ""

        Dim TmpSql, HL1 As String, CODE As Long, TmpRs As ADODB.Recordset
        TmpSql = "SELECT T28 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpSql, CacheConnection, 2, 3)

        HL1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Account_Shipping_Tel_Number = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function

End Class
