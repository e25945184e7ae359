' Turns the parameter-detail rows stored for one voucher item into print-layout text, one
' "{SET_LEFT,*}{TEXT,...,80,L}" line per row. Configuration2 rows supply the tracking method, the
' alternate and sub unit switches, and the tracking-ID switch. The item's parent group can
' override the parameter count. All queries share DatabaseHandles.Recordset2, so each step closes
' it before reopening, and the last query's result is left open when the function returns.
Imports ADODB
Partial Public Class PrintFuntions
    ''' <summary>
    ''' TMPVCHCODE and TMPSRNO select the rows by vchcode and itemsrno, and are concatenated into
    ''' the SQL as numbers. Returns an empty string when no row yields text.
    ''' </summary>
    Public Function Param_Continuous_With_Tracking(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Track As Boolean, Altunit As Boolean, SubUnit As Boolean
        Dim TrackMethod As Integer
        Dim TMPPARAM As String
        Dim Strsql, Strsql1 As String
        Dim Rcd2 As New ADODB.Recordset
        Param_Continuous_With_Tracking = ""
        ' If this row is missing, TrackMethod stays 0, and Altunit and SubUnit stay False, so only
        ' tracking IDs and main quantities can be printed.
        Strsql1 = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' State 1 means open, and Open fails on a recordset that is already open.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Strsql1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TrackMethod = CInt(DatabaseHandles.Recordset2.Fields("V25").Value)
            Altunit = CBool(DatabaseHandles.Recordset2.Fields("b57").Value)
            SubUnit = CBool(DatabaseHandles.Recordset2.Fields("b58").Value)
        End If
        ' Track, read from B9 here, decides whether each row starts with its TrackingID.
        Strsql1 = "Select B9 FROM Configuration2 where masterCode = 6 and MasterType = 3"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Strsql1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Track = CBool(DatabaseHandles.Recordset2.Fields("B9").Value)
        End If
        ' Finds the parent groups of the items in these detail rows, together with the first
        ' NumberOfParameter configured for each group.
        Strsql1 = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Strsql1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first parent-group row is checked. If its V11 is 1 and pno is not null, pno
            ' replaces the configured TrackMethod, for example a group with pno 3 prints Para1 to
            ' Para3 even when V25 holds 2.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then TrackMethod = CInt(DatabaseHandles.Recordset2.Fields("pno").Value)
            End If
        End If
        Strsql = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        Strsql = Strsql & "AltQty,SubQty,V4,V3,TrackingID,vchtype from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Strsql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPPARAM = ""
        Param_Continuous_With_Tracking = ""
        ' The loop defers output. Each pass first writes the text built for the previous row, then
        ' builds the current row's text. The flush after the loop writes the last row.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Rows whose text is blank or only spaces are skipped rather than printed as empty
                ' lines.
                If Len(Trim(TMPPARAM)) > 0 Then Param_Continuous_With_Tracking = Param_Continuous_With_Tracking & "{SET_LEFT,*}" & "{TEXT," & TMPPARAM & ",80,L}" & Chr(13) & Chr(10)
                TMPPARAM = ""
                ' The ID is followed by " , ", so it becomes the first field ahead of the
                ' parameter names.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackingID").Value) And Track = True Then TMPPARAM = TMPPARAM & DatabaseHandles.Recordset2.Fields("TrackingID").Value & " , "
                ' TrackMethod is the number of parameter columns printed, Para1 through ParaN,
                ' each mapped to a name by MasterParameterCode2Name and separated by " , ". Any
                ' value outside 1 to 5 prints no parameters. Null columns are left out together
                ' with their separator.
                If TrackMethod = 1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                ElseIf TrackMethod = 2 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                ElseIf TrackMethod = 3 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                ElseIf TrackMethod = 4 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                ElseIf TrackMethod = 5 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value) & " , "
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then TMPPARAM = TMPPARAM & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                End If
                ' A null or zero quantity adds nothing. Any other quantity is appended after " ,
                ' ", rounded to two decimals by NumberToWords.FormatDecimal.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MainQty").Value) Then
                    If DatabaseHandles.Recordset2.Fields("MainQty").Value <> 0 Then
                        ' Voucher types 9, 12, 26 and 11 have their quantity sign flipped before
                        ' printing. For example, a stored MainQty of -5 on type 9 prints as 5 to
                        ' two places, and the same value on another type keeps its minus sign. The
                        ' same test is repeated for AltQty and SubQty.
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            TMPPARAM = TMPPARAM & " , " & NumberToWords.FormatDecimal(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1, 2)
                        Else
                            TMPPARAM = TMPPARAM & " , " & NumberToWords.FormatDecimal(DatabaseHandles.Recordset2.Fields("MainQty").Value, 2)
                        End If
                    End If
                End If
                ' The alternate quantity is printed only when the b57 switch is on, and follows
                ' the same null, zero and sign rules as the main quantity.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AltQty").Value) And Altunit = True Then
                    If DatabaseHandles.Recordset2.Fields("AltQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            TMPPARAM = TMPPARAM & " , " & NumberToWords.FormatDecimal(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1, 2)
                        Else
                            TMPPARAM = TMPPARAM & " , " & NumberToWords.FormatDecimal(DatabaseHandles.Recordset2.Fields("AltQty").Value, 2)
                        End If
                    End If
                End If
                ' The sub quantity depends on the b58 switch in the same way. For a row with
                ' TrackMethod 2, names A and B, and MainQty 5 on a type not in the list, the text
                ' so far is "A , B , " followed by 5 at two decimals.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SubQty").Value) And SubUnit = True Then
                    If DatabaseHandles.Recordset2.Fields("SubQty").Value <> 0 Then
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            TMPPARAM = TMPPARAM & " , " & NumberToWords.FormatDecimal(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1, 2)
                        Else
                            TMPPARAM = TMPPARAM & " , " & NumberToWords.FormatDecimal(DatabaseHandles.Recordset2.Fields("SubQty").Value, 2)
                        End If
                    End If
                End If
                ' Moving on before the next pass is what lets the top of the loop flush this row's
                ' text.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Writes the text of the final row, which the loop never flushes because its flush only
        ' happens when a following row is read.
        If Len(Trim(TMPPARAM)) > 0 Then Param_Continuous_With_Tracking = Param_Continuous_With_Tracking & "{SET_LEFT,*}" & "{TEXT," & TMPPARAM & ",80,L}" & Chr(13) & Chr(10)
        Exit Function
    End Function
End Class
