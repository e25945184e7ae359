' Builds printable text for the parameter rows saved against one voucher item, giving one
' `{SET_LEFT,*}{TEXT,...,80,L}` line for each row that yields any text. Two Configuration2 rows
' are read first to set flags and counts. A group-level parameter count may then override the
' configured count. The itemparameterdetails rows are walked, and each row's parameter names,
' prices, quantities and extra values are joined with " , ". Every query reuses the class-level
' Recordset2 on Connection2, closing it before each reopen and leaving it open on the last query
' when the function returns.
Imports DatabaseHandles
Partial Public Class PrintFuntions

    ''' <summary>
    ''' TMPVCHCODE and TMPSRNO pick the voucher and item serial whose parameter rows are printed. An
    ''' empty string is returned when no row produces text.
    ''' </summary>
    Function Param_Continuous_With_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Booleans start False, so if a configuration row is missing, every section it gates is
        ' left out of the output.
        Dim Header_Formating_reqd, Lable_reqd, Exsice_Lable_reqd, Sales_Tax_Found, Service_Tax_Found As Boolean
        Dim TMP_PARA_COUNT As Integer
        Dim TMPPARASTR As String
        ' Chooses how many sale price columns print. 1, 2 or 3 print SalePrice1 up to that column,
        ' and any other value prints none.
        Dim SaleRate As Integer
        Param_Continuous_With_Price = ""

        ' The MasterType 6 row supplies SaleRate (V26), the default parameter count (V25), the
        ' AltQty gate (b57) and the SubQty gate (b58).
        Dim TmpStr As String = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        Dim Rsdata As New ADODB.Recordset
        ' Recordset2 is shared, so it is closed first if it is still open from an earlier query
        ' (State 1 means open).
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no configuration row, TMP_PARA_COUNT stays 0, so no Para columns are printed later.
        If Recordset2.RecordCount > 0 Then
            SaleRate = Recordset2.Fields("V26").Value
            TMP_PARA_COUNT = Recordset2.Fields("V25").Value
            Header_Formating_reqd = Recordset2.Fields("b57").Value
            Sales_Tax_Found = Recordset2.Fields("b58").Value
        End If
        ' The MasterType 5 row supplies the MRP gate (B63), the V4/V3 gate (B61) and the sale
        ' price gate (B62).
        TmpStr = "Select B61,B62,B63,b69,B72 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            Lable_reqd = Recordset2.Fields("B63").Value
            Exsice_Lable_reqd = Recordset2.Fields("B61").Value
            Service_Tax_Found = Recordset2.Fields("B62").Value
        End If

        ' Finds the parent group of the items stored for this voucher item, along with that
        ' group's first NumberOfParameter from ParameterConfig. The Long arguments are
        ' concatenated into the SQL as numbers.
        TmpStr = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in " & _
                 "(select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ' Only the first returned group is checked. Its count replaces the configured count
            ' only when its V11 is 1 and pno is not null.
            If Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(Recordset2.Fields("pno").Value) Then TMP_PARA_COUNT = Recordset2.Fields("pno").Value
            End If
        End If

        ' Reads every detail row for the voucher item. The mu, au and su columns resolve the
        ' item's unit codes (v1, v4, v8) to names in master1.
        TmpStr = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty "
        TmpStr = TmpStr & ", (select m1.name from master1 as m1 where m1.code in (select v1 from master1 where code=itemparameterdetails.itemcode)) AS mu"
        TmpStr = TmpStr & ", (select m1.name from master1 as m1 where m1.code in (select v4 from master1 where code=itemparameterdetails.itemcode)) AS au"
        TmpStr = TmpStr & ", (select m1.name from master1 as m1 where m1.code in (select v8 from master1 where code=itemparameterdetails.itemcode)) AS su"
        TmpStr = TmpStr & ", AltQty,SubQty,V4,V3,TrackingID,vchtype from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' TMPPARASTR carries the text built for the previous row into the next loop pass.
        TMPPARASTR = ""
        Param_Continuous_With_Price = ""
        If Recordset2.RecordCount > 0 Then
            ' Output is deferred by one row: each pass first flushes the string built for the
            ' previous row, and the final row is flushed after the loop.
            Do While Not Recordset2.EOF()
                ' Trim and Len skip a row whose string stayed empty, so no blank TEXT line is
                ' emitted.
                If Len(Trim(TMPPARASTR)) > 0 Then
                    Param_Continuous_With_Price = Param_Continuous_With_Price & "{SET_LEFT,*}{TEXT," & (TMPPARASTR) & ",80,L}" & vbCrLf
                End If
                TMPPARASTR = ""
                ' TMP_PARA_COUNT picks how many Para columns print, and values outside 1 to 5
                ' print none. Every non-null column except the last is followed by " , ". For
                ' example, count 3 with Para1 "A", Para2 null and Para3 "B" gives "A , B".
                If TMP_PARA_COUNT = 1 Then
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para1").Value)
                ElseIf TMP_PARA_COUNT = 2 Then
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para2").Value)
                ElseIf TMP_PARA_COUNT = 3 Then
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para2").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para3").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para3").Value)
                ElseIf TMP_PARA_COUNT = 4 Then
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para2").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para3").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para3").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para4").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para4").Value)
                ElseIf TMP_PARA_COUNT = 5 Then
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para2").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para3").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para3").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para4").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para4").Value) & " , "
                    If Not IsDBNull(Recordset2.Fields("Para5").Value) Then TMPPARASTR = TMPPARASTR & MasterParameterCode2Name(Recordset2.Fields("Para5").Value)
                End If
                ' MRP is appended only when the B63 flag is set and the value is non-null and
                ' non-zero.
                If Not IsDBNull(Recordset2.Fields("MRP").Value) And Lable_reqd Then
                    ' Amounts are formatted through NumberToWords.FormatAmount with a second
                    ' argument of 2, the same call used for every number below.
                    If Recordset2.Fields("MRP").Value <> 0 Then TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("MRP").Value), 2)
                End If
                ' Sale prices print only under the B62 flag. The SaleRate branches are cumulative:
                ' 2 prints SalePrice1 then SalePrice2, and 3 adds SalePrice3. Null and zero prices
                ' are skipped.
                If Service_Tax_Found Then
                    If SaleRate = 1 Then
                        If Not IsDBNull(Recordset2.Fields("SalePrice1").Value) Then
                            If Recordset2.Fields("SalePrice1").Value <> 0 Then TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SalePrice1").Value), 2)
                        End If
                    ElseIf SaleRate = 2 Then
                        If Not IsDBNull(Recordset2.Fields("SalePrice1").Value) Then
                            If Recordset2.Fields("SalePrice1").Value <> 0 Then TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SalePrice1").Value), 2)
                        End If
                        If Not IsDBNull(Recordset2.Fields("SalePrice2").Value) Then
                            If Recordset2.Fields("SalePrice2").Value <> 0 Then TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SalePrice2").Value), 2)
                        End If
                    ElseIf SaleRate = 3 Then
                        If Not IsDBNull(Recordset2.Fields("SalePrice1").Value) Then
                            If Recordset2.Fields("SalePrice1").Value <> 0 Then TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SalePrice1").Value), 2)
                        End If
                        If Not IsDBNull(Recordset2.Fields("SalePrice2").Value) Then
                            If Recordset2.Fields("SalePrice2").Value <> 0 Then TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SalePrice2").Value), 2)
                        End If
                        If Not IsDBNull(Recordset2.Fields("SalePrice3").Value) Then
                            If Recordset2.Fields("SalePrice3").Value <> 0 Then TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SalePrice3").Value), 2)
                        End If
                    End If
                End If
                ' The main quantity is printed with the main unit name after a space. Zero or null
                ' prints nothing.
                If Not IsDBNull(Recordset2.Fields("MainQty").Value) Then
                    If Recordset2.Fields("MainQty").Value <> 0 Then
                        ' For vchtype 9, 11, 12 or 26 the stored quantity is negated before
                        ' formatting, so a stored -4 is formatted as 4. Other voucher types print
                        ' the stored sign.
                        If Recordset2.Fields("vchtype").Value = 9 Or Recordset2.Fields("vchtype").Value = 12 Or Recordset2.Fields("vchtype").Value = 26 Or Recordset2.Fields("vchtype").Value = 11 Then
                            TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("MainQty").Value * -1), 2) & " " & Recordset2.Fields("mu").Value
                        Else
                            TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("MainQty").Value), 2) & " " & Recordset2.Fields("mu").Value
                        End If
                    End If
                End If

                ' The alternate quantity and its unit print only under the b57 flag, using the
                ' same non-zero test and vchtype sign rule as the main quantity.
                If Not IsDBNull(Recordset2.Fields("AltQty").Value) And Header_Formating_reqd Then
                    If Recordset2.Fields("AltQty").Value <> 0 Then
                        If Recordset2.Fields("vchtype").Value = 9 Or Recordset2.Fields("vchtype").Value = 12 Or Recordset2.Fields("vchtype").Value = 26 Or Recordset2.Fields("vchtype").Value = 11 Then
                            TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("AltQty").Value * -1), 2) & " " & Recordset2.Fields("au").Value
                        Else
                            TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("AltQty").Value), 2) & " " & Recordset2.Fields("au").Value
                        End If
                    End If
                End If
                ' The sub quantity and its unit print only under the b58 flag, again with the
                ' vchtype sign rule.
                If Not IsDBNull(Recordset2.Fields("SubQty").Value) And Sales_Tax_Found Then
                    If Recordset2.Fields("SubQty").Value <> 0 Then
                        If Recordset2.Fields("vchtype").Value = 9 Or Recordset2.Fields("vchtype").Value = 12 Or Recordset2.Fields("vchtype").Value = 26 Or Recordset2.Fields("vchtype").Value = 11 Then
                            TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SubQty").Value * -1), 2) & " " & Recordset2.Fields("su").Value
                        Else
                            TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SubQty").Value), 2) & " " & Recordset2.Fields("su").Value
                        End If
                    End If
                End If

                ' The B61 flag gates two trailing values. V4 prints as stored when non-zero, while
                ' V3 follows the same vchtype sign flip as the quantities.
                If Exsice_Lable_reqd Then
                    If Not IsDBNull(Recordset2.Fields("V4").Value) Then
                        If Recordset2.Fields("V4").Value <> 0 Then TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("V4").Value), 2)
                    End If
                    If Not IsDBNull(Recordset2.Fields("V3").Value) Then
                        If Recordset2.Fields("V3").Value <> 0 Then
                            If Recordset2.Fields("vchtype").Value = 9 Or Recordset2.Fields("vchtype").Value = 12 Or Recordset2.Fields("vchtype").Value = 26 Or Recordset2.Fields("vchtype").Value = 11 Then
                                TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("V3").Value * -1), 2)
                            Else
                                TMPPARASTR = TMPPARASTR & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("V3").Value), 2)
                            End If
                        End If
                    End If
                End If
                ' Advancing here lets the next pass flush the string just built before starting a
                ' new one.
                Recordset2.MoveNext()
            Loop
        End If

        ' Flushes the last row's string, which the loop itself never emits. With a single detail
        ' row, this is the only line produced.
        If Len(Trim(TMPPARASTR)) > 0 Then
            Param_Continuous_With_Price = Param_Continuous_With_Price & "{SET_LEFT,*}{TEXT," & (TMPPARASTR) & ",80,L}" & vbCrLf
        End If

    End Function

End Class
