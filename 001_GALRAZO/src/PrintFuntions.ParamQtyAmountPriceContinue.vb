' Reads single print-setting columns and per-item parameter columns from the database and renders
' them as strings for printing. The two setting readers return a raw column from
' StandardPrintSetting for one Type and code pair, or "" when there is none. Every
' Param_*_Continue function walks the itemparameterdetails rows of one voucher item, turns each
' row into a line ending in "<NewRow>", and wraps the lines as "{TEXT,lines,CharSize,CharAlign}".
' All functions share DatabaseHandles.CacheRecordset: each call closes it if open and reopens it
' on a new query, so a caller must finish reading one result before calling another function here.
Imports ADODB

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Gets the T52 column of the StandardPrintSetting row whose Type equals TMPSRNO and whose code
    ''' equals TMPVCHCODE. Only the first row returned is read, and the value is converted to String
    ''' on assignment.
    ''' </summary>
    Public Function ReadPrintSettingT52(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RStemp As String
        Dim sql1 As String
        ' The function result is set to "" before the query, so "" is what comes back when no row
        ' matches or the column is NULL.
        ReadPrintSettingT52 = ""
        sql1 = "SELECT T52 FROM StandardPrintSetting WHERE Type=" & TMPSRNO & " and code=" & TMPVCHCODE
        ' The shared recordset may still be open from an earlier call in this class, and Open on
        ' an open ADO recordset raises an error, so it is closed first.
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        ' The field is read only when the recordset reports a positive count; otherwise the preset
        ' "" stands.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then ReadPrintSettingT52 = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Works like ReadPrintSettingT52 but returns column T53 for the same Type and code keys, with
    ''' "" for a missing row or a NULL value.
    ''' </summary>
    Public Function ACCOUNT_NAMEUPI(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RStemp As String = ""
        Dim sql1 As String
        sql1 = "SELECT T53 FROM StandardPrintSetting WHERE Type=" & TMPSRNO & " and code=" & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' The result is cleared only after the query opens, so if Open raises an error the
        ' function exits with no value assigned.
        ACCOUNT_NAMEUPI = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then ACCOUNT_NAMEUPI = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Builds one TEXT block from the MainQty of every parameter row of one voucher item. Each row
    ''' ends with "&lt;NewRow&gt;", the last one included. For example, values 5, -2, NULL and 0
    ''' give rows for 5, 2, 0 and 0. ParaSrno has no effect on the result.
    ''' </summary>
    Public Function Param_Qty_Main_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp As String
        Param_Qty_Main_Continue = ""
        Dim RSTEMP1 As String = ""
        ' The two keys are joined into the SQL text as numbers, so the query selects every
        ' parameter row stored for this voucher and item serial number. There is no ORDER BY, so
        ' lines follow whatever order the database returns.
        Dim sql1 As String = "select MainQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        ' Rows are appended only when a positive count is reported; with no rows RSTEMP1 stays ""
        ' and the block below still gets built.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    ' A stored zero adds a formatted zero row, as a NULL does, so the rows stay
                    ' aligned with the other parameter columns.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RSTEMP1 = RSTEMP1 + KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value) + "<NewRow>"
                    End If
                    ' Only one of this test and the one above can hold for a non-NULL value.
                    ' Multiplying by -1 prints the magnitude, so -2 goes to KPMainQtyFormat as 2.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RSTEMP1 = RSTEMP1 + KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value * -1) + "<NewRow>"
                End If
                ' This test runs separately from the non-NULL branch above, so each row adds
                ' exactly one line.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RSTEMP1 = RSTEMP1 + KPMainQtyFormat(0) + "<NewRow>"
                ' Without MoveNext the loop would never reach EOF and would append the same row
                ' forever.
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        ' Unlike the other Param functions, this wrap is unconditional. With no rows, CharSize 10
        ' and CharAlign "R", the result is "{TEXT,,10,R}" rather than "".
        RStemp = "{TEXT," & RSTEMP1 & "," & CharSize & "," & CharAlign & "}"
        Param_Qty_Main_Continue = RStemp
    End Function

    ''' <summary>
    ''' Same rules as Param_Qty_Main_Continue for the AltQty column, formatted by KPAltQtyFormat.
    ''' Negatives print as magnitude and NULL prints as zero.
    ''' </summary>
    Public Function Param_Qty_Alt_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp, RSTEMP1 As String
        Param_Qty_Alt_Continue = ""
        ' Builds the lines in RStemp. RSTEMP1 plays no part in the result here or in the functions
        ' below.
        Dim sql1 As String = "select AltQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RStemp = RStemp + KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value) + "<NewRow>"
                    End If
                    ' A stored -3.5 is sent to KPAltQtyFormat as 3.5.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RStemp = RStemp + KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value * -1) + "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RStemp = RStemp + KPAltQtyFormat(0) + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        ' Every appended line ends in "<NewRow>", so the trimmed text is empty only when no row
        ' was appended. In that case the function returns "" instead of an empty TEXT block.
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_Qty_Alt_Continue = RStemp
        End If
    End Function

    ''' <summary>
    ''' Same row rules as Param_Qty_Alt_Continue, but reads SubQty and formats each value with
    ''' KPSubQtyFormat. A negative value prints as its magnitude, a NULL prints as
    ''' KPSubQtyFormat(0), and the result is "" when there are no rows.
    ''' </summary>
    Public Function Param_Qty_Sub_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp, RSTEMP1 As String
        Param_Qty_Sub_Continue = ""
        Dim sql1 As String = "select SubQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RStemp = RStemp + KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value) + "<NewRow>"
                    End If
                    ' A negative SubQty such as -4 is passed as 4, so the printed line carries no
                    ' sign.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RStemp = RStemp + KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value * -1) + "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RStemp = RStemp + KPSubQtyFormat(0) + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        ' "" is returned when no rows were found, so a caller can tell that case apart from a
        ' block of zero lines.
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_Qty_Sub_Continue = RStemp
        End If
    End Function

    ''' <summary>
    ''' Builds a TEXT block from column V3 of each parameter row, formatted by
    ''' NumberToWords.FormatAmount with 2 decimals. With CharSize 10 and CharAlign "R", values 7
    ''' and NULL give "{TEXT,&lt;7 formatted&gt;&lt;NewRow&gt;&lt;0
    ''' formatted&gt;&lt;NewRow&gt;,10,R}".
    ''' </summary>
    Public Function Param_Amount_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp, RSTEMP1 As String
        Param_Amount_Continue = ""
        ' Column V3 feeds this amount block. Each value becomes one NumberToWords.FormatAmount
        ' line with 2 decimals, in the order the rows come back.
        Dim sql1 As String = "select V3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) + "<NewRow>"
                    End If
                    ' A negative V3 such as -150.25 is formatted as FormatAmount(150.25, 2), so
                    ' amounts print without their sign.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2) + "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RStemp = RStemp + NumberToWords.FormatAmount(0, 2) + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        ' The block is built only when at least one row was appended; otherwise the result stays
        ' "".
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_Amount_Continue = RStemp
        End If
    End Function

    ''' <summary>
    ''' Same layout as Param_Amount_Continue, applied to the ListPrice column. NULL prints as
    ''' FormatAmount(0, 2) and negatives print as their magnitude, each with 2 decimals.
    ''' </summary>
    Public Function Param_ListPrice_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp, RSTEMP1 As String
        Param_ListPrice_Continue = ""
        Dim sql1 As String = "select ListPrice from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) + "<NewRow>"
                    End If
                    ' The value is negated before formatting, so FormatAmount always receives zero
                    ' or a positive number.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2) + "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RStemp = RStemp + NumberToWords.FormatAmount(0, 2) + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_ListPrice_Continue = RStemp
        End If
    End Function

    ''' <summary>
    ''' Despite its name, this function prints column V4 using the same rules as
    ''' Param_Amount_Continue: one 2-decimal line per row, NULL as zero and negatives as their
    ''' magnitude.
    ''' </summary>
    Public Function Param_Price_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp, RSTEMP1 As String
        Param_Price_Continue = ""
        Dim sql1 As String = "select V4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) + "<NewRow>"
                    End If
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2) + "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RStemp = RStemp + NumberToWords.FormatAmount(0, 2) + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        ' With no parameter rows the function returns "", not an empty TEXT block.
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_Price_Continue = RStemp
        End If
    End Function

    ''' <summary>
    ''' Lists the serial numbers of one item's parameter rows, one per line. Unlike the other Param
    ''' functions, this query sorts by srno, and values are printed as stored, without a formatter.
    ''' </summary>
    Public Function Param_SrNo_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp As String
        Param_SrNo_Continue = ""
        Dim RSTEMP1 As String
        ' ORDER BY srno makes the lines ascending. For stored serials 3, 1 and 2 the lines read 1,
        ' 2 and 3, each followed by "<NewRow>".
        Dim sql1 As String = "select srno from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  order by srno "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                ' A NULL srno adds no line at all, unlike the other columns where NULL prints as
                ' zero. With several NULL rows this block can have fewer lines than the others
                ' built for the same item.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    ' The & operator turns the field value into text with default conversion, so
                    ' 12 becomes "12<NewRow>".
                    RStemp = RStemp & DatabaseHandles.CacheRecordset.Fields(0).Value & "<NewRow>"
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        ' If every srno is NULL, or there are no rows, nothing was appended and the function
        ' returns "".
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_SrNo_Continue = RStemp
        End If
    End Function

    ''' <summary>
    ''' Prints the SalePrice1 column of each parameter row with the same rules as
    ''' Param_Amount_Continue: 2 decimals, NULL as zero, negatives as magnitude, and "" when there
    ''' are no rows.
    ''' </summary>
    Public Function Param_SalesPrice1_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp, RSTEMP1 As String
        Param_SalesPrice1_Continue = ""
        Dim sql1 As String = "select SalePrice1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) + "<NewRow>"
                    End If
                    ' A SalePrice1 of -80 is formatted from 80, so the sign is dropped.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2) + "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RStemp = RStemp + NumberToWords.FormatAmount(0, 2) + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_SalesPrice1_Continue = RStemp
        End If
    End Function

    ''' <summary>
    ''' Same as Param_SalesPrice1_Continue but reads the SalePrice2 column. Values 20, NULL and -5
    ''' give three 2-decimal lines for 20, 0 and 5.
    ''' </summary>
    Public Function Param_SalesPrice2_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp, RSTEMP1 As String
        Param_SalesPrice2_Continue = ""
        Dim sql1 As String = "select SalePrice2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) + "<NewRow>"
                    End If
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2) + "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RStemp = RStemp + NumberToWords.FormatAmount(0, 2) + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        ' The block is wrapped with the CharSize and CharAlign values current at call time, so
        ' those must be set before the call.
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_SalesPrice2_Continue = RStemp
        End If
    End Function

    ''' <summary>
    ''' Same as Param_SalesPrice1_Continue but reads the SalePrice3 column, with one line per row in
    ''' the order the database returns them.
    ''' </summary>
    Public Function Param_SalesPrice3_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim RStemp, RSTEMP1 As String
        Param_SalesPrice3_Continue = ""
        Dim sql1 As String = "select SalePrice3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RStemp = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            While DatabaseHandles.CacheRecordset.EOF = False
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value >= 0 Then
                        RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) + "<NewRow>"
                    End If
                    ' A negative SalePrice3 is printed as its magnitude, so -7 and 7 give the same
                    ' line.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RStemp = RStemp + NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2) + "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RStemp = RStemp + NumberToWords.FormatAmount(0, 2) + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
        End If
        ' An item with no parameter rows yields "", which matches the other price functions apart
        ' from Param_Qty_Main_Continue.
        If Len(Trim(RStemp)) > 0 Then
            RStemp = "{TEXT," & RStemp & "," & CharSize & "," & CharAlign & "}"
            Param_SalesPrice3_Continue = RStemp
        End If
    End Function

End Class
