' Looks up single values tied to one serial-numbered line of a voucher and returns each as a
' string for printing, with each function running its own SQL query. Every function that queries
' shares the one cached ADODB recordset and connection held by DatabaseHandles. It closes that
' recordset if it is open, reopens it on its own query, reads the first field of the current row
' and leaves the recordset open for the next caller. Rows are picked by voucher code and item line
' number, plus a grid row number that defaults to 1 for the serial functions. A missing row or a
' database null yields an empty string rather than an error, so callers can print the result
' directly.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns column Des2 of the ItemSerialNumer row matching the voucher code, item line and grid
    ''' row, or an empty string when no row matches or the column is null. Serial_No_Description3 to
    ''' Serial_No_Description20 repeat this body with only the selected column changed, so any
    ''' change to the lookup rules has to be made in all of them.
    ''' </summary>
    Function Serial_No_Description2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des2 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        ' State 1 is adStateOpen. The shared recordset must be closed before Open is called again,
        ' because ADODB raises an error when an already open recordset is reopened. Closing it
        ' also discards whatever rows the previous lookup left there.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' After this call the shared recordset holds this query's rows, so any other code still
        ' reading an earlier result from CacheRecordset loses its place. Calls to these lookups
        ' must not be interleaved with such reads.
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        ' Only the current row right after Open is read. If the three keys match more than one
        ' row, the other rows are ignored.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A null column is handled like a missing row: the empty default stays in place.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The field value is converted to String on assignment, so a numeric or date
                ' column comes back in its default text form.
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        ' The recordset is left open here; the next lookup closes it at its own start.
        Return Stmp
    End Function
    ''' <summary>
    ''' Same lookup and empty-string fallbacks as Serial_No_Description2, reading column Des3
    ''' instead.
    ''' </summary>
    Function Serial_No_Description3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des3 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des4 for the same voucher, item line and grid row keys. A caller printing several
    ''' descriptions runs one query per column, and each query reopens the shared recordset.
    ''' </summary>
    Function Serial_No_Description4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des4 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des5 in the same way. GridSN defaults to 1, so callers that omit it always get the
    ''' first grid row's value.
    ''' </summary>
    Function Serial_No_Description5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des5 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des6 in the same way. No row and a null column both give an empty string, so the two
    ''' cases cannot be told apart from the result.
    ''' </summary>
    Function Serial_No_Description6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des6 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des7 in the same way. The first matching row wins when the keys are not unique.
    ''' </summary>
    Function Serial_No_Description7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des7 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des8 in the same way. The value is turned into a string by implicit conversion, with
    ''' no formatting applied.
    ''' </summary>
    Function Serial_No_Description8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des8 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des9 in the same way. Calling it discards any rows a previous lookup left in the
    ''' shared recordset.
    ''' </summary>
    Function Serial_No_Description9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des9 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des10 in the same way. The select list names the column directly, so a renamed column
    ''' fails at Open rather than returning empty.
    ''' </summary>
    Function Serial_No_Description10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des10 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des11 in the same way, with the same three numeric filter values concatenated into the
    ''' query.
    ''' </summary>
    Function Serial_No_Description11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des11 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des12 in the same way. A database error raised by Open is not caught here and reaches
    ''' the caller.
    ''' </summary>
    Function Serial_No_Description12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des12 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des13 in the same way. Only Fields(0) is read, which is the single column the query
    ''' selects.
    ''' </summary>
    Function Serial_No_Description13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des13 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des14 in the same way. The recordset stays open after return until the next lookup
    ''' closes it.
    ''' </summary>
    Function Serial_No_Description14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des14 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des15 in the same way. Passing a GridSN other than 1 selects that grid row of the same
    ''' item line.
    ''' </summary>
    Function Serial_No_Description15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des15 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des16 in the same way. An empty result gives "" and never Nothing, so callers can
    ''' concatenate it without a null check.
    ''' </summary>
    Function Serial_No_Description16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des16 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des17 in the same way. Its keys and fallbacks match every other description lookup in
    ''' this file.
    ''' </summary>
    Function Serial_No_Description17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des17 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des18 in the same way. It shares CacheConnection with the other lookups and opens no
    ''' connection of its own.
    ''' </summary>
    Function Serial_No_Description18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des18 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des19 in the same way. A caller that needs all twenty descriptions runs nineteen
    ''' separate queries through these functions plus the one in Serial_No_Description2.
    ''' </summary>
    Function Serial_No_Description19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des19 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads Des20, the last of the numbered description columns, under the same rules as
    ''' Serial_No_Description2.
    ''' </summary>
    Function Serial_No_Description20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Des20 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Reads the Dated column of the same ItemSerialNumer row and returns it as text, with "" when
    ''' the row is missing or the date is null.
    ''' </summary>
    Function Serial_No_In_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        sSql = "select Dated from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Format with "dd-MM-yyyy" gives a two-digit day, a two-digit month and a
                ' four-digit year joined by hyphens, regardless of the machine's regional date
                ' setting. Unlike the description lookups, this result is not the default string
                ' conversion.
                Stmp = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Returns the name from master1 whose code equals the v4 value stored on the matching
    ''' ItemSerialNumer row. The result is "" when the serial row is missing, its v4 matches no
    ''' master1 code, or the name is null.
    ''' </summary>
    Function Serial_No_Supplier(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal GridSN As Long = 1) As String
        Dim Stmp As String = ""
        Dim sSql As String
        Dim TmpSTR As String

        ' The subquery uses IN, so several matching serial rows with different v4 values can yield
        ' several names. Only the first row returned is read.
        sSql = "select name from master1 where code in (select v4 from ItemSerialNumer where  VchCode=" & TMPVCHCODE & " and  VchItemSN=" & TMPSRNO & " and GridSN = " & GridSN & ") "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TmpSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Stmp = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return Stmp
    End Function
    ''' <summary>
    ''' Returns an empty string for every input without querying the database. Unlike the other
    ''' lookups, it takes no grid row argument and leaves the shared recordset as it was.
    ''' </summary>
    Function Serial_No_Image(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Serial_No_Image = ""

    End Function
    ''' <summary>
    ''' Returns the MRP of the given voucher's item line from ItemMRPWiseDetails, taking only the
    ''' row with Srno = 1, formatted through NumberToWords.FormatAmount. The result is "" when no
    ''' such row exists or the MRP is null.
    ''' </summary>
    Function Item_MRP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Stmp As String = ""

        Dim sSql As String

        ' Srno = 1 fixes the lookup to the first MRP entry of the item line; any other Srno rows
        ' for the same line are never read here.
        sSql = "select MRP from ItemMRPWiseDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' This sets the function-name return value, but the Return Stmp at the end decides what
        ' the caller receives; Stmp is already "" on every path that finds nothing.
        Item_MRP = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' FormatAmount is called with 2 as its second argument on the raw field value.
                Stmp = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                ' A negative MRP is formatted again after multiplying it by -1, so the sign is
                ' dropped; for example, -150.5 and 150.5 both reach FormatAmount as 150.5. The
                ' field is read again rather than cached, which is harmless because the current
                ' row has not moved.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then Stmp = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        ' The shared recordset is left open on the MRP query for the next lookup to close.
        Return Stmp
    End Function

End Class
