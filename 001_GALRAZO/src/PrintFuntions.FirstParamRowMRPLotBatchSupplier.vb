' Pulls per-line item parameter details (MRP, markup, discount, lot, batch, tracking ID,
' narration, dates, supplier and the generic Para1–Para3 values) and returns each as display text
' for printing. Each voucher-based lookup runs a one-column query on itemparameterdetails, keyed
' by voucher code and item serial number. These lookups go through the shared CacheRecordset and
' CacheConnection and close any open recordset first, so calls must run one at a time and a caller
' must not rely on rows left from an earlier call. A missing row or a database null gives an empty
' string. The Param*_ methods switch to the BulkUBCPrint table when the voucher code is zero,
' reading P1–P3 by serial number through AppGlobals.QueryExecutor.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the MRP of the first parameter row (srno fixed at 1) for the given voucher and item
    ''' line, formatted by NumberToWords.FormatAmount2 with 2 as its second argument. A negative
    ''' stored value prints without its sign, so -250 and 250 give the same text.
    ''' </summary>
    Public Function Param_MRP_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select MRP from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"

        ' State 1 is ADO's open state; the shared recordset has to be closed before Open can run
        ' again, because opening an already open recordset raises an error.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        ' Cursor type 2 and lock type 3 are ADO's dynamic cursor and optimistic locking; every
        ' voucher-based lookup in this class opens the cache recordset the same way.
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_MRP_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                sPara = NumberToWords.FormatAmount2(CacheRecordset.Fields(0).Value, 2)
                ' The value is first formatted as stored. When it is below zero, it is formatted
                ' again after multiplying by -1, so only the magnitude is printed.
                If CacheRecordset.Fields(0).Value < 0 Then
                    sPara = NumberToWords.FormatAmount2(CacheRecordset.Fields(0).Value * -1, 2)
                End If
            End If
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Same lookup and sign handling as Param_MRP_First, but on the Markup column of the srno 1
    ''' row. An item line with no parameter row, or a null markup, returns an empty string.
    ''' </summary>
    Public Function Param_Markup_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""

        sSql_Para = "select Markup from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_Markup_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                sPara = NumberToWords.FormatAmount2(CacheRecordset.Fields(0).Value, 2)
                If CacheRecordset.Fields(0).Value < 0 Then
                    sPara = NumberToWords.FormatAmount2(CacheRecordset.Fields(0).Value * -1, 2)
                End If
            End If
        End If

        Return sPara
    End Function
    ''' <summary>
    ''' Discount counterpart of Param_MRP_First: it reads the srno 1 row, formats through
    ''' FormatAmount2 and drops any minus sign, so a stored discount of -12.5 is formatted from
    ''' 12.5.
    ''' </summary>
    Public Function Param_Discount_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select Discount from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_Discount_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                sPara = NumberToWords.FormatAmount2(CacheRecordset.Fields(0).Value, 2)
                If CacheRecordset.Fields(0).Value < 0 Then
                    sPara = NumberToWords.FormatAmount2(CacheRecordset.Fields(0).Value * -1, 2)
                End If
            End If
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Returns the lot number of the first parameter row, converted with CStr and given no numeric
    ''' formatting, unlike the MRP, markup and discount readers.
    ''' </summary>
    Public Function Param_LotNo_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select LotNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_LotNo_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = CStr(CacheRecordset.Fields(0).Value)
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Follows the same text path as Param_LotNo_First: a null column or a missing row yields an
    ''' empty string rather than an error.
    ''' </summary>
    Public Function Param_TrackingID_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select TrackingID from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_TrackingID_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = CStr(CacheRecordset.Fields(0).Value)
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Narration is read from the srno 1 row and returned unchanged apart from the CStr conversion.
    ''' </summary>
    Public Function Param_Narration_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select Narration from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  and srno=1"

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_Narration_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = CStr(CacheRecordset.Fields(0).Value)
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Reads the Dated column of the srno 1 row. It uses the VB Format pattern dd-MM-yyyy:
    ''' two-digit day, two-digit month (capital MM, since lowercase mm means minutes) and four-digit
    ''' year, joined by hyphens.
    ''' </summary>
    Public Function Param_In_Date_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select Dated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_In_Date_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' BatchNo is returned as text through CStr, the same way as the lot number.
    ''' </summary>
    Public Function Param_BatchNo_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select BatchNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_BatchNo_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = CStr(CacheRecordset.Fields(0).Value)
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Expiry date of the srno 1 row, in the same dd-MM-yyyy form as Param_In_Date_First; a null
    ''' gives an empty string.
    ''' </summary>
    Public Function Param_Expiry_Date_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select ExpDated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_Expiry_Date_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Manufacturing date of the srno 1 row, formatted exactly like the other two date readers.
    ''' </summary>
    Public Function Param_Mfg_Date_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select MfgDated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_Mfg_Date_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Turns the supplier code stored on the srno 1 parameter row into the supplier's name in
    ''' master1 with a single nested query, so no separate code lookup is needed.
    ''' </summary>
    Public Function Param_Supplier_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        ' With the IN subquery, a missing parameter row or a supplier code with no master1 match
        ' returns zero rows and so an empty string. If several master1 rows match, only the first
        ' row's name is read.
        sSql_Para = "select name from master1 where code in (select Supplier from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1)"


        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_Supplier_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = CStr(CacheRecordset.Fields(0).Value)
        End If
        Return sPara
    End Function
    ''' <summary>
    ''' Same nested lookup as Param_Supplier_First, but returns the Alias column of the supplier's
    ''' master1 record.
    ''' </summary>
    Public Function Param_Supplier_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim sSql_Para As String
        Dim sPara As String = ""
        sSql_Para = "select Alias from master1 where code in (select Supplier from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=1)"

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
        Param_Supplier_Alias_First = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then sPara = CStr(CacheRecordset.Fields(0).Value)
        End If
        Return sPara
    End Function
