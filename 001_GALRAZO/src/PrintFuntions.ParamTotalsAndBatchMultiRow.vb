' Builds the printable text for one voucher item (voucher code plus item serial number) from its
' parameter and batch detail rows, and resolves marked parameter master codes to a name or alias.
' Most methods query through the shared Recordset2 on Connection2 and reopen it for each call.
' They walk the result rows and join one formatted value per row, each followed by "<NewRow>". The
' joined text is wrapped as "{TEXT,rows,CharSize,CharAlign}", so one field prints as a column of
' lines. Calls must not overlap, because each one closes whatever Recordset2 holds and leaves its
' own result open afterwards.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Lists the Alias of each supplier named in the item's parameter rows, one printed row per
    ''' matching master1 record.
    ''' </summary>
    Public Function Param_Supplier_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Param_Supplier_Alias_Continue = ""
        ' The IN subquery returns each master1 record at most once, so two parameter rows naming
        ' the same supplier give one printed row, not two.
        TMPQRY = "select Alias from master1 where code in (select Supplier from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   )"
        ' Recordset2 is shared by every query method here, and an open recordset cannot be opened
        ' again, so it is closed first when its State is 1 (open).
        If Recordset2.State = 1 Then Recordset2.Close()
        ' Cursor type 3 is a static cursor, so RecordCount gives the real row count that the
        ' following check depends on; lock type 3 is optimistic.
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & Recordset2.Fields(0).Value & "<NewRow>"
                End If
                ' A supplier with a null Alias still adds an empty row, keeping later suppliers on
                ' the same printed lines as their other columns.
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        ' TMPSTR is empty only when no rows came back; rows with null aliases still add
        ' "<NewRow>", so they produce a tag with blank lines instead of "".
        If Len(Trim(TMPSTR)) > 0 Then
            ' The row text is placed inside the tag as is, so a comma inside an alias becomes part
            ' of the tag's comma-separated fields.
            Param_Supplier_Alias_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Prints the item's total MainQty over all its parameter rows as a single row, formatted by
    ''' KPMainQtyFormat and always shown as a positive number.
    ''' </summary>
    Public Function Param_Qty_Main_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Param_Qty_Main_Total = ""
        ' SUM with no GROUP BY always returns exactly one row, so the loop runs once; the value is
        ' NULL when the item has no parameter rows.
        TMPQRY = "select sum(MainQty) from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    ' A total of exactly 0 passes neither this test nor the next, so nothing is
                    ' added and the function returns "". For example, rows of 5 and -5 sum to 0
                    ' and print nothing, while a total of -7 prints as 7.
                    If Recordset2.Fields(0).Value > 0 Then
                        TMPSTR = TMPSTR & KPMainQtyFormat(Recordset2.Fields(0).Value) & "<NewRow>"
                    End If
                    If Recordset2.Fields(0).Value < 0 Then
                        TMPSTR = TMPSTR & KPMainQtyFormat(Recordset2.Fields(0).Value * -1) & "<NewRow>"
                    End If
                End If
                ' No parameter rows (SUM gives NULL) prints a formatted 0, unlike a real zero
                ' total, which prints nothing.
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & KPMainQtyFormat(0) & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTR)) > 0 Then
            Param_Qty_Main_Total = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Same one-row total as Param_Qty_Main_Total, but it sums AltQty and formats with
    ''' KPAltQtyFormat.
    ''' </summary>
    Public Function Param_Qty_Alt_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Param_Qty_Alt_Total = ""
        TMPQRY = "select sum(AltQty) from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If Recordset2.Fields(0).Value > 0 Then
                        TMPSTR = TMPSTR & KPAltQtyFormat(Recordset2.Fields(0).Value) & "<NewRow>"
                    End If
                    If Recordset2.Fields(0).Value < 0 Then
                        TMPSTR = TMPSTR & KPAltQtyFormat(Recordset2.Fields(0).Value * -1) & "<NewRow>"
                    End If
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & KPAltQtyFormat(0) & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTR)) > 0 Then
            Param_Qty_Alt_Total = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Same one-row total as Param_Qty_Main_Total, but it sums SubQty and formats with
    ''' KPSubQtyFormat.
    ''' </summary>
    Public Function Param_Qty_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Param_Qty_Sub_Total = ""
        TMPQRY = "select sum(SubQty) from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If Recordset2.Fields(0).Value > 0 Then
                        TMPSTR = TMPSTR & KPSubQtyFormat(Recordset2.Fields(0).Value) & "<NewRow>"
                    End If
                    If Recordset2.Fields(0).Value < 0 Then
                        TMPSTR = TMPSTR & KPSubQtyFormat(Recordset2.Fields(0).Value * -1) & "<NewRow>"
                    End If
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & KPSubQtyFormat(0) & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTR)) > 0 Then
            Param_Qty_Sub_Total = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Prints the item's total of the V3 column from its parameter rows as a single row.
    ''' </summary>
    Public Function Param_Amount_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Param_Amount_Total = ""
        ' Same rules as the quantity totals, formatted to the 2 passed to
        ' NumberToWords.FormatNumber.
        TMPQRY = "select sum(V3) from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    If Recordset2.Fields(0).Value > 0 Then
                        ' The field arrives as an Object from ADO, so CDbl converts it before it
                        ' is formatted.
                        TMPSTR = TMPSTR & NumberToWords.FormatNumber(CDbl(Recordset2.Fields(0).Value), 2) & "<NewRow>"
                    End If
                    If Recordset2.Fields(0).Value < 0 Then
                        TMPSTR = TMPSTR & NumberToWords.FormatNumber(CDbl(Recordset2.Fields(0).Value * -1), 2) & "<NewRow>"
                    End If
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & NumberToWords.FormatNumber(0, 2) & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTR)) > 0 Then
            Param_Amount_Total = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Turns a parameter value carrying the "@#@#@#" marker into the Name stored for that master
    ''' code; values without the marker are returned as given.
    ''' </summary>
    Public Function MasterParameterCode2Name(ByVal Master_Code As String) As String
        On Error GoTo ER
        Dim E As Object = Nothing
        MasterParameterCode2Name = ""
        ' Only the first six characters are compared, so the marker must be at the very start of
        ' the value.
        If Left(Master_Code, 6) = "@#@#@#" Then
            ' Replace removes every copy of the marker, and CLng must then parse what is left. For
            ' example, "@#@#@#12" looks up MasterCode 12, while a non-numeric remainder raises an
            ' error that jumps to ER and returns "".
            Dim Q As String = "Select Name  from PreDefineParameter where [MasterCode] = " & CLng(Replace(Master_Code, "@#@#@#", "")) & ""
            E = CreateObject("ADODB.Recordset")
            ' Uses its own client-side recordset (cursor location 3), not the shared Recordset2,
            ' so a lookup made between other calls does not close their results.
            E.CursorLocation = 3
            If E.State = 1 Then E.Close()
            E.Open(Q, Connection2, 3, 3)
            Dim TMPSTR As String = ""
            If E.RecordCount > 0 Then
                ' A null Name cannot be converted to String, which raises an error and returns ""
                ' through the handler. If no row matches, the result also stays "".
                MasterParameterCode2Name = E.Fields(0).Value
            End If
            E.Close()
        Else
            MasterParameterCode2Name = Master_Code
        End If
        Exit Function
' Reached only on error. The return value was set to "" at the start, and E is closed only if it
' exists and is still open, so the handler cannot fail on an unopened recordset.
ER:
        If E IsNot Nothing AndAlso E.State = 1 Then E.Close()
    End Function
    ''' <summary>
    ''' Same lookup as MasterParameterCode2Name, but it returns the Alias column.
    ''' </summary>
    Public Function MasterParameterCode2Alias(ByVal Master_Code As String) As String
        On Error GoTo ER
        Dim E As Object = Nothing
        MasterParameterCode2Alias = ""
        If Left(Master_Code, 6) = "@#@#@#" Then
            Dim Q As String = "Select Alias  from PreDefineParameter where [MasterCode] = " & CLng(Replace(Master_Code, "@#@#@#", "")) & ""
            E = CreateObject("ADODB.Recordset")
            E.CursorLocation = 3
            If E.State = 1 Then E.Close()
            E.Open(Q, Connection2, 3, 3)
            Dim TMPSTR As String = ""
            If E.RecordCount > 0 Then
                MasterParameterCode2Alias = E.Fields(0).Value
            End If
            E.Close()
        Else
            MasterParameterCode2Alias = Master_Code
        End If
        Exit Function
