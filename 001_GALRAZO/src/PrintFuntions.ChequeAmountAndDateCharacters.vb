' Produces the text pieces a cheque layout prints for a voucher: the amount in words (whole, or
' split over two lines), the amount in figures, a fixed crossing text, single digits and whole
' values of two dates, and a master's alias. Every function except Account_Payee_Symbol builds a
' SQL string from its numeric arguments and runs it through the shared CacheRecordset on
' CacheConnection. Each one closes whatever result the previous call left open, then reopens, and
' leaves its own result open for the next caller to close. Amounts are the V3 total of the TRAN2
' rows matching a voucher code and serial number, with the sign dropped. Currency texts come from
' the master1 row referenced by TRAN1.v23, and dates come from TRAN1's dated or dated2 column
' formatted as dd-MM-yyyy.
Imports ADODB

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the first TempChar characters of the amount in words, so a caller can fill a limited
    ''' first line and pass the same TempChar to Cheque_Amount_in_Words_Line2 for the remainder.
    ''' With the default of 300, the whole text comes back unless it is longer than 300 characters.
    ''' The cut is made at a character position, so it can fall inside a word.
    ''' </summary>
    Function Cheque_Amount_in_Words_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByRef TempChar As Long = 300) As String
        ' Stays empty when no TRAN2 rows match or their V3 total is null.
        Cheque_Amount_in_Words_Line1 = ""
        Dim ccstring As String
        Dim ccsubstring As String
        Dim TempValue1 As String

        Dim strSQLQuery As String
        ' Both currency texts come from the master1 row whose code is stored in TRAN1.v23 for this
        ' voucher. Two scalar subqueries return them as named columns, one row per matching TRAN1
        ' row.
        strSQLQuery = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        strSQLQuery = strSQLQuery & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        strSQLQuery = strSQLQuery & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        ' CacheRecordset is shared by all functions here and may still be open from an earlier
        ' call, and ADO refuses to open a recordset that is already open, so it is closed first.
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the current row is read. When no TRAN1 row matches, ccstring and ccsubstring keep
        ' their initial Nothing and are passed on to ToCurrencyWords as such.
        If CacheRecordset.RecordCount > 0 Then
            ' Copied into locals here because the next Open on the same recordset replaces this
            ' result.
            ccstring = If(IsDBNull(CacheRecordset.Fields("ccstring").Value), Nothing, CacheRecordset.Fields("ccstring").Value)
            ccsubstring = If(IsDBNull(CacheRecordset.Fields("ccsubstring").Value), Nothing, CacheRecordset.Fields("ccsubstring").Value)
        End If
        ' SUM over no matching rows still yields one row holding NULL, and the IsDBNull check
        ' below turns that into an empty result.
        strSQLQuery = "SELECT sum(V3) FROM TRAN2 WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TempValue1 = ""
        If CacheRecordset.RecordCount > 0 Then

            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                ' Negative totals are negated so the words describe the magnitude; a total of
                ' -1250.50 is spelled as 1250.50. Zero takes the else branch unchanged.
                If CacheRecordset.Fields(0).Value < 0 Then
                    ' Mid from position 1 returns at most TempChar characters, and the whole
                    ' string when it is shorter.
                    Cheque_Amount_in_Words_Line1 = Mid(NumberToWords.ToCurrencyWords(CDec(CacheRecordset.Fields(0).Value * -1), ccstring, ccsubstring), 1, TempChar)
                Else

                    Cheque_Amount_in_Words_Line1 = Mid(NumberToWords.ToCurrencyWords(CDec(CacheRecordset.Fields(0).Value), ccstring, ccsubstring), 1, TempChar)
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns what Line1 leaves out: the characters from position TempChar + 1, up to 300 of them.
    ''' With TempChar 40 and a 65-character text, Line1 yields characters 1 to 40 and this yields 41
    ''' to 65. If the text is 40 characters or fewer, Mid returns an empty string here. Both
    ''' functions run the same queries, so the halves only join up when both calls see the same data
    ''' and TempChar.
    ''' </summary>
    Function Cheque_Amount_in_Words_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByRef TempChar As Long = 300) As String
        Cheque_Amount_in_Words_Line2 = ""
        Dim ccstring As String
        Dim ccsubstring As String
        Dim TempValue1 As String

        Dim strSQLQuery As String
        strSQLQuery = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        strSQLQuery = strSQLQuery & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        strSQLQuery = strSQLQuery & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            ccstring = If(IsDBNull(CacheRecordset.Fields("ccstring").Value), Nothing, CacheRecordset.Fields("ccstring").Value)
            ccsubstring = If(IsDBNull(CacheRecordset.Fields("ccsubstring").Value), Nothing, CacheRecordset.Fields("ccsubstring").Value)
        End If
        strSQLQuery = "SELECT sum(V3) FROM TRAN2 WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TempValue1 = ""
        If CacheRecordset.RecordCount > 0 Then

            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                If CacheRecordset.Fields(0).Value < 0 Then
                    ' Starting at TempChar + 1 means no character is repeated or skipped between
                    ' the two lines when both calls receive the same TempChar.
                    Cheque_Amount_in_Words_Line2 = Mid(NumberToWords.ToCurrencyWords(CDec(CacheRecordset.Fields(0).Value * -1), ccstring, ccsubstring), TempChar + 1, 300)
                Else

                    Cheque_Amount_in_Words_Line2 = Mid(NumberToWords.ToCurrencyWords(CDec(CacheRecordset.Fields(0).Value), ccstring, ccsubstring), TempChar + 1, 300)
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the full amount in words with no length cut. Where the split versions pass master1's
    ''' printname to ToCurrencyWords, this one passes an empty string and keeps only the T1 text.
    ''' </summary>
    Function Cheque_Amount_in_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cheque_Amount_in_Words = ""
        Dim ccstring As String
        Dim ccsubstring As String
        Dim TempValue1 As String

        Dim strSQLQuery As String
        strSQLQuery = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        strSQLQuery = strSQLQuery & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        strSQLQuery = strSQLQuery & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            ccstring = If(IsDBNull(CacheRecordset.Fields("ccstring").Value), Nothing, CacheRecordset.Fields("ccstring").Value)
            ccsubstring = If(IsDBNull(CacheRecordset.Fields("ccsubstring").Value), Nothing, CacheRecordset.Fields("ccsubstring").Value)
        End If
        ' Same total as the split versions, so all three word functions describe the same amount
        ' for one voucher and serial number.
        strSQLQuery = "SELECT sum(V3) FROM TRAN2 WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TempValue1 = ""
        If CacheRecordset.RecordCount > 0 Then

            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                If CacheRecordset.Fields(0).Value < 0 Then
                    Cheque_Amount_in_Words = NumberToWords.ToCurrencyWords(CDec(CacheRecordset.Fields(0).Value * -1), "", ccsubstring)
                Else

                    Cheque_Amount_in_Words = NumberToWords.ToCurrencyWords(CDec(CacheRecordset.Fields(0).Value), "", ccsubstring)
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the absolute V3 total as text through NumberToWords.FormatAmount with 2 as its
    ''' second argument. No master lookup is made because no currency words are produced. The value
    ''' is converted with CDbl here rather than CDec as in the word functions.
    ''' </summary>
    Function Cheque_Amount_in_Digit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cheque_Amount_in_Digit = ""
        Dim TempValue1 As String
        Dim strSQLQuery As String
        strSQLQuery = "SELECT sum(V3) FROM TRAN2 WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TempValue1 = ""
        If CacheRecordset.RecordCount > 0 Then

            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The signed value is formatted first. For a negative total the next step
                ' overwrites it, so -1500 ends up formatted from 1500.
                Cheque_Amount_in_Digit = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                If CacheRecordset.Fields(0).Value < 0 Then
                    Cheque_Amount_in_Digit = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the same fixed text whatever voucher or serial number is passed, and touches no
    ''' recordset.
    ''' </summary>
    Function Account_Payee_Symbol(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Payee_Symbol = "Account Payee"
        Exit Function
    End Function

    ''' <summary>
    ''' Each date-character function below runs the same single-column query on TRAN1 and returns
    ''' one character of the dd-MM-yyyy text. That text has a fixed ten-character layout: positions
    ''' 1-2 are the day, 3 and 6 are hyphens, 4-5 the month and 7-10 the year. For a day of 7 the
    ''' text starts with 07, so this function returns 0.
    ''' </summary>
    Function Date_Char1_Cheque_Vch_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Date_Char1_Cheque_Vch_Date = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        ' Vch functions read the dated column, and their PDC counterparts read dated2; apart from
        ' that the code is identical.
        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                ' Position 1 is the tens digit of the day.
                Date_Char1_Cheque_Vch_Date = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 1, 1)

            End If
        End If
        Exit Function

    End Function

    ''' <summary>
    ''' Same as Date_Char1_Cheque_Vch_Date but reads dated2. It returns empty when dated2 is null or
    ''' the voucher has no TRAN1 row.
    ''' </summary>
    Function Date_Char1_Cheque_PDC_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Date_Char1_Cheque_PDC_Date = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                Date_Char1_Cheque_PDC_Date = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 1, 1)

            End If
        End If
        Exit Function

    End Function

    ''' <summary>
    ''' Position 2 is the units digit of the day: day 7 gives 7 and day 25 gives 5.
    ''' </summary>
    Function Date_Char2_Cheque_Vch_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Date_Char2_Cheque_Vch_Date = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then


                Date_Char2_Cheque_Vch_Date = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 2, 1)

            End If
        End If
        Exit Function

    End Function

    ''' <summary>
    ''' dated2 counterpart of Date_Char2_Cheque_Vch_Date, returning the day's units digit at
    ''' position 2.
    ''' </summary>
    Function Date_Char2_Cheque_PDC_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Date_Char2_Cheque_PDC_Date = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then


                Date_Char2_Cheque_PDC_Date = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 2, 1)

            End If
        End If
        Exit Function

    End Function

    ''' <summary>
    ''' Position 4 comes after the day's two digits and the hyphen, and holds the tens digit of the
    ''' month: 0 for months 1 to 9 and 1 for 10 to 12.
    ''' </summary>
    Function Month_Char1_Cheque_Vch_Month(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Month_Char1_Cheque_Vch_Month = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                Month_Char1_Cheque_Vch_Month = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 4, 1)

            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' dated2 counterpart returning the month's tens digit at position 4.
    ''' </summary>
    Function Month_Char1_Cheque_PDC_Month(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Month_Char1_Cheque_PDC_Month = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                Month_Char1_Cheque_PDC_Month = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 4, 1)

            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Position 5 is the month's units digit: month 11 gives 1 and month 3 gives 3.
    ''' </summary>
    Function Month_Char2_Cheque_Vch_Month(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Month_Char2_Cheque_Vch_Month = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                Month_Char2_Cheque_Vch_Month = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 5, 1)

            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' dated2 counterpart returning the month's units digit at position 5.
    ''' </summary>
    Function Month_Char2_Cheque_PDC_Month(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Month_Char2_Cheque_PDC_Month = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then

                Month_Char2_Cheque_PDC_Month = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 5, 1)

            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' The four year digits sit at positions 7 to 10. This returns the thousands digit at position
    ''' 7.
    ''' </summary>
    Function Year_Char1_Cheque_Vch_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Year_Char1_Cheque_Vch_Year = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Year_Char1_Cheque_Vch_Year = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 7, 1)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' dated2 counterpart returning the year's thousands digit at position 7.
    ''' </summary>
    Function Year_Char1_Cheque_PDC_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Year_Char1_Cheque_PDC_Year = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Year_Char1_Cheque_PDC_Year = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 7, 1)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Position 8 is the year's hundreds digit.
    ''' </summary>
    Function Year_Char2_Cheque_Vch_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Year_Char2_Cheque_Vch_Year = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Year_Char2_Cheque_Vch_Year = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 8, 1)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' dated2 counterpart returning the year's hundreds digit at position 8.
    ''' </summary>
    Function Year_Char2_Cheque_PDC_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Year_Char2_Cheque_PDC_Year = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Year_Char2_Cheque_PDC_Year = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 8, 1)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Position 9 is the year's tens digit.
    ''' </summary>
    Function Year_Char3_Cheque_Vch_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Year_Char3_Cheque_Vch_Year = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Year_Char3_Cheque_Vch_Year = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 9, 1)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' dated2 counterpart returning the year's tens digit at position 9.
    ''' </summary>
    Function Year_Char3_Cheque_PDC_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Year_Char3_Cheque_PDC_Year = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Year_Char3_Cheque_PDC_Year = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 9, 1)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Position 10 is the last character of the formatted text, the year's units digit.
    ''' </summary>
    Function Year_Char4_Cheque_Vch_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Year_Char4_Cheque_Vch_Year = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Year_Char4_Cheque_Vch_Year = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 10, 1)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' dated2 counterpart returning the year's units digit at position 10.
    ''' </summary>
    Function Year_Char4_Cheque_PDC_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Year_Char4_Cheque_PDC_Year = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Year_Char4_Cheque_PDC_Year = Mid(Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy"), 10, 1)
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Returns the whole dated value in the same dd-MM-yyyy form that the single-character
    ''' functions slice, so the two agree for the same voucher.
    ''' </summary>
    Function Cheque_Vch_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cheque_Vch_Date = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated from tran1 where vchcode= " & TMPVCHCODE & " "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' Format treats the hyphens in the pattern as literal characters, which keeps the
                ' positions used above fixed.
                Cheque_Vch_Date = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' dated2 counterpart returning the whole formatted date, or empty when dated2 is null.
    ''' </summary>
    Function Cheque_PDC_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cheque_PDC_Date = ""
        Dim strSQLQuery As String
        Dim strVchDate As String

        strSQLQuery = "select dated2 from tran1 where vchcode= " & TMPVCHCODE & "  "
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(strSQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strVchDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Cheque_PDC_Date = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Looks up a master directly by its code rather than through a voucher and returns its alias
    ''' column. The result is an empty string when no master has that code or its alias is null.
    ''' </summary>
    Function Party_AliasName_Master(ByVal TMPMASTCODE As Long) As String
        Party_AliasName_Master = ""
        Dim TMPAliasName As String

        Dim Temp1 As String
        Temp1 = "select alias from master1 where code= " & TMPMASTCODE & ""
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(Temp1, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPAliasName = ""
        ' Only the first returned row is read when more than one master1 row shares the code.
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Party_AliasName_Master = CacheRecordset.Fields(0).Value
            End If
        End If
        Exit Function
    End Function

End Class
