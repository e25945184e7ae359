' Each public function turns a voucher code, and sometimes a serial number, into one printable
' text value by building a SQL string, running it on the shared DatabaseHandles.CacheRecordset
' over CacheConnection and reading the first column of the first row. Because every function
' reuses that one recordset, each call closes whatever the previous call left open, so a caller
' must take a returned value before the next call. When no row comes back or the value is null,
' most functions return a single space rather than an empty string. Amount functions hand the
' number to NumberToWords.FormatAmount with two decimals, negating debit values first, and
' Total_Cash_Bank_Amount calls AccNameFromGrp to build the account list for its IN clause.
Imports System.Data.OleDb

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns REFNO from MASTEROPENING for the given voucher code and serial number, or " " when
    ''' no row matches or REFNO is null; only the first row is read if several match.
    ''' </summary>
    Public Function Bill_Refernces(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "SELECT REFNO FROM MASTEROPENING WHERE VCHCODE=" & TMPVCHCODE & " AND SRNO=" & TMPSRNO & " "

        ' CacheRecordset is shared by every function here, and ADO will not Open a recordset that
        ' is already open, so any result left by an earlier call is closed first.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        ' A keyset cursor gives a real RecordCount, which the check below relies on; a
        ' forward-only cursor would report -1 and the value would never be read.
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' Both checks must pass before the field is read, so an empty result and a null field both
        ' leave the default single space.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Looks up MatIssRecType for the voucher and maps codes 0 to 21 to fixed labels; for example,
    ''' a stored 5 gives "NRGP - Non Returnable Goods" and 12 gives "RGP - Returnable Goods". A code
    ''' outside 0 to 21 matches no branch and leaves " ".
    ''' </summary>
    Public Function Voucher_Mode(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SStrSql As String
        Dim ReturnValue As String
        ReturnValue = " "

        SStrSql = " SELECT MatIssRecType , VCHTYPE FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SStrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The tests are separate If blocks rather than ElseIf, so each comparison runs
                ' every time; since the value equals at most one constant, at most one assignment
                ' happens.
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 0 Then
                    ReturnValue = "Fixed Mode"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    ReturnValue = "Challan Reversal"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    ReturnValue = "Issued after Job Work"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 3 Then
                    ReturnValue = "Issued for Job Work"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 4 Then
                    ReturnValue = "Job Order"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 5 Then
                    ReturnValue = "NRGP - Non Returnable Goods"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 6 Then
                    ReturnValue = "Open Mode"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 7 Then
                    ReturnValue = "Open Order"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 8 Then
                    ReturnValue = "Purchase Challan"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 9 Then
                    ReturnValue = "Purchase Return Challan"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 10 Then
                    ReturnValue = "Received after Job Work"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 11 Then
                    ReturnValue = "Received for Job Work"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 12 Then
                    ReturnValue = "RGP - Returnable Goods"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 13 Then
                    ReturnValue = "Sales Challan"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 14 Then
                    ReturnValue = "Sales Return Challan"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 15 Then
                    ReturnValue = "In-House Requisitions"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 16 Then
                    ReturnValue = "Production Order"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 17 Then
                    ReturnValue = "Purchase Requisitions"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 18 Then
                    ReturnValue = "Job Issue"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 19 Then
                    ReturnValue = "Consumption"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 20 Then
                    ReturnValue = "Inward Material"
                End If
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 21 Then
                    ReturnValue = "Outward Material"
                End If
            End If
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' The subquery gets the voucher's VCHTYPE, and the outer query returns printname of the
    ''' master1 row whose v1 equals it; " " is returned when either lookup finds nothing or
    ''' printname is null.
    ''' </summary>
    Public Function Voucher_Type(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select printname from master1 where v1 = (SELECT VCHTYPE FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Uses the same lookup path as Voucher_Type but returns the alias column of the matched
    ''' master1 row.
    ''' </summary>
    Public Function Voucher_Type_Short_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select alias from master1 where v1 = (SELECT VCHTYPE FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return ReturnValue

    End Function
    ''' <summary>
    ''' Runs the same printname query as Voucher_Type, so both return the same text for a given
    ''' voucher.
    ''' </summary>
    Public Function Voucher_Type_Long_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select printname from master1 where v1 = (SELECT VCHTYPE FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns NAME of the MASTER1 row whose CODE is the voucher's SERIESCODE; with IN, several
    ''' matches are possible, and only the first row's value is returned.
    ''' </summary>
    Public Function Voucher_Series(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT SERIESCODE FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Reports the sign of v8 on the tran2 row with trantype 0 for this voucher and serial: -250
    ''' gives "Dr.", while 0 and 250 both give "Cr.", so zero is treated as credit.
    ''' </summary>
    Public Function Account_Type_Dr_Cr(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select v8 from tran2 where trantype=0 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' Comparing the field value against 0 relies on late binding of the Object value;
                ' a non-numeric v8 would raise a conversion error here.
                If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                    ReturnValue = "Cr."
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                    ReturnValue = "Dr."
                End If
            End If

        End If

        Return ReturnValue
    End Function
    ''' <summary>
    ''' The v3 &gt; 0 filter means a row comes back only when this line is positive; a zero or
    ''' negative line yields no row and the result stays " ".
    ''' </summary>
    Public Function Amount_Cr(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select v3 from tran2 where trantype=0 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " and v3 > 0 "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' FormatAmount receives the raw positive value and 2 as the decimal count; the
                ' layout of the text is decided there.
                ReturnValue = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
        Return ReturnValue

    End Function
    ''' <summary>
    ''' Selects only negative v3 and negates it before formatting; for v3 = -1500.5, FormatAmount
    ''' receives 1500.5, so debits print without a minus sign.
    ''' </summary>
    Public Function Amount_Dr(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select v3 from tran2 where trantype=0 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " and v3 < 0"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Same positive-only lookup as Amount_Cr, with " Cr." appended to the formatted amount; when
    ''' no row matches, the plain " " is returned without the suffix.
    ''' </summary>
    Public Function Amount_With_Cr(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select v3 from tran2 where trantype=0 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " and v3 > 0 "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) & " Cr."
            End If
        End If
        Return ReturnValue

    End Function
    ''' <summary>
    ''' Same negative-only lookup and sign flip as Amount_Dr, with " Dr." appended; for v3 = -40,
    ''' FormatAmount receives 40 and the suffix follows.
    ''' </summary>
    Public Function Amount_With_Dr(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select v3 from tran2 where trantype=0 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " and v3 < 0"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2) & " Dr."
            End If
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Adds up the positive v3 values across every trantype 0 row of the voucher, whatever the
    ''' serial; for lines of 100, -40 and 60, the result is the formatted 160.
    ''' </summary>
    Public Function Amount_Grand_Total_Cr(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select sum(v3) from tran2 where trantype=0 and vchcode=" & TMPVCHCODE & " and v3 > 0 "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' SUM over no matching rows still returns one row holding NULL, so RecordCount is 1 and
        ' the IsDBNull test is what leaves " " in that case.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
        Return ReturnValue

    End Function
    ''' <summary>
    ''' Adds up the negative v3 values of the voucher's trantype 0 rows and flips the sign; for
    ''' lines of 100, -40 and -25, the sum is -65 and FormatAmount receives 65.
    ''' </summary>
    Public Function Amount_Grand_Total_Dr(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select sum(v3) from tran2 where trantype=0 and vchcode=" & TMPVCHCODE & " and v3 < 0"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        Return ReturnValue

    End Function
    ''' <summary>
    ''' Returns the t1 column of the voucher's tran1 row as text, or " " when there is no row or it
    ''' is null.
    ''' </summary>
    Public Function GST_Nature(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String

        SstrSql = "select t1 from tran1 where vchcode=" & TMPVCHCODE & " "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return ReturnValue

    End Function
    ''' <summary>
    ''' The Cancelled = 0 filter excludes cancelled vouchers, so a cancelled voucher returns " "
    ''' rather than its amount.
    ''' </summary>
    Public Function Total_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SstrSql As String
        Dim ReturnValue As String
        ReturnValue = " "

        'if cancelled = 0 then means that the voucher is not cancelled else voucher is cancelled.
        SstrSql = "select amount from tran1 where vchcode=" & TMPVCHCODE & " and Cancelled = 0 "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Builds a comma-separated list of master1 codes whose parentgrp is 111, 112 or 128, for use
    ''' inside an SQL IN clause. The list always starts with "0", so the clause stays valid SQL when
    ''' no codes match; for codes 5 and 9, the result is "0,5,9".
    ''' </summary>
    Public Function AccNameFromGrp() As String
        AccNameFromGrp = ""
        Dim SStrsql As String

        ' This seed replaces the empty string set just above and is what keeps the list non-empty.
        AccNameFromGrp = "0"

        SStrsql = "select code from  master1 where parentgrp in (111,112,128) "
        ' This opens the shared recordset, so calling it while a caller is still reading
        ' CacheRecordset would discard that caller's rows.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SStrsql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        ' Every row is appended in the order the recordset returns it; the function leaves the
        ' recordset open at EOF, and the next caller's close-check handles it.
        Do While Not DatabaseHandles.CacheRecordset.EOF
            AccNameFromGrp = AccNameFromGrp & "," & DatabaseHandles.CacheRecordset.Fields(0).Value

            DatabaseHandles.CacheRecordset.MoveNext()
        Loop

    End Function

    ''' <summary>
    ''' Sums v3 over all tran2 rows of the voucher, of any trantype, whose mastercode1 is in the
    ''' AccNameFromGrp list. The sum keeps its sign, so a net negative total is passed to
    ''' FormatAmount unchanged.
    ''' </summary>
    Public Function Total_Cash_Bank_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SstrSql As String
        Dim ReturnValue As String
        ReturnValue = " "

        ' AccNameFromGrp runs while this string is built, and uses and leaves open the shared
        ' recordset before the close-check below, so that order is what lets the sum query open
        ' cleanly.
        SstrSql = "select sum(v3) from tran2 where vchcode=" & TMPVCHCODE & " and mastercode1 in(" & AccNameFromGrp() & ") "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
        Return ReturnValue
    End Function
    Public Function User_Image(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = "Pending**********"

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Returns AppGlobals.DefaultText whatever voucher is passed; assigning to the function name
    ''' sets the return value.
    ''' </summary>
    Public Function User_Name_Current(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        User_Name_Current = AppGlobals.DefaultText

    End Function
    ''' <summary>
    ''' In a .NET format string, "/" is replaced by the culture's date separator, so on a system
    ''' that uses dashes the text comes out as MM-yyyy; the Replace turns it back into MM/yyyy.
    ''' </summary>
    Public Function Current_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim rvbind As String
        rvbind = Format(Now(), "MM/yyyy")
        rvbind = rvbind.Replace("-", "/")

        Return rvbind
    End Function
    ''' <summary>
    ''' Picks msg1 from a dailymassage row whose date to ValidUpDate range contains the voucher's
    ''' dated value and whose vchseries equals the voucher's seriescode. If no such row exists, it
    ''' repeats the search without the series condition, so a message with no series match can still
    ''' be used.
    ''' </summary>
    Public Function Daily_Message1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SstrSql As String
        Dim ReturnValue As String
        ReturnValue = " "
        SstrSql = "select top 1 msg1 from dailymassage where (select dated from tran1 where vchcode = " & TMPVCHCODE & ") >= date "
        SstrSql = SstrSql & " and (select dated from tran1 where vchcode = " & TMPVCHCODE & ") <= ValidUpDate "
        SstrSql = SstrSql & " and vchseries=(select seriescode from tran1 where vchcode = " & TMPVCHCODE & ") "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' The fallback runs only when the first query returns no rows; if a series row matches but
        ' msg1 is null, the result is " " and no wider search is made.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        Else
            SstrSql = ""
            SstrSql = "select top 1 msg1 from dailymassage where (select dated from tran1 where vchcode = " & TMPVCHCODE & ") >= date "
            SstrSql = SstrSql & " and (select dated from tran1 where vchcode = " & TMPVCHCODE & ") <= ValidUpDate "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Same two-step search as Daily_Message1, returning msg2; the series-specific row is tried
    ''' first, then any row whose date range contains the voucher date.
    ''' </summary>
    Public Function Daily_Message2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SstrSql As String
        Dim ReturnValue As String
        ReturnValue = " "
        SstrSql = "select top 1 msg2 from dailymassage where (select dated from tran1 where vchcode = " & TMPVCHCODE & ") >= date "
        SstrSql = SstrSql & " and (select dated from tran1 where vchcode = " & TMPVCHCODE & ") <= ValidUpDate "
        SstrSql = SstrSql & " and vchseries=(select seriescode from tran1 where vchcode = " & TMPVCHCODE & ") "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        Else
            SstrSql = ""
            SstrSql = "select top 1 msg2 from dailymassage where (select dated from tran1 where vchcode = " & TMPVCHCODE & ") >= date "
            SstrSql = SstrSql & " and (select dated from tran1 where vchcode = " & TMPVCHCODE & ") <= ValidUpDate "
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
        Return ReturnValue
    End Function
    Public Function Payment_Receipt_Mode(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = "Pending**********"

        Return ReturnValue
    End Function
    Public Function Account_Alt_Curr_Symbol(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = "Pending**********"
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Returns T1 from the voucher's trantype 0 tran2 row at this serial number, or " " when there
    ''' is no row or it is null.
    ''' </summary>
    Public Function Payment_Receipt_Mode_Narration(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SstrSql As String
        Dim ReturnValue As String
        ReturnValue = " "
        SstrSql = "select T1 from tran2 where trantype=0 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " "

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Dated2 of the voucher is converted to text by Visual Basic's implicit conversion on
    ''' assignment, so its layout follows the system's date settings.
    ''' </summary>
    Public Function PDC_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnValue As String
        ReturnValue = " "
        Dim SstrSql As String
        SstrSql = "SELECT Dated2 FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' USERNAME is bracketed in the SQL so it is read as a column name; the value stored on the
    ''' voucher's tran1 row is returned, or " " when absent or null.
    ''' </summary>
    Public Function User_Name_Vch_Created(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SstrSql As String
        Dim ReturnValue As String
        ReturnValue = " "
        SstrSql = "SELECT [USERNAME] FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SstrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ReturnValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return ReturnValue
    End Function
End Class
