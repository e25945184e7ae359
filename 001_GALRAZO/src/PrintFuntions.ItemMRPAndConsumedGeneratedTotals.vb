' Looks up a single stored value for a voucher, a voucher line or a bulk-print row, and returns it
' as a print-ready string. The string is empty when no row or only a null value is found. Every
' function reuses the shared DatabaseHandles.Recordset2 on Connection2: it closes the recordset if
' open, then reopens it with its own query, so rows a caller was still reading from Recordset2 are
' gone after any call here. Negative values are printed as their absolute value. Amounts are
' formatted by NumberToWords.FormatAmount2 and quantities by the KPMainQtyFormat, KPAltQtyFormat
' or KPSubQtyFormat helpers.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Picks one of the item master's three price columns (v25, v26, v27) using a selector column
    ''' that master1 stores per item, and returns that price formatted with FormatAmount2 and 2 as
    ''' the second argument.
    ''' </summary>
    Function Item_MRP_Master(ByVal TMPVCHCODE As Long,
                            ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        ' A nonzero voucher code finds the item through its tran2 line. Zero means the caller is
        ' printing from the BulkUBCPrint table instead, where TMPSRNO is that table's SrNo.
        If TMPVCHCODE <> 0 Then

            ' TOP 1 limits the read to one tran2 row even if several share the voucher code and
            ' serial number. Field 0 is then the item code (mastercode1) and field 1 the voucher
            ' type.
            Mysql = "select top 1 mastercode1 , vchtype from tran2 WHERE TRANTYPE=1  and vchcode  = " & TMPVCHCODE & " and  srno =" & TMPSRNO & ""
            If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
                DatabaseHandles.Recordset2.Close()
            End If
            DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                ' The voucher type decides which master1 column serves as the selector: vchtype 2
                ' reads v17 and any other type reads v16. Both are aliased to apo so the code
                ' below can read either one by the same name.
                If DatabaseHandles.Recordset2.Fields(1).Value = 2 Then
                    Mysql = "select v25 , v26 , v27 , v17 as apo  from master1 " & " " & " where code = " & DatabaseHandles.Recordset2.Fields(0).Value
                Else
                    Mysql = "select v25 , v26 , v27 , v16 as apo  from master1 " & " " & " where code = " & DatabaseHandles.Recordset2.Fields(0).Value
                End If
                ' Recordset2 still holds the tran2 row, but field 0 has already been concatenated
                ' into Mysql above, so closing it here loses nothing.
                If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
                    DatabaseHandles.Recordset2.Close()
                End If
                DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                TMPOK = ""
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    ' The selector maps to a column by its position in the select list: apo 0 or 3
                    ' takes field 0 (v25), 1 takes field 1 (v26), and 2 takes field 2 (v27). Any
                    ' other apo value matches no branch and leaves TMPAMOUNT empty.
                    If DatabaseHandles.Recordset2.Fields("apo").Value = 0 Or DatabaseHandles.Recordset2.Fields("apo").Value = 3 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then

                            TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                            ' The value is formatted once, then formatted again from its negation
                            ' when below zero. For example, -125.5 ends up formatted from 125.5,
                            ' while 0 and positive values keep the first result.
                            If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("apo").Value = 1 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                            TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2)
                            If DatabaseHandles.Recordset2.Fields(1).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value * (-1), 2)
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("apo").Value = 2 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) Then
                            TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2)
                            If DatabaseHandles.Recordset2.Fields(2).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value * (-1), 2)
                        End If
                    End If
                End If
            End If
        Else
            ' In bulk-print mode the item code is read from BulkUBCPrint rather than tran2, so no
            ' voucher type is available.
            Mysql = "select itemcode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim Rs As ADODB.Recordset = New ADODB.Recordset
            ' This query goes through AppGlobals.QueryExecutor instead of Recordset2, so the item
            ' code in Rs survives when Recordset2 is reopened below. The New Recordset created on
            ' the line above is replaced by the returned object.
            Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(Mysql, 1)
            If Rs.RecordCount > 0 Then
                ' With no voucher type, the selector always comes from v16, the column used above
                ' for every type other than 2.
                Mysql = "select v25 , v26 , v27 , v16 as apo  from master1 " & " " & " where code = " & Rs.Fields(0).Value
                If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
                    DatabaseHandles.Recordset2.Close()
                End If
                DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                TMPOK = ""
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    ' The same selector-to-column mapping as the voucher branch: 0 or 3 gives v25,
                    ' 1 gives v26, 2 gives v27, and anything else leaves the result empty.
                    If DatabaseHandles.Recordset2.Fields("apo").Value = 0 Or DatabaseHandles.Recordset2.Fields("apo").Value = 3 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                            TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                            If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("apo").Value = 1 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                            TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2)
                            If DatabaseHandles.Recordset2.Fields(1).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value * (-1), 2)
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("apo").Value = 2 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) Then
                            TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2)
                            If DatabaseHandles.Recordset2.Fields(2).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value * (-1), 2)
                        End If
                    End If
                End If
            End If
        End If
        ' A missing tran2 or BulkUBCPrint row, a missing master1 row, an unmatched selector or a
        ' null price all end here with an empty string.
        Item_MRP_Master = TMPAMOUNT
    End Function

    ''' <summary>
    ''' Returns the v56 value stored on the tran2 line itself, unlike Item_MRP_Master, which reads
    ''' prices from the item master.
    ''' </summary>
    Function Item_MRP_Voucher(ByVal TMPVCHCODE As Long,
                             ByVal TMPSRNO As Long) As String
        Dim Mysql As String, TMPOK As String
        Dim TMPAMOUNT As String = ""

        ' There is no TOP 1 here, so if several tran2 rows match, only the first row the provider
        ' returns is read.
        Mysql = "select v56 from tran2 " _
            & " WHERE TRANTYPE=1 and " _
            & " Vchcode=" & TMPVCHCODE & " and " _
            & " srno = " & TMPSRNO

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null v56 leaves the result empty instead of formatting a zero.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
            End If
        End If
        Item_MRP_Voucher = TMPAMOUNT
    End Function

    ''' <summary>
    ''' Reads SalePrice1 of the first MRP-wise detail row for a voucher line. ItemSrno ties
    ''' ItemMRPWiseDetails to the line's serial number, and Srno is the row within that line.
    ''' </summary>
    Function Item_MRP_SalesPrice1(ByVal TMPVCHCODE As Long,
                                ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        ' Srno = 1 fixes the lookup to the first detail row, so any further MRP rows stored for
        ' the same item line never affect the printed value.
        Mysql = "select SalePrice1 from ItemMRPWiseDetails where " _
           & " Vchcode=" & TMPVCHCODE & " and " _
           & " ItemSrno=" & TMPSRNO & " and " _
           & "Srno = 1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' The absolute value is printed: a stored SalePrice1 of -40 prints the same as 40.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
            End If
        End If
        Item_MRP_SalesPrice1 = TMPAMOUNT
    End Function

    ''' <summary>
    ''' Same lookup as Item_MRP_SalesPrice1 on the same first detail row, but for the SalePrice2
    ''' column.
    ''' </summary>
    Function Item_MRP_SalesPrice2(ByVal TMPVCHCODE As Long,
                                ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select SalePrice2 from ItemMRPWiseDetails where " _
           & " Vchcode=" & TMPVCHCODE & " and " _
           & " ItemSrno=" & TMPSRNO & " and " _
           & "Srno = 1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
            End If
        End If
        Item_MRP_SalesPrice2 = TMPAMOUNT
    End Function

    ''' <summary>
    ''' Same lookup on the first detail row, but for the SalePrice3 column.
    ''' </summary>
    Function Item_MRP_SalesPrice3(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select SalePrice3 from ItemMRPWiseDetails where " _
           & " Vchcode=" & TMPVCHCODE & " and " _
           & " ItemSrno=" & TMPSRNO & " and " _
           & "Srno = 1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
            End If
        End If
        Item_MRP_SalesPrice3 = TMPAMOUNT
    End Function

    ''' <summary>
    ''' Returns column V3 of the first detail row, formatted as an amount with FormatAmount2 and 2
    ''' as the second argument.
    ''' </summary>
    Function Item_MRP_Amount(ByVal TMPVCHCODE As Long,
                            ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select V3 from ItemMRPWiseDetails where " _
           & " Vchcode=" & TMPVCHCODE & " and " _
           & " ItemSrno=" & TMPSRNO & " and " _
           & "Srno = 1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
            End If
        End If
        Item_MRP_Amount = TMPAMOUNT
    End Function


    ''' <summary>
    ''' Reads MainQty of the first detail row for the voucher line. It is formatted with
    ''' KPMainQtyFormat rather than FormatAmount2, so quantity formatting rules apply instead of
    ''' amount formatting.
    ''' </summary>
    Function Item_MRP_Main_Qty(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select MainQty from ItemMRPWiseDetails where " _
           & " Vchcode=" & TMPVCHCODE & " and " _
           & " ItemSrno=" & TMPSRNO & " and " _
           & "Srno = 1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                ' A negative quantity is shown without its sign: -3 is formatted from 3.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * (-1))
            End If
        End If
        Item_MRP_Main_Qty = TMPAMOUNT
    End Function
    ''' <summary>
    ''' Reads AltQty from the same first detail row and formats it with KPAltQtyFormat, dropping any
    ''' minus sign.
    ''' </summary>
    Function Item_MRP_Alt_Qty(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select AltQty from ItemMRPWiseDetails where " _
           & " Vchcode=" & TMPVCHCODE & " and " _
           & " ItemSrno=" & TMPSRNO & " and " _
           & "Srno = 1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * (-1))
            End If
        End If
        Item_MRP_Alt_Qty = TMPAMOUNT
    End Function
    ''' <summary>
    ''' Reads SubQty from the same first detail row and formats it with KPSubQtyFormat, dropping any
    ''' minus sign.
    ''' </summary>
    Function Item_MRP_Sub_Qty(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select SubQty from ItemMRPWiseDetails where " _
           & " Vchcode=" & TMPVCHCODE & " and " _
           & " ItemSrno=" & TMPSRNO & " and " _
           & "Srno = 1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * (-1))
            End If
        End If
        Item_MRP_Sub_Qty = TMPAMOUNT
    End Function

    ''' <summary>
    ''' Totals the V1 column over every TranType 1 tran2 row of the voucher whose SrNo is above
    ''' 1000. TMPSRNO does not enter the query.
    ''' </summary>
    Function Consumed_Total_Main_Qty(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        ' An aggregate without GROUP BY always returns exactly one row, which is null when no row
        ' matches. The IsDBNull check below is therefore what yields an empty string for a voucher
        ' with no rows above 1000.
        Mysql = "select sum(V1) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo>1000  "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                ' The sign is dropped from the total, not from each row: rows of 5 and -8 sum to
                ' -3, which prints as 3.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * (-1))
            End If
        End If
        Consumed_Total_Main_Qty = TMPAMOUNT
    End Function
    ''' <summary>
    ''' Same row set as Consumed_Total_Main_Qty (SrNo above 1000), summing V5 and formatting the
    ''' total with KPAltQtyFormat.
    ''' </summary>
    Function Consumed_Total_Alt_Qty(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select sum(V5) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo>1000  "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * (-1))
            End If
        End If
        Consumed_Total_Alt_Qty = TMPAMOUNT
    End Function
    ''' <summary>
    ''' Same row set (SrNo above 1000), summing V8 and formatting the total with KPSubQtyFormat.
    ''' </summary>
    Function Consumed_Total_Sub_Qty(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select sum(V8) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo>1000  "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * (-1))
            End If
        End If
        Consumed_Total_Sub_Qty = TMPAMOUNT
    End Function
    ''' <summary>
    ''' Totals V1 over the voucher's TranType 1 rows with SrNo below 1000, the complement of the
    ''' consumed totals. A row with SrNo exactly 1000 is counted in neither total.
    ''' </summary>
    Function Generated_Total_Main_Qty(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        ' With no rows below 1000, the sum comes back null and the function returns an empty
        ' string rather than a formatted zero.
        Mysql = "select sum(V1) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo<1000  "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * (-1))
            End If
        End If
        Generated_Total_Main_Qty = TMPAMOUNT
    End Function
    ''' <summary>
    ''' Same row set as Generated_Total_Main_Qty (SrNo below 1000), summing V5 and formatting the
    ''' absolute total with KPAltQtyFormat.
    ''' </summary>
    Function Generated_Total_Alt_Qty(ByVal TMPVCHCODE As Long,
                               ByVal TMPSRNO As Long) As String
        Dim TMPAMOUNT As String = "", Mysql As String, TMPOK As String

        Mysql = "select sum(V5) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo<1000  "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(Mysql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPOK = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPAMOUNT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then TMPAMOUNT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * (-1))
            End If
        End If
        ' An empty string here means the voucher has no matching rows or a null V5 sum.
        Generated_Total_Alt_Qty = TMPAMOUNT
    End Function


End Class
