' Builds printer-command text that lists the parameter detail rows of one voucher item line, one
' "{SET_LEFT,*}{TEXT,...,80,L}" line per row that has text. Configuration flags come first from
' two Configuration2 rows. The parent item group of the line's items may then override the
' parameter count and the BCN/batch switch. Only after that are the itemparameterdetails rows
' walked. All four queries reuse the shared DatabaseHandles.Recordset2 on Connection2 and close it
' before each reopen, so a caller holding that recordset loses its position, and each row's text
' waits in PBarCde until the next row starts or the loop ends.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' TMPVCHCODE and TMPSRNO select the voucher and the item serial number within it, and both are
    ''' placed straight into the SQL text. The function returns an empty string when no detail row
    ''' yields any text.
    ''' </summary>
    Function Param_Continuous_With_UBC(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim strSql As String
        Dim strSql2 As String
        Dim M28 As Integer
        Dim B57, B69, B58 As Boolean
        Dim PBarCde As String, VB2 As Integer
        Dim iceum As Integer
        Dim datateam As ADODB.Recordset
        Dim strCon As String
        strCon = ""
        ' Row 6/6 supplies the parameter count (V25), the AltQty and SubQty switches (b57, b58)
        ' and v50, which later chooses BCN when 0 or BatchNo when 1. If the row is missing these
        ' keep their defaults of 0 and False, so no parameters or alternate quantities print.
        strSql = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        datateam = New ADODB.Recordset
        ' Reopening an ADO recordset that is still open raises an error, so the shared recordset
        ' is closed only when State is 1 (open).
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            iceum = DatabaseHandles.Recordset2.Fields("V26").Value
            VB2 = DatabaseHandles.Recordset2.Fields("V25").Value
            B57 = DatabaseHandles.Recordset2.Fields("b57").Value
            B58 = DatabaseHandles.Recordset2.Fields("b58").Value
            M28 = DatabaseHandles.Recordset2.Fields("v50").Value
        End If

        ' Only b69 is used from row 6/5; it decides whether BCN or BatchNo prints at all.
        strSql = "Select B61,B62,B63,b69,B72 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            B69 = DatabaseHandles.Recordset2.Fields("b69").Value
        End If

        ' Finds the parent groups of the items on this voucher line, with the first
        ' NumberOfParameter configured for each group as pno. Only the first returned row is read,
        ' so if the items belong to different groups the result depends on row order.
        strSql = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno" & _
                " from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A group with V11 = 1 and a non-null pno replaces the global count from V25. B7 then
            ' replaces the b69 switch whenever a group row exists, even when V11 is not 1.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then VB2 = DatabaseHandles.Recordset2.Fields("pno").Value
            B69 = DatabaseHandles.Recordset2.Fields("B7").Value
        End If

        strSql2 = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        strSql2 = strSql2 & "AltQty,SubQty,V4,V3,TrackingID,vchtype from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strSql2, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        PBarCde = ""
        strCon = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False

                ' Flushes the previous row's text before this row's text is built. Rows whose text
                ' is blank after trimming are dropped rather than printed as empty lines.
                If Len(Trim(PBarCde)) > 0 Then
                    strCon = strCon & "{SET_LEFT,*}{TEXT," & PBarCde & ",80,L}" & vbCrLf
                End If

                PBarCde = ""
                ' With B69 set, M28 = 0 prints BCN and M28 = 1 prints BatchNo, and any other M28
                ' prints neither. Either value is followed by " , " before the parameters.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("BCN").Value) And B69 = True And M28 = 0 Then
                    PBarCde = PBarCde & "" & DatabaseHandles.Recordset2.Fields("BCN").Value & " , "
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("BatchNo").Value) And B69 = True And M28 = 1 Then
                    PBarCde = PBarCde & DatabaseHandles.Recordset2.Fields("BatchNo").Value & " , "
                End If

                ' VB2 sets how many of Para1..Para5 print, each mapped to a name by
                ' MasterParameterCode2Name and joined by " , ". Values outside 1 to 5 print no
                ' parameters. A null earlier parameter simply drops out, but a null last one
                ' leaves the preceding separator trailing, e.g. VB2 = 2 with Para2 null gives
                ' "name1 , ".
                If VB2 = 1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If
                ElseIf VB2 = 2 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If
                ElseIf VB2 = 3 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If
                ElseIf VB2 = 4 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If
                ElseIf VB2 = 5 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value) + " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then
                        PBarCde = PBarCde & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If
                End If

                ' Null or zero quantities are skipped. For vchtype 9, 12, 26 or 11 the sign is
                ' flipped before formatting, so a stored MainQty of -5 reaches FormatAmount as 5.
                ' Each quantity is prefixed with " , " even when nothing precedes it, so a row
                ' holding only a quantity starts with the separator.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MainQty").Value) Then
                    If DatabaseHandles.Recordset2.Fields("MainQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            PBarCde = PBarCde & " , " & NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields("MainQty").Value * (-1)), 2)
                        Else
                            PBarCde = PBarCde & " , " & NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields("MainQty").Value), 2)
                        End If
                    End If
                End If

                ' AltQty follows the same null, zero and sign rules as MainQty, but it prints only
                ' when the b57 switch is on.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AltQty").Value) And B57 = True Then
                    If DatabaseHandles.Recordset2.Fields("AltQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            PBarCde = PBarCde & " , " & NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields("AltQty").Value * (-1)), 2)
                        Else
                            PBarCde = PBarCde & " , " & NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields("AltQty").Value), 2)
                        End If
                    End If
                End If

                ' SubQty is gated the same way by the b58 switch.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SubQty").Value) And B58 = True Then
                    If DatabaseHandles.Recordset2.Fields("SubQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            PBarCde = PBarCde & " , " & NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields("SubQty").Value * (-1)), 2)
                        Else
                            PBarCde = PBarCde & " , " & NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields("SubQty").Value), 2)
                        End If
                    End If
                End If

                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Writes the last row's text, which the loop itself never flushes.
        If Len(Trim(PBarCde)) > 0 Then
            strCon = strCon & "{SET_LEFT,*}{TEXT," & PBarCde & ",80,L}" & vbCrLf
        End If
        Param_Continuous_With_UBC = strCon
    End Function
End Class
