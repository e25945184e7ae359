' Builds one-line printable summaries of the reference rows (VchItemRef entries with Method = 1)
' attached to a single voucher item, identified by voucher code and item serial number. Each of
' the three functions runs the same sequence on the class-wide Recordset2 over Connection2. First
' it reads a default parameter count from Configuration2, then lets the item's parent group
' override that count, then walks the reference rows in RefCode order, appending comma-separated
' fields and a " ; " after each row. The functions differ only in the columns they print: the
' first adds item name, due date and track id; the second prints neither name nor dates; the third
' adds the due date without the track id. Recordset2 is shared and reopened three times per call,
' so any recordset a caller had open on it is closed and replaced.
Imports System.Data.SqlClient
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns one segment per reference row for voucher TMPVCHCODE and item serial Srno, in the
    ''' order RefNo, item name, shown parameter names, main quantity(unit), optional alternate and
    ''' sub quantities, due date, track id. An empty string is returned when no reference row
    ''' matches.
    ''' </summary>
    Function RefNo_Item_Param_Qty_DueDate_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ParameterNo As Integer
        Dim ShowPara1 As Boolean, ShowPara2 As Boolean, ShowPara3 As Boolean, ShowPara4 As Boolean, ShowPara5 As Boolean
        Dim RetStr As String = ""
        Dim DbQuery As String

        ' The global parameter count is V25 of the Configuration2 row keyed by master code 6 and
        ' master type 6, and only that field is read. If the row is missing, ParameterNo stays 0,
        ' which shows no parameter columns unless the item group overrides it.
        DbQuery = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' State 1 is adStateOpen. The shared recordset must be closed before Open can be called on
        ' it again, and the same guard precedes every Open below.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ParameterNo = Recordset2.Fields("V25").Value
        End If


        ' Finds the parent group of the items referenced by this voucher item, together with the
        ' group's V11 flag and the first NumberOfParameter configured for that group in
        ' ParameterConfig. Only the first returned row is examined. If the referenced items belong
        ' to several groups, the one that decides the count is whichever comes first.
        DbQuery = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ' The group's own parameter count replaces the global one only when its V11 flag is 1
            ' and a count is configured. Otherwise the Configuration2 value stands.
            If Recordset2.Fields("V11").Value = 1 AndAlso Not IsDBNull(Recordset2.Fields("pno").Value) Then
                If Not IsDBNull(Recordset2.Fields("pno").Value) Then ParameterNo = Recordset2.Fields("pno").Value
            End If
        End If

        ' Maps the count to a prefix of the five parameter columns, so a count of 3 shows Para1 to
        ' Para3. Any value outside 1 to 5, including 0, leaves all five flags False and prints no
        ' parameter columns.
        If ParameterNo = 1 Then
            ShowPara1 = True
        ElseIf ParameterNo = 2 Then
            ShowPara1 = True
            ShowPara2 = True
        ElseIf ParameterNo = 3 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
        ElseIf ParameterNo = 4 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
            ShowPara4 = True
        ElseIf ParameterNo = 5 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
            ShowPara4 = True
            ShowPara5 = True
        End If
        ' The outer query resolves names from master1. MU, AU and SU are the names of the codes
        ' held in the item's v1, v4 and v8 fields, and the loop pairs them with MainQty, AltQty
        ' and SubQty respectively. IName is the item's own name.
        DbQuery = "select *,(select name from master1 where code=MCode) as MU "
        DbQuery &= " ,(select name from master1 where code=ACode) as AU "
        DbQuery &= " ,(select name from master1 where code=SCode) as SU "
        DbQuery &= " ,(select name from master1 where code=ItemCode) as IName "
        DbQuery &= " from ("
        ' T4 is exposed as TrackId. Only rows with Method = 1 for this voucher and item serial are
        ' taken, and the outer ORDER BY RefCode fixes the order of segments in the output.
        DbQuery &= " select refcode,RefNo,DueDate,T4 as TrackId,ItemCode"
        DbQuery &= " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        DbQuery &= " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        DbQuery &= " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        DbQuery &= " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        DbQuery &= " from VchItemRef"
        DbQuery &= " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The result is built by appending to the function name itself, which serves as the return
        ' value; if the query yields no rows, this empty string is what comes back.
        RefNo_Item_Param_Qty_DueDate_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' RefNo starts the segment without a separator, so a null RefNo leaves the segment
                ' starting with the ", " of the next field.
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then
                    RefNo_Item_Param_Qty_DueDate_TrackId &= "" & Recordset2.Fields("RefNo").Value
                End If

                ' The item name always gets a slot. When it is null, only the separator is
                ' written, so the fields that follow keep their positions.
                If Not IsDBNull(Recordset2.Fields("IName").Value) Then
                    RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & Recordset2.Fields("IName").Value
                End If
                If IsDBNull(Recordset2.Fields("IName").Value) Then
                    RefNo_Item_Param_Qty_DueDate_TrackId &= ", "
                End If

                ' Each shown parameter writes its name through MasterParameterCode2Name, or an
                ' empty slot when the value is null, so every row carries the same number of
                ' parameter columns. Example: with ParameterNo 2, Para1 resolving to Red and Para2
                ' null, this block appends ", Red, ".
                If ShowPara1 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para1").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para1").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", "
                    End If
                End If
                If ShowPara2 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para2").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para2").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", "
                    End If
                End If
                If ShowPara3 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para3").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para3").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para3").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", "
                    End If
                End If
                If ShowPara4 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para4").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para4").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para4").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", "
                    End If
                End If
                If ShowPara5 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para5").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para5").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para5").Value) Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", "
                    End If
                End If

                ' The main quantity is printed for every row, formatted by KPMainQtyFormat and
                ' followed by its unit name in parentheses.
                RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value) & "(" & Recordset2.Fields("MU").Value & ")"

                ' The alternate quantity is printed only when an alternate unit exists and differs
                ' from the main unit. The sub quantity is nested inside, so it is considered only
                ' after an alternate quantity was printed, and only when its unit exists and
                ' differs from the alternate unit. Example: units Pcs/Pcs/Pcs print the main
                ' quantity alone; Pcs/Box/Box print main and alternate; Pcs/Box/Carton print all
                ' three.
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If

                ' The due date is formatted as two-digit day, two-digit month and four-digit year
                ' joined by dashes; a null date leaves an empty slot.
                If Not IsDBNull(Recordset2.Fields("DueDate").Value) Then
                    RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & Format(Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                If IsDBNull(Recordset2.Fields("DueDate").Value) Then
                    RefNo_Item_Param_Qty_DueDate_TrackId &= ", "
                End If

                ' TrackId closes the field list, with an empty slot when it is null.
                If Not IsDBNull(Recordset2.Fields("TrackId").Value) Then
                    RefNo_Item_Param_Qty_DueDate_TrackId &= ", " & Recordset2.Fields("TrackId").Value
                End If
                If IsDBNull(Recordset2.Fields("TrackId").Value) Then
                    RefNo_Item_Param_Qty_DueDate_TrackId &= ", "
                End If

                ' The terminator is also appended after the last row, so any non-empty result ends
                ' with " ; ". A row with no due date might read "R1, Shirt, Red, , <main>(Pcs), ,
                ' T9 ; ".
                RefNo_Item_Param_Qty_DueDate_TrackId &= " ; "

                ' Advancing before the loop test reaches EOF after the last row, which ends the
                ' loop.
                Recordset2.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' Follows the same sequence as RefNo_Item_Param_Qty_DueDate_TrackId, but each segment holds
    ''' only RefNo, the shown parameters and the quantities with their units. No item name, due date
    ''' or track id is queried or printed.
    ''' </summary>
    Function RefNo_Param_Qty(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ParameterNo As Integer
        Dim ShowPara1 As Boolean, ShowPara2 As Boolean, ShowPara3 As Boolean, ShowPara4 As Boolean, ShowPara5 As Boolean
        Dim RetStr As String = ""
        Dim DbQuery As String

        ' Starts from the Configuration2 V25 count; a missing row leaves the count at 0.
        DbQuery = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ParameterNo = Recordset2.Fields("V25").Value
        End If


        ' Only the first parent-group row is checked, so when referenced items sit in different
        ' groups, the first row decides.
        DbQuery = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ' The override needs V11 = 1 and a non-null pno, giving the same outcome as the
            ' combined test in the first function.
            If Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(Recordset2.Fields("pno").Value) Then ParameterNo = Recordset2.Fields("pno").Value
            End If
        End If

        ' Counts outside 1 to 5 leave every parameter flag False, so such rows show only RefNo and
        ' quantities.
        If ParameterNo = 1 Then
            ShowPara1 = True
        ElseIf ParameterNo = 2 Then
            ShowPara1 = True
            ShowPara2 = True
        ElseIf ParameterNo = 3 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
        ElseIf ParameterNo = 4 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
            ShowPara4 = True
        ElseIf ParameterNo = 5 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
            ShowPara4 = True
            ShowPara5 = True
        End If
        DbQuery = "select *,(select name from master1 where code=MCode) as MU "
        DbQuery &= " ,(select name from master1 where code=ACode) as AU "
        DbQuery &= " ,(select name from master1 where code=SCode) as SU "
        DbQuery &= " from ("
        ' DueDate, T4 and the item-name lookup are not selected here, matching the narrower
        ' output.
        DbQuery &= " select refcode,RefNo,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        DbQuery &= " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        DbQuery &= " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        DbQuery &= " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        DbQuery &= " from VchItemRef"
        DbQuery &= " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Stays empty when the voucher item has no Method = 1 reference rows.
        RefNo_Param_Qty = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' With no item-name slot, the first parameter follows RefNo directly. For example,
                ' ParameterNo 2 with Para2 null gives "R1, Red, , <main>(Pcs) ; ".
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then
                    RefNo_Param_Qty &= "" & Recordset2.Fields("RefNo").Value
                End If

                If ShowPara1 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then
                        RefNo_Param_Qty &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para1").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para1").Value) Then
                        RefNo_Param_Qty &= ", "
                    End If
                End If
                If ShowPara2 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then
                        RefNo_Param_Qty &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para2").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para2").Value) Then
                        RefNo_Param_Qty &= ", "
                    End If
                End If
                If ShowPara3 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para3").Value) Then
                        RefNo_Param_Qty &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para3").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para3").Value) Then
                        RefNo_Param_Qty &= ", "
                    End If
                End If
                If ShowPara4 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para4").Value) Then
                        RefNo_Param_Qty &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para4").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para4").Value) Then
                        RefNo_Param_Qty &= ", "
                    End If
                End If
                If ShowPara5 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para5").Value) Then
                        RefNo_Param_Qty &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para5").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para5").Value) Then
                        RefNo_Param_Qty &= ", "
                    End If
                End If

                ' The main quantity and its unit are printed for every row, even when no parameter
                ' columns are shown.
                RefNo_Param_Qty &= ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value) & "(" & Recordset2.Fields("MU").Value & ")"

                ' This uses the same unit rule as the first function: the alternate quantity needs
                ' a distinct alternate unit, and the sub quantity needs a printed alternate plus a
                ' distinct sub unit.
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Param_Qty &= ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Param_Qty &= ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The terminator follows every row, including the last.
                RefNo_Param_Qty &= " ; "
                Recordset2.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' This variant prints RefNo, the shown parameters, the quantities and then the due date. It
    ''' has no item name or track id.
    ''' </summary>
    Function RefNo_Param_Qty_DueDate(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim ParameterNo As Integer
        Dim ShowPara1 As Boolean, ShowPara2 As Boolean, ShowPara3 As Boolean, ShowPara4 As Boolean, ShowPara5 As Boolean
        Dim RetStr As String = ""
        Dim DbQuery As String

        ' The default count comes from Configuration2 V25; a missing row leaves it at 0.
        DbQuery = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ParameterNo = Recordset2.Fields("V25").Value
        End If


        DbQuery = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ' The group count overrides the default only when V11 is 1 and pno is not null.
            If Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(Recordset2.Fields("pno").Value) Then ParameterNo = Recordset2.Fields("pno").Value
            End If
        End If

        ' The same prefix mapping applies: a count of 4 shows Para1 to Para4, while 0 or anything
        ' above 5 shows none.
        If ParameterNo = 1 Then
            ShowPara1 = True
        ElseIf ParameterNo = 2 Then
            ShowPara1 = True
            ShowPara2 = True
        ElseIf ParameterNo = 3 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
        ElseIf ParameterNo = 4 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
            ShowPara4 = True
        ElseIf ParameterNo = 5 Then
            ShowPara1 = True
            ShowPara2 = True
            ShowPara3 = True
            ShowPara4 = True
            ShowPara5 = True
        End If
        DbQuery = "select *,(select name from master1 where code=MCode) as MU "
        DbQuery &= " ,(select name from master1 where code=ACode) as AU "
        DbQuery &= " ,(select name from master1 where code=SCode) as SU "
        DbQuery &= " from ("
        ' DueDate is added to the columns used by RefNo_Param_Qty, and T4 is still not fetched.
        DbQuery &= " select refcode,RefNo,DueDate,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        DbQuery &= " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        DbQuery &= " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        DbQuery &= " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        DbQuery &= " from VchItemRef"
        DbQuery &= " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(DbQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The result remains empty when the query returns no rows.
        RefNo_Param_Qty_DueDate = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' A null RefNo leaves the segment beginning with the separator of the first
                ' printed field.
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then
                    RefNo_Param_Qty_DueDate &= "" & Recordset2.Fields("RefNo").Value
                End If

                ' Null parameters still take an empty slot, so column positions line up across
                ' rows.
                If ShowPara1 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then
                        RefNo_Param_Qty_DueDate &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para1").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para1").Value) Then
                        RefNo_Param_Qty_DueDate &= ", "
                    End If
                End If
                If ShowPara2 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then
                        RefNo_Param_Qty_DueDate &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para2").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para2").Value) Then
                        RefNo_Param_Qty_DueDate &= ", "
                    End If
                End If
                If ShowPara3 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para3").Value) Then
                        RefNo_Param_Qty_DueDate &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para3").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para3").Value) Then
                        RefNo_Param_Qty_DueDate &= ", "
                    End If
                End If
                If ShowPara4 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para4").Value) Then
                        RefNo_Param_Qty_DueDate &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para4").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para4").Value) Then
                        RefNo_Param_Qty_DueDate &= ", "
                    End If
                End If
                If ShowPara5 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para5").Value) Then
                        RefNo_Param_Qty_DueDate &= ", " & MasterParameterCode2Name(Recordset2.Fields("Para5").Value)
                    End If
                    If IsDBNull(Recordset2.Fields("Para5").Value) Then
                        RefNo_Param_Qty_DueDate &= ", "
                    End If
                End If

                ' The main quantity is printed unconditionally, with its unit name in parentheses.
                RefNo_Param_Qty_DueDate &= ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value) & "(" & Recordset2.Fields("MU").Value & ")"

                ' Alternate and sub quantities appear only when their units exist and differ from
                ' the preceding unit, with the sub quantity nested under the alternate.
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Param_Qty_DueDate &= ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Param_Qty_DueDate &= ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If

                ' The due date is the last field of each segment here, written as day-month-year
                ' with dashes, or as an empty slot when null.
                If Not IsDBNull(Recordset2.Fields("DueDate").Value) Then
                    RefNo_Param_Qty_DueDate &= ", " & Format(Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                If IsDBNull(Recordset2.Fields("DueDate").Value) Then
                    RefNo_Param_Qty_DueDate &= ", "
                End If

                ' The terminator also follows the last row, so a non-empty result ends with " ; ".
                RefNo_Param_Qty_DueDate &= " ; "

                Recordset2.MoveNext()
            Loop
        End If
    End Function

End Class
