' Builds print-ready text for one line of a voucher. Each function takes a voucher code and a line
' serial number and returns one string: joined reference numbers, a voucher-type caption,
' labour-charge lines, a process name, or one field of a tracked finished-goods receipt. Every
' function runs a single query through the shared DatabaseHandles.Recordset2 on Connection2, and
' first closes that recordset when its State is 1 (open). Each call therefore discards whatever an
' earlier call left in Recordset2, so a caller must not still be reading Recordset2 when it calls
' any of these. Numeric fields pass through NumberToWords.FormatAmount with two decimals, and
' parameter codes pass through MasterParameterCode2Name.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Finds the items on line TMPSRNO of the voucher by taking mastercode1 from the tran2 rows
    ''' with trantype=1, then collects the distinct refno values that vchitemref holds for those
    ''' items under the same voucher. The values are trimmed and joined with " , ", so refs A1 and
    ''' B2 give "A1 , B2". The result is an empty string when no row matches or every refno is null.
    ''' </summary>
    Public Function Sale_Order_Item_RefNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim giaharefno As String = ""
        TMPRSTR = "select distinct refno from vchitemref where vchcode=" & TMPVCHCODE & " and itemcode in (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " and trantype=1)"
        ' The recordset is shared by every function here, so it is closed if open (State 1) before
        ' it is reopened with this query.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Sale_Order_Item_RefNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' With exactly one row, that trimmed value becomes the whole result, and a null
                ' leaves the empty string in place.
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then giaharefno = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                Else
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        ' The first non-null value starts the list without a separator, and null
                        ' rows are skipped, so the list never holds an empty slot between two " ,
                        ' " separators.
                        If Len(Trim(giaharefno)) = 0 Then
                            giaharefno = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        Else
                            giaharefno = giaharefno & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return (giaharefno)
    End Function
    ''' <summary>
    ''' Runs the same query and the same trimming and joining as Sale_Order_Item_RefNo, so for any
    ''' voucher and serial the two functions return identical text.
    ''' </summary>
    Public Function Purchase_Challan_Item_RefNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim giaharefno As String = ""
        TMPRSTR = "select distinct refno from vchitemref where vchcode=" & TMPVCHCODE & " and itemcode in (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " and trantype=1)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Purchase_Challan_Item_RefNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' A single row is taken as it stands; otherwise values are appended in recordset
                ' order after the first non-null one.
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then giaharefno = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                Else
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If Len(Trim(giaharefno)) = 0 Then
                            giaharefno = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        Else
                            giaharefno = giaharefno & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return (giaharefno)
    End Function
    ''' <summary>
    ''' Also identical in query and output to Sale_Order_Item_RefNo: the distinct vchitemref refno
    ''' values for the trantype=1 items of the given line, joined with " , ".
    ''' </summary>
    Public Function Sale_Challan_Item_RefNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim giaharefno As String = ""
        TMPRSTR = "select distinct refno from vchitemref where vchcode=" & TMPVCHCODE & " and itemcode in (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " and trantype=1)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Sale_Challan_Item_RefNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then giaharefno = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                Else
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If Len(Trim(giaharefno)) = 0 Then
                            giaharefno = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        Else
                            giaharefno = giaharefno & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return (giaharefno)
    End Function
    ''' <summary>
    ''' Reads vchtype from the tran1 header of the voucher and turns it into a printed caption. The
    ''' serial number does not enter the query, so every line of one voucher gets the same caption.
    ''' </summary>
    Public Function TAX_INVOICE(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim giaharefno As String = ""
        TMPRSTR = "select vchtype from tran1 where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TAX_INVOICE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first row is examined. A null vchtype, or no header row, leaves the result
            ' empty.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Each test stands on its own, and no two tests share a code, so at most one
                ' caption is chosen; for example, vchtype 12 yields "Sale Order". Codes 3 and 18
                ' both give "CREDIT NOTE", and 10 and 17 both give "DEBIT NOTE". Any code not
                ' listed returns an empty string.
                If DatabaseHandles.Recordset2.Fields(0).Value = 9 Then giaharefno = "SUPPLY OUTWARD"
                If DatabaseHandles.Recordset2.Fields(0).Value = 2 Then giaharefno = "SUPPLY INWARD"
                If DatabaseHandles.Recordset2.Fields(0).Value = 3 Then giaharefno = "CREDIT NOTE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 10 Then giaharefno = "DEBIT NOTE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 11 Then giaharefno = "DELIVERY NOTE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 4 Then giaharefno = "MATERIAL RECIPT NOTE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 5 Then giaharefno = "STOCK TRANSFER"
                If DatabaseHandles.Recordset2.Fields(0).Value = 8 Then giaharefno = "STOCK JOURNAL"
                If DatabaseHandles.Recordset2.Fields(0).Value = 12 Then giaharefno = "Sale Order"
                If DatabaseHandles.Recordset2.Fields(0).Value = 13 Then giaharefno = "Purchase Order"
                If DatabaseHandles.Recordset2.Fields(0).Value = 26 Then giaharefno = "Sale Quotation"
                If DatabaseHandles.Recordset2.Fields(0).Value = 27 Then giaharefno = "Purchase Quotation"
                If DatabaseHandles.Recordset2.Fields(0).Value = 14 Then giaharefno = "RECEIPT ADVICE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 19 Then giaharefno = "PAYMENT ADVICE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 16 Then giaharefno = "JOURNAL ADVICE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 18 Then giaharefno = "CREDIT NOTE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 17 Then giaharefno = "DEBIT NOTE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 31 Then giaharefno = "INDENT"
                If DatabaseHandles.Recordset2.Fields(0).Value = 6 Then giaharefno = "PRODUCTION"
                If DatabaseHandles.Recordset2.Fields(0).Value = 30 Then giaharefno = "WORK ORDER"
                If DatabaseHandles.Recordset2.Fields(0).Value = 7 Then giaharefno = "UNASSEMBLE"
                If DatabaseHandles.Recordset2.Fields(0).Value = 39 Then giaharefno = "JOB WORK TRANSFER"
            End If
        End If
        Return (giaharefno)
    End Function
    ''' <summary>
    ''' Lists the labour-charge rows stored for this voucher and item serial. Worker (v1), process
    ''' (v2) and unit (v4) codes are turned into names through master1 subselects, while v3, v5 and
    ''' v6 are read as numbers. Each row becomes one text line of the form "worker , process , v3
    ''' unit , v5 , v6", and each of these lines ends with CR LF, including the last.
    ''' </summary>
    Public Function Voucher_Labour_Charges(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPSTR As String
        ' The subselects alias the looked-up names as worker, process and unit, and the loop below
        ' reads the fields by those aliases, so the aliases must stay in step with the field names
        ' used there.
        TMPRSTR = "select (select name from master1 where code=labourcharges.v1) as worker,(select name from master1 where code=labourcharges.v2) as process,"
        TMPRSTR = TMPRSTR & "v3,(select name from master1 where code=labourcharges.v4) as unit,v5,v6 from labourcharges where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTR = ""
        Voucher_Labour_Charges = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' A row is written out only when the next row starts, so the text built on the
                ' previous pass is flushed here before TMPSTR is cleared. A row whose fields were
                ' all null or zero produces no line at all.
                If Len(Trim(TMPSTR)) > 0 Then Voucher_Labour_Charges = Voucher_Labour_Charges & TMPSTR & Chr(13) & Chr(10)
                TMPSTR = ""
                ' The worker name goes in without a leading separator. If the worker is null, the
                ' line instead begins with " , " before the process name.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("worker").Value) Then TMPSTR = TMPSTR & "" & DatabaseHandles.Recordset2.Fields("worker").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("process").Value) Then TMPSTR = TMPSTR & " , " & DatabaseHandles.Recordset2.Fields("process").Value
                ' Amounts of zero are left out entirely, separator included. With v5 = 0 and v6
                ' non-zero, the line ends "... unit , <v6 formatted>".
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v3").Value) = True AndAlso DatabaseHandles.Recordset2.Fields("v3").Value <> 0 Then TMPSTR = TMPSTR & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("v3").Value), 2)
                ' The unit is joined with a space rather than a comma, so it reads as the measure
                ' of the v3 amount just before it. It is still added when v3 was skipped.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("unit").Value) Then TMPSTR = TMPSTR & " " & DatabaseHandles.Recordset2.Fields("unit").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v5").Value) = True AndAlso DatabaseHandles.Recordset2.Fields("v5").Value <> 0 Then TMPSTR = TMPSTR & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("v5").Value), 2)
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v6").Value) = True AndAlso DatabaseHandles.Recordset2.Fields("v6").Value <> 0 Then TMPSTR = TMPSTR & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("v6").Value), 2)
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Flushes the row still held in TMPSRT after the loop ends. The result is handed back
        ' through the function-name variable, which has collected every earlier row.
        If Len(Trim(TMPSTR)) > 0 Then Voucher_Labour_Charges = Voucher_Labour_Charges & TMPSTR & Chr(13) & Chr(10)

    End Function
    ''' <summary>
    ''' Returns the master1 name whose code matches the v39 field of the voucher's tran1 header,
    ''' taking only the first row. It returns an empty string when there is no match or the name is
    ''' null.
    ''' </summary>
    Public Function Voucher_Process(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPSTR As String
        Voucher_Process = ""
        TMPRSTR = "select name from master1 where code in (select v39 from Tran1 where vchcode=" & TMPVCHCODE & " ) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Voucher_Process = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads the due date of the tracked finished-goods row for this voucher and serial. It formats
    ''' the date as two-digit day, two-digit month and four-digit year, joined by dashes, and
    ''' returns an empty string when no row exists.
    ''' </summary>
    Public Function Recieve_Finish_Goods_DueDate(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = ""
        TMPRSTR = "select DueDated from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The finished-goods readers open the recordset with a keyset cursor, whereas the
        ' functions above use a dynamic cursor. Both open the same shared Recordset2.
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPMAIN = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Returns the master1 name of the item code on the matching trackfinishgoods row. A null name
    ''' or a missing row leaves an empty string.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Item_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = ""
        TMPRSTR = "select (select name from master1 where code=trackfinishgoods.itemcode) from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TMPMAIN = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Same lookup as the item name, but it resolves the Processcode column of the trackfinishgoods
    ''' row through master1.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Process_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = ""
        TMPRSTR = "select (select name from master1 where code=trackfinishgoods.Processcode) from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then TMPMAIN = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Formats the v1 quantity of the trackfinishgoods row with two decimals and drops its sign.
    ''' When no row exists, the literal "0" is returned unformatted.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = "0"
        TMPRSTR = "select v1 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The value is first formatted as stored. A negative value is then formatted again
            ' after being multiplied by -1, so -3.5 and 3.5 print the same text.
            TMPMAIN = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPMAIN = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
        End If
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Same as the main quantity reader but for column v2. The sign is removed, and the function
    ''' falls back to "0" when no row exists.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = "0"
        TMPRSTR = "select v2 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPMAIN = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPMAIN = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
        End If
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Same as the main quantity reader but for column v3. The sign is removed, and the function
    ''' falls back to "0" when no row exists.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = "0"
        TMPRSTR = "select v3 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPMAIN = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPMAIN = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
        End If
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Returns the JobId of the matching trackfinishgoods row converted to a string, unformatted.
    ''' It keeps "0" when no row matches.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Job_Id(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = "0"
        TMPRSTR = "select JobId from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPMAIN = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Reads parameter code par1 of the finished-goods row and returns the text that
    ''' MasterParameterCode2Name gives for it.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Param1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = ""
        TMPRSTR = "select par1 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPMAIN = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        ' The conversion runs even when no row was found, in which case it receives the empty
        ' string this function started with.
        TMPMAIN = MasterParameterCode2Name(TMPMAIN)
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Same as Param1 but for column par2. The raw value is passed through MasterParameterCode2Name
    ''' whether or not a row was found.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Param2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = ""
        TMPRSTR = "select par2 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPMAIN = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        TMPMAIN = MasterParameterCode2Name(TMPMAIN)
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Same as Param1 but for column par3. It shares the same shared-recordset reopen and the same
    ''' name conversion.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Param3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = ""
        TMPRSTR = "select par3 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPMAIN = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        TMPMAIN = MasterParameterCode2Name(TMPMAIN)
        Return (TMPMAIN)
    End Function
    ''' <summary>
    ''' Same as Param1 but for column par4. It also converts the code through
    ''' MasterParameterCode2Name before returning it.
    ''' </summary>
    Public Function Recieve_Finish_Goods_Param4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPRSTR As String
        Dim TMPMAIN As String = ""
        TMPRSTR = "select par4 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPRSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TMPMAIN = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        TMPMAIN = MasterParameterCode2Name(TMPMAIN)

        Return (TMPMAIN)
    End Function
End Class
