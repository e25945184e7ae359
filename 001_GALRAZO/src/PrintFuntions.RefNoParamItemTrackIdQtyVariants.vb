' Builds display strings for the reference lines of one item on a voucher. Each function selects
' VchItemRef rows for a voucher code and item serial number where Method = 1, ordered by RefCode.
' It turns each row into a segment of the form "RefNo, field, field ; " and joins the segments.
' The variants differ only in which fields follow RefNo: parameter names, item name, T4 as track
' id, quantities with unit names, or due date. Every function closes and reopens the shared
' Recordset2 on Connection2, so a call discards any rows a caller was still reading from it.
Imports ADODB

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Works out how many parameter columns (Para1 to Para5) to print, then writes that many
    ''' entries after each RefNo. The count comes from configuration first and may then be replaced
    ''' by a per-group value. A count outside 1 to 5 gives segments holding RefNo only.
    ''' </summary>
    Public Function RefNo_Param(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim PNO As Integer
        Dim IsPara1 As Boolean, IsPara2 As Boolean, IsPara3 As Boolean, IsPara4 As Boolean, IsPara5 As Boolean
        Dim ssql As String
        RefNo_Param = ""
        ' Sets the default count from V25 of the single Configuration2 row with masterCode 6 and
        ' MasterType 6. If no such row exists, PNO stays 0 and no parameters are printed unless
        ' the group lookup below sets a count.
        ssql = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then PNO = Recordset2.Fields("V25").Value
        ' Finds the parent groups of the items referenced by this voucher line. For each group,
        ' the correlated subquery picks one NumberOfParameter value from ParameterConfig. If a
        ' group has no ParameterConfig row, pno comes back null.
        ssql = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the row the recordset is on after opening is checked. If the line's items belong to
        ' several groups, the other groups' V11 and pno values are ignored.
        If Recordset2.RecordCount > 0 Then
            If Recordset2.Fields("V11").Value = 1 Then
                ' The group count replaces the configured default, not the other way round. A null
                ' pno keeps the configured default.
                If Not IsDBNull(Recordset2.Fields("pno").Value) Then PNO = Recordset2.Fields("pno").Value
            End If
        End If

        ' The flags are cumulative: a count of n turns on the first n parameters. For example, PNO
        ' = 3 prints Para1, Para2 and Para3 and skips Para4 and Para5 even when they hold values.
        If PNO = 1 Then
            IsPara1 = True
        ElseIf PNO = 2 Then
            IsPara1 = True
            IsPara2 = True
        ElseIf PNO = 3 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
        ElseIf PNO = 4 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
            IsPara4 = True
        ElseIf PNO = 5 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
            IsPara4 = True
            IsPara5 = True
        End If
        ' Reopening Recordset2 here drops the group row read above. PNO and the IsPara flags are
        ' the only state carried forward.
        ssql = " select refcode,RefNo,Para1,Para2,Para3,Para4,Para5"
        ssql = ssql & " from VchItemRef"
        ssql = ssql & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1  order by RefCode "
        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The result is reset before the loop, so no rows, or a RecordCount of 0, gives an empty
        ' string.
        RefNo_Param = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' A null RefNo adds nothing, so that row's segment starts directly with ", ".
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Param = RefNo_Param & "" & Recordset2.Fields("RefNo").Value

                ' An enabled parameter always adds one comma entry, even when it is null, so
                ' columns stay aligned across rows. For example, with PNO = 3, RefNo "A1", Para2
                ' null and Para1 and Para3 set, the segment is "A1, <name1>, , <name3> ; ".
                If IsPara1 = True Then
                    ' The stored Para value is passed through MasterParameterCode2Name, and its
                    ' return value is printed rather than the raw column.
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then RefNo_Param = RefNo_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para1").Value)
                    If IsDBNull(Recordset2.Fields("Para1").Value) Then RefNo_Param = RefNo_Param & ", "
                End If
                If IsPara2 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then RefNo_Param = RefNo_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para2").Value)
                    If IsDBNull(Recordset2.Fields("Para2").Value) Then RefNo_Param = RefNo_Param & ", "
                End If
                If IsPara3 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para3").Value) Then RefNo_Param = RefNo_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para3").Value)
                    If IsDBNull(Recordset2.Fields("Para3").Value) Then RefNo_Param = RefNo_Param & ", "
                End If
                If IsPara4 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para4").Value) Then RefNo_Param = RefNo_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para4").Value)
                    If IsDBNull(Recordset2.Fields("Para4").Value) Then RefNo_Param = RefNo_Param & ", "
                End If
                If IsPara5 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para5").Value) Then RefNo_Param = RefNo_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para5").Value)
                    If IsDBNull(Recordset2.Fields("Para5").Value) Then RefNo_Param = RefNo_Param & ", "
                End If
                ' Every row, including the last, ends with " ; ", so a non-empty result always has
                ' this trailing separator.
                RefNo_Param = RefNo_Param & " ; "
                Recordset2.MoveNext()
            Loop
        End If
        Exit Function
    End Function


    ''' <summary>
    ''' Lists each reference with the name of its item, in RefCode order, as "RefNo, ItemName ; "
    ''' per row.
    ''' </summary>
    Public Function RefNo_Item(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ssql As String
        ssql = ""
        ' IName comes from a correlated subquery on master1. It is null when ItemCode has no
        ' matching master1 row, and then the row gets an empty ", " entry.
        ssql = ssql & " select refcode,RefNo,ItemCode,(select name from master1 where code=ItemCode) as IName"
        ssql = ssql & " from VchItemRef"
        ssql = ssql & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1 order by RefCode "
        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Item = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' A null RefNo is skipped, but the item-name entry and the terminator are still
                ' written, so the row count stays visible in the output.
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Item = RefNo_Item & "" & Recordset2.Fields("RefNo").Value
                If Not IsDBNull(Recordset2.Fields("IName").Value) Then RefNo_Item = RefNo_Item & ", " & Recordset2.Fields("IName").Value
                If IsDBNull(Recordset2.Fields("IName").Value) Then RefNo_Item = RefNo_Item & ", "
                RefNo_Item = RefNo_Item & " ; "
                Recordset2.MoveNext()
            Loop
        End If
        Exit Function
    End Function


    ''' <summary>
    ''' Lists each reference with the value of its T4 column, returned under the alias TrackId, as
    ''' "RefNo, TrackId ; " per row.
    ''' </summary>
    Public Function RefNo_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ssql As String
        ssql = ""
        ssql = ssql & " select refcode,RefNo,T4 as TrackId"
        ssql = ssql & " from VchItemRef"
        ssql = ssql & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1  order by RefCode "
        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_TrackId = RefNo_TrackId & "" & Recordset2.Fields("RefNo").Value
                ' A null TrackId writes an empty ", " entry, so every row has the same number of
                ' commas.
                If Not IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_TrackId = RefNo_TrackId & ", " & Recordset2.Fields("TrackId").Value
                If IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_TrackId = RefNo_TrackId & ", "
                RefNo_TrackId = RefNo_TrackId & " ; "
                Recordset2.MoveNext()
            Loop
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Lists each reference with its quantities in up to three units and its due date. Unit codes
    ''' are resolved to names in one query, so the loop reads names directly.
    ''' </summary>
    Public Function RefNo_Qty_DueDate(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ssql As String
        ssql = ""

        ' The outer query turns the unit codes from the inner query (MCode, ACode, SCode) into
        ' names (MU, AU, SU). The derived table is needed because these names depend on columns
        ' computed in the inner select.
        ssql = "select *,(select name from master1 where code=MCode) as MU "
        ssql = ssql & " ,(select name from master1 where code=ACode) as AU "
        ssql = ssql & " ,(select name from master1 where code=SCode) as SU "
        ssql = ssql & " from ("

        ' Unit codes are the item's master1 columns v1, v4 and v8, used for the main, alternate
        ' and sub quantity in that order.
        ssql = ssql & " select refcode,RefNo,DueDate,MainQty,AltQty,SubQty "
        ssql = ssql & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        ssql = ssql & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        ssql = ssql & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        ssql = ssql & " from VchItemRef"
        ssql = ssql & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "

        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Qty_DueDate = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Qty_DueDate = RefNo_Qty_DueDate & "" & Recordset2.Fields("RefNo").Value

                ' The main quantity is always written with its unit name in brackets, with no null
                ' check on MainQty or MU.
                RefNo_Qty_DueDate = RefNo_Qty_DueDate & ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value) & "(" & Recordset2.Fields("MU").Value & ")"
                ' The alternate quantity is printed only when an alternate unit name exists and
                ' its text differs from the main unit name. Units are compared by name, not by
                ' code.
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Qty_DueDate = RefNo_Qty_DueDate & ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value) & "(" & Recordset2.Fields("AU").Value & ")"
                    ' The sub quantity is checked only inside the alternate branch, and only when
                    ' its unit name differs from the alternate unit. For example, with MU "Box",
                    ' AU "Pcs" and SU "Pcs", the row shows the Box and Pcs quantities but not the
                    ' SubQty.
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Qty_DueDate = RefNo_Qty_DueDate & ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' Due dates are printed day-first with a four-digit year, for example
                ' "05-03-2024". A null date leaves an empty entry instead.
                If Not IsDBNull(Recordset2.Fields("DueDate").Value) Then RefNo_Qty_DueDate = RefNo_Qty_DueDate & ", " & Format(Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                If IsDBNull(Recordset2.Fields("DueDate").Value) Then RefNo_Qty_DueDate = RefNo_Qty_DueDate & ", "
                RefNo_Qty_DueDate = RefNo_Qty_DueDate & " ; "
                Recordset2.MoveNext()
            Loop
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' Same quantity layout as RefNo_Qty_DueDate, but the due date is replaced by the T4 column
    ''' under the alias TrackId.
    ''' </summary>
    Public Function RefNo_Qty_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ssql As String
        ssql = ""

        ssql = "select *,(select name from master1 where code=MCode) as MU "
        ssql = ssql & " ,(select name from master1 where code=ACode) as AU "
        ssql = ssql & " ,(select name from master1 where code=SCode) as SU "
        ssql = ssql & " from ("

        ' Unlike RefNo_TrackId, this query also returns the three quantities and the item's unit
        ' codes, so the outer query can resolve unit names.
        ssql = ssql & " select refcode,RefNo,T4 as TrackId,MainQty,AltQty,SubQty "
        ssql = ssql & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        ssql = ssql & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        ssql = ssql & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        ssql = ssql & " from VchItemRef"
        ssql = ssql & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "

        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Qty_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Qty_TrackId = RefNo_Qty_TrackId & "" & Recordset2.Fields("RefNo").Value

                ' The quantity rules match RefNo_Qty_DueDate: main always, alternate only when its
                ' unit name differs from the main, sub only when the alternate was printed and its
                ' unit name differs.
                RefNo_Qty_TrackId = RefNo_Qty_TrackId & ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value) & "(" & Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Qty_TrackId = RefNo_Qty_TrackId & ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Qty_TrackId = RefNo_Qty_TrackId & ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The track id comes after the quantities, with an empty entry when it is null.
                If Not IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_Qty_TrackId = RefNo_Qty_TrackId & ", " & Recordset2.Fields("TrackId").Value
                If IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_Qty_TrackId = RefNo_Qty_TrackId & ", "
                RefNo_Qty_TrackId = RefNo_Qty_TrackId & " ; "
                Recordset2.MoveNext()
            Loop
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' Combines both previous variants, giving "RefNo, quantities, due date, track id ; " per row.
    ''' </summary>
    Public Function RefNo_Qty_DueDate_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ssql As String
        ssql = ""


        ssql = "select *,(select name from master1 where code=MCode) as MU "
        ssql = ssql & " ,(select name from master1 where code=ACode) as AU "
        ssql = ssql & " ,(select name from master1 where code=SCode) as SU "
        ssql = ssql & " from ("

        ' The inner select returns both DueDate and T4, so one query supplies every column the
        ' loop reads.
        ssql = ssql & " select refcode,RefNo,DueDate,T4 as TrackId,MainQty,AltQty,SubQty "
        ssql = ssql & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        ssql = ssql & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        ssql = ssql & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        ssql = ssql & " from VchItemRef"
        ssql = ssql & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "

        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Qty_DueDate_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & "" & Recordset2.Fields("RefNo").Value

                ' Quantities are written first, using the same unit-name comparisons as the other
                ' quantity variants, so the field order is stable for anyone parsing the text.
                RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value) & "(" & Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The due date comes before the track id. Each one writes its own entry even when
                ' null, so both positions are always present.
                If Not IsDBNull(Recordset2.Fields("DueDate").Value) Then RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & ", " & Format(Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                If IsDBNull(Recordset2.Fields("DueDate").Value) Then RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & ", "

                If Not IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & ", " & Recordset2.Fields("TrackId").Value
                If IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & ", "
                RefNo_Qty_DueDate_TrackId = RefNo_Qty_DueDate_TrackId & " ; "
                Recordset2.MoveNext()
            Loop
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' Lists each reference with its item name followed by its quantities, giving "RefNo, ItemName,
    ''' quantities ; " per row.
    ''' </summary>
    Public Function RefNo_Item_Qty(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ssql As String
        ssql = ""


        ssql = "select *,(select name from master1 where code=MCode) as MU "
        ssql = ssql & " ,(select name from master1 where code=ACode) as AU "
        ssql = ssql & " ,(select name from master1 where code=SCode) as SU "
        ' The item name is resolved in the outer query from the ItemCode passed up by the inner
        ' select, next to the three unit names.
        ssql = ssql & " ,(select name from master1 where code=ItemCode) as IName "
        ssql = ssql & " from ("

        ssql = ssql & " select refcode,RefNo,ItemCode,MainQty,AltQty,SubQty "
        ssql = ssql & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        ssql = ssql & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        ssql = ssql & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        ssql = ssql & " from VchItemRef"
        ssql = ssql & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "

        If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(ssql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Item_Qty = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Item_Qty = RefNo_Item_Qty & "" & Recordset2.Fields("RefNo").Value
                ' The item name comes before the quantities. A null name still adds a ", " entry,
                ' so the quantity entries keep their position.
                If Not IsDBNull(Recordset2.Fields("IName").Value) Then RefNo_Item_Qty = RefNo_Item_Qty & ", " & Recordset2.Fields("IName").Value
                If IsDBNull(Recordset2.Fields("IName").Value) Then RefNo_Item_Qty = RefNo_Item_Qty & ", "

                ' The main quantity is written for every row. The alternate and sub quantities
                ' follow the same unit-name conditions as the other quantity variants.
                RefNo_Item_Qty = RefNo_Item_Qty & ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value) & "(" & Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Item_Qty = RefNo_Item_Qty & ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Item_Qty = RefNo_Item_Qty & ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' No due date or track id is added in this variant; each segment ends straight
                ' after the last printed quantity.
                RefNo_Item_Qty = RefNo_Item_Qty & " ; "
                Recordset2.MoveNext()
            Loop
        End If
        Exit Function
    End Function

End Class
