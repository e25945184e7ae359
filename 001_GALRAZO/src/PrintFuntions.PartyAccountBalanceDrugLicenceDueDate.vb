' Supplies print-field values for a voucher. Each public function takes a voucher code and a
' serial number and returns a string: a balance as figures or words, a master field such as T33,
' T34 or V11, a state code found through two links, or a due date or reference number from
' masteropening. Party_ functions find the account through TRAN1.V1 for the voucher. Account_
' functions find it through mastercode1 of the TRAN2 line with trantype 0 and the given srno.
' Every query runs through the one shared DatabaseHandles.CacheRecordset, which each function
' closes if open and then reopens, so a call overwrites what any earlier call left there and only
' the first returned row is read. Balances come from GetAccountBalance or GetAccountPrevBalance,
' and the currency names used in the word forms come from the master1 row that TRAN1.v23 points
' to.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Turns the party's balance at the voucher date into currency words with the sign dropped, so
    ''' balances of -250 and 250 give the same words.
    ''' </summary>
    Public Function Party_Balance_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vAmt As Double
        Dim vInFigure As String
        Dim vSQL As String
        ' From here any runtime error jumps to EXITING and returns vInFigure as it stands; it
        ' starts as Nothing, so a missing row or an early error yields Nothing rather than an
        ' empty string.
        On Error GoTo EXITING
        Dim vCscSubString As String
        Dim vCscString As String
        ' Both subqueries read the master1 row whose code equals TRAN1.v23, giving its printname
        ' and T1, which are passed to ToCurrencyWords as the second and third arguments.
        vSQL = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        vSQL = vSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        vSQL = vSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        ' State 1 is adStateOpen; the shared recordset has to be closed before Open can reuse it
        ' for a new query, and the same step comes before every query in this class.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A NULL printname or T1 (a voucher without a currency) leaves the name Nothing.
            vCscString = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccstring").Value), Nothing, DatabaseHandles.CacheRecordset.Fields("ccstring").Value)
            vCscSubString = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value), Nothing, DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value)
        End If

        ' V1 is the party account and dated the voucher date; together with a third argument of 0
        ' they are what GetAccountBalance receives.
        vSQL = "SELECT  V1,dated FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Or IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) = False Then
                vAmt = GetAccountBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, 0)
                ' A negative balance is negated before conversion, so ToCurrencyWords only
                ' receives the magnitude; for example, -1200 is passed as 1200.
                If vAmt < 0 Then
                    vInFigure = NumberToWords.ToCurrencyWords(vAmt * -1, vCscString, vCscSubString)
                Else
                    vInFigure = NumberToWords.ToCurrencyWords(vAmt, vCscString, vCscSubString)
                End If
            End If
        End If

