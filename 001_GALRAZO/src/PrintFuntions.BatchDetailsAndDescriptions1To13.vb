' Reads single fields of one voucher item's batch line from the BatchDetails table, and party
' names from master1, and returns them as printable text. Each function builds a query keyed on
' the voucher code, the item serial and Srno = 1, then runs it on the shared
' DatabaseHandles.CacheRecordset over DatabaseHandles.CacheConnection. Every function closes that
' recordset if it is open before reopening it, so calls must run one after another, and the rows
' of the previous call are gone once the next call starts. Missing rows and null fields give an
' empty string, and signed amounts are returned without their sign.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the manufacturing date of the voucher's batch line as day-month-year text, or an
    ''' empty string when no row or no date is found. This query filters on the voucher code,
    ''' item serial and Srno, so only the lines of that item are read.
    ''' </summary>
    Public Function Batch_Mfg_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        ' Both keys are Long, so they enter the SQL text as plain integers. The query returns
        ' MfgDated from every BatchDetails row that matches.
        SSQL1 = "select MfgDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        ' State 1 is the ADO open state. The recordset must be closed before Open is called again,
        ' because Open fails on a recordset that is already open. Closing it also drops whatever
        ' rows an earlier function in this class had read.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset stays open after the function returns and holds these rows until the next
        ' call closes it.
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        ' Reading Fields on an empty recordset raises an ADO error at BOF/EOF, so this count check
        ' is what turns "no matching row" into the empty default.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            ' Unlike the other functions here, this one walks all returned rows. Each non-null
            ' date overwrites Result, so with several matching rows the last non-null one wins,
            ' and a null in a later row leaves an earlier value in place.
            Do While Not DatabaseHandles.CacheRecordset.EOF


                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then


                    ' The format gives a two-digit day, a two-digit month and a four-digit year
                    ' joined by dashes. For example, day 7 of month 9 becomes "07-09-" followed by
                    ' the year.
                    Result = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy")

                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the Narration text of the item's batch line. Only the recordset's current (first)
    ''' row is read, so any further matching rows are ignored. No row or a null value gives an empty
    ''' string.
    ''' </summary>
    Public Function Batch_Narration(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Narration from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        ' With no rows the function returns "" without touching Fields, which avoids the EOF
        ' error.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' The field value is converted implicitly into the String result, so a non-text
                ' column comes back in its default string form.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Reads the same MfgDated column as Batch_Mfg_Date, but only from the first returned row, and
    ''' returns month and year instead of a full date. An absent row or a null date yields "".
    ''' </summary>
    Public Function Batch_Mfg_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select MfgDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' "MMM-yyyy" drops the day and gives the abbreviated month name from the current
                ' culture, a dash and the four-digit year. For example, month 3 under an English
                ' culture gives "Mar-" plus the year.
                Result = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "MMM-yyyy")

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the expiry date of the item's batch line as abbreviated month and year, read from
    ''' ExpDated on the first returned row. No row or a null date gives "".
    ''' </summary>
    Public Function Batch_Expiry_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select ExpDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' The same month-year pattern as Batch_Mfg_Month_Year, so the manufacturing and
                ' expiry texts line up in the same shape on a print.
                Result = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "MMM-yyyy")

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the DrugLic1 value of the item's batch line as text, taken from the first returned
    ''' row. The result is "" when there is no row or the field is null.
    ''' </summary>
    Public Function Batch_Party_Drug_License1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select DrugLic1 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' Implicit conversion to String; a non-text column value is returned in its
                ' default string form.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the DrugLic2 value of the item's batch line, with the same first-row, null-to-empty
    ''' handling as Batch_Party_Drug_License1.
    ''' </summary>
    Public Function Batch_Party_Drug_License2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select DrugLic2 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The value is assigned unchanged apart from the implicit string conversion.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns ListPrice passed through KPPriceFormat with its sign removed, or "" when there is no
    ''' row or the price is null.
    ''' </summary>
    Public Function Batch_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select ListPrice from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' The signed value is formatted first. The next line replaces this result only
                ' when the value is negative.
                Result = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
                ' A negative price is negated and formatted again, overwriting the first result.
                ' For example, -12.5 ends up as KPPriceFormat(12.5), so a positive and a negative
                ' price of the same size print alike.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then Result = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value * -1)

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the discount passed through NumberToWords.FormatAmount with 2 as the second
    ''' argument. The sign is dropped, and an empty string is returned on no row or null.
    ''' </summary>
    Public Function Batch_Discount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Discount from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        ' The no-row guard comes first because reading Fields(0) on an empty recordset raises an
        ' error.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' CDbl turns the field into a Double before formatting. A value that cannot
                ' convert raises an exception here instead of returning "".
                Result = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
                ' When the discount is negative, it is multiplied by -1 and formatted again,
                ' replacing the line above. For example, -2.5 becomes FormatAmount(2.5, 2).
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then Result = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1), 2)

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the Markup column formatted by NumberToWords.FormatAmount with 2 as the second
    ''' argument and the sign dropped. This mirrors Batch_Discount. No row or a null value gives "".
    ''' </summary>
    Public Function Batch_Markup(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Markup from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' The value is converted with CDbl and formatted while still signed; the next line
                ' handles negatives.
                Result = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
                ' A negative markup is negated and reformatted, so -4 and 4 produce the same text.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then Result = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1), 2)
            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the master1 name whose code matches the ManufactureName stored on the item's batch
    ''' line. The name comes from the first returned row, and "" is returned when nothing matches or
    ''' the name is null.
    ''' </summary>
    Public Function Batch_Manufacturer(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        ' The subquery maps the batch line's ManufactureName value to master1.code. If the batch
        ' row is missing, or its value matches no code, the outer query returns no rows. If
        ' several master1 rows match, the query has no ORDER BY, so which one comes first is not
        ' fixed.
        SSQL1 = "select name from master1 where code in (select ManufactureName from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1) "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            ' Only the first row's name is examined; other matching master1 rows are ignored.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the master1 name whose code equals the SupplierName stored on the item's batch line.
    ''' It uses the same first-row, empty-on-miss rules as Batch_Manufacturer.
    ''' </summary>
    Public Function Batch_Supplier(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        ' SupplierName is treated as a master1 code, not as text to print directly. The printed
        ' name comes from the outer select on master1.
        SSQL1 = "select name from master1 where code in (select SupplierName from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 )"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' A missing supplier row leaves Result as "", because the RecordCount check above
                ' skips this assignment.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the Desc1 text of the item's batch line from the first returned row. No row or a
    ''' null field yields "".
    ''' </summary>
    Public Function Batch_Description1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc1 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Desc1 is converted to String implicitly, with no trimming or formatting.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc2 from the item's batch line, using the same first-row and null-to-empty rules
    ''' as Batch_Description1.
    ''' </summary>
    Public Function Batch_Description2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc2 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' The value is passed through as text; a null was already filtered out by the
                ' check above.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc3 from the item's batch line, or "" when the line or the value is absent.
    ''' </summary>
    Public Function Batch_Description3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc3 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Only the current row is read, so any extra rows matching the filter have no
                ' effect on the result.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc4 from the item's batch line, or "" when there is no row or the column is null.
    ''' </summary>
    Public Function Batch_Description4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc4 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Implicit string conversion of Desc4, with no other processing.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc5 from the item's batch line. Like the other description readers, it replaces
    ''' the shared recordset's contents.
    ''' </summary>
    Public Function Batch_Description5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc5 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' A non-null Desc5 is returned as read; the RecordCount guard keeps an empty
                ' result set from reaching this line.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc6 from the item's batch line, or "" when nothing is found or the value is null.
    ''' </summary>
    Public Function Batch_Description6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc6 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Desc6 goes straight into Result through implicit conversion.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc7 from the item's batch line, following the same close, reopen, check and read
    ''' sequence as the other description readers.
    ''' </summary>
    Public Function Batch_Description7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc7 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Only the first row's Desc7 is used.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc8 from the item's batch line; a missing row or a null value gives "".
    ''' </summary>
    Public Function Batch_Description8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc8 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Desc8 is converted implicitly to the String result.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc9 from the item's batch line, using the same first-row rule as the functions
    ''' above.
    ''' </summary>
    Public Function Batch_Description9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc9 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' A null Desc9 never reaches this line; the IsDBNull check leaves Result as ""
                ' instead.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc10 from the item's batch line, or "" when there is no matching row or the value
    ''' is null.
    ''' </summary>
    Public Function Batch_Description10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc10 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Desc10 is returned as text without formatting.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc11 from the item's batch line, read from the current row of the freshly reopened
    ''' shared recordset.
    ''' </summary>
    Public Function Batch_Description11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc11 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Implicit string conversion of Desc11.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc12 from the item's batch line; no row or a null value yields "".
    ''' </summary>
    Public Function Batch_Description12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc12 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Desc12 is returned as read, converted to String.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns Desc13 from the item's batch line. The rows stay in the shared recordset until the
    ''' next function in this class closes it.
    ''' </summary>
    Public Function Batch_Description13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Result As String = ""
        Dim SSQL As String
        Dim SSQL1 As String

        SSQL1 = "select Desc13 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SSQL = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then


            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                ' Desc13 is converted to String. Result keeps its "" default when the row or the
                ' value is missing.
                Result = DatabaseHandles.CacheRecordset.Fields(0).Value

            End If

        End If

        Return Result
    End Function


End Class
