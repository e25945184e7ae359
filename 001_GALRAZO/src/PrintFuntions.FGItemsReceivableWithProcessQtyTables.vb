' Builds printable text blocks for a finished-goods voucher from the trackfinishgoods table,
' written in a brace-token markup such as {TEXT,value,width,align}, {BOLD_ON} and {HLINE2,...}.
' The three table methods share one shape. Each queries every row of the voucher ordered by srno
' and emits one fixed-width line per row. Each then runs an aggregate query for the total and
' wraps the lines in a bold header and a total footer, differing only in the quantity column used
' (v1, v2 or v3). A fourth method turns one row's par5 code into a name. All of them reuse
' DatabaseHandles.Recordset2 on Connection2, closing it first when open.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Reads the par5 code of the row matching this voucher code and serial number, then returns
    ''' whatever MasterParameterCode2Name gives for that code.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Param5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTRING, TEMPP_CODE As String
        TEMPP_CODE = ""
        ' Both numbers are concatenated directly into the SQL text, and only the first matching
        ' row's par5 is read.
        TMPSQLSTRING = "select par5 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        ' State 1 is the ADO open state; the shared recordset is closed first because opening an
        ' already open recordset raises an error.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTRING, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TEMPP_CODE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        ' When no row matched, TEMPP_CODE is still the empty string, and that value is passed to
        ' the conversion just the same.
        Recieve_Finish_Goods_Param5 = MasterParameterCode2Name(TEMPP_CODE)
    End Function
    ''' <summary>
    ''' Produces the Main Qty table. Each row of the voucher gives its tracking number, process
    ''' name, item name, the magnitude of v1 and its due date. The footer total is the sum of
    ''' absolute v1 values.
    ''' </summary>
    Public Function FG_Items_Receivable_With_Process_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTRING As String
        Dim TMPRECONLINE, TMPProcess, TMPITEM, TMPDueDate As String
        TMPSQLSTRING = ""
        TMPProcess = ""
        TMPITEM = ""
        TMPDueDate = ""

        Dim TMPNARRATIONDETAIL As String
        Dim tmpTRACKID, TMPDetailStr, tmpPRintOption, TMPFOOTER1, TMPFOOTER As String
        Dim qty As Double = 0
        TMPDetailStr = ""
        TMPFOOTER = ""
        tmpTRACKID = ""
        TMPFOOTER1 = ""
        tmpPRintOption = ""

        ' The correlated subqueries resolve the item and process codes to names from master1, and
        ' the reference code to T1 from VchItemRef where Method is 1. A code with no match yields
        ' NULL, which the loop prints as an empty cell.
        TMPSQLSTRING = "select DueDated,(select name from master1 where code=trackfinishgoods.itemcode) as ItemName,"
        TMPSQLSTRING = TMPSQLSTRING & "(select name from master1 where code=trackfinishgoods.Processcode) as ProcessName,"
        TMPSQLSTRING = TMPSQLSTRING & "(select T1 from VchItemRef where RefCode=trackfinishgoods.RefCode and Method=1) as TrackingNo,"
        TMPSQLSTRING = TMPSQLSTRING & "v1,v2,v3,par1,par2,par3,par4,par5 from trackfinishgoods where vchcode=" & TMPVCHCODE & " order by srno"
        ' In ADO terms, cursor type 2 is dynamic and lock type 3 is optimistic; the same recordset
        ' is reopened here, so any earlier contents are dropped.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTRING, DatabaseHandles.Connection2, 2, 3)
        tmpPRintOption = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' A negative v1 is multiplied by -1 and formatted again, so a stored -12.5 prints
                ' as 12.5; non-negative values keep the first result.
                qty = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("v1").Value, 2)
                If DatabaseHandles.Recordset2.Fields("v1").Value < 0 Then
                    qty = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("v1").Value * -1, 2)
                End If
                ' These are reset for every row so that a NULL field prints as empty rather than
                ' repeating the previous row's value.
                TMPProcess = ""
                TMPITEM = ""
                TMPDueDate = ""
                tmpTRACKID = ""
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ProcessName").Value) Then
                    TMPProcess = DatabaseHandles.Recordset2.Fields("ProcessName").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ItemName").Value) Then
                    TMPITEM = DatabaseHandles.Recordset2.Fields("ItemName").Value
                End If
                ' The "dd-MM-yyyy" pattern gives a two-digit day and month and a four-digit year,
                ' joined by hyphens.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDated").Value) Then
                    TMPDueDate = Format(DatabaseHandles.Recordset2.Fields("DueDated").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackingNo").Value) Then
                    tmpTRACKID = DatabaseHandles.Recordset2.Fields("TrackingNo").Value
                End If
                ' Column widths 30+30+30+16+15 add up to 121, the width the header and footer
                ' rules use in {HLINE2,10,121}. Changing one column means changing the rule width
                ' and the matching header and footer tokens too.
                TMPDetailStr = TMPDetailStr & "{TEXT," & tmpTRACKID & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPProcess & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPITEM & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & qty & ",16,R}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPDueDate & ",15,C}"
                ' Each record ends with CRLF, so a voucher with three rows yields three detail
                ' lines.
                TMPDetailStr = TMPDetailStr & vbCrLf
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' The header labels reuse the detail widths and alignments so each heading sits above its
        ' column.
        TMPFOOTER1 = "{BOLD_ON}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Tracking ID,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Process Name,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Item Name,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Main Qty,16,R}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Due Date,15,C}"
        TMPFOOTER1 = TMPFOOTER1 & "{BOLD_OFF}{HLINE2,10,121} " & vbCrLf
        Dim TOTMT As Double = 0

        ' SUM(ABS(v1)) mirrors the per-row sign flip: rows holding -12.5 and 4 print as 12.5 and 4
        ' and total 16.5.
        TMPSQLSTRING = "select sum(abs(v1)) as MT  from trackfinishgoods where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTRING, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' The aggregate returns one row. When the voucher has no rows, SUM yields NULL,
                ' the test skips it and the total stays 0.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MT").Value) Then TOTMT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("MT").Value, 2)
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' "Total" takes the first 30-wide column and the next two are left blank, so the amount
        ' lines up under the quantity column between two rules.
        TMPFOOTER = TMPFOOTER & "{BOLD_OFF}{HLINE2,10,121}" & vbCrLf
        TMPFOOTER = TMPFOOTER & "{TEXT,Total,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT," & TOTMT & ",16,R}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,15,C}"
        TMPFOOTER = TMPFOOTER & "{BOLD_OFF}{HLINE2,10,121}" & vbCrLf
        ' The result is the header, a blank line, the detail lines, another blank line and the
        ' footer. With no rows, only the header and the zero-total footer remain.
        FG_Items_Receivable_With_Process_Main_Qty = TMPFOOTER1 & vbCrLf & TMPDetailStr & vbCrLf & TMPFOOTER

    End Function
    ''' <summary>
    ''' Same layout as the Main Qty table, but it prints v2 under the heading Alt. Qty and totals
    ''' it.
    ''' </summary>
    Public Function FG_Items_Receivable_With_Process_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTRING As String
        Dim TMPRECONLINE, TMPProcess, TMPITEM, TMPDueDate As String
        TMPSQLSTRING = ""
        TMPProcess = ""
        TMPITEM = ""
        TMPDueDate = ""

        Dim TMPNARRATIONDETAIL As String
        Dim tmpTRACKID, TMPDetailStr, tmpPRintOption, TMPFOOTER1, TMPFOOTER As String
        Dim qty As Double = 0
        TMPDetailStr = ""
        TMPFOOTER = ""
        tmpTRACKID = ""
        TMPFOOTER1 = ""
        tmpPRintOption = ""

        TMPSQLSTRING = "select DueDated,(select name from master1 where code=trackfinishgoods.itemcode) as ItemName,"
        TMPSQLSTRING = TMPSQLSTRING & "(select name from master1 where code=trackfinishgoods.Processcode) as ProcessName,"
        TMPSQLSTRING = TMPSQLSTRING & "(select T1 from VchItemRef where RefCode=trackfinishgoods.RefCode and Method=1) as TrackingNo,"
        TMPSQLSTRING = TMPSQLSTRING & "v1,v2,v3,par1,par2,par3,par4,par5 from trackfinishgoods where vchcode=" & TMPVCHCODE & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTRING, DatabaseHandles.Connection2, 2, 3)
        tmpPRintOption = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' Unlike the v1 and v3 tables, v2 is formatted with its stored sign and has no
                ' negative branch.
                qty = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("v2").Value, 2)
                TMPProcess = ""
                TMPITEM = ""
                TMPDueDate = ""
                tmpTRACKID = ""
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ProcessName").Value) Then
                    TMPProcess = DatabaseHandles.Recordset2.Fields("ProcessName").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ItemName").Value) Then
                    TMPITEM = DatabaseHandles.Recordset2.Fields("ItemName").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDated").Value) Then
                    TMPDueDate = Format(DatabaseHandles.Recordset2.Fields("DueDated").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackingNo").Value) Then
                    tmpTRACKID = DatabaseHandles.Recordset2.Fields("TrackingNo").Value
                End If

                TMPDetailStr = TMPDetailStr & "{TEXT," & tmpTRACKID & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPProcess & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPITEM & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & qty & ",16,R}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPDueDate & ",15,C}"
                TMPDetailStr = TMPDetailStr & vbCrLf
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        TMPFOOTER1 = "{BOLD_ON}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Tracking ID,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Process Name,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Item Name,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Alt. Qty,16,R}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Due Date,15,C}"
        TMPFOOTER1 = TMPFOOTER1 & "{BOLD_OFF}{HLINE2,10,121} " & vbCrLf
        Dim TOTMT As Double = 0

        ' The total is a plain SUM(v2), so signed values offset each other: rows holding -3 and 5
        ' print as -3 and 5 and total 2.
        TMPSQLSTRING = "select sum(v2) as MT  from trackfinishgoods where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTRING, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' As in the Main Qty table, a NULL sum leaves the total at 0.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MT").Value) Then TOTMT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("MT").Value, 2)
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        TMPFOOTER = TMPFOOTER & "{BOLD_OFF}{HLINE2,10,121}" & vbCrLf
        TMPFOOTER = TMPFOOTER & "{TEXT,Total,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT," & TOTMT & ",16,R}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,15,C}"
        TMPFOOTER = TMPFOOTER & "{BOLD_OFF}{HLINE2,10,121}" & vbCrLf
        FG_Items_Receivable_With_Process_Alt_Qty = TMPFOOTER1 & vbCrLf & TMPDetailStr & vbCrLf & TMPFOOTER

    End Function

    ''' <summary>
    ''' Same layout as the Main Qty table, using v3 under the heading Sub Qty.
    ''' </summary>
    Public Function FG_Items_Receivable_With_Process_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTRING As String
        Dim TMPRECONLINE, TMPProcess, TMPITEM, TMPDueDate As String
        TMPSQLSTRING = ""
        TMPProcess = ""
        TMPITEM = ""
        TMPDueDate = ""

        Dim TMPNARRATIONDETAIL As String
        Dim tmpTRACKID, TMPDetailStr, tmpPRintOption, TMPFOOTER1, TMPFOOTER As String
        Dim qty As Double = 0
        TMPDetailStr = ""
        TMPFOOTER = ""
        tmpTRACKID = ""
        TMPFOOTER1 = ""
        tmpPRintOption = ""

        TMPSQLSTRING = "select DueDated,(select name from master1 where code=trackfinishgoods.itemcode) as ItemName,"
        TMPSQLSTRING = TMPSQLSTRING & "(select name from master1 where code=trackfinishgoods.Processcode) as ProcessName,"
        TMPSQLSTRING = TMPSQLSTRING & "(select T1 from VchItemRef where RefCode=trackfinishgoods.RefCode and Method=1) as TrackingNo,"
        TMPSQLSTRING = TMPSQLSTRING & "v1,v2,v3,par1,par2,par3,par4,par5 from trackfinishgoods where vchcode=" & TMPVCHCODE & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTRING, DatabaseHandles.Connection2, 2, 3)
        tmpPRintOption = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' As with v1, a negative v3 is multiplied by -1 before formatting, so each line
                ' shows its magnitude.
                qty = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("v3").Value, 2)
                If DatabaseHandles.Recordset2.Fields("v3").Value < 0 Then
                    qty = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("v3").Value * -1, 2)
                End If
                TMPProcess = ""
                TMPITEM = ""
                TMPDueDate = ""
                tmpTRACKID = ""
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ProcessName").Value) Then
                    TMPProcess = DatabaseHandles.Recordset2.Fields("ProcessName").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ItemName").Value) Then
                    TMPITEM = DatabaseHandles.Recordset2.Fields("ItemName").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDated").Value) Then
                    TMPDueDate = Format(DatabaseHandles.Recordset2.Fields("DueDated").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackingNo").Value) Then
                    tmpTRACKID = DatabaseHandles.Recordset2.Fields("TrackingNo").Value
                End If

                TMPDetailStr = TMPDetailStr & "{TEXT," & tmpTRACKID & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPProcess & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPITEM & ",30,L}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & qty & ",16,R}"
                TMPDetailStr = TMPDetailStr & "{TEXT," & TMPDueDate & ",15,C}"
                TMPDetailStr = TMPDetailStr & vbCrLf
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        TMPFOOTER1 = "{BOLD_ON}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Tracking ID,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Process Name,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Item Name,30,L}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Sub Qty,16,R}"
        TMPFOOTER1 = TMPFOOTER1 & "{TEXT,Due Date,15,C}"
        TMPFOOTER1 = TMPFOOTER1 & "{BOLD_OFF}{HLINE2,10,121} " & vbCrLf
        Dim TOTMT As Double = 0

        ' SUM(ABS(v3)) keeps the total consistent with the flipped per-row values, in the same way
        ' the Main Qty total does for v1.
        TMPSQLSTRING = "select sum(abs(v3)) as MT  from trackfinishgoods where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTRING, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MT").Value) Then TOTMT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("MT").Value, 2)
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        TMPFOOTER = TMPFOOTER & "{BOLD_OFF}{HLINE2,10,121}" & vbCrLf
        TMPFOOTER = TMPFOOTER & "{TEXT,Total,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,30,L}"
        TMPFOOTER = TMPFOOTER & "{TEXT," & TOTMT & ",16,R}"
        TMPFOOTER = TMPFOOTER & "{TEXT,,15,C}"
        TMPFOOTER = TMPFOOTER & "{BOLD_OFF}{HLINE2,10,121}" & vbCrLf
        ' Assembled in the same header, detail, footer order as the other two tables, so the
        ' renderer can treat all three alike.
        FG_Items_Receivable_With_Process_Sub_Qty = TMPFOOTER1 & vbCrLf & TMPDetailStr & vbCrLf & TMPFOOTER

    End Function
End Class
