' Builds printer layout text that lists each parameter row stored for one voucher item, one output
' line per row. Two Configuration2 rows supply display switches, the item's parent group can
' override the parameter count and the quantity switch, and then each itemparameterdetails row is
' turned into a comma-separated string. That string can hold the barcode or batch number,
' parameter names, MRP, sale prices, quantities and the V4/V3 values. Each non-blank string is
' wrapped in a {SET_LEFT,*}{TEXT,...,80,L} directive ending in CRLF. Every query reuses
' DatabaseHandles.Recordset2, so each one closes it before reopening and replaces the previous
' result.
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Security.Principal

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the concatenated directives for the item at TMPSRNO in voucher TMPVCHCODE, or an
    ''' empty string when no detail rows exist or every row yields blank text. Both arguments are
    ''' placed into the SQL text as numeric literals.
    ''' </summary>
    Function Param_Continuous_With_UBC_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MDAC As Integer, MSHOWPRICE As Boolean, msql As String
        Dim MENABLEBATCH As Boolean, MNOOFPARA As Integer, MSHWPARA As Boolean
        Dim MSHWQTY As Boolean, MSHWALTQTY As Boolean, MSHOWSUBQTY As Boolean, TRACKWISE As Integer
        Dim MSHWSPNAME As Boolean, MSHWCOMPANY As Boolean
        Dim MPARACOUNT As Integer, PRINTSTRING As String, FIELDSTRING As String, STRVAL As String
        Dim RSITM As New ADODB.Recordset
        Dim GTYPE As Integer, GVAL As Integer
        Param_Continuous_With_UBC_Price = ""
        ' The MasterType 6 row sets GVAL from V26 (how many sale prices), GTYPE from V25 (how many
        ' parameters), the alternate and sub quantity switches from b57 and b58, and MDAC from v50
        ' (barcode versus batch number). If no row is found, these stay at 0 or False, so no
        ' parameters or sale prices print and MDAC 0 allows only the barcode.
        MSQL = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 "
        MSQL = MSQL & "and MasterType = 6"
        ' State 1 is ADO's open state, and opening a recordset that is already open raises an
        ' error, so the shared recordset is closed before each reuse.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' A keyset cursor is used so RecordCount reports the real row count that the following
        ' check depends on.
        DatabaseHandles.Recordset2.Open(MSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            GVAL = DatabaseHandles.Recordset2.Fields("V26").Value
            GTYPE = DatabaseHandles.Recordset2.Fields("V25").Value
            MSHWALTQTY = DatabaseHandles.Recordset2.Fields("b57").Value
            MSHOWSUBQTY = DatabaseHandles.Recordset2.Fields("b58").Value
            MDAC = DatabaseHandles.Recordset2.Fields("v50").Value
        End If

        ' The MasterType 5 row sets MSHOWPRICE (B63) for MRP, MSHWSPNAME (B61) for the V4/V3
        ' values, MSHWCOMPANY (B62) for sale prices, and MSHWQTY (b69), which gates the barcode or
        ' batch number.
        MSQL = "Select B61,B62,B63,b69,B72 FROM Configuration2 where masterCode = 6 "
        MSQL = MSQL & "and MasterType = 5"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(MSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            MSHOWPRICE = DatabaseHandles.Recordset2.Fields("B63").Value
            MSHWSPNAME = DatabaseHandles.Recordset2.Fields("B61").Value
            MSHWCOMPANY = DatabaseHandles.Recordset2.Fields("B62").Value
            MSHWQTY = DatabaseHandles.Recordset2.Fields("b69").Value
        End If

        ' Finds the parent group of the items on this voucher line, with pno taken from the first
        ' ParameterConfig row for that group. Only the first returned group row is read below.
        MSQL = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno " & _
        "from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode " & _
        "from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(MSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' When the group has V11 = 1 and a NumberOfParameter, that value replaces the global
            ' count. For example, V25 = 2 with group pno = 4 prints four parameters. B7 on the
            ' next line always replaces the b69 switch whenever a group row exists.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then GTYPE = DatabaseHandles.Recordset2.Fields("pno").Value
            MSHWQTY = DatabaseHandles.Recordset2.Fields("B7").Value
        End If

        ' One query returns every detail row for the voucher line. The loop reads the rows in
        ' order until EOF.
        STRVAL = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        STRVAL = STRVAL & "AltQty,SubQty,V4,V3,TrackingID,vchtype from itemparameterdetails where vchcode=" & TMPVCHCODE & " "
        STRVAL = STRVAL & "and itemsrno=" & TMPSRNO & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STRVAL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PRINTSTRING = ""
        FIELDSTRING = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False
                ' A row's text is only flushed when the next row starts, so the final row needs
                ' the separate flush after the loop. Text that is empty or only spaces adds no
                ' line.
                If Len(Trim(PRINTSTRING)) > 0 Then
                    FIELDSTRING = FIELDSTRING & "{SET_LEFT,*}{TEXT," & PRINTSTRING & ",80,L}" & vbCrLf
                End If
                ' Resets the buffer for the current row. Nothing carries over from the previous
                ' row except through FIELDSTRING.
                PRINTSTRING = ""
                ' With the quantity switch on, MDAC 0 selects the BCN column and MDAC 1 selects
                ' BatchNo. Any other MDAC value prints neither. Whichever prints is followed by "
                ' , ".
                If IsDBNull(DatabaseHandles.Recordset2.Fields("BCN").Value) = False And MSHWQTY = True And MDAC = 0 Then
                    PRINTSTRING = PRINTSTRING & "" & DatabaseHandles.Recordset2.Fields("BCN").Value & " , "
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("BatchNo").Value) = False And MSHWQTY = True And MDAC = 1 Then
                    PRINTSTRING = PRINTSTRING & DatabaseHandles.Recordset2.Fields("BatchNo").Value & " , "
                End If
                ' GTYPE decides how many of Para1 to Para5 print, in order. A value outside 1 to 5
                ' prints none. Each code is passed through MasterParameterCode2Name. Every
                ' parameter except the last is followed by " , ", so a null last parameter leaves
                ' a trailing separator. With GTYPE 2, Para1 = Red and Para2 null, the next field
                ' then produces "Red ,  , " followed by the value.
                If GTYPE = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If

                ElseIf GTYPE = 2 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If

                ElseIf GTYPE = 3 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If

                ElseIf GTYPE = 4 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If

                ElseIf GTYPE = 5 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = False Then
                        PRINTSTRING = PRINTSTRING & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If
                End If
                ' MRP is added only when the price switch is on and the value is non-zero. Each
                ' field from here on is prefixed with " , ", so a row with no barcode or
                ' parameters starts with a separator.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("MRP").Value) = False And MSHOWPRICE = True Then
                    If DatabaseHandles.Recordset2.Fields("MRP").Value <> 0 Then
                        PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("MRP").Value, 2)
                    End If
                End If
                ' Sale prices print only when B62 is on. GVAL is cumulative: 1 prints SalePrice1,
                ' 2 adds SalePrice2, 3 adds SalePrice3, and other values print none. Null or zero
                ' prices are skipped individually.
                If MSHWCOMPANY = True Then
                    If GVAL = 1 Then
                        If IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) = False Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then
                                PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                    ElseIf GVAL = 2 Then
                        If IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) = False Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then
                                PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                        If IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice2").Value) = False Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice2").Value <> 0 Then
                                PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("SalePrice2").Value, 2)
                            End If
                        End If
                    ElseIf GVAL = 3 Then
                        If IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice1").Value) = False Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice1").Value <> 0 Then
                                PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                        If IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice2").Value) = False Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice2").Value <> 0 Then
                                PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("SalePrice2").Value, 2)
                            End If
                        End If
                        If IsDBNull(DatabaseHandles.Recordset2.Fields("SalePrice3").Value) = False Then
                            If DatabaseHandles.Recordset2.Fields("SalePrice3").Value <> 0 Then
                                PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("SalePrice3").Value, 2)
                            End If
                        End If
                    End If
                End If
                ' MainQty has no switch and prints whenever it is non-null and non-zero. For
                ' vchtype 9, 11, 12 or 26 its sign is flipped before formatting, so a stored -5 is
                ' passed to FormatAmount as 5.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("MainQty").Value) = False Then
                    If DatabaseHandles.Recordset2.Fields("MainQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1, 2)
                        Else
                            PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("MainQty").Value, 2)
                        End If
                    End If
                End If
                ' AltQty follows the same null, zero and sign rules as MainQty, but only when the
                ' b57 switch is on.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("AltQty").Value) = False And MSHWALTQTY = True Then
                    If DatabaseHandles.Recordset2.Fields("AltQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1, 2)
                        Else
                            PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("AltQty").Value, 2)
                        End If
                    End If
                End If
                ' SubQty likewise prints only when the b58 switch is on, with the same sign flip
                ' for the four voucher types.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("SubQty").Value) = False And MSHOWSUBQTY = True Then
                    If DatabaseHandles.Recordset2.Fields("SubQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1, 2)
                        Else
                            PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("SubQty").Value, 2)
                        End If
                    End If
                End If
                ' The B61 switch gates both V4 and V3. Each prints only when it is non-null and
                ' non-zero.
                If MSHWSPNAME = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("V4").Value) = False Then
                        ' V4 is formatted as stored, with no sign change for any voucher type.
                        If DatabaseHandles.Recordset2.Fields("V4").Value <> 0 Then
                            PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("V4").Value, 2)
                        End If
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("V3").Value) = False Then
                        If DatabaseHandles.Recordset2.Fields("V3").Value <> 0 Then
                            ' V3 alone of the two gets the sign flip for vchtype 9, 11, 12 or 26,
                            ' matching the quantity columns.
                            If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                                PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("V3").Value * -1, 2)
                            Else
                                PRINTSTRING = PRINTSTRING & " , " & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("V3").Value, 2)
                            End If
                        End If
                    End If
                End If
                ' Advancing here is what ends the loop at EOF. Without it the same row would be
                ' appended forever.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If

        ' Flushes the last row's text, which the in-loop check never reaches because it runs only
        ' when a following row starts.
        If Len(Trim(PRINTSTRING)) > 0 Then
            FIELDSTRING = FIELDSTRING & "{SET_LEFT,*}{TEXT," & PRINTSTRING & ",80,L}" & vbCrLf
        End If
        ' Recordset2 is left open on the detail rows, so the next caller that uses it must close
        ' it first, as this function does.
        Param_Continuous_With_UBC_Price = FIELDSTRING
    End Function
End Class
