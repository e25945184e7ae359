' Looks up settlement details for one voucher code and returns them as strings ready to print. The
' account functions take an account code stored in a SETTLEMENT column and return the matching
' NAME from MASTER1. The amount functions read one amount column of SETTLEMENT and pass it through
' NumberToWords.FormatAmount2. Every function shares DatabaseHandles.Recordset2 on Connection2 and
' closes it if it is open before reopening it with its own query, so each call throws away the
' previous call's result and calls must run one at a time. Each function reads only the first
' returned row and returns an empty string when no row is reported or the value is null.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the MASTER1 name for the CASHACC code of this voucher. Because of the IN subquery,
    ''' any MASTER1 row whose CODE matches a CASHACC value in the voucher's SETTLEMENT rows
    ''' qualifies. When several names come back, only the first row's name is returned, in whatever
    ''' order the database yields.
    ''' </summary>
    Function Settelment_Account1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ACCOUNT As String = ""
        ' The Long voucher code is joined straight into the text, so voucher 42 gives the inner
        ' query SELECT CASHACC FROM SETTLEMENT WHERE VCHCODE=42.
        Dim TMPSQL As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CASHACC   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"

        ' State 1 is the ADO open state. The close is needed because ADO refuses to Open a
        ' recordset that is already open, and the previous lookup in this file leaves Recordset2
        ' open when it returns.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Uses a dynamic cursor with optimistic locking on the shared Connection2. The functions
        ' here only read through it.
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Account1 = ""
        ' ACCOUNT starts as an empty string, so when no rows are reported the caller gets an empty
        ' string rather than Nothing.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Reads the current record, which is the first one right after Open. A null NAME is
            ' skipped and the empty default is kept. Recordset2 stays open after the return until
            ' the next lookup closes it.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then ACCOUNT = DatabaseHandles.Recordset2.Fields(0).Value

        End If
        Return ACCOUNT
    End Function


    ''' <summary>
    ''' Same lookup as Settelment_Account1, but it resolves CARD1ACC, the account column whose name
    ''' matches the CARD1AMT column read by Settelment_Amt2 and Settelment_Amount2.
    ''' </summary>
    Function Settelment_Account2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ACCOUNT As String = ""
        Dim TMPSQL As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CARD1ACC   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Account2 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then ACCOUNT = DatabaseHandles.Recordset2.Fields(0).Value

        End If
        Return ACCOUNT
    End Function

    ''' <summary>
    ''' Same pattern, resolving CARD2ACC. Its name matches CARD2AMT, which Settelment_Amt3 and
    ''' Settelment_Amount3 read.
    ''' </summary>
    Function Settelment_Account3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ACCOUNT As String = ""
        Dim TMPSQL As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CARD2ACC    FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Account3 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then ACCOUNT = DatabaseHandles.Recordset2.Fields(0).Value

        End If
        Return ACCOUNT
    End Function

    ''' <summary>
    ''' Same pattern, resolving CARD3ACC. It is the last card account column looked up here; there
    ''' are no account lookups for CARD4 to CARD10, even though the amount functions read those
    ''' amounts.
    ''' </summary>
    Function Settelment_Account4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ACCOUNT As String = ""
        Dim TMPSQL As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CARD3ACC    FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Account4 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then ACCOUNT = DatabaseHandles.Recordset2.Fields(0).Value

        End If
        Return ACCOUNT
    End Function

    ''' <summary>
    ''' Same pattern, resolving CHEQUEACC. Its name matches the CHEQUEAMT column read by
    ''' Settelment_Amt5 and Settelment_Amount12.
    ''' </summary>
    Function Settelment_Account5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ACCOUNT As String = ""
        Dim TMPSQL As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CHEQUEACC   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Account5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then ACCOUNT = DatabaseHandles.Recordset2.Fields(0).Value

        End If
        Return ACCOUNT
    End Function

    ''' <summary>
    ''' Returns the voucher's CASHAMT passed to NumberToWords.FormatAmount2 with a second argument
    ''' of 2. It issues exactly the same query as Settelment_Amount1, so both return the same string
    ''' for a given voucher.
    ''' </summary>
    Function Settelment_Amt1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        ' Only the amount column is selected, so Fields(0) below is that column. The trailing
        ' empty string adds nothing to the query text.
        Dim TMPSQL As String = "SELECT CASHAMT   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        ' Closing first keeps the shared-recordset rule of every lookup here. Calling two lookups
        ' in a row is fine, but holding Recordset2 from one lookup while calling another is not.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amt1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' CDbl turns the database value into a Double before formatting. A null is skipped by
            ' the IsDBNull test, which leaves the empty string. A value CDbl cannot convert raises
            ' an exception, and nothing in this function catches it.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' The Amt numbering is offset from the card numbers because slot 1 holds cash. Settelment_Amt2
    ''' reads CARD1AMT, with the same null and no-row handling as Settelment_Amt1.
    ''' </summary>
    Function Settelment_Amt2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD1AMT   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amt2 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' Settelment_Amt3 reads CARD2AMT, following the same offset: 3 minus 1 gives card 2.
    ''' </summary>
    Function Settelment_Amt3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD2AMT   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amt3 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' Settelment_Amt4 reads CARD3AMT. It is the last card column in the Amt series.
    ''' </summary>
    Function Settelment_Amt4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD3AMT   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amt4 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' Settelment_Amt5 ends the Amt series on CHEQUEAMT. The Amount series instead goes on through
    ''' CARD10AMT and reaches the cheque column only at Settelment_Amount12.
    ''' </summary>
    Function Settelment_Amt5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CHEQUEAMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amt5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function


    ''' <summary>
    ''' Returns PARTYAMT formatted like the other amounts. Its query and handling are identical to
    ''' Settelment_Party_Amount, so either name gives the same result.
    ''' </summary>
    Function Settelment_Party_Amt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT PARTYAMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Party_Amt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' Same query and formatting as Settelment_Party_Amt: PARTYAMT for the voucher, or an empty
    ''' string when no row is reported or the value is null.
    ''' </summary>
    Function Settelment_Party_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT PARTYAMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Party_Amount = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function


    ''' <summary>
    ''' Settelment_Amount1 reads CASHAMT, the same column as Settelment_Amt1. The Amount series
    ''' matches the Amt series for slots 1 to 4 and differs from slot 5 onward.
    ''' </summary>
    Function Settelment_Amount1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CASHAMT   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' From here to Settelment_Amount11, SettelmentAmountN reads column CARD(N-1)AMT. For example,
    ''' N = 2 gives CARD1AMT.
    ''' </summary>
    Function Settelment_Amount2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD1AMT   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount2 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' N = 3, so this reads CARD2AMT.
    ''' </summary>
    Function Settelment_Amount3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD2AMT   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount3 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' N = 4, so this reads CARD3AMT. This is the last slot where the Amount and Amt series read
    ''' the same column.
    ''' </summary>
    Function Settelment_Amount4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD3AMT   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount4 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' N = 5, so this reads CARD4AMT. Settelment_Amt5, by contrast, reads CHEQUEAMT, so the two
    ''' names with suffix 5 are not interchangeable.
    ''' </summary>
    Function Settelment_Amount5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD4AMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' N = 6, so this reads CARD5AMT.
    ''' </summary>
    Function Settelment_Amount6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD5AMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function


    ''' <summary>
    ''' N = 7, so this reads CARD6AMT.
    ''' </summary>
    Function Settelment_Amount7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD6AMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function


    ''' <summary>
    ''' N = 8, so this reads CARD7AMT.
    ''' </summary>
    Function Settelment_Amount8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD7AMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount8 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' N = 9, so this reads CARD8AMT.
    ''' </summary>
    Function Settelment_Amount9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD8AMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount9 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' N = 10, so this reads CARD9AMT.
    ''' </summary>
    Function Settelment_Amount10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD9AMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function

    ''' <summary>
    ''' N = 11, so this reads CARD10AMT, the highest card column read in this file.
    ''' </summary>
    Function Settelment_Amount11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT CARD10AMT  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount11 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function


    ''' <summary>
    ''' Settelment_Amount12 breaks the CARD(N-1) pattern. It reads the cheque amount, the same
    ''' column Settelment_Amt5 queries as CHEQUEAMT, written here in lower case.
    ''' </summary>
    Function Settelment_Amount12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STRMATTER As String = ""
        Dim TMPSQL As String = "SELECT chequeamt  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Settelment_Amount12 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' As in every amount lookup here, a missing settlement row and a null amount both give
            ' an empty string. Any other value goes through CDbl and FormatAmount2.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then STRMATTER = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)

        End If
        Return STRMATTER
    End Function


End Class
