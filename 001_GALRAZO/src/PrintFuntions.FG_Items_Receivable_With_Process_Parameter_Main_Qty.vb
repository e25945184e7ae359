' Builds a printable text layout for one finished-goods voucher: a bold header, one line per
' tracked item with one line per parameter detail of that item under it, and a total line, all
' made of {TEXT,value,width,align} cells with CRLF line ends. Configuration rows give the number
' of parameter columns (q, where 1 to 5 add that many columns) and their captions. A first pass
' over the item and detail rows only measures text to size each column, and a second pass over the
' same query writes the cells with those widths. Every query runs through the shared
' DatabaseHandles.Recordset2, which is closed before each reopen and is left open on the total
' query when the function returns.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Takes the voucher code whose trackfinishgoods and fgparameterdetails rows are printed, and
    ''' returns the header, body and total joined in that order.
    ''' </summary>
    Public Function FG_Items_Receivable_With_Process_Parameter_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim TMPpdate, TMPitemname As String
        Dim TMPDOUBLE1 As Double = 0
        Dim TMPPARA1, TMPPARA2, TMPPARA3, TMPPARA4, TMPPARA5 As String
        Dim TMPLOTNO As String
        Dim TMPprocessname As String = ""
        TMPitemname = "" : TMPpdate = ""
        Dim TMPRS2 As ADODB.Recordset
        Dim TMPRS3 As New ADODB.Recordset
        TMPPARA1 = "" : TMPPARA2 = "" : TMPPARA3 = "" : TMPPARA4 = "" : TMPPARA5 = ""
        Dim TMPSTR2 As String = "" : Dim TMPSTR3 As String = ""
        TMPSTR3 = ""
        Dim q As Double
        ' q comes from v25 of a configuration row. If the query returns no row, q stays 0 and no
        ' parameter columns appear anywhere. A value from 1 to 5 adds the first q parameter
        ' columns.
        TMPSTR2 = "Select v25 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR2, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then q = DatabaseHandles.Recordset2.Fields("v25").Value
        Dim T1, T2, T3, T4, T5, T6, T7, T8, T9 As Double
        ' Column widths: T1 is used by both quantity columns, T2 by process name, T3 by item name,
        ' T4 by tracking ID / lot number, and T5 to T9 by parameter columns 1 to 5. The starting
        ' values are minimums, because every later check only raises a width.
        T1 = 10
        T2 = 12
        T3 = 10
        T4 = 11
        T5 = 0
        T6 = 0
        T7 = 0
        T8 = 0
        T9 = 0
        Dim v1, v2, v3, v4, v5 As String
        v1 = "" : v2 = "" : v3 = "" : v4 = "" : v5 = ""
        ' Captions for the parameter columns come from the parameterconfig row with itemgrpcode
        ' -1. They stay empty if that row does not exist.
        TMPSTR2 = "select p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR2, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            v1 = DatabaseHandles.Recordset2.Fields("p1").Value
            v2 = DatabaseHandles.Recordset2.Fields("p2").Value
            v3 = DatabaseHandles.Recordset2.Fields("p3").Value
            v4 = DatabaseHandles.Recordset2.Fields("p4").Value
            v5 = DatabaseHandles.Recordset2.Fields("p5").Value
        End If

        ' Parameter columns start at width 0, so each caption sets that column's minimum. For
        ' example, a 6-character caption makes T5 equal 6 before any data is measured.
        If T5 <= Len(v1) Then T5 = Len(v1)
        If T6 <= Len(v2) Then T6 = Len(v2)
        If T7 <= Len(v3) Then T7 = Len(v3)
        If T8 <= Len(v4) Then T8 = Len(v4)
        If T9 <= Len(v5) Then T9 = Len(v5)
        ' The item query is built once and run twice, first to measure and then to print, so both
        ' passes see the same rows in srno order.
        TMPSTR3 = "select srno,DueDated,(select name from master1 where code=trackfinishgoods.itemcode) as ItemName"
        TMPSTR3 = TMPSTR3 & ",(select name from master1 where code=trackfinishgoods.Processcode) as ProcessName,v1,v2,v3 "
        TMPSTR3 = TMPSTR3 & " from trackfinishgoods where vchcode=" & TMPVCHCODE & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR3, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do Until DatabaseHandles.Recordset2.EOF
                ' This pass only measures. Fields are not reset between rows, so a null field
                ' keeps the previous row's value, which cannot raise a width past what that row
                ' already set. v1 is measured with its sign while the print pass shows the
                ' absolute value.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v1").Value) Then TMPDOUBLE1 = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("v1").Value, 2)
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ProcessName").Value) Then
                    TMPprocessname = DatabaseHandles.Recordset2.Fields("ProcessName").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ItemName").Value) Then
                    TMPitemname = DatabaseHandles.Recordset2.Fields("ItemName").Value
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDated").Value) Then
                    TMPpdate = Format(DatabaseHandles.Recordset2.Fields("DueDated").Value, "dd-MM-yyyy")
                End If

                ' The width comes from CStr of the Double, so trailing zeros are not counted. A
                ' quantity of 12.50 becomes "12.5" (length 4), which leaves T1 at its minimum of
                ' 10.
                If T1 <= Len(CStr(TMPDOUBLE1)) Then T1 = Len(CStr(TMPDOUBLE1))
                If T2 <= Len(TMPprocessname) Then T2 = Len(TMPprocessname)
                If T3 <= Len(TMPitemname) Then T3 = Len(TMPitemname)

                TMPRS2 = New ADODB.Recordset
                ' Detail rows of this item are matched on vchcode plus itemsrno equal to the
                ' item's srno. A separate recordset holds them, so the outer item cursor on
                ' Recordset2 keeps its position.
                TMPSTR = "select para1,para2,para3,para4,para5,Mainqty,altqty,subqty,LotNo from fgparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & DatabaseHandles.Recordset2.Fields("srno").Value & " order by srno"
                If TMPRS2.State = 1 Then TMPRS2.Close()
                TMPRS2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If TMPRS2.RecordCount > 0 Then
                    Do Until TMPRS2.EOF
                        ' Parameter codes are turned into names through MasterParameterCode2Name,
                        ' the same lookup the print pass uses, so the measured text and the
                        ' printed text match.
                        If Not IsDBNull(TMPRS2.Fields("para1").Value) Then TMPPARA1 = MasterParameterCode2Name(TMPRS2.Fields("para1").Value)
                        If Not IsDBNull(TMPRS2.Fields("para2").Value) Then TMPPARA2 = MasterParameterCode2Name(TMPRS2.Fields("para2").Value)
                        If Not IsDBNull(TMPRS2.Fields("para3").Value) Then TMPPARA3 = MasterParameterCode2Name(TMPRS2.Fields("para3").Value)
                        If Not IsDBNull(TMPRS2.Fields("para4").Value) Then TMPPARA4 = MasterParameterCode2Name(TMPRS2.Fields("para4").Value)
                        If Not IsDBNull(TMPRS2.Fields("para5").Value) Then TMPPARA5 = MasterParameterCode2Name(TMPRS2.Fields("para5").Value)
                        If Not IsDBNull(TMPRS2.Fields("LotNo").Value) Then TMPLOTNO = TMPRS2.Fields("LotNo").Value

                        If T5 <= Len(TMPPARA1) Then T5 = Len(TMPPARA1)
                        If T6 <= Len(TMPPARA2) Then T6 = Len(TMPPARA2)
                        If T7 <= Len(TMPPARA3) Then T7 = Len(TMPPARA3)
                        If T8 <= Len(TMPPARA4) Then T8 = Len(TMPPARA4)
                        If T9 <= Len(TMPPARA5) Then T9 = Len(TMPPARA5)
                        ' Len of an unassigned string is 0, so when no lot number has been read
                        ' yet, T4 stays unchanged.
                        If T4 <= Len(TMPLOTNO) Then T4 = Len(TMPLOTNO)
                        TMPRS2.MoveNext()
                    Loop
                End If
                If TMPRS2.State = 1 Then TMPRS2.Close()

                DatabaseHandles.Recordset2.MoveNext()

            Loop
        End If

        ' Two characters of padding go on every measured column, while the date column is fixed at
        ' 15 and gets none. Example: a longest process name of 17 characters gives T2 = 17 + 2 =
        ' 19.
        T1 = T1 + 2
        T2 = T2 + 2
        T3 = T3 + 2
        T5 = T5 + 2
        T6 = T6 + 2
        T7 = T7 + 2
        T8 = T8 + 2
        T9 = T9 + 2
        T4 = T4 + 2

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The second pass reopens the same item query from its first row and writes cells using
        ' the final widths.
        DatabaseHandles.Recordset2.Open(TMPSTR3, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPLOTCLS As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do Until DatabaseHandles.Recordset2.EOF
                ' Every printed value is reset for each row here, so a null field prints empty (or
                ' 0 for the quantity) instead of the previous row's text.
                TMPDOUBLE1 = 0
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v1").Value) Then TMPDOUBLE1 = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("v1").Value, 2)
                ' A negative v1 prints as its absolute value, so -25 prints as 25. Mainqty below
                ' follows the same rule, and so does the total's sum(abs(v1)).
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v1").Value) AndAlso DatabaseHandles.Recordset2.Fields("v1").Value < 0 Then
                    TMPDOUBLE1 = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("v1").Value * -1, 2)
                End If

                TMPprocessname = "" : TMPitemname = "" : TMPpdate = ""
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ProcessName").Value) Then
                    TMPprocessname = DatabaseHandles.Recordset2.Fields("ProcessName").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ItemName").Value) Then
                    TMPitemname = DatabaseHandles.Recordset2.Fields("ItemName").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDated").Value) Then
                    TMPpdate = Format(DatabaseHandles.Recordset2.Fields("DueDated").Value, "dd-MM-yyyy")
                End If

                ' Item line: process and item names, an empty tracking cell, empty parameter
                ' cells, the item quantity under Main Qty, an empty Param Qty cell, then the due
                ' date in a fixed 15-wide centred cell.
                TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPprocessname & "," & T2 & ",L}"
                TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPitemname & "," & T3 & ",L}"
                TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T4 & ",L}"
                ' This q branch must match the header, detail and total branches cell for cell, or
                ' the columns shift. Any change to the parameter columns has to be made in all
                ' four places.
                If q = 1 Then
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T5 & ",L}"
                ElseIf q = 2 Then
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T5 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T6 & ",L}"
                ElseIf q = 3 Then
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T5 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T6 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T7 & ",L}"
                ElseIf q = 4 Then
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T5 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T6 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T7 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T8 & ",L}"
                ElseIf q = 5 Then
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T5 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T6 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T7 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T8 & ",L}"
                    TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T9 & ",L}"
                End If

                TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPDOUBLE1 & "," & T1 & ",R}"
                TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T1 & ",R}"
                TMPLOTCLS = TMPLOTCLS & "{TEXT" & "," & TMPpdate & ",15,C}"

                ' Each item line ends with CRLF before its detail lines are appended, so a detail
                ' block always sits directly under its item.
                TMPLOTCLS = TMPLOTCLS & vbCrLf

                TMPRS2 = New ADODB.Recordset
                TMPSTR = "select para1,para2,para3,para4,para5,Mainqty,altqty,subqty,LotNo from fgparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & DatabaseHandles.Recordset2.Fields("srno").Value & " order by srno"
                If TMPRS2.State = 1 Then TMPRS2.Close()
                TMPRS2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If TMPRS2.RecordCount > 0 Then
                    Do Until TMPRS2.EOF
                        ' All detail fields are cleared per row, so a null column prints blank
                        ' rather than the previous detail's value.
                        TMPPARA1 = "" : TMPPARA2 = "" : TMPPARA3 = "" : TMPPARA4 = "" : TMPPARA5 = "" : TMPLOTNO = ""
                        If Not IsDBNull(TMPRS2.Fields("para1").Value) Then TMPPARA1 = MasterParameterCode2Name(TMPRS2.Fields("para1").Value)
                        If Not IsDBNull(TMPRS2.Fields("para2").Value) Then TMPPARA2 = MasterParameterCode2Name(TMPRS2.Fields("para2").Value)
                        If Not IsDBNull(TMPRS2.Fields("para3").Value) Then TMPPARA3 = MasterParameterCode2Name(TMPRS2.Fields("para3").Value)
                        If Not IsDBNull(TMPRS2.Fields("para4").Value) Then TMPPARA4 = MasterParameterCode2Name(TMPRS2.Fields("para4").Value)
                        If Not IsDBNull(TMPRS2.Fields("para5").Value) Then TMPPARA5 = MasterParameterCode2Name(TMPRS2.Fields("para5").Value)
                        If Not IsDBNull(TMPRS2.Fields("LotNo").Value) Then TMPLOTNO = TMPRS2.Fields("LotNo").Value
                        ' The detail quantity goes under Param Qty, so each detail line leaves
                        ' Main Qty empty and the item line above carries the main figure.
                        TMPDOUBLE1 = NumberToWords.FormatAmount2(TMPRS2.Fields("Mainqty").Value, 2)
                        If TMPRS2.Fields("Mainqty").Value < 0 Then
                            TMPDOUBLE1 = NumberToWords.FormatAmount2(TMPRS2.Fields("Mainqty").Value * -1, 2)
                        End If

                        ' Detail line: empty process and item cells, so the line reads as part of
                        ' the item above, then the lot number under Tracking ID, the parameter
                        ' names and the quantity.
                        TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T2 & ",L}"
                        TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T3 & ",L}"
                        TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPLOTNO & "," & T4 & ",L}"
                        If q = 1 Then
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA1 & "," & T5 & ",L}"
                        ElseIf q = 2 Then
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA1 & "," & T5 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA2 & "," & T6 & ",L}"
                        ElseIf q = 3 Then
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA1 & "," & T5 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA2 & "," & T6 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA3 & "," & T7 & ",L}"
                        ElseIf q = 4 Then
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA1 & "," & T5 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA2 & "," & T6 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA3 & "," & T7 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA4 & "," & T8 & ",L}"
                        ElseIf q = 5 Then
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA1 & "," & T5 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA2 & "," & T6 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA3 & "," & T7 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA4 & "," & T8 & ",L}"
                            TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPPARA5 & "," & T9 & ",L}"
                        End If

                        TMPLOTCLS = TMPLOTCLS & "{TEXT,," & T1 & ",R}"
                        TMPLOTCLS = TMPLOTCLS & "{TEXT," & TMPDOUBLE1 & "," & T1 & ",R}"
                        ' The date cell is written empty but still 15 wide, which keeps detail
                        ' lines the same length as item lines.
                        TMPLOTCLS = TMPLOTCLS & "{TEXT" & "," & "" & ",15,C}"

                        TMPLOTCLS = TMPLOTCLS & vbCrLf

                        TMPRS2.MoveNext()
                    Loop
                End If
                If TMPRS2.State = 1 Then TMPRS2.Close()



                DatabaseHandles.Recordset2.MoveNext()

            Loop
        End If

        Dim TMPHEAD As String = ""
        ' Header cells use the same widths as the body, and the captions v1 to v5 head the
        ' parameter columns. The captions sit between BOLD_ON and BOLD_OFF, followed by a full
        ' horizontal rule.
        TMPHEAD = "{BOLD_ON}"

        TMPHEAD = TMPHEAD & "{TEXT,Process Name," & T2 & ",L}"
        TMPHEAD = TMPHEAD & "{TEXT,Item Name," & T3 & ",L}"
        TMPHEAD = TMPHEAD & "{TEXT,Tracking ID," & T4 & ",L}"
        If q = 1 Then
            TMPHEAD = TMPHEAD & "{TEXT," & v1 & "," & T5 & ",L}"
        ElseIf q = 2 Then
            TMPHEAD = TMPHEAD & "{TEXT," & v1 & "," & T5 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v2 & "," & T6 & ",L}"
        ElseIf q = 3 Then
            TMPHEAD = TMPHEAD & "{TEXT," & v1 & "," & T5 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v2 & "," & T6 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v3 & "," & T7 & ",L}"
        ElseIf q = 4 Then
            TMPHEAD = TMPHEAD & "{TEXT," & v1 & "," & T5 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v2 & "," & T6 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v3 & "," & T7 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v4 & "," & T8 & ",L}"
        ElseIf q = 5 Then
            TMPHEAD = TMPHEAD & "{TEXT," & v1 & "," & T5 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v2 & "," & T6 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v3 & "," & T7 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v4 & "," & T8 & ",L}"
            TMPHEAD = TMPHEAD & "{TEXT," & v5 & "," & T9 & ",L}"
        End If
        TMPHEAD = TMPHEAD & "{TEXT,Main Qty," & T1 & ",R}"
        TMPHEAD = TMPHEAD & "{TEXT,Param Qty," & T1 & ",R}"
        TMPHEAD = TMPHEAD & "{TEXT,Due Date,15,C}"

        TMPHEAD = TMPHEAD & "{BOLD_OFF}{HORIZ_LINE_FULL} " & vbCrLf

        Dim TMPTOTAL As String = ""

        TMPTOTAL = "{BOLD_OFF}{HORIZ_LINE_FULL}" & vbCrLf
        ' The three leading cells use T4, T2 and T3, a different order from the body's T2, T3 and
        ' T4. Their widths add up the same, so the total still lands under Main Qty. "Total" goes
        ' in the first cell, of width T4.
        TMPTOTAL = TMPTOTAL & "{TEXT,Total," & T4 & ",L}"
        TMPTOTAL = TMPTOTAL & "{TEXT,," & T2 & ",L}"
        TMPTOTAL = TMPTOTAL & "{TEXT,," & T3 & ",L}"

        If q = 1 Then
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T5 & ",L}"
        ElseIf q = 2 Then
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T5 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T6 & ",L}"
        ElseIf q = 3 Then
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T5 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T6 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T7 & ",L}"
        ElseIf q = 4 Then
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T5 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T6 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T7 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T8 & ",L}"
        ElseIf q = 5 Then
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T5 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T6 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T7 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T8 & ",L}"
            TMPTOTAL = TMPTOTAL & "{TEXT,," & T9 & ",L}"
        End If
        Dim totalcap As Double = 0
        ' TMPSTR3 is reused here, which is only possible after the second pass has reopened the
        ' item query. The total is the database sum of the absolute v1 values, as the rows print
        ' them. A null sum leaves the total at 0.
        TMPSTR3 = "select sum(abs(v1)) as MT  from trackfinishgoods where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR3, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do Until DatabaseHandles.Recordset2.EOF
                ' The sum query yields a single row. FormatAmount2's result is kept as a Double,
                ' so the total prints without trailing zeros, like the row quantities.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MT").Value) Then totalcap = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("MT").Value, 2)
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If


        ' The total goes under Main Qty, while Param Qty and the date cell stay empty.
        TMPTOTAL = TMPTOTAL & "{TEXT," & totalcap & "," & T1 & ",R}"
        TMPTOTAL = TMPTOTAL & "{TEXT,," & T1 & ",R}"
        TMPTOTAL = TMPTOTAL & "{TEXT,,15,C}"
        TMPTOTAL = TMPTOTAL & "{BOLD_OFF}{HORIZ_LINE_FULL}" & vbCrLf

        ' Header, body and total are joined only after both passes, because the header widths
        ' depend on the measured data.
        TMPLOTCLS = TMPHEAD & "" & TMPLOTCLS & "" & TMPTOTAL
        Return TMPLOTCLS
    End Function
End Class
