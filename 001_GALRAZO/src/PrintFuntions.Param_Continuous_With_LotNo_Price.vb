' Builds printer-command text for one voucher item, with one left-aligned text line per row of
' that item's parameter details. Two configuration reads fix the counts and on/off flags first,
' and a parent-group lookup may replace the parameter count. The detail loop then joins lot
' number, parameter names, MRP, sale prices, quantities and the V4/V3 values into a
' comma-separated string. Every query goes through the shared DatabaseHandles.Recordset2, and each
' one closes the previous result. So each query's fields must be copied into locals before the
' next query opens, and this call order must be kept.
Partial Public Class PrintFuntions

    Public Function Param_Continuous_With_LotNo_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpPrintSettings As String
        Dim TmpAltQty, TmpSubQty, TmpMRP, tmpLNo As Boolean
        Dim Itempcount As Integer
        Dim Itempcount1 As Integer
        Dim tmpRsDisplay1 As New ADODB.Recordset
        Dim tmpVal, tmpSQry As String
        Dim TmpPara_Pack1, TmpPara_Pack2 As Boolean
        tmpPrintSettings = ""
        ' Row (6,6) gives two counts and two flags. V25 is the number of parameter columns to
        ' print, V26 is the number of sale prices, and b57/b58 switch the AltQty and SubQty
        ' columns on. If no row exists, the counts stay 0 and the flags stay False, so those
        ' columns are left out.
        tmpSQry = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(tmpSQry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Itempcount1 = DatabaseHandles.Recordset2.Fields("V26").Value
            Itempcount = DatabaseHandles.Recordset2.Fields("V25").Value
            TmpAltQty = DatabaseHandles.Recordset2.Fields("b57").Value
            TmpSubQty = DatabaseHandles.Recordset2.Fields("b58").Value
        End If
        ' Row (6,5) supplies the switches for the lot number (B72), MRP (B63), the V4/V3 pair
        ' (B61) and the sale-price block (B62). It must be read after the first query because both
        ' use Recordset2.
        tmpSQry = "Select B61,B62,B63,b69,B72 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(tmpSQry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            tmpLNo = DatabaseHandles.Recordset2.Fields("B72").Value
            TmpMRP = DatabaseHandles.Recordset2.Fields("B63").Value
            TmpPara_Pack1 = DatabaseHandles.Recordset2.Fields("B61").Value
            TmpPara_Pack2 = DatabaseHandles.Recordset2.Fields("B62").Value
        End If
        ' Finds the parent group of the items in this voucher line, together with the
        ' NumberOfParameter of that group's first ParameterConfig row. Only the first returned row
        ' is examined below.
        tmpSQry = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        DatabaseHandles.Recordset2.Open(tmpSQry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' When the group's V11 is 1 and a configured count exists, that count replaces the V25
            ' value. For example, V25 = 3 with pno = 2 prints only Para1 and Para2.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then Itempcount = DatabaseHandles.Recordset2.Fields("pno").Value
        End If
        tmpSQry = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        tmpSQry = tmpSQry & "AltQty,SubQty,V4,V3,TrackingID,vchtype from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " "
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then
            DatabaseHandles.Recordset2.Close()
        End If
        ' The detail rows for this voucher and item serial number. Each row becomes one output
        ' line. The recordset stays open when the method returns.
        DatabaseHandles.Recordset2.Open(tmpSQry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tmpVal = ""
        tmpPrintSettings = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Each row's text is written out at the start of the next pass, so the text built
                ' on the previous row is flushed here. A row that produced only blanks adds no
                ' line. The final row is flushed after the loop.
                If Len(Trim(tmpVal)) > 0 Then tmpPrintSettings = tmpPrintSettings & "{SET_LEFT,*}{TEXT," & tmpVal & ",80,L}" & vbCrLf
                tmpVal = ""
                ' The lot number leads the text only when the B72 switch is on. Its trailing
                ' separator is removed later if nothing else follows it.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("LotNo").Value) And tmpLNo = True Then tmpVal = tmpVal & DatabaseHandles.Recordset2.Fields("LotNo").Value & " , "
                ' Itempcount chooses how many of Para1–Para5 are shown, and each parameter code is
                ' turned into a name by MasterParameterCode2Name. A count of 0, or any count above
                ' 5, shows no parameters. Null parameters are skipped, so a gap leaves a trailing
                ' separator rather than an empty field.
                If Itempcount = 1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                ElseIf Itempcount = 2 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                ElseIf Itempcount = 3 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                ElseIf Itempcount = 4 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                ElseIf Itempcount = 5 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "

                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "

                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "

                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value) & " , "

                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then tmpVal = tmpVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                End If
                ' This trims one dangling " , " left by a null last parameter or a lone lot
                ' number. For example, with count 2, Para1 named Red and Para2 null, "Red , "
                ' becomes "Red". Only one separator is cut, so two trailing nulls still leave "Red
                ' , " in place.
                If tmpVal.EndsWith(" , ") Then tmpVal = tmpVal.Substring(0, tmpVal.Length - 3)
                ' From here on each value is prefixed with " , ". A zero or null value is omitted
                ' completely, so the position of a column in the line can change from row to row.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MRP").Value) And TmpMRP = True Then
                    If DatabaseHandles.Recordset2.Fields("MRP").Value <> 0 Then tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("MRP").Value, 2)
                End If
                ' The sale-price block prints when the B62 switch is on. Itempcount1 (V26) sets
                ' how many prices are shown: 1 gives SalePrice1 only, and 3 gives all three. Any
                ' other count shows none.
                If TmpPara_Pack2 = True Then
                    If Itempcount1 = 1 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                        End If
                    ElseIf Itempcount1 = 2 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                        End If
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice2").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice2").Value <> 0 Then tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("SalePrice2").Value, 2)
                        End If
                    ElseIf Itempcount1 = 3 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                        End If
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice2").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice2").Value <> 0 Then tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("SalePrice2").Value, 2)
                        End If
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice3").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice3").Value <> 0 Then tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("SalePrice3").Value, 2)
                        End If
                    End If
                End If
                ' MainQty is always considered. It is skipped only when it is null or zero.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MainQty").Value) Then
                    If DatabaseHandles.Recordset2.Fields("MainQty").Value <> 0 Then
                        ' For vchtype 9, 11, 12 or 26 the quantity is negated before formatting. A
                        ' stored MainQty of 5 on a type-12 row is therefore passed as -5. The same
                        ' four-type test is repeated for AltQty, SubQty and V3.
                        If (DatabaseHandles.Recordset2.Fields("vchtype").Value = 9) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 12) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 26) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 11) Then
                            tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1, 2)
                        Else
                            tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value, 2)
                        End If
                    End If
                End If
                ' AltQty and SubQty each need their own configuration flag (b57/b58) as well as a
                ' non-null, non-zero value.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AltQty").Value) And TmpAltQty = True Then
                    If DatabaseHandles.Recordset2.Fields("AltQty").Value <> 0 Then
                        If (DatabaseHandles.Recordset2.Fields("vchtype").Value = 9) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 12) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 26) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 11) Then
                            tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1, 2)
                        Else
                            tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value, 2)
                        End If
                    End If
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SubQty").Value) And TmpSubQty = True Then
                    If DatabaseHandles.Recordset2.Fields("SubQty").Value <> 0 Then
                        If (DatabaseHandles.Recordset2.Fields("vchtype").Value = 9) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 12) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 26) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 11) Then
                            tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1, 2)
                        Else
                            tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value, 2)
                        End If
                    End If
                End If
                ' When the B61 switch is on, V4 is printed exactly as stored and V3 gets the same
                ' sign flip for the four voucher types. V4 is never negated.
                If TmpPara_Pack1 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("V4").Value) Then
                        If DatabaseHandles.Recordset2.Fields("V4").Value <> 0 Then tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("V4").Value, 2)
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("V3").Value) Then
                        If DatabaseHandles.Recordset2.Fields("V3").Value <> 0 Then
                            If (DatabaseHandles.Recordset2.Fields("vchtype").Value = 9) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 12) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 26) Or (DatabaseHandles.Recordset2.Fields("vchtype").Value = 11) Then
                                tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("V3").Value * -1, 2)
                            Else
                                tmpVal = tmpVal & " , " & NumberToWords.NumberFormat(DatabaseHandles.Recordset2.Fields("V3").Value, 2)
                            End If
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' This flushes the last row's text, which the loop never writes itself. If there were no
        ' detail rows, or every row produced blank text, the result is an empty string.
        If Len(Trim(tmpVal)) > 0 Then
            tmpPrintSettings = tmpPrintSettings & "{SET_LEFT,*}{TEXT," & tmpVal & ",80,L}" & vbCrLf
        End If
        ' The result has one "{SET_LEFT,*}{TEXT,…,80,L}" command per non-blank row, in recordset
        ' order, and each command ends with CRLF. Commas inside the values are not escaped, so the
        ' joined " , " separators appear inside the TEXT argument as they stand.
        Return tmpPrintSettings
    End Function

End Class
