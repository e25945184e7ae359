' Supplies per-item values for invoice printing: GST totals, pre-tax and tax-inclusive unit
' prices, tax category name, T5 text, batch number, expiry date and a multi-line batch listing,
' each for one item line chosen by voucher code and serial number. Every method closes the shared
' DatabaseHandles.Recordset2 if it is open and reopens it on Connection2 with a query built by
' concatenating the two numbers. Each then reads the first matching row, except the batch listing,
' which reads every row. The recordset is left open afterwards, so a caller still walking
' Recordset2 loses its position when any of these runs. An absent row or null value gives an empty
' string, and computed amounts are printed unsigned.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the line's igstamt+cgstamt+sgstamt from gstsummary as an unsigned amount via
    ''' NumberToWords.Rounded with 2. GSTSummaryOtherVch is consulted only when gstsummary has no
    ''' row at all, not when the sum is null.
    ''' </summary>
    Public Function GST_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        ' In SQL a null in any one of the three tax columns makes the whole sum null, which the
        ' IsDBNull check below turns into an empty result.
        SQLSTR = "SELECT igstamt+cgstamt+sgstamt FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        ' State 1 is adStateOpen. Closing first lets Open be called again on the same shared
        ' recordset without an error about it already being open.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                tmpStr = NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' A negative total such as -180 is rounded again from 180, overwriting the first
                ' result, so the printed amount never carries a minus sign.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    tmpStr = NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
                End If
            End If
        Else
            ' Same sum from the other-voucher summary table. It is reached only when the
            ' gstsummary query returned no rows.
            SQLSTR = "SELECT igstamt+cgstamt+sgstamt FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    tmpStr = NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        tmpStr = NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
                    End If
                End If
            End If
        End If


        Return tmpStr
    End Function
    ''' <summary>
    ''' Returns TRAN2.V45 for the item line (TRANTYPE 1) unsigned and rounded with 2. The per-unit
    ''' price methods below divide this same value by a quantity column.
    ''' </summary>
    Public Function Amount_Before_GST_Tax(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        SQLSTR = "SELECT V45  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then

                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    tmpStr = NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
                Else

                    tmpStr = NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                End If
            End If
        End If
        Return tmpStr
    End Function
    ''' <summary>
    ''' Computes a tax-inclusive unit price: V45 raised by a tax percentage, then divided by v1. The
    ''' third column goes from the line's item (tran2.mastercode1) to that item's master1.v40, then
    ''' to the mastertype 25 master with that code, and takes its v2 as the percent.
    ''' </summary>
    Public Function Price_With_GST_Tax(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim ItmArr As Double = 0
        Dim SQLSTR As String
        SQLSTR = "SELECT V45,v1 , (select (select v2 from master1 as m where m.mastertype = 25 and m.code = master1.v40 ) as tax1  from master1 where code = tran2.mastercode1) as tax "
        SQLSTR = SQLSTR & " FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' When v1 is 0 the whole calculation is skipped and ItmArr stays 0, so the result
                ' is the text form of zero rather than a division error.
                If DatabaseHandles.Recordset2.Fields(1).Value <> 0 Then
                    ItmArr = CDbl(DatabaseHandles.Recordset2.Fields(0).Value)
                    ' Example: V45 1000, tax 18 and v1 4 give 1000 + 180 = 1180, then 1180 / 4 =
                    ' 295. A null tax leaves the price untaxed.
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) Then ItmArr = ItmArr + ItmArr * (CDbl(DatabaseHandles.Recordset2.Fields(2).Value) / 100)
                    ItmArr = ItmArr / CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If
                ' This value is not passed through NumberToWords.Rounded like the other prices.
                ' The Double is converted to text directly, so it keeps all its decimal digits.
                If ItmArr < 0 Then
                    tmpStr = ItmArr * (-1)
                Else
                    tmpStr = ItmArr
                End If
            End If
        End If


        Return tmpStr
    End Function
    ''' <summary>
    ''' Pre-tax price per main unit, V45 divided by v1. For example 1000 / 4 gives 250 rounded with
    ''' 2, and a zero v1 gives a rounded zero.
    ''' </summary>
    Public Function Price_Before_GST_Tax_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        SQLSTR = "SELECT V45,v1  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        ' A missing TRAN2 row or a null V45 returns an empty string, while a zero divisor returns
        ' a rounded zero, so callers can tell the two cases apart.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Dim ItmArr As Double = 0
                If DatabaseHandles.Recordset2.Fields(1).Value <> 0 Then
                    ItmArr = CDbl(DatabaseHandles.Recordset2.Fields(0).Value) / CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If
                If ItmArr < 0 Then
                    tmpStr = NumberToWords.Rounded(ItmArr * (-1), 2)
                Else

                    tmpStr = NumberToWords.Rounded(ItmArr, 2)
                End If
            End If
        End If
        Return tmpStr
    End Function
    ''' <summary>
    ''' Same calculation with v5 as the divisor, so the same 1000 over a v5 of 8 gives 125 rounded
    ''' with 2.
    ''' </summary>
    Public Function Price_Before_GST_Tax_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String

        SQLSTR = "SELECT V45,v5  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Dim ItmArr As Double = 0
                If DatabaseHandles.Recordset2.Fields(1).Value <> 0 Then
                    ItmArr = CDbl(DatabaseHandles.Recordset2.Fields(0).Value) / CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If
                If ItmArr < 0 Then
                    tmpStr = NumberToWords.Rounded(ItmArr * (-1), 2)
                Else

                    tmpStr = NumberToWords.Rounded(ItmArr, 2)
                End If
            End If
        End If
        Return tmpStr
    End Function
    ''' <summary>
    ''' Same calculation with V8 as the divisor. A zero V8 yields a rounded zero.
    ''' </summary>
    Public Function Price_Before_GST_Tax_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        SQLSTR = "SELECT V45,V8  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Dim ItmArr As Double = 0
                If DatabaseHandles.Recordset2.Fields(1).Value <> 0 Then
                    ItmArr = CDbl(DatabaseHandles.Recordset2.Fields(0).Value) / CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If
                If ItmArr < 0 Then
                    tmpStr = NumberToWords.Rounded(ItmArr * (-1), 2)
                Else
                    tmpStr = NumberToWords.Rounded(ItmArr, 2)
                End If
            End If
        End If
        Return tmpStr
    End Function
    ''' <summary>
    ''' Resolves the category name in two hops. The line's MASTERCODE1 selects a master1 row, whose
    ''' V40 is the code of another master1 row, and that row's NAME is returned. Only the first row
    ''' is used if several match.
    ''' </summary>
    Public Function Item_Tax_Catogery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        SQLSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V40 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                tmpStr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return tmpStr
    End Function
    ''' <summary>
    ''' Returns master1.T5 for the line's item. Unlike the other TRAN2 lookups it accepts TRANTYPE
    ''' 1001 as well as 1, so the item is found under either type.
    ''' </summary>
    Public Function Item_HSN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        SQLSTR = "SELECT T5 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE in (1 , 1001) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                tmpStr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return tmpStr
    End Function

    ''' <summary>
    ''' Total GST divided by itmmainqty, absolute, 2 places. For example, 180 / 4 = 45.00. A zero
    ''' itmmainqty returns "".
    ''' </summary>
    Public Function GST_Per_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        ' The division is done in code rather than in SQL so the null and zero checks below can
        ' guard it.
        SQLSTR = "SELECT (igstamt+cgstamt+sgstamt), itmmainqty FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' A gstsummary row with a null or zero itmmainqty returns an empty string here. It
            ' does not fall through to the other-voucher table, because that fallback runs only
            ' when no row exists.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) AndAlso CDbl(DatabaseHandles.Recordset2.Fields(1).Value) <> 0 Then
                Dim PerUnit As Double = CDbl(DatabaseHandles.Recordset2.Fields(0).Value) / CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                If PerUnit < 0 Then
                    tmpStr = NumberToWords.Rounded(PerUnit * (-1), 2)
                Else
                    tmpStr = NumberToWords.Rounded(PerUnit, 2)
                End If
            End If
        Else
            ' Here the division happens in SQL, and rows with zero itmmainqty are filtered out, so
            ' such a row reads as no row and the result stays empty.
            SQLSTR = "SELECT ((igstamt+cgstamt+sgstamt)/itmmainqty) FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " AND itmmainqty <> 0 "

            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        tmpStr = NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
                    Else
                        tmpStr = NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    End If
                End If
            End If
        End If


        Return tmpStr
    End Function
    ''' <summary>
    ''' Returns the batch number of the batch entry with Srno 1 for this item line. Other batches
    ''' are ignored; Batch_Number_Continuous lists all of them.
    ''' </summary>
    Public Function Batch_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        SQLSTR = "select BatchNo from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                tmpStr = DatabaseHandles.Recordset2.Fields(0).Value
            End If

        End If


        Return tmpStr
    End Function
    ''' <summary>
    ''' Builds one print command per batch of the item line:
    ''' "{SET_LEFT,*}{TEXT,&lt;details&gt;,80,L}" followed by CRLF, with the details joined by " ,
    ''' ". Flags read from Configuration2 before the batch query decide which optional details
    ''' appear.
    ''' </summary>
    Public Function Batch_Number_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim SQLSTR As String
        Dim TmpPrt As String
        Dim TmpBoodle As Boolean
        Dim showAltQty As Boolean
        Dim MrpV As Boolean
        Dim LPV As Boolean
        Dim MFGDV As Boolean
        Dim EXPDV As Boolean
        Dim CostPriceV As Boolean
        Dim SQLSTRPrmt As String
        Dim rsPrmt As New ADODB.Recordset

        ' Flags come from the masterCode 6, MasterType 5 row: B85 turns on MRP, B79 cost price
        ' (V3), B84 list price, B82 manufacturing date and B83 expiry date. If the row is absent,
        ' every flag stays False.
        SQLSTRPrmt = "Select B79,B82,B83,B84,B85 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRPrmt, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            MrpV = DatabaseHandles.Recordset2.Fields("B85").Value
            CostPriceV = DatabaseHandles.Recordset2.Fields("B79").Value
            LPV = DatabaseHandles.Recordset2.Fields("B84").Value
            MFGDV = DatabaseHandles.Recordset2.Fields("B82").Value
            EXPDV = DatabaseHandles.Recordset2.Fields("B83").Value
        End If

        ' b57 switches on both the AltQty and the SubQty parts of each line.
        SQLSTRPrmt = "Select b57,b58 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRPrmt, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            showAltQty = DatabaseHandles.Recordset2.Fields("b57").Value
            TmpBoodle = DatabaseHandles.Recordset2.Fields("b58").Value
        End If

        ' There is no Srno filter here, so every batch row for the item line is listed, in the
        ' order the recordset returns them.
        SQLSTR = "select BatchNo,MfgDated,ExpDated,MRP,ListPrice,MainQty,AltQty,SubQty,V3 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' Each row's text is flushed at the start of the next iteration, so the final row
                ' has to be emitted after the loop.
                If Len(Trim(TmpPrt)) > 0 Then
                    tmpStr = tmpStr & "{SET_LEFT,*}{TEXT," & TmpPrt & ",80,L}" & vbCrLf
                End If
                TmpPrt = ""
                ' BatchNo comes first when present. A null BatchNo makes the line begin with " , "
                ' before the next detail.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("BatchNo").Value) Then TmpPrt = DatabaseHandles.Recordset2.Fields("BatchNo").Value
                ' Dates print as two-digit day and month with a four-digit year, separated by
                ' hyphens.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MfgDated").Value) And MFGDV Then TmpPrt = TmpPrt & " , " & Format(DatabaseHandles.Recordset2.Fields("MfgDated").Value, "dd-MM-yyyy")
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ExpDated").Value) And EXPDV Then TmpPrt = TmpPrt & " , " & Format(DatabaseHandles.Recordset2.Fields("ExpDated").Value, "dd-MM-yyyy")
                ' MRP and list price are appended as stored, with no rounding and no sign change,
                ' unlike the quantities and cost price.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MRP").Value) And MrpV Then TmpPrt = TmpPrt & " , " & DatabaseHandles.Recordset2.Fields("MRP").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ListPrice").Value) And LPV Then TmpPrt = TmpPrt & " , " & DatabaseHandles.Recordset2.Fields("ListPrice").Value
                ' Main quantity is not gated by any flag. Its absolute value is formatted with
                ' KPMainQtyFormat, and a zero quantity adds nothing.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MainQty").Value) Then
                    If DatabaseHandles.Recordset2.Fields("MainQty").Value > 0 Then
                        TmpPrt = TmpPrt & " , " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value)
                    ElseIf DatabaseHandles.Recordset2.Fields("MainQty").Value < 0 Then
                        TmpPrt = TmpPrt & " , " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * (-1))
                    End If
                End If


                ' Alternate and sub quantities use the same sign handling, but they appear only
                ' when showAltQty is set.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AltQty").Value) And showAltQty Then
                    If DatabaseHandles.Recordset2.Fields("AltQty").Value > 0 Then
                        TmpPrt = TmpPrt & " , " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value)
                    ElseIf DatabaseHandles.Recordset2.Fields("AltQty").Value < 0 Then
                        TmpPrt = TmpPrt & " , " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * (-1))
                    End If
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SubQty").Value) And showAltQty Then
                    If DatabaseHandles.Recordset2.Fields("SubQty").Value > 0 Then
                        TmpPrt = TmpPrt & " , " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value)
                    ElseIf DatabaseHandles.Recordset2.Fields("SubQty").Value < 0 Then
                        TmpPrt = TmpPrt & " , " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * (-1))
                    End If
                End If
                ' Cost price V3 is shown unsigned and rounded via NumberToWords.Rounded with 2. A
                ' zero cost adds nothing.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("V3").Value) And CostPriceV Then
                    If DatabaseHandles.Recordset2.Fields("V3").Value > 0 Then
                        TmpPrt = TmpPrt & " , " & NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields("V3").Value, 2)
                    ElseIf DatabaseHandles.Recordset2.Fields("V3").Value < 0 Then
                        TmpPrt = TmpPrt & " , " & NumberToWords.Rounded(DatabaseHandles.Recordset2.Fields("V3").Value * (-1), 2)
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Flushes the final row. With no batch rows, TmpPrt is still empty and the result is an
        ' empty string.
        If Len(Trim(TmpPrt)) > 0 Then
            tmpStr = tmpStr & "{SET_LEFT,*}{TEXT," & TmpPrt & ",80,L}" & vbCrLf
        End If
        Return tmpStr
    End Function
    ''' <summary>
    ''' Returns the expiry date of the Srno 1 batch entry in dd-MM-yyyy form, or an empty string
    ''' when there is no such batch or its date is null.
    ''' </summary>
    Public Function Expiry_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpPrt As String
        Dim SQLSTR As String
        SQLSTR = "select ExpDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpPrt = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                tmpStr = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
            End If

        End If


        Return tmpStr
    End Function
End Class
