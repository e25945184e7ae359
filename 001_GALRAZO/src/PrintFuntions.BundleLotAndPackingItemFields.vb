' Looks up single display values for print layouts: bundle details from the masterbundle and
' BundleUID tables, and part-code details from tran2 rows with trantype 1, with names resolved
' through MASTER1. Every function builds its SQL by concatenating the numeric keys, closes the
' shared DatabaseHandles.CacheRecordset if it is open, reopens it on
' DatabaseHandles.CacheConnection, and reads only column 0 of the current row. A missing row or a
' database null gives an empty string rather than an error. Quantities are passed through
' KPMainQtyFormat, KPAltQtyFormat or KPSubQtyFormat, and prices through
' NumberToWords.FormatAmount, so every result is text for printing, not a number. All functions
' share one recordset, so each call discards whatever the previous lookup left open, and a result
' must be taken before the next call.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the lotuid of the masterbundle row matched on voucher code, item serial, GridSN and
    ''' SrNo; all four arguments appear in the filter. GridSN and SrNo default to 1, so a call with
    ''' only two arguments reads grid entry 1, row 1. The value is returned as stored, with no
    ''' formatting.
    ''' </summary>
    Public Function Bundle_LotUID(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        ' The Long keys are concatenated as plain digits; for example, TMPVCHCODE 105 and
        ' VchItemSrno 2 with the defaults give "... where vchcode=105 and VchItemSrno = 2 and
        ' GridSN=1 and srno=1".
        Dim strSQLQuery1 As String = "select lotuid from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        ' State 1 is the ADO open state. Open raises an error on a recordset that is already open,
        ' so the recordset left open by any earlier lookup in this class must be closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset stays open after this function returns and is closed again only by the
        ' next lookup that reuses it.
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        ' With no matching row, the initial empty string is returned. With several matching rows,
        ' only the first row's value is read.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Assigning DBNull to a String raises an error, so this check is what turns a null
            ' column into an empty result.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActStockValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActStockValue
    End Function
    ''' <summary>
    ''' Reads Narration from BundleUID. Unlike Bundle_LotUID, the row is chosen by vchcode, ItemSrno
    ''' and the Srno column compared with GridSN. The quantity and price readers below use exactly
    ''' the same row filter, so they all describe the same BundleUID row.
    ''' </summary>
    Public Function Bundle_Remark(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        ' With the defaults and voucher 105, item 2, the filter becomes "vchcode=105 and ItemSrno
        ' = 2 and Srno=1".
        Dim strSQLQuery1 As String = "select Narration  from BundleUID where vchcode=" & TMPVCHCODE & " and ItemSrno = " & VchItemSrno & " and Srno=" & GridSN & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActStockValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActStockValue
    End Function
    ''' <summary>
    ''' Reads MainQty from the BundleUID row chosen as in Bundle_Remark and formats it with
    ''' KPMainQtyFormat. The printed value is always the magnitude, because negative values are
    ''' flipped in a second step.
    ''' </summary>
    Public Function Bundle_LotNo_MainQty(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        Dim strSQLQuery1 As String = "select MainQty  from BundleUID where vchcode=" & TMPVCHCODE & " and ItemSrno = " & VchItemSrno & " and Srno=" & GridSN & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' CDbl is needed because the field value arrives as an untyped object; a value
                ' that cannot convert to Double raises an error here instead of giving an empty
                ' string.
                strActStockValue = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
            ' Runs after the first formatting and overwrites it only for negative values. For
            ' example, a stored -12.5 is first formatted as -12.5 and then replaced by the
            ' formatted 12.5. Zero and positive values keep the first result.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False AndAlso DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                strActStockValue = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1))
            End If
        End If
        Return strActStockValue
    End Function
    ''' <summary>
    ''' Same row lookup and sign handling as Bundle_LotNo_MainQty, applied to the AltQty column and
    ''' formatted with KPAltQtyFormat.
    ''' </summary>
    Public Function Bundle_LotNo_AltQty(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        Dim strSQLQuery1 As String = "select AltQty  from BundleUID where vchcode=" & TMPVCHCODE & " and ItemSrno = " & VchItemSrno & " and Srno=" & GridSN & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActStockValue = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
            ' A stored AltQty of -3 therefore prints as the formatted 3, consistent with the main
            ' and sub quantities of the same bundle row.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False AndAlso DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                strActStockValue = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1))
            End If
        End If
        Return strActStockValue
    End Function
    ''' <summary>
    ''' Same row lookup and sign handling as Bundle_LotNo_MainQty, applied to the SubQty column and
    ''' formatted with KPSubQtyFormat.
    ''' </summary>
    Public Function Bundle_LotNo_SubQty(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        Dim strSQLQuery1 As String = "select SubQty  from BundleUID where vchcode=" & TMPVCHCODE & " and ItemSrno = " & VchItemSrno & " and Srno=" & GridSN & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActStockValue = KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
            ' The second format call replaces the first only when SubQty is below zero, so the
            ' sign never reaches the printout.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False AndAlso DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                strActStockValue = KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1))
            End If
        End If
        Return strActStockValue
    End Function
    ''' <summary>
    ''' Reads MRP from the BundleUID row and formats it with NumberToWords.FormatAmount, passing 2
    ''' as its second argument. There is no sign flip, so unlike the three quantity readers, a
    ''' negative stored price reaches FormatAmount unchanged.
    ''' </summary>
    Public Function Bundle_LotNo_MRP(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        Dim strSQLQuery1 As String = "select MRP  from BundleUID where vchcode=" & TMPVCHCODE & " and ItemSrno = " & VchItemSrno & " and Srno=" & GridSN & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' A null MRP skips formatting entirely and yields an empty string, not a formatted
                ' zero.
                strActStockValue = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return strActStockValue
    End Function
    ''' <summary>
    ''' Same lookup and formatting as Bundle_LotNo_MRP, applied to the SalePrice1 column of the same
    ''' BundleUID row.
    ''' </summary>
    Public Function Bundle_LotNo_SalePrice1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        Dim strSQLQuery1 As String = "select SalePrice1  from BundleUID where vchcode=" & TMPVCHCODE & " and ItemSrno = " & VchItemSrno & " and Srno=" & GridSN & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActStockValue = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return strActStockValue
    End Function
    ''' <summary>
    ''' Same lookup and formatting as Bundle_LotNo_MRP, applied to the SalePrice2 column.
    ''' </summary>
    Public Function Bundle_LotNo_SalePrice2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        Dim strSQLQuery1 As String = "select SalePrice2  from BundleUID where vchcode=" & TMPVCHCODE & " and ItemSrno = " & VchItemSrno & " and Srno=" & GridSN & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActStockValue = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return strActStockValue
    End Function
    ''' <summary>
    ''' Same lookup and formatting as Bundle_LotNo_MRP, applied to the SalePrice3 column.
    ''' </summary>
    Public Function Bundle_LotNo_SalePrice3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Dim strActStockValue As String = ""
        Dim strSQLQuery As String
        Dim strSQLQuery1 As String = "select SalePrice3  from BundleUID where vchcode=" & TMPVCHCODE & " and ItemSrno = " & VchItemSrno & " and Srno=" & GridSN & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strSQLQuery = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActStockValue = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return strActStockValue
    End Function

#Region "Part Code Master for WS Sales Part Details Of  Main Quries"
    ''' <summary>
    ''' Returns the NAME of the MASTER1 record whose CODE is stored in mastercode1 of the tran2 row
    ''' with trantype 1 for this voucher code and serial number. Because the code is matched through
    ''' an IN subquery, a missing tran2 row gives an empty result rather than an error. If the
    ''' subquery yields several codes, only the first MASTER1 row returned is read.
    ''' </summary>
    Public Function PC_Name(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        ' The returned value starts as an empty string, so every path without a non-null field
        ' returns empty.
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Uses the same mastercode1 resolution as PC_Name but returns the MASTER1 Alias column.
    ''' </summary>
    Public Function PC_Alias(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Uses the same mastercode1 resolution as PC_Name but returns the MASTER1 PRINTNAME column.
    ''' </summary>
    Public Function PC_PrintName(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Reads v1 directly from the tran2 row and formats it with KPMainQtyFormat. Unlike the bundle
    ''' quantity readers, the sign is kept, so a negative v1 prints as negative.
    ''' </summary>
    Public Function PC_MainQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Treats v4 of the same tran2 row as a MASTER1 code and returns that record's NAME. It pairs
    ''' with PC_MainQty, which reads v1 from the same row.
    ''' </summary>
    Public Function PC_MainUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select v4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Reads v5 from the tran2 row and formats it with KPAltQtyFormat, keeping its sign.
    ''' </summary>
    Public Function PC_AltQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "select v5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Resolves v7 of the tran2 row as a MASTER1 code and returns its NAME. It pairs with the
    ''' quantity from PC_AltQty.
    ''' </summary>
    Public Function PC_AltUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select v7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Reads v8 from the tran2 row and formats it with KPSubQtyFormat, keeping its sign.
    ''' </summary>
    Public Function PC_SubQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "select v8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Resolves v10 of the tran2 row as a MASTER1 code and returns its NAME. It pairs with the
    ''' quantity from PC_SubQty.
    ''' </summary>
    Public Function PC_SubUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select v10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Returns the t24 text column of the tran2 row as stored, with no formatting and no master
    ''' lookup.
    ''' </summary>
    Public Function PC_PackingNo(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "select t24 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Returns the t25 text column of the same tran2 row as stored. A null gives an empty string,
    ''' as in the other readers.
    ''' </summary>
    Public Function PC_Marka(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "select t25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Reads v33 from the tran2 row and formats it with KPMainQtyFormat, the same formatter as
    ''' PC_MainQty, so both print with the same display rules.
    ''' </summary>
    Public Function PC_PackMainQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "select v33 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Resolves v34 of the tran2 row as a MASTER1 code and returns its NAME. It pairs with the
    ''' quantity from PC_PackMainQty.
    ''' </summary>
    Public Function PC_PackMainUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select v34 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return strActDiscountValue
    End Function
    ''' <summary>
    ''' Reads v35 from the tran2 row and formats it with KPAltQtyFormat. Like the other part-code
    ''' quantities, it keeps a negative sign.
    ''' </summary>
    Public Function PC_PackAltQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim strActStockValue As String, strActDiscountValue As String = ""
        Dim strSQLQuery1 As String = "select v35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSQLQuery1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        strActStockValue = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                strActDiscountValue = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
        Return strActDiscountValue
    End Function
#End Region

End Class
