' Builds text values for a printed voucher layout from TRAN2 rows whose TRANTYPE is 1, keyed by a
' voucher code and, for the per-row lookups, a serial number. One function adds up the numeric
' contents of columns T1 through T20 over every row of a voucher and passes the total, with 2, to
' NumberToWords.FormatAmount. The other fourteen functions each read one column, T1 through T14,
' from a single row. Every function reuses the class's Recordset2 over Connection2 and closes it
' first if it is open, so each call discards the rows left by the previous call and leaves its own
' query's rows open afterwards.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Adds every numeric cell found in T1 to T20 across all TRANTYPE 1 rows of voucher TMPVCHCODE.
    ''' The query filters only by VCHCODE, so the sum covers every serial number in the voucher.
    ''' </summary>
    Public Function Item_Desccription_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MyAmount As Double
        Dim VarItem_Desccription_Sub_Total As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T1,T2,T3,T4,T5,T6,T7,T8,T9,T10,T11,T12,T13,T14,T15,T16,T17,T18,T19,T20 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        ' State 1 is adStateOpen. ADO raises an error when Open is called on a recordset that is
        ' already open, so the earlier query's rows must be closed before reuse.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        ' Starting from zero means a voucher with no rows, or with no numeric cells, still returns
        ' FormatAmount(0, 2) instead of failing.
        MyAmount = 0
        If Recordset2.RecordCount > 0 Then
            ' Each pass reads one row's twenty columns and then advances, so the total accumulates
            ' row by row until EOF.
            Do While Not Recordset2.EOF
                ' A cell is added only when it is not DBNull and IsNumeric accepts it, so
                ' descriptive text in the same columns is skipped without error. For example, a
                ' row with T1 = "12.5", T2 = "Bolt" and T3 null, plus a second row with T1 = "7",
                ' gives 19.5.
                If IsDBNull(Recordset2.Fields("T1").Value) = False Then If IsNumeric(Recordset2.Fields("T1").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T1").Value)
                If IsDBNull(Recordset2.Fields("T2").Value) = False Then If IsNumeric(Recordset2.Fields("T2").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T2").Value)
                If IsDBNull(Recordset2.Fields("T3").Value) = False Then If IsNumeric(Recordset2.Fields("T3").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T3").Value)
                If IsDBNull(Recordset2.Fields("T4").Value) = False Then If IsNumeric(Recordset2.Fields("T4").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T4").Value)
                If IsDBNull(Recordset2.Fields("T5").Value) = False Then If IsNumeric(Recordset2.Fields("T5").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T5").Value)
                If IsDBNull(Recordset2.Fields("T6").Value) = False Then If IsNumeric(Recordset2.Fields("T6").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T6").Value)
                If IsDBNull(Recordset2.Fields("T7").Value) = False Then If IsNumeric(Recordset2.Fields("T7").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T7").Value)
                If IsDBNull(Recordset2.Fields("T8").Value) = False Then If IsNumeric(Recordset2.Fields("T8").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T8").Value)
                If IsDBNull(Recordset2.Fields("T9").Value) = False Then If IsNumeric(Recordset2.Fields("T9").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T9").Value)
                If IsDBNull(Recordset2.Fields("T10").Value) = False Then If IsNumeric(Recordset2.Fields("T10").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T10").Value)
                If IsDBNull(Recordset2.Fields("T11").Value) = False Then If IsNumeric(Recordset2.Fields("T11").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T11").Value)
                If IsDBNull(Recordset2.Fields("T12").Value) = False Then If IsNumeric(Recordset2.Fields("T12").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T12").Value)
                If IsDBNull(Recordset2.Fields("T13").Value) = False Then If IsNumeric(Recordset2.Fields("T13").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T13").Value)
                If IsDBNull(Recordset2.Fields("T14").Value) = False Then If IsNumeric(Recordset2.Fields("T14").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T14").Value)
                If IsDBNull(Recordset2.Fields("T15").Value) = False Then If IsNumeric(Recordset2.Fields("T15").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T15").Value)
                If IsDBNull(Recordset2.Fields("T16").Value) = False Then If IsNumeric(Recordset2.Fields("T16").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T16").Value)
                If IsDBNull(Recordset2.Fields("T17").Value) = False Then If IsNumeric(Recordset2.Fields("T17").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T17").Value)
                If IsDBNull(Recordset2.Fields("T18").Value) = False Then If IsNumeric(Recordset2.Fields("T18").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T18").Value)
                If IsDBNull(Recordset2.Fields("T19").Value) = False Then If IsNumeric(Recordset2.Fields("T19").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T19").Value)
                ' T20 is the last column the query selects. Adding T21 would need both a change to
                ' the SELECT list and a new line here, because the fields are read by name.
                If IsDBNull(Recordset2.Fields("T20").Value) = False Then If IsNumeric(Recordset2.Fields("T20").Value) Then MyAmount = MyAmount + CDbl(Recordset2.Fields("T20").Value)
                ' Without MoveNext the loop would never reach EOF and would keep adding the first
                ' row forever.
                Recordset2.MoveNext()
            Loop
        End If
        ' The Double total is turned into display text only here, so the arithmetic above stays
        ' unformatted until the end.
        VarItem_Desccription_Sub_Total = NumberToWords.FormatAmount(MyAmount, 2)
        Return VarItem_Desccription_Sub_Total
    End Function
    ''' <summary>
    ''' Returns T1 of the row matching both this voucher code and this serial number. It gives the
    ''' column's text when present, the marker {REMOVE_BLANK_ROW} when the column is DBNull, and an
    ''' empty string when no row matches, so a caller can tell a null column from a missing row.
    ''' </summary>
    Public Function Item_Desccription1_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription1_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        ' Unlike the subtotal, this query filters by SRNO as well as VCHCODE and selects a single
        ' column, which Fields(0) then addresses.
        SQLQuery = "SELECT T1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        ' Only the current row is read. If several rows share this SRNO and VCHCODE, the first one
        ' in recordset order decides the result.
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                ' The field value is assigned to a String, so a numeric T1 comes back as its
                ' string form.
                VarItem_Desccription1_If_Any = Recordset2.Fields(0).Value
            Else
                ' The braces and spelling are part of the returned value, so anything that matches
                ' on this marker depends on the exact text.
                VarItem_Desccription1_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription1_If_Any
    End Function
    ''' <summary>
    ''' Same contract as the T1 lookup, applied to column T2. Across these fourteen functions, only
    ''' the column named in the SELECT differs.
    ''' </summary>
    Public Function Item_Desccription2_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription2_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T2 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        ' When no row matches, this block is skipped and the empty string initialised above is
        ' returned.
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription2_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription2_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription2_If_Any
    End Function
    ''' <summary>
    ''' Column T3 of the matching row. Because this reopens Recordset2, any rows the subtotal loop
    ''' or another lookup left in it are discarded.
    ''' </summary>
    Public Function Item_Desccription3_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription3_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T3 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription3_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription3_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription3_If_Any
    End Function
    ''' <summary>
    ''' Column T4. The empty-string default declared next is what comes back when the voucher has no
    ''' row with this serial number.
    ''' </summary>
    Public Function Item_Desccription4_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription4_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T4 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription4_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription4_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription4_If_Any
    End Function
    ''' <summary>
    ''' Column T5. A T5 holding an empty but non-null string is returned as empty text, not as the
    ''' marker, because only DBNull produces the marker.
    ''' </summary>
    Public Function Item_Desccription5_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription5_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T5 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            ' IsDBNull is the sole test, so whitespace-only text in T5 is passed through
            ' unchanged.
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription5_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription5_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription5_If_Any
    End Function
    ''' <summary>
    ''' Column T6. Fields(0) refers to T6 here only because the query selects that one column;
    ''' adding columns to the SELECT would change what index 0 means.
    ''' </summary>
    Public Function Item_Desccription6_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription6_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T6 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription6_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription6_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription6_If_Any
    End Function
    ''' <summary>
    ''' Column T7. For serial 3 of a voucher, T7 = "Red" gives "Red", a null T7 gives
    ''' {REMOVE_BLANK_ROW}, and no serial 3 at all gives "".
    ''' </summary>
    Public Function Item_Desccription7_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription7_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T7 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription7_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription7_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription7_If_Any
    End Function
    ''' <summary>
    ''' Column T8. TMPSRNO and TMPVCHCODE are Long values, so they are concatenated into the query
    ''' as plain digits.
    ''' </summary>
    Public Function Item_Desccription8_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription8_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T8 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription8_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription8_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription8_If_Any
    End Function
    ''' <summary>
    ''' Column T9, read with the same adOpenDynamic and adLockOptimistic settings as every other
    ''' query in this class.
    ''' </summary>
    Public Function Item_Desccription9_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription9_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T9 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription9_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription9_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription9_If_Any
    End Function
    ''' <summary>
    ''' Column T10. The column is chosen by name in the SELECT, so the two-digit name is selected
    ''' correctly even though the read that follows is positional.
    ''' </summary>
    Public Function Item_Desccription10_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription10_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T10 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription10_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription10_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription10_If_Any
    End Function
    ''' <summary>
    ''' Column T11, following the same three-way result of value, marker or empty string.
    ''' </summary>
    Public Function Item_Desccription11_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription11_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T11 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        ' The RecordCount test decides between the empty-string result and the two outcomes that
        ' read the field.
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription11_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription11_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription11_If_Any
    End Function
    ''' <summary>
    ''' Column T12. Each call closes and reopens Recordset2, so printing fourteen columns for one
    ''' row runs fourteen separate queries.
    ''' </summary>
    Public Function Item_Desccription12_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription12_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T12 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription12_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription12_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription12_If_Any
    End Function
    ''' <summary>
    ''' Column T13, with the null-to-marker rule applied exactly as for the lower-numbered columns.
    ''' </summary>
    Public Function Item_Desccription13_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription13_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T13 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription13_If_Any = Recordset2.Fields(0).Value
            Else
                VarItem_Desccription13_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription13_If_Any
    End Function
    ''' <summary>
    ''' Column T14 is the highest column with a per-row lookup here, while the subtotal above sums
    ''' up to T20.
    ''' </summary>
    Public Function Item_Desccription14_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim VarItem_Desccription14_If_Any As String = ""
        Dim SQLQuery, Renamed As String
        SQLQuery = "SELECT T14 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Renamed = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                VarItem_Desccription14_If_Any = Recordset2.Fields(0).Value
            Else
                ' T14 being DBNull yields the same marker text as every other column, so the
                ' returned value alone does not reveal which column was null.
                VarItem_Desccription14_If_Any = "{REMOVE_BLANK_ROW}"
            End If
        End If
        Return VarItem_Desccription14_If_Any
    End Function
End Class
