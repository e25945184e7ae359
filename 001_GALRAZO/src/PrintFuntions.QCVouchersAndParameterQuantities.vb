' Builds short text pieces for a printed quality-control voucher, each from one query on the
' shared cache recordset in DatabaseHandles. Three caption functions find the voucher in tran1
' whose ExternalVchCode matches and whose QCType is 1, 2 or 3, then render its type, series name,
' number and date on one line. The other functions read a single column of one
' VchQCItems_Parameter row, keyed by voucher code, item serial and parameter serial, and pass it
' to a quantity formatter or to MasterParameterCode2Name. Every function closes and reopens the
' same recordset, so a caller must take what it needs from one result before calling the next
' function. Every function returns an empty string when no row matches.
Imports System.Data.SqlClient
Imports System.Management
Imports ADODB
Imports System.Security.Cryptography

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the caption for the tran1 voucher whose ExternalVchCode is TMPVCHCODE and whose
    ''' QCType is 1, labelled "Shortage Vch", or an empty string when there is none.
    ''' </summary>
    Public Function QC_Short_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim retStr As String = ""
        Dim TSQLStr As String = ""
        ' The subquery looks up SeriesCode in master1 and returns its name as SCName, so the
        ' caption can print a series name rather than a code.
        TSQLStr = "SELECT Vchtype,SeriesCode,VchNo,Dated,(select name from master1 where code=tran1.SeriesCode) as SCName FROM tran1 where ExternalVchCode = " & TMPVCHCODE & " and QCType = 1 "
        Dim VCHNAME As String
        With DatabaseHandles.CacheRecordset
            ' Closing first is needed because the recordset is shared with every other function
            ' here; ADO raises an error when Open is called on a recordset that is already open.
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' This only sets the implicit function result; the caller receives retStr from the
            ' Return statement below.
            QC_Short_Vch = ""
            ' Only the first row is read; any further tran1 rows with the same external code and
            ' QC type are ignored.
            If .RecordCount > 0 Then
                ' Vchtype values 11, 5 and 8 each get a name. Any other value leaves VCHNAME as
                ' Nothing, which the concatenation below prints as an empty label.
                If .Fields("Vchtype").Value = 11 Then
                    VCHNAME = "Delivery Note"
                ElseIf .Fields("Vchtype").Value = 5 Then
                    VCHNAME = "Stock Transfer"
                ElseIf .Fields("Vchtype").Value = 8 Then
                    VCHNAME = "Stock Journal"
                End If
                ' Example: a row with Vchtype 5, VchNo " 12 " and series name Main gives "Shortage
                ' Vch : (Stock Transfer; Series - Main ; Vch No - 12 ; Dated - ... )". VchNo is
                ' trimmed of surrounding spaces and the date is printed as dd-MMM-yyyy.
                retStr = "Shortage Vch : (" & VCHNAME & _
                "; " & "Series" & " - " & .Fields("SCName").Value & _
                " ; " & "Vch No" & " - " & Trim(.Fields("VchNo").Value) & _
                " ; " & "Dated" & " - " & Format(.Fields("Dated").Value, "dd-MMM-yyyy") & " )"
            End If
        End With
        ' Still empty when no tran1 row matched.
        Return retStr
    End Function

    ''' <summary>
    ''' Works the same way as QC_Short_Vch, but selects QCType 2 and labels the caption "Rejected
    ''' Vch". A change to the query or layout in one caption function usually belongs in all three.
    ''' </summary>
    Public Function QC_Rejected_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim retStr As String = ""
        Dim TSQLStr As String = ""
        TSQLStr = "SELECT Vchtype,SeriesCode,VchNo,Dated,(select name from master1 where code=tran1.SeriesCode) as SCName FROM tran1 where ExternalVchCode = " & TMPVCHCODE & " and QCType = 2 "
        Dim VCHNAME As String
        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Rejected_Vch = ""
            If .RecordCount > 0 Then
                ' Uses the same three type codes as the shortage caption. An unmatched Vchtype
                ' again gives an empty label rather than an error.
                If .Fields("Vchtype").Value = 11 Then
                    VCHNAME = "Delivery Note"
                ElseIf .Fields("Vchtype").Value = 5 Then
                    VCHNAME = "Stock Transfer"
                ElseIf .Fields("Vchtype").Value = 8 Then
                    VCHNAME = "Stock Journal"
                End If
                ' Only the leading label differs from the shortage caption. The separators, the
                ' trimmed VchNo and the dd-MMM-yyyy date are the same.
                retStr = "Rejected Vch : (" & VCHNAME & _
                "; " & "Series" & " - " & .Fields("SCName").Value & _
                " ; " & "Vch No" & " - " & Trim(.Fields("VchNo").Value) & _
                " ; " & "Dated" & " - " & Format(.Fields("Dated").Value, "dd-MMM-yyyy") & " )"
            End If
        End With
        Return retStr
    End Function

    ''' <summary>
    ''' Caption for the tran1 voucher with QCType 3, labelled "Rework Vch". The query and layout
    ''' match the other two caption functions.
    ''' </summary>
    Public Function QC_Rework_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim retStr As String = ""
        Dim TSQLStr As String = ""
        TSQLStr = "SELECT Vchtype,SeriesCode,VchNo,Dated,(select name from master1 where code=tran1.SeriesCode) as SCName FROM tran1 where ExternalVchCode = " & TMPVCHCODE & " and QCType = 3 "
        Dim VCHNAME1 As String
        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Rework_Vch = ""
            ' The name is reset to empty before the type lookup, so an unmatched Vchtype prints an
            ' empty label, as it does in the other two captions.
            VCHNAME1 = ""
            If .RecordCount > 0 Then
                If .Fields("Vchtype").Value = 11 Then
                    VCHNAME1 = "Delivery Note"
                ElseIf .Fields("Vchtype").Value = 5 Then
                    VCHNAME1 = "Stock Transfer"
                ElseIf .Fields("Vchtype").Value = 8 Then
                    VCHNAME1 = "Stock Journal"
                End If

                ' Example: a Vchtype 8 row with series name Main gives "Rework Vch : (Stock
                ' Journal; Series - Main ; Vch No - ... ; Dated - ... )".
                retStr = "Rework Vch : (" & VCHNAME1 & _
                  "; " & "Series" & " - " & .Fields("SCName").Value & _
                  " ; " & "Vch No" & " - " & Trim(.Fields("VchNo").Value) & _
                  " ; " & "Dated" & " - " & Format(.Fields("Dated").Value, "dd-MMM-yyyy") & " )"

            End If
        End With
        Return retStr
    End Function

    ''' <summary>
    ''' Reads column V1 from the VchQCItems_Parameter row with voucher code TMPVCHCODE, item serial
    ''' TMPSrNo and parameter serial TempSrno1, and returns the result of KPMainQtyFormat. The
    ''' eleven quantity functions that follow differ only in the column read and the formatter
    ''' called.
    ''' </summary>
    Public Function QC_Param_Rec_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        ' All three keys are needed. Without SrNo the query would match every parameter row of the
        ' item, and only the first row would be read.
        Dim TSQLStr As String = "select V1 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Rec_Main_Qty = ""
            ' When no row matches, TMPIS1 keeps its starting value, so the caller gets an empty
            ' string.
            If .RecordCount > 0 Then
                ' A NULL column also returns an empty string and is never passed to the formatter.
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPMainQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Reads V2 of the same row and passes it to KPAltQtyFormat. V1, V2 and V3 are read as the
    ''' main, alternate and sub quantity.
    ''' </summary>
    Public Function QC_Param_Rec_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V2 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Rec_Alt_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPAltQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Reads V3 of the same row and passes it to KPSubQtyFormat.
    ''' </summary>
    Public Function QC_Param_Rec_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V3 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Rec_Sub_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPSubQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function

    ''' <summary>
    ''' The shortage quantities sit in V11, V12 and V13, in the same main, alternate, sub order as
    ''' V1 to V3. This function reads V11 through KPMainQtyFormat.
    ''' </summary>
    Public Function QC_Param_Short_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V11 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Short_Main_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPMainQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Reads V12 through KPAltQtyFormat. NULL or a missing row returns an empty string.
    ''' </summary>
    Public Function QC_Param_Short_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V12 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Short_Alt_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPAltQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Reads V13 through KPSubQtyFormat. NULL or a missing row returns an empty string.
    ''' </summary>
    Public Function QC_Param_Short_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V13 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Short_Sub_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPSubQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function

    ''' <summary>
    ''' The rejected quantities sit in V14, V15 and V16. This function reads V14 through
    ''' KPMainQtyFormat.
    ''' </summary>
    Public Function QC_Param_Rejected_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V14 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Rejected_Main_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPMainQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Reads V15 through KPAltQtyFormat.
    ''' </summary>
    Public Function QC_Param_Rejected_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V15 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Rejected_Alt_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPAltQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Reads V16 through KPSubQtyFormat.
    ''' </summary>
    Public Function QC_Param_Rejected_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V16 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Rejected_Sub_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPSubQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function

    ''' <summary>
    ''' The accepted quantities sit in V17, V18 and V19. This function reads V17 through
    ''' KPMainQtyFormat. Across the row, the main, alternate and sub formatters are always applied
    ''' in that column order.
    ''' </summary>
    Public Function QC_Param_Accepted_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V17 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Accepted_Main_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPMainQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Reads V18 through KPAltQtyFormat.
    ''' </summary>
    Public Function QC_Param_Accepted_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V18 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Accepted_Alt_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPAltQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Reads V19 through KPSubQtyFormat. It is the last quantity column these functions read.
    ''' </summary>
    Public Function QC_Param_Accepted_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select V19 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Param_Accepted_Sub_Qty = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = KPSubQtyFormat(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function

    ''' <summary>
    ''' Reads Para1 of the same keyed row and returns the result of passing it to
    ''' MasterParameterCode2Name. QC_Parameter_2 to QC_Parameter_4 do the same for Para2 to Para4.
    ''' </summary>
    Public Function QC_Parameter_1(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select Para1 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Parameter_1 = ""
            If .RecordCount > 0 Then
                ' As with the quantities, a NULL Para1 returns an empty string without calling
                ' MasterParameterCode2Name.
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = MasterParameterCode2Name(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function
    ''' <summary>
    ''' Same lookup as QC_Parameter_1, applied to Para2.
    ''' </summary>
    Public Function QC_Parameter_2(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select Para2 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Parameter_2 = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = MasterParameterCode2Name(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function

    ''' <summary>
    ''' Same lookup applied to Para3.
    ''' </summary>
    Public Function QC_Parameter_3(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select Para3 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Parameter_3 = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = MasterParameterCode2Name(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function

    ''' <summary>
    ''' Same lookup applied to Para4, the last parameter column read here.
    ''' </summary>
    Public Function QC_Parameter_4(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long, ByVal TempSrno1 As Long) As String
        Dim TMPIS1 As String = ""
        Dim TSQLStr As String = "select Para4 from VchQCItems_Parameter  where vchcode=" & TMPVCHCODE & " and  ItemSrno = " & TMPSrNo & " and SrNo = " & TempSrno1 & ""

        With DatabaseHandles.CacheRecordset
            If .State = ADODB.ObjectStateEnum.adStateOpen Then .Close()
            .Open(TSQLStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            QC_Parameter_4 = ""
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields(0).Value) Then
                    TMPIS1 = MasterParameterCode2Name(.Fields(0).Value)
                End If
            End If
        End With
        Return TMPIS1
    End Function

End Class
