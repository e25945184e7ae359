' Supplies single text values for printed QC, gate pass, job card, sales/purchase return and
' finished-goods layouts, each looked up by voucher code from VchQCItems_Parameter, Tran1,
' trackfinishgoods or master1, with some lookups also keyed by serial numbers. Every function
' follows the same path: build a SQL string from its numeric arguments, close the shared
' Recordset2 if it is open, reopen it on Connection2, and turn the first row's first field into a
' string, returning an empty string when no row comes back. Because all of them reuse Recordset2,
' each call replaces the previous result, so they must run one at a time. Coded columns are
' resolved to names by master1 subqueries inside the SQL.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Reads Para5 for one QC parameter row, chosen by voucher code, item serial and parameter
    ''' serial together. The stored value is passed through MasterParameterCode2Name before it is
    ''' returned, and a missing row or a null Para5 yields an empty string.
    ''' </summary>
    Function QC_Parameter_5(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        ' The function name doubles as the return variable. RetStr collects the result and is
        ' copied into it at the end, so any path that finds nothing leaves the initial empty
        ' string.
        QC_Parameter_5 = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select Para5 from VchQCItems_Parameter " & _
              " where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""
        ' State 1 is adStateOpen. Closing first is required because ADO refuses to Open a
        ' recordset that is already open. The recordset is left open afterward, and the next
        ' lookup closes it.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        QC_Parameter_5 = ""
        ' Only the current, first row is read. If several parameter rows share the three keys, the
        ' rest are ignored.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = MasterParameterCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
        QC_Parameter_5 = RetStr
    End Function

    ''' <summary>
    ''' Uses the same three-key lookup as QC_Parameter_5 but returns the BCN column without any
    ''' code-to-name conversion.
    ''' </summary>
    Function QcBarcodeNumber(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        QcBarcodeNumber = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select BCN from VchQCItems_Parameter " & _
              " where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        QcBarcodeNumber = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' BCN is returned exactly as stored, with no trimming or formatting.
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        QcBarcodeNumber = RetStr
    End Function

    ''' <summary>
    ''' Chooses the copy caption from the voucher's VchPrintNo counter. A value of 0 gives "Original
    ''' Invoice Copy", and any other value n gives "Duplicate copy n", so a stored 2 prints
    ''' "Duplicate copy 2". A null counter or a missing voucher gives an empty string.
    ''' </summary>
    Function Print_Sequence_No(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Print_Sequence_No = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select VchPrintNo from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Print_Sequence_No = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' The Else branch appends the same field value converted to text, so the number
                ' printed is the counter itself.
                If Recordset2.Fields(0).Value = 0 Then
                    RetStr = "Original Invoice Copy"
                Else
                    RetStr = "Duplicate copy " & Recordset2.Fields(0).Value
                End If
            End If
        End If
        Print_Sequence_No = RetStr
    End Function
    
    ''' <summary>
    ''' Returns Tran1.t1 for the voucher as text. The result is empty when the voucher is missing or
    ''' t1 is null.
    ''' </summary>
    Function GatePass_Party_DocNo(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        GatePass_Party_DocNo = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select t1 from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        GatePass_Party_DocNo = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        GatePass_Party_DocNo = RetStr

    End Function


    ''' <summary>
    ''' Formats StkUpdateDated as a two-digit day, a two-digit month and a four-digit year joined by
    ''' hyphens. A null date returns an empty string instead of formatted text.
    ''' </summary>
    Function GatePass_Party_Doc_Date(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        GatePass_Party_Doc_Date = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select StkUpdateDated from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        GatePass_Party_Doc_Date = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Format(Recordset2.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        GatePass_Party_Doc_Date = RetStr
    End Function

    ''' <summary>
    ''' The name is resolved inside the SQL. Tran1.v5 holds a master1 code, and the scalar subquery
    ''' returns that code's Name. When no master1 row matches, the subquery yields null, and the
    ''' IsDBNull check turns that into an empty string.
    ''' </summary>
    Function Job_Card_Item_Name(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_Item_Name = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select (select Name from master1 where code=tran1.v5) as iName from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_Item_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        Job_Card_Item_Name = RetStr
    End Function

    ''' <summary>
    ''' Follows the same pattern as Job_Card_Item_Name but resolves the master1 code stored in
    ''' Tran1.v2.
    ''' </summary>
    Function Job_Card_BOM_Name(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_BOM_Name = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select (select Name from master1 where code=tran1.v2) as BomName from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_BOM_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        Job_Card_BOM_Name = RetStr
    End Function

    ''' <summary>
    ''' Follows the same pattern again, resolving the master1 code held in Tran1.V3.
    ''' </summary>
    Function Job_Card_ProcessBOM_Name(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_ProcessBOM_Name = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select (select Name from master1 where code=tran1.V3) as PBomName from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_ProcessBOM_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        Job_Card_ProcessBOM_Name = RetStr
    End Function

    ''' <summary>
    ''' Returns Tran1.t3 as text with no formatting.
    ''' </summary>
    Function Job_Card_TrackingID(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_TrackingID = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select t3 from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_TrackingID = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        Job_Card_TrackingID = RetStr
    End Function

    ''' <summary>
    ''' Reads v10 and passes it through KPMainQtyFormat, so the printed quantity follows that
    ''' formatter's rules. The Alt and Sub variants below do the same with v17 and v22 and their own
    ''' formatters.
    ''' </summary>
    Function Job_Card_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_Main_Qty = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select v10 from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_Main_Qty = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = KPMainQtyFormat((Recordset2.Fields(0).Value))
            End If
        End If
        Job_Card_Main_Qty = RetStr
    End Function

    ''' <summary>
    ''' Reads v17 and formats it with KPAltQtyFormat. A null value or a missing voucher gives an
    ''' empty string.
    ''' </summary>
    Function Job_Card_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_Alt_Qty = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select v17 from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_Alt_Qty = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = KPAltQtyFormat((Recordset2.Fields(0).Value))
            End If
        End If
        Job_Card_Alt_Qty = RetStr
    End Function


    ''' <summary>
    ''' Reads v22 and formats it with KPSubQtyFormat. A null value or a missing voucher gives an
    ''' empty string.
    ''' </summary>
    Function Job_Card_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_Sub_Qty = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select v22 from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_Sub_Qty = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = KPSubQtyFormat((Recordset2.Fields(0).Value))
            End If
        End If
        Job_Card_Sub_Qty = RetStr
    End Function

    ''' <summary>
    ''' The main, alt and sub unit names come from master1 codes held in Tran1.v8, v11 and v12
    ''' respectively. Each is resolved by the same scalar subquery form.
    ''' </summary>
    Function Job_Card_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_Main_Unit = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select (select Name from master1 where code=tran1.v8) as iName from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_Main_Unit = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        Job_Card_Main_Unit = RetStr
    End Function

    ''' <summary>
    ''' Resolves Tran1.v11 to a master1 Name. If the code has no master1 row, the result is empty.
    ''' </summary>
    Function Job_Card_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_Alt_Unit = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select (select Name from master1 where code=tran1.v11) as iName from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_Alt_Unit = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        Job_Card_Alt_Unit = RetStr
    End Function


    ''' <summary>
    ''' Resolves Tran1.v12 to a master1 Name. If the code has no master1 row, the result is empty.
    ''' </summary>
    Function Job_Card_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_Sub_Unit = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select (select Name from master1 where code=tran1.v12) as iName from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_Sub_Unit = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Recordset2.Fields(0).Value
            End If
        End If
        Job_Card_Sub_Unit = RetStr
    End Function

    ''' <summary>
    ''' Maps the numeric AdjRecType to a caption: 53 gives "Direct", 3 gives "Against Order", 4
    ''' gives "Against Job Order", and 28 gives "Against Job Work In". The tests are separate Ifs
    ''' rather than ElseIf, but the values are distinct, so at most one matches. Any other value, a
    ''' null, or a missing voucher returns an empty string.
    ''' </summary>
    Function Job_Card_Job_Type(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Job_Card_Job_Type = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select AdjRecType from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Job_Card_Job_Type = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' A newly used AdjRecType value needs its own If here; without one, its caption
                ' prints blank.
                If Recordset2.Fields(0).Value = 53 Then
                    RetStr = "Direct"
                End If
                If Recordset2.Fields(0).Value = 3 Then
                    RetStr = "Against Order"
                End If
                If Recordset2.Fields(0).Value = 4 Then
                    RetStr = "Against Job Order"
                End If
                If Recordset2.Fields(0).Value = 28 Then
                    RetStr = "Against Job Work In"
                End If
            End If
        End If
        Job_Card_Job_Type = RetStr
    End Function

    ''' <summary>
    ''' Trim strips leading and trailing spaces from OrginalPurVchNo, so a padded voucher number
    ''' prints without them.
    ''' </summary>
    Function Org_Vch_No_Sale_Purc_Return(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Org_Vch_No_Sale_Purc_Return = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select OrginalPurVchNo from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Org_Vch_No_Sale_Purc_Return = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Trim(Recordset2.Fields(0).Value)
            End If
        End If
        Org_Vch_No_Sale_Purc_Return = RetStr
    End Function

    ''' <summary>
    ''' Uses the same dd-MM-yyyy layout as GatePass_Party_Doc_Date, applied to OrginalPurVchDate.
    ''' </summary>
    Function Org_Vch_Date_Sale_Purc_Return(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Org_Vch_Date_Sale_Purc_Return = "" : Dim RetStr As String = "" : Dim SqlStr As String
        SqlStr = "select OrginalPurVchDate from Tran1 " & _
              " where vchcode=" & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Org_Vch_Date_Sale_Purc_Return = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RetStr = Format(Recordset2.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        Org_Vch_Date_Sale_Purc_Return = RetStr
    End Function

    ''' <summary>
    ''' The finished-goods lookups key trackfinishgoods by both srno and vchcode, so one tracked
    ''' line of a voucher is addressed. They open a keyset cursor rather than the dynamic cursor
    ''' used for the Tran1 lookups.
    ''' </summary>
    Function FG_Job_Id(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Job_Id = ""
        Dim SqlStr As String = "select JobId from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' A missing tracked line leaves the empty string assigned at the start.
        If Recordset2.RecordCount > 0 Then
            ' This assignment is guarded by an IsDBNull test, like the Tran1 lookups above.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                FG_Job_Id = Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Formats DueDated in the same dd-MM-yyyy layout as the other date functions in this class.
    ''' </summary>
    Function FG_Due_Dated(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Due_Dated = ""
        Dim SqlStr As String = "select DueDated from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Due_Dated = Format(Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If

    End Function


    ''' <summary>
    ''' The PartyCode of the tracked line is resolved to master1.name through an IN subquery. If
    ''' several master1 rows match, only the first returned row is used, and if none match the
    ''' result is empty.
    ''' </summary>
    Function FG_Party_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Party_Name = ""
        Dim SqlStr As String = "select name from master1 where code in (select PartyCode from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ")"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Party_Name = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Resolves ItemCode the same way. FG_Item_Alias and FG_Item_Print_Name below read the Alias
    ''' and PrintName columns of that same master1 row.
    ''' </summary>
    Function FG_Item_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Name = ""
        Dim SqlStr As String = "select name from master1 where code in (select ItemCode from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ")"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Item_Name = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Returns the Alias column of the tracked item's master1 row. No matching row gives an empty
    ''' string.
    ''' </summary>
    Function FG_Item_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Alias = ""
        Dim SqlStr As String = "select Alias from master1 where code in (select ItemCode from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ")"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Item_Alias = Recordset2.Fields(0).Value
        End If
    End Function


    ''' <summary>
    ''' Returns the PrintName column of the tracked item's master1 row. No matching row gives an
    ''' empty string.
    ''' </summary>
    Function FG_Item_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Print_Name = ""
        Dim SqlStr As String = "select PrintName from master1 where code in (select ItemCode from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ")"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Item_Print_Name = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Performs a two-step lookup in one query. The tracked ItemCode finds the item's master1 row,
    ''' its parentgrp gives the group code, and the outer select returns that group's name. If the
    ''' item or its parent group has no matching row, nothing comes back and the result is empty.
    ''' </summary>
    Function FG_Item_Group_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Group_Name = ""
        Dim SqlStr As String = "select m1.name from master1 as m1 where m1.code in " & _
                               " (select parentgrp from master1 where code in (select ItemCode from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & "))"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Item_Group_Name = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' The master1 Name of the tracked line's ProcessCode.
    ''' </summary>
    Function FG_Process_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Process_Name = ""
        ' Uses the same IN-subquery pattern as FG_Party_Name, keyed on ProcessCode. Only the first
        ' matching row is read.
        Dim SqlStr As String = "select Name from master1 where code in (select ProcessCode from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ")"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Process_Name = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Quantities v1, v2 and v3 of trackfinishgoods go through KPMainQtyFormat, KPAltQtyFormat and
    ''' KPSubQtyFormat. These are the same formatters the job card quantities use, so both layouts
    ''' print quantities alike.
    ''' </summary>
    Function FG_Item_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Main_Qty = ""
        Dim SqlStr As String = "select v1 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Item_Main_Qty = KPMainQtyFormat((Recordset2.Fields(0).Value))
        End If
    End Function

    ''' <summary>
    ''' Reads v2 of the tracked line and formats it as the alternate quantity.
    ''' </summary>
    Function FG_Item_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Alt_Qty = ""
        Dim SqlStr As String = "select v2 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Item_Alt_Qty = KPAltQtyFormat((Recordset2.Fields(0).Value))
        End If
    End Function

    ''' <summary>
    ''' Reads v3 of the tracked line and formats it as the sub quantity.
    ''' </summary>
    Function FG_Item_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Sub_Qty = ""
        Dim SqlStr As String = "select v3 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Item_Sub_Qty = KPSubQtyFormat((Recordset2.Fields(0).Value))
        End If
    End Function

    ''' <summary>
    ''' v4 of the tracked line holds a master1 code for the main unit. It is resolved to its Name
    ''' the same way as the job card unit lookups, and no match gives an empty string.
    ''' </summary>
    Function FG_Item_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Main_Unit = ""
        Dim SqlStr As String = " select Name from master1 where code in (select v4 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ")"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SqlStr, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            FG_Item_Main_Unit = Recordset2.Fields(0).Value
        End If
    End Function
End Class
