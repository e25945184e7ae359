' Looks up columns of MASTER1 records linked to a voucher and returns them as strings. Party
' lookups find the master through TRAN1.V1 for the voucher and ignore the line number. Account
' lookups find it through the TRAN2 line with trantype=0 and the given srno. Each function closes
' and reopens the shared Recordset2 on Connection2, so each call discards whatever that recordset
' held and the lookups must run one at a time. Each returns the first column of the current row,
' or an empty string when no row matches or the value is null; optional-field values go through
' MasterOptFldCode2Name first.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns T37 of the master posted on line TMPSRNO of voucher TMPVCHCODE, taking that line's
    ''' mastercode1 from the TRAN2 row with trantype=0.
    ''' </summary>
    Public Function Account_Bank_Account_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' The return value is set only in the success branch below, so a missing TRAN2 line, a
        ' missing master or a null T37 all leave this empty string.
        Account_Bank_Account_Number = ""
        Dim S As String
        Dim TEMP As String
        S = "SELECT T37 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
        ' State 1 means open; ADO raises an error when Open is called on a recordset that is
        ' already open, so it is closed first. Any routine still reading Recordset2 from an
        ' earlier lookup loses that data here.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        ' With zero rows the function keeps its empty-string result.
        If Recordset2.RecordCount > 0 Then
            ' Converting DBNull to String would raise an error, so a null column is skipped and
            ' the result stays empty.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Account_Bank_Account_Number = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Returns T38 of the voucher's party master, found through TRAN1.V1. TMPSRNO is not used, so
    ''' every line of the same voucher gets the same value.
    ''' </summary>
    Public Function Party_Bank_Branch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Bank_Branch = ""
        Dim S As String
        ' If the voucher has several TRAN1 rows naming different V1 codes, several masters can
        ' match and only the current row is read.
        S = "SELECT T38 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Bank_Branch = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Reads T38 of the master on voucher line TMPSRNO, taking the TRAN2 row with trantype=0.
    ''' </summary>
    Public Function Account_Bank_Branch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Starts empty so that no TRAN2 match, no master or a null T38 each return an empty string
        ' rather than raising an error.
        Account_Bank_Branch = ""
        Dim S As String
        Dim TEMP As String
        ' This lookup selects the TRAN2 line with trantype=0. The account number and IFSC lookups
        ' use trantype=0 too, so branch and IFSC for one srno come from the same TRAN2 row.
        S = "SELECT T38 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        ' Closing before reopening lets this method reuse Recordset2 after any earlier lookup in
        ' this class has left it open.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Account_Bank_Branch = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Reads T39 of the master named in TRAN1.V1 for the voucher. It follows the same path as
    ''' Party_Bank_Branch, so branch and IFSC for the party always come from the same master row
    ''' when one matches.
    ''' </summary>
    Public Function Party_Bank_IFSC_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Bank_IFSC_Code = ""
        Dim S As String
        ' TMPSRNO plays no part in the query; only the voucher code selects the TRAN1 row.
        S = "SELECT T39 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Bank_IFSC_Code = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Uses the same TRAN2 filter as Account_Bank_Branch and reads T39 instead of T38.
    ''' </summary>
    Public Function Account_Bank_IFSC_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Bank_IFSC_Code = ""
        Dim S As String
        Dim TEMP As String
        S = "SELECT T39 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2  WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            ' A null T39 leaves the empty string, as in the other lookups.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Account_Bank_IFSC_Code = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Returns one optional column of the party master, or all twenty joined. Unlike the other
    ''' Party lookups, TMPSRNO is used here, and it picks a column, not a voucher line.
    ''' </summary>
    Public Function Party_Optional_Field(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field = ""
        Dim TMPSTRING, QRY As String
        TMPSTRING = "T51"
        ' Addition binds tighter than &, so srno 3 gives "T" & 53 = "T53", and srno 20 gives
        ' "T70". Outside 1..20 the name stays "T51", but the else branch below does not use it.
        If (TMPSRNO > 0 And TMPSRNO <= 20) Then TMPSTRING = "T" & 50 + TMPSRNO

        If (TMPSRNO > 0 And TMPSRNO <= 20) Then
            QRY = "SELECT " & TMPSTRING & " FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        Else
            ' For srno 0, a negative value or anything above 20, the query joins T51 through T70
            ' in one column with ' ; ' between them, using the SQL & concatenation operator. The
            ' caller then gets all twenty values in a single string.
            QRY = "SELECT T51 & ' ; ' & T52 & ' ; ' & T53& ' ; ' & T54& ' ; ' & T55& ' ; ' & T56& ' ; ' & T57& ' ; ' & T58& ' ; ' & T59& ' ; ' & T60& ' ; ' & T61& ' ; ' & T62& ' ; ' & T63& ' ; ' & T64& ' ; ' & T65& ' ; ' & T66& ' ; ' & T67& ' ; ' & T68& ' ; ' & T69& ' ; ' & T70  FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        End If
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(QRY, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            ' The column value is passed through MasterOptFldCode2Name before it is returned. In
            ' the out-of-range case this is the whole joined string. A null column returns an
            ' empty string without that call.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Account_Optional_Field(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Optional_Field = ""
        Dim S, TEMP, TMPSTRING As String
        TMPSTRING = "T51"
        ' Same mapping as the party version: srno 1 gives T51 and srno 20 gives T70.
        If (TMPSRNO > 0 And TMPSRNO <= 20) Then TMPSTRING = "T" & 50 + TMPSRNO

        If (TMPSRNO > 0 And TMPSRNO <= 20) Then
            S = "SELECT " & TMPSTRING & " FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
        Else
            ' TMPSRNO still filters TRAN2 in the joined form. For srno 25, T51 to T70 are returned
            ' only if the voucher has a trantype=0 line numbered 25; otherwise the result is
            ' empty.
            S = "SELECT T51 & ' ; ' & T52 & ' ; ' & T53& ' ; ' & T54& ' ; ' & T55& ' ; ' & T56& ' ; ' & T57& ' ; ' & T58& ' ; ' & T59& ' ; ' & T60& ' ; ' & T61& ' ; ' & T62& ' ; ' & T63& ' ; ' & T64& ' ; ' & T65& ' ; ' & T66& ' ; ' & T67& ' ; ' & T68& ' ; ' & T69& ' ; ' & T70  FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and  VCHCODE=" & TMPVCHCODE & ") "
        End If
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            ' As on the party side, the value passes through MasterOptFldCode2Name, including the
            ' joined string.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Account_Optional_Field = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If

    End Function


    ''' <summary>
    ''' Party_Optional_Field1 to Party_Optional_Field19 each read one fixed column, with FieldN
    ''' reading t(50+N). So Field1 returns what Party_Optional_Field gives for srno 1, and TMPSRNO
    ''' is ignored.
    ''' </summary>
    Public Function Party_Optional_Field1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field1 = ""
        Dim S As String
        ' The master is found through TRAN1.V1 for the voucher, as in Party_Bank_Branch.
        S = "SELECT t51 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field1 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field2 = ""
        Dim S As String
        ' t52 is the column Party_Optional_Field reaches with srno 2.
        S = "SELECT t52 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field2 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field3 = ""
        Dim S As String
        ' Each call runs its own query against the same master row. Printing Field1 to Field19 for
        ' one voucher therefore takes nineteen round trips, while Party_Optional_Field with srno 0
        ' fetches all of them, plus T70, in one.
        S = "SELECT t53 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field3 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field4 = ""
        Dim S As String
        S = "SELECT t54 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            ' Only a non-null value reaches MasterOptFldCode2Name; a null t54 returns an empty
            ' string.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field4 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field5 = ""
        Dim S As String
        S = "SELECT t55 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field5 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function


    Public Function Party_Optional_Field6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field6 = ""
        Dim S As String
        S = "SELECT t56 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field6 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function


    Public Function Party_Optional_Field7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field7 = ""
        Dim S As String
        ' Field7 reads t57, keeping the offset of 50 between the method number and the column
        ' number.
        S = "SELECT t57 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field7 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function


    Public Function Party_Optional_Field8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field8 = ""
        Dim S As String
        S = "SELECT t58 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field8 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field9 = ""
        Dim S As String
        S = "SELECT t59 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field9 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field10 = ""
        Dim S As String
        ' Field10 reads t60, the last column in the fifties.
        S = "SELECT t60 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field10 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field11 = ""
        Dim S As String
        ' Field11 reads t61, and the offset of 50 holds through Field19.
        S = "SELECT t61 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field11 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field12 = ""
        Dim S As String
        S = "SELECT t62 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field12 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field13 = ""
        Dim S As String
        S = "SELECT t63 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field13 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field14 = ""
        Dim S As String
        S = "SELECT t64 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field14 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field15 = ""
        Dim S As String
        ' Field15 reads t65, which Party_Optional_Field reaches with srno 15.
        S = "SELECT t65 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field15 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field16 = ""
        Dim S As String
        S = "SELECT t66 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field16 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field17 = ""
        Dim S As String
        S = "SELECT t67 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field17 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field18 = ""
        Dim S As String
        ' Field18 reads t68.
        S = "SELECT t68 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field18 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function Party_Optional_Field19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TEMP As String
        Party_Optional_Field19 = ""
        Dim S As String
        ' Field19 reads t69. T70, the twentieth optional column, is read in this file only by
        ' Party_Optional_Field and Account_Optional_Field, with srno 20 or in the joined form.
        S = "SELECT t69 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(S, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMP = ""
        If Recordset2.RecordCount > 0 Then
            ' A missing master or a null t69 returns an empty string, as in every lookup in this
            ' class.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Party_Optional_Field19 = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
        End If
    End Function
End Class
