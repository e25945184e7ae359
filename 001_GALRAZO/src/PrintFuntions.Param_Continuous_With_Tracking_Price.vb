' Builds printer layout text for one voucher item, with one "{SET_LEFT,*}{TEXT,...,80,L}" line for
' each of its itemparameterdetails rows. It first reads display settings from Configuration2 rows.
' These give the parameter count, the sale price count, the alt and sub quantity flags, the MRP,
' price and tracking flags, and whether the tracking ID is shown. The item's parent group may then
' replace the parameter count. Every query reuses DatabaseHandles.Recordset2 on Connection2, so
' each setting is copied into a local before the next query closes and reopens that recordset.
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class PrintFuntions

    ''' <summary>
    ''' TMPVCHCODE and TMPSRNO pick the detail rows by vchcode and itemsrno. The result is an empty
    ''' string when no row matches or every row builds only blank text.
    ''' </summary>
    Function Param_Continuous_With_Tracking_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Each flag starts False and both counts start 0. If a configuration row is missing, its
        ' sections are simply left out, and a count of 0 adds no parameter or price columns.
        Dim Tracking_Show, MRP_Show, Price_Show, S_Alt, S_Sub, Paravisible As Boolean
        Dim ParaNo As Integer, PriceNo As Integer
        Param_Continuous_With_Tracking_Price = ""
        Dim STR As String
        ' Reads the first settings row. V26 is the number of sale prices to print, V25 is the
        ' default parameter count, b57 enables AltQty and b58 enables SubQty.
        STR = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        Dim TmpRs As New ADODB.Recordset
        ' An ADODB recordset that is still open cannot be opened again. So the shared recordset is
        ' closed first whenever its State is 1 (open).
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' A keyset cursor reports a real RecordCount, so the greater-than-zero test below shows
        ' whether a settings row exists. Only the first row is read.
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            PriceNo = DatabaseHandles.Recordset2.Fields("V26").Value
            ParaNo = DatabaseHandles.Recordset2.Fields("V25").Value
            S_Alt = DatabaseHandles.Recordset2.Fields("b57").Value
            S_Sub = DatabaseHandles.Recordset2.Fields("b58").Value

        End If
        ' Second settings row. B63 enables MRP, B61 enables the V4 and V3 tracking values, and B62
        ' enables the sale prices.
        STR = "Select B61,B62,B63,b69,B72 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            MRP_Show = DatabaseHandles.Recordset2.Fields("B63").Value
            Tracking_Show = DatabaseHandles.Recordset2.Fields("B61").Value
            Price_Show = DatabaseHandles.Recordset2.Fields("B62").Value
        End If
        ' B9 decides whether each printed line starts with the row's TrackingID.
        STR = "Select B9 FROM Configuration2 where masterCode = 6 and MasterType = 3"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Paravisible = DatabaseHandles.Recordset2.Fields("B9").Value
        End If
        ' Finds the parent groups of the items on this voucher item, together with the first
        ' NumberOfParameter configured for each group in ParameterConfig. Both ids are Longs
        ' joined into the SQL, so only digits reach the query text.
        STR = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first returned group is checked. When its V11 is 1 and pno is not null, pno
            ' replaces the parameter count from V25; otherwise the V25 value stays.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then ParaNo = DatabaseHandles.Recordset2.Fields("pno").Value
            End If
        End If
        Dim STR2 As String
        ' These are the per-row values that can appear on a line. vchtype is read only to decide
        ' the sign of the quantities and of V3.
        STR2 = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        STR2 = STR2 & "AltQty,SubQty,V4,V3,TrackingID,vchtype from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR2, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' ParaV holds the text built for the previous row. The loop writes that text out at the
        ' start of the next pass, and the last row is written after the loop ends.
        Dim ParaV As String = ""
        Param_Continuous_With_Tracking_Price = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While DatabaseHandles.Recordset2.EOF = False
                ' A row whose text is empty or only spaces produces no output line. It adds no
                ' extra blank line.
                If Len(Trim(ParaV)) > 0 Then
                    Param_Continuous_With_Tracking_Price = Param_Continuous_With_Tracking_Price & "{SET_LEFT,*}{TEXT," & ParaV & ",80,L}" & vbCrLf
                End If
                ParaV = ""
                ' The tracking ID goes first, followed by " , ". For example, TrackingID T1 with
                ' B9 set starts the text as "T1 , ".
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackingID").Value) And Paravisible = True Then
                    ParaV = ParaV & DatabaseHandles.Recordset2.Fields("TrackingID").Value & " , "
                End If

                ' ParaNo values 1 to 5 take that many Para columns, from Para1 upward. Any other
                ' value, such as 0 or 6, adds none. Each column is converted by
                ' MasterParameterCode2Name. Every column but the last adds a trailing " , ", so a
                ' null last column leaves the previous separator at the end. Example: ParaNo 2,
                ' lookups giving Red and XL, and tracking ID T1 gives "T1 , Red , XL".
                If ParaNo = 1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If
                ElseIf ParaNo = 2 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If
                ElseIf ParaNo = 3 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If
                ElseIf ParaNo = 4 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If
                ElseIf ParaNo = 5 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value) & " , "
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then
                        ParaV = ParaV & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If
                End If
                ' MRP is added only when B63 is set and the value is neither null nor zero. The
                ' zero test sits in its own nested If, so a DBNull value is never compared with 0.
                ' Amounts go through NumberToWords.FormatAmount2 with 2 as its second argument.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MRP").Value) And MRP_Show = True Then
                    If DatabaseHandles.Recordset2.Fields("MRP").Value <> 0 Then
                        ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("MRP").Value, 2)
                    End If
                End If

                ' PriceNo 1 to 3 prints SalePrice1 up to SalePriceN in order. Any other PriceNo
                ' prints no prices. Each price is skipped when it is null or zero.
                If Price_Show = True Then
                    If PriceNo = 1 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then
                                ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                    ElseIf PriceNo = 2 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then
                                ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice2").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice2").Value <> 0 Then
                                ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("SalePrice2").Value, 2)
                            End If
                        End If
                    ElseIf PriceNo = 3 Then
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then
                                ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice2").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice2").Value <> 0 Then
                                ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("SalePrice2").Value, 2)
                            End If
                        End If
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice3").Value) Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice3").Value <> 0 Then
                                ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("SalePrice3").Value, 2)
                            End If
                        End If
                    End If
                End If

                ' MainQty has no display flag: it is printed whenever it is not null and not zero.
                ' For vchtype 9, 11, 12 or 26 the sign is flipped, so a stored -5 is passed as 5.
                ' Other types pass the stored value unchanged.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MainQty").Value) Then
                    If DatabaseHandles.Recordset2.Fields("MainQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("MainQty").Value * (-1), 2)
                        Else
                            ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("MainQty").Value, 2)
                        End If
                    End If
                End If
                ' AltQty follows the same null, zero and sign rules as MainQty, but only when b57
                ' is set.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AltQty").Value) And S_Alt = True Then
                    If DatabaseHandles.Recordset2.Fields("AltQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("AltQty").Value * (-1), 2)
                        Else
                            ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("AltQty").Value, 2)
                        End If
                    End If
                End If
                ' SubQty follows the same null, zero and sign rules as MainQty, but only when b58
                ' is set.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SubQty").Value) And S_Sub = True Then
                    If DatabaseHandles.Recordset2.Fields("SubQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("SubQty").Value * (-1), 2)
                        Else
                            ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("SubQty").Value, 2)
                        End If
                    End If
                End If
                ' With B61 set, V4 is added as stored. V3 is added with the same vchtype sign flip
                ' as the quantities. Each is skipped when it is null or zero.
                If Tracking_Show = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("V4").Value) Then
                        If DatabaseHandles.Recordset2.Fields("V4").Value <> 0 Then
                            ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("V4").Value, 2)
                        End If
                    End If
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("V3").Value) Then
                        If DatabaseHandles.Recordset2.Fields("V3").Value <> 0 Then
                            If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                                ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("V3").Value * (-1), 2)
                            Else
                                ParaV = ParaV & " , " & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("V3").Value, 2)
                            End If
                        End If
                    End If
                End If
                ' Moving to the next row ends the loop at EOF. The text just built stays in ParaV
                ' until the next pass or the final step below writes it out.
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Writes the last row's text, which the loop built but did not output. Without this step
        ' the final detail row would be lost.
        If Len(Trim(ParaV)) > 0 Then
            Param_Continuous_With_Tracking_Price = Param_Continuous_With_Tracking_Price & "{SET_LEFT,*}{TEXT," & ParaV & ",80,L}" & vbCrLf
        End If

    End Function


End Class