EXITING:

        Party_Balance_In_Words = vInFigure
    End Function
    ''' <summary>
    ''' Same steps as Party_Balance_In_Words but for the account on a TRAN2 line; there is no error
    ''' handler here, so a failing query raises to the caller, and a missing row returns an empty
    ''' string.
    ''' </summary>
    Public Function Account_Balance_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vCscSubString As String
        Dim vCscString As String
        Dim vSQL As String

        vSQL = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        vSQL = vSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        vSQL = vSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            vCscString = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccstring").Value), Nothing, DatabaseHandles.CacheRecordset.Fields("ccstring").Value)
            vCscSubString = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value), Nothing, DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value)
        End If

        ' Only the trantype 0 row matching both the voucher and TMPSRNO is read; its mastercode1
        ' and dated give the account and date for the balance.
        vSQL = "SELECT mastercode1,dated FROM TRAN2 WHERE trantype=0 and " & _
                " VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Or IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) = False Then
                ' vAmt is declared inside the block, so it exists only after a TRAN2 row with a
                ' usable account or date has been found.
                Dim vAmt As Double = GetAccountBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, 0)
                If vAmt < 0 Then
                    vInFigure = NumberToWords.ToCurrencyWords(vAmt * -1, vCscString, vCscSubString)
                Else
                    vInFigure = NumberToWords.ToCurrencyWords(vAmt, vCscString, vCscSubString)
                End If
            End If
        End If
        Account_Balance_In_Words = vInFigure
    End Function
    ''' <summary>
    ''' Gives the party's previous balance as a figure with two decimals and a Dr or Cr suffix.
    ''' Unlike GetAccountBalance, GetAccountPrevBalance also receives the voucher code as its third
    ''' argument.
    ''' </summary>
    Public Function Party_Previous_Balance(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vSQL As String
        ' A party whose V1 is a master1 code with parentgrp 111 matches no row here, so the
        ' function returns an empty string for it.
        vSQL = "SELECT  V1,dated,VCHCODE FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & " and  v1 not in ( select code from master1 where parentgrp = 111) "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Or IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) = False Then
                Dim vAmt As Double = GetAccountPrevBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, DatabaseHandles.CacheRecordset.Fields(2).Value, 0)
                ' A negative amount prints as its magnitude followed by Dr, and anything else,
                ' zero included, prints followed by Cr: -1500.5 gives 1500.5 at two decimals plus
                ' " Dr", and 0 gives zero at two decimals plus " Cr".
                If vAmt < 0 Then
                    vInFigure = NumberToWords.FormatAmount(vAmt * -1, 2) & " Dr"
                Else
                    vInFigure = NumberToWords.FormatAmount(vAmt, 2) & " Cr"
                End If
            End If
        End If
        Party_Previous_Balance = vInFigure
    End Function
    ''' <summary>
    ''' Word form of the party's previous balance; unlike Party_Previous_Balance, the TRAN1 query
    ''' here does not filter the party by parentgrp.
    ''' </summary>
    Public Function Party_Previous_Balance_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vCscSubString As String
        Dim vCscString As String
        Dim vSQL As String

        vSQL = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        vSQL = vSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        vSQL = vSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            vCscString = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccstring").Value), Nothing, DatabaseHandles.CacheRecordset.Fields("ccstring").Value)
            vCscSubString = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value), Nothing, DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value)
        End If

        vSQL = "SELECT  V1,dated,VCHCODE FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Or IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) = False Then
                ' Fields(2) is the VCHCODE column, passed as the third argument to
                ' GetAccountPrevBalance, with 0 as the fourth.
                Dim vAmt As Double = GetAccountPrevBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, DatabaseHandles.CacheRecordset.Fields(2).Value, 0)
                If vAmt < 0 Then
                    vInFigure = NumberToWords.ToCurrencyWords(vAmt * -1, vCscString, vCscSubString)
                Else
                    vInFigure = NumberToWords.ToCurrencyWords(vAmt, vCscString, vCscSubString)
                End If
            End If
        End If
        Party_Previous_Balance_In_Words = vInFigure
    End Function
    ''' <summary>
    ''' Figure form for the account on the TRAN2 line: the amount comes from GetAccountBalance with
    ''' that line's account and date, then gets the same Dr or Cr rule as Party_Previous_Balance.
    ''' </summary>
    Public Function Account_Previous_Balance(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vSQL As String
        vSQL = "SELECT  mastercode1,dated FROM TRAN2  WHERE trantype=0 and srno=" & TMPSRNO & "  and VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Or IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) = False Then
                Dim vAmt As Double = GetAccountBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, 0)
                If vAmt < 0 Then
                    vInFigure = NumberToWords.FormatAmount(vAmt * -1, 2) & " Dr"
                Else
                    vInFigure = NumberToWords.FormatAmount(vAmt, 2) & " Cr"
                End If
            End If
        End If
        Account_Previous_Balance = vInFigure
    End Function
    ''' <summary>
    ''' Word form for the TRAN2 account: the currency names come from the voucher's TRAN1.v23
    ''' master, the amount from GetAccountBalance, and the sign is dropped before conversion.
    ''' </summary>
    Public Function Account_Previous_Balance_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vCscSubString As String
        Dim vCscString As String
        Dim vSQL As String
        vSQL = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        vSQL = vSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        vSQL = vSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            vCscString = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccstring").Value), Nothing, DatabaseHandles.CacheRecordset.Fields("ccstring").Value)
            vCscSubString = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value), Nothing, DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value)
        End If

        ' If no trantype 0 line carries serial TMPSRNO, the result stays an empty string even when
        ' the currency names were found.
        vSQL = "SELECT  mastercode1,dated FROM TRAN2  WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Or IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) = False Then
                Dim vAmt As Double = GetAccountBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, 0)
                If vAmt < 0 Then
                    vInFigure = NumberToWords.ToCurrencyWords(vAmt * -1, vCscString, vCscSubString)
                Else
                    vInFigure = NumberToWords.ToCurrencyWords(vAmt, vCscString, vCscSubString)
                End If
            End If
        End If
        Account_Previous_Balance_In_Words = vInFigure
    End Function
    ''' <summary>
    ''' Returns column T33 of the party's master1 row, or an empty string when the voucher has no
    ''' TRAN1 row or the field is NULL; the IN subquery can match several codes, and only the first
    ''' returned row is read.
    ''' </summary>
    Public Function Party_DLNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vDlno As String = ""
        Dim vSQL As String
        vSQL = "SELECT T33 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vInFigure = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                vDlno = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return vDlno
    End Function
    ''' <summary>
    ''' Same T33 lookup for the account on the trantype 0 TRAN2 line with serial TMPSRNO; here the
    ''' value travels in vInFigure.
    ''' </summary>
    Public Function Account_DLNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vDlno As String
        Dim vSQL As String
        vSQL = "SELECT T33 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vDlno = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                vInFigure = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return vInFigure
    End Function
    ''' <summary>
    ''' Like Party_DLNo but reads column T34 of the party's master1 row.
    ''' </summary>
    Public Function Party_DLNo2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vDlno As String = ""
        Dim vSQL As String
        vSQL = "SELECT T34 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vInFigure = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                vDlno = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return vDlno
    End Function
    ''' <summary>
    ''' Like Account_DLNo but reads column T34.
    ''' </summary>
    Public Function Account_DLNo2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vDlno As String
        Dim vSQL As String
        vSQL = "SELECT T34 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vDlno = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                vInFigure = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return vInFigure
    End Function
    ''' <summary>
    ''' Follows two links: the party's master1 row gives V19, and the master1 row with that code
    ''' gives v2, which is returned as text. A NULL V19 matches nothing and returns an empty string.
    ''' </summary>
    Public Function Party_State_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vstatecode As String = ""
        Dim vSQL As String
        vSQL = "select v2 from master1 where code in (SELECT V19 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & "))"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vInFigure = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' Values below 10 get a leading zero, so a v2 of 7 gives "07" while 27 stays "27".
                ' CDbl raises an error for a non-numeric v2, and nothing in this function catches
                ' it.
                If CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value) < 10 Then
                    vstatecode = "0" & DatabaseHandles.CacheRecordset.Fields(0).Value
                Else
                    vstatecode = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return vstatecode
    End Function
    ''' <summary>
    ''' Same two-link lookup, starting from the account on the trantype 0 TRAN2 line with serial
    ''' TMPSRNO; it applies no numeric test, so a v2 of 7 comes back as "7".
    ''' </summary>
    Public Function Account_State_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vstatecode As String
        Dim vSQL As String
        vSQL = "select v2 from master1 where code in (SELECT V19 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & "))"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vstatecode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                If Len(DatabaseHandles.CacheRecordset.Fields(0).Value) < 1 Then
                    vInFigure = "0" & DatabaseHandles.CacheRecordset.Fields(0).Value
                Else
                    vInFigure = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return vInFigure
    End Function

    ''' <summary>
    ''' Returns column V11 of the party's master1 row as text, or an empty string when there is no
    ''' row or the field is NULL.
    ''' </summary>
    Public Function Party_Type_of_Dealer_GST(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vDaleri As String = ""
        Dim vSQL As String
        vSQL = "SELECT V11 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vInFigure = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                vDaleri = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return vDaleri
    End Function
    ''' <summary>
    ''' Same V11 lookup for the account on the trantype 0 TRAN2 line with serial TMPSRNO.
    ''' </summary>
    Public Function Account_Type_of_Dealer_GST(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vDaleri As String
        Dim vSQL As String
        vSQL = "SELECT V11 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vDaleri = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                vInFigure = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return vInFigure
    End Function
    ''' <summary>
    ''' Shows the party balance only when it is above zero, as a two-decimal figure followed by "
    ''' Cr."; a balance of 300 prints as 300 at two decimals plus " Cr.", while zero or -300 returns
    ''' an empty string.
    ''' </summary>
    Public Function Party_Credit_Balance_Available(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vSQL As String
        vSQL = "SELECT  V1,dated FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Or IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) = False Then
                Dim vAmt As Double = GetAccountBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, 0)
                If vAmt > 0 Then
                    vInFigure = NumberToWords.FormatAmount(vAmt, 2) & " Cr."
                End If
            End If
        End If
        Return vInFigure
    End Function
    ''' <summary>
    ''' Same positive-only rule, applied to the account on the TRAN2 line selected by trantype 0 and
    ''' TMPSRNO.
    ''' </summary>
    Public Function Account_Credit_Balance_Available(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vSQL As String
        vSQL = "SELECT  mastercode1,dated FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Or IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) = False Then
                Dim vAmt As Double = GetAccountBalance(DatabaseHandles.CacheRecordset.Fields(0).Value, DatabaseHandles.CacheRecordset.Fields(1).Value, 0)
                If vAmt > 0 Then
                    vInFigure = NumberToWords.FormatAmount(vAmt, 2) & " Cr."
                End If
            End If
        End If
        Return vInFigure
    End Function

    ''' <summary>
    ''' Reads duedate from the first masteropening row matching both the voucher and the serial, and
    ''' formats it as dd-MM-yyyy with a two-digit day and month and a four-digit year; no row or a
    ''' NULL date returns an empty string.
    ''' </summary>
    Public Function Due_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vDuedate As String
        Dim vSQL As String
        vSQL = "SELECT top 1 duedate FROM masteropening WHERE VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vDuedate = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                vInFigure = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        Return vInFigure
    End Function
    ''' <summary>
    ''' Returns refno, as text, from the first masteropening row returned for the voucher; the query
    ''' filters on VCHCODE alone, and no row or a NULL refno gives an empty string.
    ''' </summary>
    Public Function Bill_By_Bill_ReferanceNo(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim vInFigure As String = ""
        Dim vRefno As String
        Dim vSQL As String
        vSQL = "SELECT top 1 refno FROM masteropening WHERE VCHCODE=" & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(vSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        vRefno = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                vInFigure = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return vInFigure
    End Function
End Class