#Region "PARAMETERS COMMON"
    ''' <summary>
    ''' Returns the alias of the first generic parameter for an item line. With a nonzero voucher
    ''' code, the Para1 value of the requested ParaSrno row in itemparameterdetails goes to
    ''' MasterParameterCode2Alias. With a zero voucher code, the value comes from BulkUBCPrint
    ''' instead.
    ''' </summary>
    Public Function Param1_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param1_Alias = ""
        Dim sSql_Para As String
        Dim RsTmp As ADODB.Recordset
        Dim sPara As String


        ' A zero voucher code selects the bulk-print path, where TMPSRNO is the SrNo of a
        ' BulkUBCPrint row rather than an item line serial.
        If TMPVCHCODE <> 0 Then
            sSql_Para = "select Para1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
            sPara = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Param1_Alias = MasterParameterCode2Alias(CStr(CacheRecordset.Fields(0).Value))
                End If
            End If
        Else
            ' This branch reads through its own RsTmp, filled by RunTmpSqlQueryReturn with 1 as
            ' its second argument, rather than through CacheRecordset.
            sSql_Para = "select P1 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            RsTmp = New ADODB.Recordset
            RsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(sSql_Para, 1)
            If RsTmp.RecordCount > 0 Then
                If Not IsDBNull(RsTmp.Fields("P1").Value) Then
                    ' The P1 text is passed through MasterParaName2Code with parameter number 1
                    ' and 0 and -1 as the remaining arguments. The result gets the "@#@#@#" prefix
                    ' before the alias lookup; Param2_Alias and Param3_Alias pass 2 and 3 in that
                    ' position.
                    Param1_Alias = MasterParameterCode2Alias("@#@#@#" & MasterParaName2Code(CStr(RsTmp.Fields("P1").Value), 1, 0, -1))
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Name counterpart of Param1_Alias: the stored Para1 value goes to MasterParameterCode2Name. A
    ''' missing row or null value leaves the empty string set on the first line.
    ''' </summary>
    Public Function Param1_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param1_Value = ""

        Dim sSql_Para As String
        Dim RsTmp As ADODB.Recordset
        Dim sPara As String

        If TMPVCHCODE <> 0 Then
            sSql_Para = "select Para1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
            sPara = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Param1_Value = MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
            End If
        Else
            sSql_Para = "select P1 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            RsTmp = New ADODB.Recordset
            RsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(sSql_Para, 1)
            If RsTmp.RecordCount > 0 Then
                If Not IsDBNull(RsTmp.Fields("P1").Value) Then
                    ' Unlike the alias path, the P1 text goes to MasterParameterCode2Name as it
                    ' is, without MasterParaName2Code or the "@#@#@#" prefix.
                    Param1_Value = MasterParameterCode2Name(CStr(RsTmp.Fields("P1").Value))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Repeats Param1_Alias against Para2 and P2, passing 2 to MasterParaName2Code on the
    ''' bulk-print path.
    ''' </summary>
    Public Function Param2_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param2_Alias = ""
        Dim sSql_Para As String
        Dim RsTmp As ADODB.Recordset
        Dim sPara As String


        If TMPVCHCODE <> 0 Then
            sSql_Para = "select Para2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
            sPara = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Param2_Alias = MasterParameterCode2Alias(CStr(CacheRecordset.Fields(0).Value))
                End If
            End If
        Else
            sSql_Para = "select P2 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            RsTmp = New ADODB.Recordset
            RsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(sSql_Para, 1)
            If RsTmp.RecordCount > 0 Then
                If Not IsDBNull(RsTmp.Fields("P2").Value) Then
                    Param2_Alias = MasterParameterCode2Alias("@#@#@#" & MasterParaName2Code(CStr(RsTmp.Fields("P2").Value), 2, 0, -1))
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Mirrors Param1_Value on the Para2 column and the P2 bulk-print field.
    ''' </summary>
    Public Function Param2_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param2_Value = ""

        Dim sSql_Para As String
        Dim RsTmp As ADODB.Recordset
        Dim sPara As String

        If TMPVCHCODE <> 0 Then
            sSql_Para = "select Para2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
            sPara = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Param2_Value = MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
            End If
        Else
            sSql_Para = "select P2 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            RsTmp = New ADODB.Recordset
            RsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(sSql_Para, 1)
            If RsTmp.RecordCount > 0 Then
                If Not IsDBNull(RsTmp.Fields("P2").Value) Then
                    ' As in Param1_Value, the bulk-print value is passed straight to
                    ' MasterParameterCode2Name with no name-to-code step.
                    Param2_Value = MasterParameterCode2Name(CStr(RsTmp.Fields("P2").Value))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Mirrors Param1_Alias on Para3 and P3. ParaSrno picks which parameter row of the item line is
    ''' read and defaults to the first.
    ''' </summary>
    Public Function Param3_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param3_Alias = ""

        Dim sSql_Para As String
        Dim RsTmp As ADODB.Recordset
        Dim sPara As String

        If TMPVCHCODE <> 0 Then
            sSql_Para = "select Para3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(sSql_Para, CacheConnection, 2, 3)
            sPara = ""
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Param3_Alias = MasterParameterCode2Alias(CStr(CacheRecordset.Fields(0).Value))
                End If
            End If
        Else
            sSql_Para = "select P3 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            RsTmp = New ADODB.Recordset
            RsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(sSql_Para, 1)
            If RsTmp.RecordCount > 0 Then
                If Not IsDBNull(RsTmp.Fields("P3").Value) Then
                    ' Parameter number 3 tells MasterParaName2Code which parameter's names to
                    ' search when turning the P3 text into a code.
                    Param3_Alias = MasterParameterCode2Alias("@#@#@#" & MasterParaName2Code(CStr(RsTmp.Fields("P3").Value), 3, 0, -1))
                End If
            End If
        End If

    End Function

#End Region
End Class
