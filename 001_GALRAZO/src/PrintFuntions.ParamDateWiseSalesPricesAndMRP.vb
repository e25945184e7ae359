' Looks up an item's sale prices (1, 2, 3) and MRP for a label or print line and returns each as
' display text. When a voucher code is given, the value comes from the itemparameterdetails row
' for that voucher, item serial and parameter serial. The date-wise functions then replace it with
' the newest matching DateWisePriceStracture value, if one exists. With a voucher code of zero,
' they read the BulkUBCPrint row for the serial instead. The voucher path of every function reuses
' the one shared DatabaseHandles.CacheRecordset, so each call closes whatever an earlier call left
' open there.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns sale price 2. It prefers the latest date-wise v3 for the same item, batch and five
    ''' parameters, then the stored SalePrice2. With no voucher, it uses BulkUBCPrint.SP2.
    ''' </summary>
    Public Function Param_SalesPrice2_DateWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String

        ' Empty string is the result whenever no row or only a null value is found.
        Param_SalesPrice2_DateWise = ""

        Dim dStr As String

        Dim MSRP As String


        ' A zero voucher code selects the bulk print table. Any other value, including a negative
        ' one, takes the voucher path.
        If TMPVCHCODE <> 0 Then

            ' The later code reads fields by position, so this column order is fixed: 0 price, 1
            ' itemcode, 2 bcn, 3 to 7 para1 to para5.
            dStr = "select SalePrice2  , itemcode , bcn, para1 , para2,para3 , para4,para5  from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""

            ' The cache recordset is shared with the other functions here, so it is closed before
            ' reopening. Its earlier contents are gone after this line.
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(dStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            MSRP = ""

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

                ' Only the first returned row is read. A null price leaves the result empty and
                ' skips the date-wise lookup entirely.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                    Param_SalesPrice2_DateWise = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)

                    ' Negative stored prices are shown as their absolute value; for example,
                    ' -120.5 is formatted as 120.5.
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        Param_SalesPrice2_DateWise = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1), 2)
                    End If


                    ' This builds the date-wise query from the cache row while it is still open.
                    ' Each text value has its single quotes doubled so it fits inside its quoted
                    ' literal. Nulls become empty strings through the & "" concatenation. ORDER BY
                    ' DATED DESC with top 1 picks the most recent entry.
                    dStr = "select top 1  v3  FROM DateWisePriceStracture where    ItemCode = " & DatabaseHandles.CacheRecordset.Fields(1).Value & "  and Type = 4  and [Parameter1]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(3).Value & "", "'", "''") & "'  and [Parameter2]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(4).Value & "", "'", "''") & "'  and [Parameter3]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(5).Value & "", "'", "''") & "'  and [Parameter4]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(6).Value & "", "'", "''") & "'  and [Parameter5]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(7).Value & "", "'", "''") & "' and [UBCBatch]='" & Replace(DatabaseHandles.CacheRecordset.Fields(2).Value & "", "'", "''") & "'  ORDER BY DATED DESC "
                    Dim rsTmp1 As New ADODB.Recordset
                    ' The date-wise table is read through the query executor rather than the cache
                    ' connection, so the open cache recordset is left untouched.
                    rsTmp1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(dStr, 0)
                    If rsTmp1.RecordCount > 0 Then
                        If IsDBNull(rsTmp1.Fields("v3").Value) = False Then
                            ' A non-null date-wise value overrides the stored price. It is
                            ' formatted as stored, without the sign flip applied above.
                            Param_SalesPrice2_DateWise = NumberToWords.FormatAmount(CDbl(rsTmp1.Fields("v3").Value), 2)
                        End If
                    End If


                End If

            End If


        Else

            MSRP = ""

            ' ParaSrno is not used on this path; only the serial number selects the row.
            dStr = "select SP2 from BulkUBCPrint where SrNo=" & TMPSRNO & ""

            Dim rsTmp As New ADODB.Recordset

            rsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(dStr, 1)

            If rsTmp.RecordCount > 0 Then

                ' Unlike the voucher path, the bulk value is returned as plain text with no
                ' FormatAmount call.
                If IsDBNull(rsTmp.Fields("SP2").Value) = False Then Param_SalesPrice2_DateWise = CStr(rsTmp.Fields("SP2").Value)

            End If

        End If


    End Function


    ''' <summary>
    ''' Same flow as sale price 2, but for SalePrice3. It uses date-wise column v4 and bulk column
    ''' SP3.
    ''' </summary>
    Public Function Param_SalesPrice3_DateWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String

        Param_SalesPrice3_DateWise = ""

        Dim dStr As String

        Dim MSRP As String


        If TMPVCHCODE <> 0 Then

            dStr = "select SalePrice3  , itemcode , bcn, para1 , para2,para3 , para4,para5  from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""

            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(dStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            MSRP = ""

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                    Param_SalesPrice3_DateWise = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)

                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        Param_SalesPrice3_DateWise = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1), 2)
                    End If


                    ' Same match on item, five parameters and batch as the other date-wise
                    ' lookups; only the selected column is v4.
                    dStr = "select top 1  v4  FROM DateWisePriceStracture where    ItemCode = " & DatabaseHandles.CacheRecordset.Fields(1).Value & "  and Type = 4  and [Parameter1]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(3).Value & "", "'", "''") & "'  and [Parameter2]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(4).Value & "", "'", "''") & "'  and [Parameter3]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(5).Value & "", "'", "''") & "'  and [Parameter4]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(6).Value & "", "'", "''") & "'  and [Parameter5]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(7).Value & "", "'", "''") & "' and [UBCBatch]='" & Replace(DatabaseHandles.CacheRecordset.Fields(2).Value & "", "'", "''") & "'  ORDER BY DATED DESC "
                    Dim rsTmp1 As New ADODB.Recordset
                    rsTmp1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(dStr, 0)
                    If rsTmp1.RecordCount > 0 Then
                        If IsDBNull(rsTmp1.Fields("v4").Value) = False Then
                            Param_SalesPrice3_DateWise = NumberToWords.FormatAmount(CDbl(rsTmp1.Fields("v4").Value), 2)
                        End If
                    End If


                End If

            End If


        Else

            MSRP = ""

            dStr = "select SP3 from BulkUBCPrint where SrNo=" & TMPSRNO & ""

            Dim rsTmp As New ADODB.Recordset

            rsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(dStr, 1)

            If rsTmp.RecordCount > 0 Then

                ' Returned unformatted, so it may differ in appearance from the voucher-path
                ' result.
                If IsDBNull(rsTmp.Fields("SP3").Value) = False Then Param_SalesPrice3_DateWise = CStr(rsTmp.Fields("SP3").Value)

            End If

        End If


    End Function

    ''' <summary>
    ''' Same flow as sale price 2, but for SalePrice1. It uses date-wise column v2 and bulk column
    ''' SP1.
    ''' </summary>
    Public Function Param_SalesPrice1_DateWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String

        Param_SalesPrice1_DateWise = ""

        Dim dStr As String

        Dim MSRP As String


        If TMPVCHCODE <> 0 Then

            dStr = "select SalePrice1   , itemcode , bcn, para1 , para2,para3 , para4,para5  from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""

            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(dStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            MSRP = ""

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                    Param_SalesPrice1_DateWise = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)

                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        Param_SalesPrice1_DateWise = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1), 2)
                    End If


                    ' The v2 column of the newest matching row supplies the override for sale
                    ' price 1.
                    dStr = "select top 1  v2  FROM DateWisePriceStracture where    ItemCode = " & DatabaseHandles.CacheRecordset.Fields(1).Value & "  and Type = 4  and [Parameter1]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(3).Value & "", "'", "''") & "'  and [Parameter2]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(4).Value & "", "'", "''") & "'  and [Parameter3]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(5).Value & "", "'", "''") & "'  and [Parameter4]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(6).Value & "", "'", "''") & "'  and [Parameter5]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(7).Value & "", "'", "''") & "' and [UBCBatch]='" & Replace(DatabaseHandles.CacheRecordset.Fields(2).Value & "", "'", "''") & "'  ORDER BY DATED DESC "
                    Dim rsTmp1 As New ADODB.Recordset
                    rsTmp1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(dStr, 0)
                    If rsTmp1.RecordCount > 0 Then
                        If IsDBNull(rsTmp1.Fields("v2").Value) = False Then
                            Param_SalesPrice1_DateWise = NumberToWords.FormatAmount(CDbl(rsTmp1.Fields("v2").Value), 2)
                        End If
                    End If


                End If

            End If


        Else

            MSRP = ""

            dStr = "select SP1 from BulkUBCPrint where SrNo=" & TMPSRNO & ""

            Dim rsTmp As New ADODB.Recordset

            rsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(dStr, 1)

            If rsTmp.RecordCount > 0 Then

                ' A non-null SP1 is converted with CStr only, as with the other bulk sale prices.
                If IsDBNull(rsTmp.Fields("SP1").Value) = False Then Param_SalesPrice1_DateWise = CStr(rsTmp.Fields("SP1").Value)

            End If

        End If


    End Function

    ''' <summary>
    ''' MRP with date-wise override. It starts from itemparameterdetails.MRP, replaces it with the
    ''' newest matching v1, and falls back to BulkUBCPrint.MRP when there is no voucher.
    ''' </summary>
    Public Function Param_MRP_DateWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String

        Param_MRP_DateWise = ""

        Dim dStr As String

        Dim MSRP As String


        If TMPVCHCODE <> 0 Then

            dStr = "select MRP  , itemcode , bcn, para1 , para2,para3 , para4,para5 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""

            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(dStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            MSRP = ""

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                    ' The sign is removed next, so a stored MRP of -50 is returned as the
                    ' formatted 50.
                    Param_MRP_DateWise = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)

                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        Param_MRP_DateWise = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1), 2)
                    End If


                    ' Columns v1 to v4 of the date-wise table line up with MRP and sale prices 1
                    ' to 3 across these functions.
                    dStr = "select  top 1 v1  FROM DateWisePriceStracture where    ItemCode = " & DatabaseHandles.CacheRecordset.Fields(1).Value & "  and Type = 4  and [Parameter1]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(3).Value & "", "'", "''") & "'  and [Parameter2]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(4).Value & "", "'", "''") & "'  and [Parameter3]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(5).Value & "", "'", "''") & "'  and [Parameter4]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(6).Value & "", "'", "''") & "'  and [Parameter5]  = '" & Replace(DatabaseHandles.CacheRecordset.Fields(7).Value & "", "'", "''") & "' and [UBCBatch]='" & Replace(DatabaseHandles.CacheRecordset.Fields(2).Value & "", "'", "''") & "'  ORDER BY DATED DESC "
                    Dim rsTmp1 As New ADODB.Recordset
                    rsTmp1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(dStr, 0)
                    If rsTmp1.RecordCount > 0 Then
                        If IsDBNull(rsTmp1.Fields("v1").Value) = False Then
                            ' The override replaces the absolute-value result computed above,
                            ' whatever its sign.
                            Param_MRP_DateWise = NumberToWords.FormatAmount(CDbl(rsTmp1.Fields("v1").Value), 2)
                        End If
                    End If

                End If

            End If


        Else

            MSRP = ""

            dStr = "select MRP from BulkUBCPrint where SrNo=" & TMPSRNO & ""

            Dim rsTmp As New ADODB.Recordset

            rsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(dStr, 1)

            If rsTmp.RecordCount > 0 Then

                ' The bulk MRP is formatted with FormatAmount, unlike the bulk sale prices, which
                ' are returned raw.
                If IsDBNull(rsTmp.Fields("MRP").Value) = False Then Param_MRP_DateWise = NumberToWords.FormatAmount(CDbl(rsTmp.Fields("MRP").Value), 2)

            End If

        End If


    End Function
    ''' <summary>
    ''' Plain MRP without any date-wise override. Only the MRP column is selected, since no item or
    ''' parameter fields are needed.
    ''' </summary>
    Public Function Param_MRP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String

        Param_MRP = ""

        Dim dStr As String

        Dim MSRP As String


        If TMPVCHCODE <> 0 Then

            dStr = "select MRP from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""

            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            ' This opens on the shared cache recordset, so it discards anything another function
            ' here left in it.
            DatabaseHandles.CacheRecordset.Open(dStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            MSRP = ""

            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then

                    ' The stored MRP is formatted, then reformatted from its absolute value when
                    ' negative.
                    Param_MRP = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)

                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        Param_MRP = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1), 2)
                    End If


                End If

            End If


        Else

            MSRP = ""

            dStr = "select MRP from BulkUBCPrint where SrNo=" & TMPSRNO & ""

            Dim rsTmp As New ADODB.Recordset

            ' Bulk path matches Param_MRP_DateWise exactly. Both functions return the same text
            ' when the voucher code is zero.
            rsTmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(dStr, 1)

            If rsTmp.RecordCount > 0 Then

                ' A missing row or a null MRP leaves the empty default in place.
                If IsDBNull(rsTmp.Fields("MRP").Value) = False Then Param_MRP = NumberToWords.FormatAmount(CDbl(rsTmp.Fields("MRP").Value), 2)

            End If

        End If


    End Function

End Class
