' Builds printer-markup text for a voucher's notes and terms, and looks up item-wise salesman
' names. Every function shares Recordset2 on Connection2: it closes Recordset2 if it is open, runs
' its own query, reads it and leaves it open. A caller that is still reading Recordset2 loses its
' position whenever any of these functions runs. The terms functions write one bold heading line
' per term, built from {FONT_ON}, {BOLD_ON} and {Text,...,CharSize,CharAlign} tokens, and pass the
' note text to DivideStringByLength, which splits it into CharSize-wide Text lines. The salesman
' functions turn the V84, V85 and V86 codes of one TRAN2 row into MASTER1 names.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the markup for the term stored with srno 6 on voucher TMPVCHCODE. The serial number
    ''' is fixed in the query, and TMPSRNO plays no part in the result.
    ''' </summary>
    Function Voucher_Add_Terms_6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim stTerms As String, Ssql1 As String, I As Integer
        Dim ReturnValue As String = ""

        ' The term name comes from a correlated subquery. A Mastercode with no MASTER1 row
        ' therefore yields DBNull instead of dropping the term. TMPVCHCODE is a Long, so it is
        ' concatenated as a plain number.
        Ssql1 = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms " _
                & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=6 order by srno "

        ' Opening an ADO recordset that is already open raises an error, so the shared Recordset2
        ' is closed first. State 1 is the open state.
        If Recordset2.State = 1 Then Recordset2.Close()
        ' In ADO, 2 and 3 are the dynamic cursor type and the optimistic lock type.
        Recordset2.Open(Ssql1, Connection2, 2, 3)
        stTerms = ""
        I = 1
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' A missing term name still writes a heading line, with empty text, so each term
                ' always takes one heading line followed by its note lines.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & Recordset2.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If


                ' DivideStringByLength strips its own final line break, so the vbNewLine added
                ' here ends the note block without leaving a blank line.
                If Not IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + DivideStringByLength(Recordset2.Fields(1).Value, CharSize) + vbNewLine
                End If
                ' A null note becomes one empty Text line. That line has no FONT_ON token, unlike
                ' the wrapped lines.
                If IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + "{Text,," & CharSize & "," & CharAlign & "}" + vbNewLine
                End If
                I = I + 1

                Recordset2.MoveNext()
            Loop

        End If
        ' Each row adds token text, so stTerms is never blank once a row has matched. The result
        ' is "" only when the voucher has no term at this serial number.
        If Len(Trim(stTerms)) > 0 Then ReturnValue = stTerms
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Same as Voucher_Add_Terms_6, but for the term stored with srno 7.
    ''' </summary>
    Function Voucher_Add_Terms_7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim stTerms As String, Ssql1 As String, I As Integer
        Dim ReturnValue As String = ""

        Ssql1 = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms " _
                & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=7 order by srno "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Ssql1, Connection2, 2, 3)
        stTerms = ""
        I = 1
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & Recordset2.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If


                If Not IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + DivideStringByLength(Recordset2.Fields(1).Value, CharSize) + vbNewLine

                End If
                If IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + "{Text,," & CharSize & "," & CharAlign & "}" + vbNewLine
                End If
                I = I + 1

                Recordset2.MoveNext()
            Loop

        End If
        If Len(Trim(stTerms)) > 0 Then ReturnValue = stTerms
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Same as Voucher_Add_Terms_6, but for the term stored with srno 8.
    ''' </summary>
    Function Voucher_Add_Terms_8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim stTerms As String, Ssql1 As String, I As Integer
        Dim ReturnValue As String = ""

        Ssql1 = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms " _
                & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=8 order by srno "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Ssql1, Connection2, 2, 3)
        stTerms = ""
        I = 1
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & Recordset2.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If


                If Not IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + DivideStringByLength(Recordset2.Fields(1).Value, CharSize) + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + "{Text,," & CharSize & "," & CharAlign & "}" + vbNewLine
                End If

                I = I + 1

                Recordset2.MoveNext()
            Loop

        End If
        If Len(Trim(stTerms)) > 0 Then ReturnValue = stTerms
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Same as Voucher_Add_Terms_6, but for the term stored with srno 9.
    ''' </summary>
    Function Voucher_Add_Terms_9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim stTerms As String, Ssql1 As String, I As Integer
        Dim ReturnValue As String = ""

        Ssql1 = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms " _
                & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=9 order by srno "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Ssql1, Connection2, 2, 3)
        stTerms = ""
        I = 1
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & Recordset2.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If


                If Not IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + DivideStringByLength(Recordset2.Fields(1).Value, CharSize) + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + "{Text,," & CharSize & "," & CharAlign & "}" + vbNewLine
                End If

                I = I + 1

                Recordset2.MoveNext()
            Loop

        End If
        If Len(Trim(stTerms)) > 0 Then ReturnValue = stTerms
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Same as Voucher_Add_Terms_6, but for the term stored with srno 10.
    ''' </summary>
    Function Voucher_Add_Terms_10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim stTerms As String, Ssql1 As String, I As Integer
        Dim ReturnValue As String = ""

        Ssql1 = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms " _
                & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=10 order by srno "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Ssql1, Connection2, 2, 3)
        stTerms = ""
        I = 1
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & Recordset2.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If


                If Not IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + DivideStringByLength(Recordset2.Fields(1).Value, CharSize) + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + "{Text,," & CharSize & "," & CharAlign & "}" + vbNewLine
                End If

                I = I + 1

                Recordset2.MoveNext()
            Loop

        End If
        If Len(Trim(stTerms)) > 0 Then ReturnValue = stTerms
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns the markup for every term on the voucher, in srno order. Headings are numbered by
    ''' row position, not by srno. If only srno 6 and 9 exist, they print as "1." and "2.".
    ''' </summary>
    Function Voucher_Add_Terms(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim stTerms As String, Ssql1 As String, I As Integer
        Dim ReturnValue As String = ""

        Ssql1 = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms " _
                & " from vchnotesterms where vchcode=" & TMPVCHCODE & " order by srno "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Ssql1, Connection2, 2, 3)
        stTerms = ""
        I = 1
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    ' The counter is written inside the Text token ahead of the name. With I = 2
                    ' and the name X, the token is {Text,2. X,CharSize,CharAlign}.
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & I & ". " & Recordset2.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    ' A term with no name still takes its number, so the numbering stays
                    ' consecutive. For example, the third row gives {Text,3. ,...}.
                    stTerms = stTerms + "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & I & ". ," & CharSize & "," & CharAlign & "}{BOLD_OFF}" + vbNewLine
                End If


                If Not IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + DivideStringByLength(Recordset2.Fields(1).Value, CharSize) + vbNewLine
                End If
                If IsDBNull(Recordset2.Fields(1).Value) Then
                    stTerms = stTerms + "{Text,," & CharSize & "," & CharAlign & "}" + vbNewLine
                End If
                I = I + 1

                Recordset2.MoveNext()
            Loop

        End If
        If Len(Trim(stTerms)) > 0 Then ReturnValue = stTerms
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Splits inputStr into markup lines of at most segmentLength characters, one {FONT_ON}{Text}
    ''' line per piece. For example, "ABCDEFG" with segmentLength 3 gives three lines: ABC, DEF and
    ''' G. The callers pass CharSize as segmentLength, so the wrap width and the token's size
    ''' argument match.
    ''' </summary>
    Function DivideStringByLength(ByVal inputStr As String, ByVal segmentLength As Integer) As String
        Dim i As Integer
        Dim SegmentString As String
        Dim ReturnString As String

        ' First turns CRLF into LF, then every LF into CRLF. Text with Windows breaks and text
        ' with bare LF breaks then split the same way, and a CRLF is never doubled. A lone CR is
        ' left inside the text.
        inputStr = Replace(Replace(inputStr, vbCrLf, vbLf), vbLf, vbCrLf)
        ' Each element of the array is one source line of the note, to be wrapped on its own.
        Dim inputStringArray() As String = Split(inputStr, vbCrLf)
        ReturnString = ""
        For Each SegmentString In inputStringArray
            ' Mid takes segmentLength characters starting at i, and the last piece may be shorter.
            ' An empty source line has Len 0, so the loop body never runs and blank lines in the
            ' note produce no output.
            For i = 1 To Len(SegmentString) Step segmentLength
                ReturnString = ReturnString + "{FONT_ON,Tahoma,10}{Text," & Mid(SegmentString, i, segmentLength) & "," & CharSize & "," & CharAlign & "}" + vbNewLine
            Next
        Next
        ' Removes the final line break so that the caller's own vbNewLine ends the block. An empty
        ' result is returned unchanged.
        If Right(ReturnString, 2) = vbCrLf Then ReturnString = Left(ReturnString, Len(ReturnString) - 2)
        Return ReturnString
    End Function

    ''' <summary>
    ''' Returns the MASTER1 name whose code is in V84 of the TRAN2 row for item TMPSRNO of voucher
    ''' TMPVCHCODE. It returns "" when no name is found or the name is null.
    ''' </summary>
    Public Function Salesman1_Name_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ssql As String, ResultStr As String
        Dim Returnstr As String = ""
        ' The IN subquery matches codes rather than joining rows, so the result holds each
        ' matching MASTER1 name only once.
        ssql = "SELECT Name FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, 2, 3)
        ResultStr = ""
        ' Reading Fields on an empty recordset would fail, so the count is checked first. Only the
        ' first record is read, even if several names come back.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Returnstr = Recordset2.Fields(0).Value
        End If
        Return Returnstr
    End Function

    ''' <summary>
    ''' Same lookup as Salesman1_Name_ItemWise, but reads the code from column V85.
    ''' </summary>
    Public Function Salesman2_Name_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ssql As String, ResultStr As String
        Dim Returnstr As String = ""
        ssql = "SELECT Name FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, 2, 3)
        ResultStr = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Returnstr = Recordset2.Fields(0).Value
        End If
        Return Returnstr
    End Function

    ''' <summary>
    ''' Same lookup as Salesman1_Name_ItemWise, but reads the code from column V86.
    ''' </summary>
    Public Function Salesman3_Name_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ssql As String, ResultStr As String
        Dim Returnstr As String = ""
        ssql = "SELECT Name FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, 2, 3)
        ResultStr = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Returnstr = Recordset2.Fields(0).Value
        End If
        Return Returnstr
    End Function

    ''' <summary>
    ''' Returns the V84, V85 and V86 salesman names for one item line, joined by " , " in that
    ''' order, with null names skipped. For example, names A, null and C give "A , C".
    ''' </summary>
    Public Function Salesman_Name_All_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ssql As String, ResultStr As String
        Dim Returnstr As String = ""
        ' Each name comes from its own correlated subquery, so a missing code gives DBNull in that
        ' column and does not remove the TRAN2 row.
        ssql = "select (select name from master1 where code=TRAN2.V84),(select name from master1 where code=TRAN2.V85),(select name from master1 where code=TRAN2.V86) from TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, 2, 3)
        ResultStr = ""
        ' Only the first matching TRAN2 row is used. With no row, ResultStr stays "" and that is
        ' what is returned.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then ResultStr = Recordset2.Fields(0).Value
            If Not IsDBNull(Recordset2.Fields(1).Value) Then
                ' The test uses the trimmed text gathered so far, so a blank or absent earlier
                ' name does not leave a leading separator.
                If Len(Trim(ResultStr)) = 0 Then
                    ResultStr = Recordset2.Fields(1).Value
                Else
                    ResultStr = ResultStr + " , " & Recordset2.Fields(1).Value
                End If
            End If
            If Not IsDBNull(Recordset2.Fields(2).Value) Then
                If Len(Trim(ResultStr)) = 0 Then
                    ResultStr = Recordset2.Fields(2).Value
                Else
                    ResultStr = ResultStr + " , " & Recordset2.Fields(2).Value
                End If
            End If
        End If
        Returnstr = ResultStr
        Return Returnstr
    End Function
End Class
