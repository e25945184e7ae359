' Builds printable text for voucher items from the ADO connection Connection2. Ten functions look
' up the caption of additional description fields 11 to 20 for one item line, and eleven functions
' sum item columns t1 to t11 over a whole voucher. Every function reuses the shared Recordset2 and
' closes it first if it is open, so a caller must finish reading Recordset2 before calling any of
' them. Caption lookups return an empty string when no row matches and the marker
' {REMOVE_BLANK_ROW} when the caption is NULL. Totals skip NULL and non-numeric values and pass
' the Double sum to NumberToWords.FormatAmount with 2.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the caption of additional description field 11 for item line TMPSRNO of voucher
    ''' TMPVCHCODE. Both Long values are concatenated into the SQL text as plain digits, so they
    ''' must match the keys stored in TRAN2.
    ''' </summary>
    Function Item_Desc11_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Assigning to the function name sets the default result, so a query that returns no rows
        ' leaves the empty string as the answer.
        Item_Desc11_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=11 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        ' State 1 is the open state. Closing first is needed because ADO refuses to open a
        ' recordset that is still open. It also discards whatever an earlier caller left in
        ' Recordset2.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        ' Only the first returned row is read. If the subquery yields several series codes with
        ' captions, the caption that comes first wins.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc11_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                ' A NULL caption yields the marker instead of an empty string, so the caller can
                ' tell a defined but captionless field apart from a missing row.
                Item_Desc11_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as the field 11 version, with SRNO=12 in the outer query. It has the same three
    ''' outcomes: the caption text, the marker for NULL, or an empty string for no row.
    ''' </summary>
    Function Item_Desc12_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc12_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        ' Only the field number differs from its neighbours. The TMPSRNO and TMPVCHCODE filters on
        ' TRAN2 are identical across fields 11 to 20.
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=12 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc12_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc12_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Caption lookup for description field 13, built exactly like fields 11 and 12.
    ''' </summary>
    Function Item_Desc13_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc13_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        ' The IN subquery lets several TRAN2 rows for the same voucher and line contribute series
        ' codes. The outer query can then return more than one caption, of which only the first is
        ' used.
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=13 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc13_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc13_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Caption lookup for description field 14 of the given voucher item line.
    ''' </summary>
    Function Item_Desc14_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc14_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=14 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        ' A RecordCount above zero is the only test for a match. With zero rows, the initial empty
        ' string set at the top stays as the result.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc14_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc14_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Caption lookup for description field 15 of the given voucher item line.
    ''' </summary>
    Function Item_Desc15_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc15_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=15 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        If Recordset2.RecordCount > 0 Then
            ' The IsDBNull check guards this assignment, because a DBNull value cannot be turned
            ' into a String result.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc15_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc15_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Caption lookup for description field 16 of the given voucher item line.
    ''' </summary>
    Function Item_Desc16_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc16_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=16 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        ' Reusing Recordset2 means a loop elsewhere that is walking Recordset2 loses its rows once
        ' this call closes and reopens it.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' The caption is returned as stored, so any leading or trailing spaces in the
                ' database reach the printed text.
                Item_Desc16_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc16_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Caption lookup for description field 17 of the given voucher item line.
    ''' </summary>
    Function Item_Desc17_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc17_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=17 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc17_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                ' The marker is returned only when a row exists and its caption is NULL. An absent
                ' row never produces it.
                Item_Desc17_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Caption lookup for description field 18 of the given voucher item line.
    ''' </summary>
    Function Item_Desc18_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc18_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=18 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc18_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc18_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Caption lookup for description field 19 of the given voucher item line.
    ''' </summary>
    Function Item_Desc19_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc19_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=19 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc19_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc19_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Caption lookup for description field 20, the last of the 11 to 20 range handled here.
    ''' </summary>
    Function Item_Desc20_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Desc20_Name_If_Any_Value = ""
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=20 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Item_Desc20_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                ' Same NULL handling as fields 11 to 19, so callers can treat all ten results with
                ' one rule.
                Item_Desc20_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Sums column t1 over every TRAN2 row with TRANTYPE=1 for voucher TMPVCHCODE and returns the
    ''' formatted total. TMPSRNO does not enter the query, so the sum spans all item lines of the
    ''' voucher.
    ''' </summary>
    Function Item_Description1_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description1_Total = ""
        TMPSQLSTR = "SELECT t1 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        ' ITMTOT starts at zero, so a voucher with no rows or only NULL values still produces a
        ' formatted zero rather than the empty string set above.
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            ' Worked example: t1 values of 10.5, NULL, "abc" and 4 give 10.5 + 4 = 14.5. The NULL
            ' fails the IsDBNull check and "abc" fails IsNumeric, so both are skipped.
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                ' MoveNext runs on every pass, including for skipped values. Without it EOF would
                ' never become True and the loop would not end.
                Recordset2.MoveNext()
            Loop
        End If
        ' The Double sum and the argument 2 go to NumberToWords.FormatAmount, and its output is
        ' the returned string.
        Item_Description1_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Same as the t1 total, but summing column t2 over the voucher's TRANTYPE=1 rows.
    ''' </summary>
    Function Item_Description2_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description2_Total = ""
        TMPSQLSTR = "SELECT t2 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        ' When no rows match, the loop is skipped and zero is formatted.
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        Item_Description2_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t3 across all item rows of the voucher, formatted like the other totals.
    ''' </summary>
    Function Item_Description3_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description3_Total = ""
        TMPSQLSTR = "SELECT t3 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                ' Both checks are required in this order: IsNumeric is only reached for non-NULL
                ' values, and CDbl is only reached for values IsNumeric accepts, so text in t3
                ' cannot raise a conversion error.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        Item_Description3_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t4 across all item rows of the voucher.
    ''' </summary>
    Function Item_Description4_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description4_Total = ""
        TMPSQLSTR = "SELECT t4 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ' Adding in Double can leave binary rounding residue, for example 0.1 +
                        ' 0.2 gives 0.30000000000000004. FormatAmount receives that raw sum.
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        Item_Description4_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t5 across all item rows of the voucher.
    ''' </summary>
    Function Item_Description5_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description5_Total = ""
        TMPSQLSTR = "SELECT t5 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ' IsNumeric and CDbl read string values with the current culture, so text
                        ' such as 1,5 may be accepted or read differently depending on regional
                        ' settings.
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        Item_Description5_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t6 across all item rows of the voucher.
    ''' </summary>
    Function Item_Description6_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description6_Total = ""
        TMPSQLSTR = "SELECT t6 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ' Negative values are added as they are, so credits or returns stored as
                        ' negatives lower the total.
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        Item_Description6_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t7 across all item rows of the voucher.
    ''' </summary>
    Function Item_Description7_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description7_Total = ""
        TMPSQLSTR = "SELECT t7 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            ' The loop walks from the first row to EOF once, so each matching row is counted
            ' exactly one time.
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        Item_Description7_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t8 across all item rows of the voucher.
    ''' </summary>
    Function Item_Description8_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description8_Total = ""
        TMPSQLSTR = "SELECT t8 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        ' The result depends only on the sum, not on how many rows contributed. Ten rows of 1 and
        ' one row of 10 format the same.
        Item_Description8_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t9 across all item rows of the voucher.
    ''' </summary>
    Function Item_Description9_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description9_Total = ""
        TMPSQLSTR = "SELECT t9 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            ' Like every function here, this leaves Recordset2 open at EOF when it returns. The
            ' next call's State check closes it.
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        Item_Description9_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t10 across all item rows of the voucher.
    ''' </summary>
    Function Item_Description10_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description10_Total = ""
        ' The column name is part of the SQL text, so each total function is tied to one fixed
        ' column of TRAN2.
        TMPSQLSTR = "SELECT t10 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        Item_Description10_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
    ''' <summary>
    ''' Total of column t11, the last column summed here, with the same skipping and zero-default
    ''' rules as t1 to t10.
    ''' </summary>
    Function Item_Description11_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TRECFND As String
        Dim TMPSQLSTR As String
        Item_Description11_Total = ""
        TMPSQLSTR = "SELECT t11 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TRECFND = ""
        Dim ITMTOT As Double = 0
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If IsNumeric(Recordset2.Fields(0).Value) Then
                        ITMTOT = ITMTOT + CDbl(Recordset2.Fields(0).Value)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        ' As with the other totals, the returned string is never empty once this line runs,
        ' because a zero sum is still passed to FormatAmount.
        Item_Description11_Total = NumberToWords.FormatAmount(ITMTOT, 2)
    End Function
End Class
