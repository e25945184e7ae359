' Turns stored voucher-line data into print-ready strings. Two formatters look up a decimal-place
' count in the Configuration2 row with masterCode 6 and MasterType 6, then pass the amount and
' that count to NumberToWords.FormatAmount2. Each Param..._First function queries one column of
' the itemparameterdetails row with srno=1 for a given vchcode and itemsrno. It then either maps a
' parameter code through MasterParameterCode2Alias or MasterParameterCode2Name, or formats a
' number through the KP formatters or through FormatAmount2 with two decimals. The query functions
' share DatabaseHandles.CacheRecordset and each call closes and reopens it, so a caller must use
' one result before making the next call.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Reads the sub-quantity precision from column V11 of the configuration row. If no row
    ''' matches, the count stays 0. Param_Qty_Sub_First uses this formatter for SubQty values.
    ''' </summary>
    Public Function KPSubQtyFormat(ByVal AmtValue As Double) As String
        Dim RsTemp As ADODB.Recordset
        Dim StrSql As String
        Dim mPoint As Integer

        ' KPPriceFormat uses the same filter; only the column read differs, V11 here and V8 there.
        StrSql = "SELECT * FROM Configuration2 where masterCode = 6 and MasterType = 6 "
        RsTemp = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real number of rows, which the check
        ' below relies on.
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RsTemp.State = 1 Then RsTemp.Close()
        ' The recordset opens on the shared CacheConnection with cursor type 1 (keyset) and lock
        ' type 3 (optimistic). It is a new recordset, separate from CacheRecordset, so any query a
        ' caller has open there is left alone.
        RsTemp.Open(StrSql, DatabaseHandles.CacheConnection, 1, 3)


        ' Zero decimal places is the fallback when the configuration row is missing.
        mPoint = 0
        If RsTemp.RecordCount > 0 Then
            ' Each row overwrites mPoint, so when several rows match, the last one wins. With a
            ' single row where V11 = 3, mPoint ends as 3.
            Do While Not RsTemp.EOF
                mPoint = RsTemp.Fields("V11").Value
                RsTemp.MoveNext()
            Loop
        End If

        ' The recordset is closed before formatting, so it is not left open when the function
        ' returns.
        RsTemp.Close()
        ' The amount passes through unchanged with the looked-up precision: AmtValue 12.5 and V11
        ' = 3 give FormatAmount2(12.5, 3). A negative amount keeps its sign here; the Param
        ' callers strip it before calling.
        KPSubQtyFormat = NumberToWords.FormatAmount2(AmtValue, mPoint)
    End Function
    ''' <summary>
    ''' Same lookup as KPSubQtyFormat, but the price precision comes from column V8 of the same
    ''' configuration row.
    ''' </summary>
    Public Function KPPriceFormat(ByVal AmtValue As Double) As String
        Dim RsTemp As ADODB.Recordset
        Dim StrSql As String
        Dim mPoint As Integer

        StrSql = "SELECT * FROM Configuration2 where masterCode = 6 and MasterType = 6 "
        RsTemp = New ADODB.Recordset
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RsTemp.State = 1 Then RsTemp.Close()
        RsTemp.Open(StrSql, DatabaseHandles.CacheConnection, 1, 3)


        ' Prices fall back to two decimal places when no configuration row exists, so
        ' KPPriceFormat(5) formats with 2 unless V8 supplies another count.
        mPoint = 2
        If RsTemp.RecordCount > 0 Then
            Do While Not RsTemp.EOF
                ' The field value is converted implicitly to Integer. The fallback of 2 applies
                ' only when no row matches, not when a row exists.
                mPoint = RsTemp.Fields("V8").Value
                RsTemp.MoveNext()
            Loop
        End If

        RsTemp.Close()
        ' Formatting happens after Close and uses only the local mPoint.
        KPPriceFormat = NumberToWords.FormatAmount2(AmtValue, mPoint)
    End Function
    ''' <summary>
    ''' Returns the alias for the Para1 code on the first parameter row of a voucher line. It
    ''' returns an empty string when that row is missing or Para1 is null.
    ''' </summary>
    Public Function Param1_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        ' vchcode selects the voucher, itemsrno selects the item line within it, and srno=1 pins
        ' the first parameter row. The Long arguments are inserted as plain numbers.
        StrTmp = "select Para1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        ' Every Param function here shares CacheRecordset, so any earlier query's cursor is closed
        ' first (State 1 means open) before the object is reused.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' Opens with cursor type 2 (dynamic) and lock type 3 (optimistic). The recordset stays
        ' open on return until the next Param call closes it.
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        ' A row is read only when RecordCount reports more than zero; otherwise the empty default
        ' is returned.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A null Para1 is skipped, so the code lookup never receives DBNull.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Only the current record is read; any further matching rows are ignored.
                TmpName = MasterParameterCode2Alias(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param1_Alias_First = TmpName
    End Function
    ''' <summary>
    ''' Runs the same query as Param1_Alias_First, but translates the Para1 code with
    ''' MasterParameterCode2Name instead of the alias lookup.
    ''' </summary>
    Public Function Param1_Value_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param1_Value_First = TmpName
    End Function
    ''' <summary>
    ''' Para2 counterpart of Param1_Alias_First. The Para2 to Para5 functions differ from the Para1
    ''' pair only in the column selected.
    ''' </summary>
    Public Function Param2_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Alias(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param2_Alias_First = TmpName
    End Function
    ''' <summary>
    ''' Maps the Para2 code through MasterParameterCode2Name. The result is empty when no srno=1 row
    ''' exists or Para2 is null.
    ''' </summary>
    Public Function Param2_Value_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param2_Value_First = TmpName
    End Function
    ''' <summary>
    ''' Para3 alias lookup, using the same close, reopen and null-check sequence on CacheRecordset.
    ''' </summary>
    Public Function Param3_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Alias(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param3_Alias_First = TmpName
    End Function
    ''' <summary>
    ''' Para3 name lookup. After it returns, CacheRecordset still holds the Para3 query until the
    ''' next call closes it.
    ''' </summary>
    Public Function Param3_Value_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param3_Value_First = TmpName
    End Function
    ''' <summary>
    ''' Para4 alias lookup on the first parameter row.
    ''' </summary>
    Public Function Param4_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Alias(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param4_Alias_First = TmpName
    End Function
    ''' <summary>
    ''' Para4 name lookup on the first parameter row.
    ''' </summary>
    Public Function Param4_Value_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param4_Value_First = TmpName
    End Function
    ''' <summary>
    ''' Para5 alias lookup; it returns an empty string when Para5 is null.
    ''' </summary>
    Public Function Param5_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para5 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Alias(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param5_Alias_First = TmpName
    End Function
    ''' <summary>
    ''' Para5 name lookup; a missing row and a null Para5 both return an empty string.
    ''' </summary>
    Public Function Param5_Value_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpName As String = ""
        Dim StrTmp As String
        StrTmp = "select Para5 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TmpMainQty As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpName = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Param5_Value_First = TmpName
    End Function
    ''' <summary>
    ''' Returns the raw BCN value of the first parameter row as text, with no formatting. The result
    ''' is empty when no row exists or BCN is null.
    ''' </summary>
    Public Function UBC_No_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim StrTmp1, StrTmp As String

        Dim TmpMainQty As String = ""
        ' BCN is column 0 of this select, so it is the value that reaches the result.
        StrTmp = "select BCN,BatchNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        StrTmp1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Assigning to a String converts a numeric BCN to its text form.
                TmpMainQty = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        UBC_No_First = TmpMainQty
    End Function
    ''' <summary>
    ''' Formats the MainQty of the first parameter row through KPMainQtyFormat and always prints it
    ''' as a non-negative figure.
    ''' </summary>
    Public Function Param_Qty_Main_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpMainQty As String = ""
        Dim StrTmp As String
        StrTmp = "select MainQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpMainQty = KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
                ' A negative quantity is formatted again after multiplying by -1, which drops the
                ' sign: -4 is formatted as if it were 4. The first, signed result is discarded.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpMainQty = KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Param_Qty_Main_First = TmpMainQty
    End Function
    ''' <summary>
    ''' AltQty counterpart of Param_Qty_Main_First, formatted with KPAltQtyFormat.
    ''' </summary>
    Public Function Param_Qty_Alt_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpAltQty As String = ""
        Dim StrTmp As String
        StrTmp = "select AltQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpAltQty = KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
                ' Same sign handling as above: a stored AltQty of -2.5 is formatted as 2.5.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpAltQty = KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Param_Qty_Alt_First = TmpAltQty
    End Function
    ''' <summary>
    ''' SubQty is formatted with KPSubQtyFormat, so its precision comes from V11 of the
    ''' configuration row, and each format call runs its own Configuration2 query.
    ''' </summary>
    Public Function Param_Qty_Sub_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpSubQty As String = ""
        Dim StrTmp As String
        StrTmp = "select SubQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpSubQty = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
                ' For a negative SubQty, KPSubQtyFormat runs twice, querying Configuration2 each
                ' time, and the result for the absolute value is kept.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpSubQty = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Param_Qty_Sub_First = TmpSubQty
    End Function
    ''' <summary>
    ''' Column V3 is formatted with a fixed two decimal places instead of a configured precision.
    ''' </summary>
    Public Function Param_Amount_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpAmount As String = ""
        Dim StrTmp As String
        StrTmp = "select V3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' FormatAmount2 receives the field value directly; for a positive V3 this result
                ' is the one returned.
                TmpAmount = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                ' A negative amount loses its sign: V3 = -150 is formatted as FormatAmount2(150,
                ' 2).
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpAmount = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        Param_Amount_First = TmpAmount
    End Function
    ''' <summary>
    ''' ListPrice uses the fixed precision of 2, not the V8 setting that KPPriceFormat reads.
    ''' </summary>
    Public Function Param_ListPrice_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpPrice As String = ""
        Dim StrTmp As String
        StrTmp = "select ListPrice from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpPrice = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                ' A negative ListPrice is replaced by its absolute value before formatting, as for
                ' the amount above.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpPrice = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        Param_ListPrice_First = TmpPrice
    End Function
    ''' <summary>
    ''' Column V4 is formatted the same way as ListPrice: two decimals, sign removed.
    ''' </summary>
    Public Function Param_Price_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpPrice As String = ""
        Dim StrTmp As String
        StrTmp = "select V4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpPrice = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpPrice = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        Param_Price_First = TmpPrice
    End Function
    ''' <summary>
    ''' SalePrice1 of the first parameter row, formatted with two decimals.
    ''' </summary>
    Public Function Param_SalesPrice1_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpPrice1 As String = ""
        Dim StrTmp As String
        StrTmp = "select SalePrice1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpPrice1 = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                ' The sign is dropped for a negative SalePrice1, so -10 is formatted as 10.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpPrice1 = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        Param_SalesPrice1_First = TmpPrice1
    End Function
    ''' <summary>
    ''' SalePrice2 follows the same query, null check and two-decimal formatting as SalePrice1.
    ''' </summary>
    Public Function Param_SalesPrice2_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpPrice1 As String = ""
        Dim StrTmp As String
        StrTmp = "select SalePrice2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpPrice1 = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpPrice1 = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        Param_SalesPrice2_First = TmpPrice1
    End Function
    ''' <summary>
    ''' SalePrice3 follows the same pattern; CacheRecordset remains open on this query after return.
    ''' </summary>
    Public Function Param_SalesPrice3_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TmpPrice1 As String = ""
        Dim StrTmp As String
        StrTmp = "select SalePrice3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrTmp, DatabaseHandles.CacheConnection, 2, 3)
        Dim StrTmp1 As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TmpPrice1 = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then TmpPrice1 = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
            End If
        End If
        ' An empty string covers both a missing row and a null SalePrice3, so callers cannot tell
        ' the two apart.
        Param_SalesPrice3_First = TmpPrice1
    End Function
End Class