ER:
        If E IsNot Nothing AndAlso E.State = 1 Then E.Close()
    End Function
    ''' <summary>
    ''' Returns the BatchNo of the item's first batch line (Srno = 1) as plain text, not wrapped in
    ''' a TEXT tag. The result is "" when that line is missing or its BatchNo is null.
    ''' </summary>
    Public Function Batch_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPQRY As String
        Batch_No = ""
        TMPQRY = "select BatchNo from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        Dim TMPSTR As String
        TMPSTR = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Batch_No = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Lists every batch number of the item, one printed row per BatchDetails row.
    ''' </summary>
    Public Function Batch_No_MultiRow(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Batch_No_MultiRow = ""
        ' There is no Srno filter, so all batch lines are included. The Mfg, Exp, MRP and Qty
        ' methods use the same filter, but with no ORDER BY the columns line up only as far as the
        ' database returns the rows in the same order each time.
        TMPQRY = "select BatchNo from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        Dim TMP_TXT As String = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & Recordset2.Fields("BatchNo").Value & "<NewRow>"
                End If
                ' A null BatchNo still adds an empty row, so the row stays aligned with the same
                ' batch line in the other batch columns.
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTR)) > 0 Then
            Batch_No_MultiRow = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Lists the manufacturing date of every batch line, one row each, with an empty row for a null
    ''' date.
    ''' </summary>
    Public Function Batch_MfgDate_MultiRow(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Batch_MfgDate_MultiRow = ""
        TMPQRY = "select MfgDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        Dim TMP_TXT As String = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    ' Prints the date as a two-digit day, two-digit month and four-digit year,
                    ' separated by hyphens.
                    TMPSTR = TMPSTR & Format(Recordset2.Fields("MfgDated").Value, "dd-MM-yyyy") & "<NewRow>"
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTR)) > 0 Then
            Batch_MfgDate_MultiRow = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Lists the expiry date of every batch line in the same day-month-year form as the
    ''' manufacturing dates, with an empty row for a null date.
    ''' </summary>
    Public Function Batch_ExpDate_MultiRow(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Batch_ExpDate_MultiRow = ""
        TMPQRY = "select ExpDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        Dim TMP_TXT As String = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & Format(Recordset2.Fields("ExpDated").Value, "dd-MM-yyyy") & "<NewRow>"
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTR)) > 0 Then
            Batch_ExpDate_MultiRow = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Lists the MRP of every batch line to two decimals. Unlike the quantity methods, a zero MRP
    ''' still prints as a formatted 0, and a negative MRP keeps its sign.
    ''' </summary>
    Public Function Batch_Mrp_MultiRow(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Batch_Mrp_MultiRow = ""
        TMPQRY = "select MRP from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        Dim TMP_TXT As String = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & NumberToWords.FormatNumber(CDbl(Recordset2.Fields("MRP").Value), 2) & "<NewRow>"
                End If
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTR)) > 0 Then
            Batch_Mrp_MultiRow = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Lists the MainQty of every batch line to two decimals, one row per batch line.
    ''' </summary>
    Public Function Batch_Qty_MultiRow(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Dim TMPQRY As String
        Batch_Qty_MultiRow = ""
        TMPQRY = "select MainQty from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQRY, Connection2, 3, 3)
        TMPSTR = ""
        Dim TMP_TXT As String = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then
                    ' A negative quantity prints as its absolute value. A quantity of exactly 0
                    ' adds an empty row, so the rows stay aligned with the other batch columns.
                    If Recordset2.Fields("MainQty").Value > 0 Then
                        TMPSTR = TMPSTR & NumberToWords.FormatNumber(CDbl(Recordset2.Fields("MainQty").Value), 2) & "<NewRow>"
                    ElseIf Recordset2.Fields("MainQty").Value < 0 Then
                        TMPSTR = TMPSTR & NumberToWords.FormatNumber(CDbl(Recordset2.Fields("MainQty").Value * -1), 2) & "<NewRow>"
                    Else
                        TMPSTR = TMPSTR & "<NewRow>"
                    End If
                End If
                ' A null quantity also adds an empty row, the same as a zero quantity, keeping the
                ' row count equal to the number of batch lines.
                If IsDBNull(Recordset2.Fields(0).Value) Then
                    TMPSTR = TMPSTR & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        ' Because null and zero quantities still add "<NewRow>", the result is "" only when the
        ' item has no batch lines at all.
        If Len(Trim(TMPSTR)) > 0 Then
            Batch_Qty_MultiRow = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
End Class
