' Builds printable text about the references that one item row of a voucher adjusts, meaning the
' VchItemRef rows with Method = 2 for a given VchCode and ItemSrNo. It also provides two
' single-value lookups for that row. The four list builders share one query shape. An inner select
' takes the item's codes from columns v1, v4 and v8 of its master1 row. The outer select resolves
' those codes, and the item code, to master1 names. Every method reuses the shared
' DatabaseHandles.Recordset2 on Connection2 and closes it first if it is open, so calls must not
' overlap and a caller still reading Recordset2 loses its rows.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns one entry per matching reference row, ordered by RefCode, each ending in " ; ".
    ''' Example: a row with RefNo R1, IName Bolt, MainQty -5 with name Pcs, AltQty -1 with name Box,
    ''' and SU null gives "R1, Bolt, " &amp; KPMainQtyFormat(5) &amp; "(Pcs), " &amp;
    ''' KPAltQtyFormat(1) &amp; "(Box) ; ". Returns "" when no row matches.
    ''' </summary>
    Public Function RefNo_Adj_Item_Qty(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim RT As String = ""
        ' The derived table m is needed because MCode, ACode and SCode are computed per row and
        ' only then used as master1 codes to fetch the names MU, AU and SU.
        Dim SqlStr As String = "select *,(select name from master1 where code=MCode) as MU "
        SqlStr = SqlStr & " ,(select name from master1 where code=ACode) as AU "
        SqlStr = SqlStr & " ,(select name from master1 where code=SCode) as SU "
        SqlStr = SqlStr & " ,(select name from master1 where code=ItemCode) as IName "
        SqlStr = SqlStr & " from ("
        SqlStr = SqlStr & " select refcode,RefNo,ItemCode,MainQty,AltQty,SubQty "
        SqlStr = SqlStr & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        SqlStr = SqlStr & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        SqlStr = SqlStr & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        SqlStr = SqlStr & " from VchItemRef"
        ' TMPVCHCODE and Srno are Long, so they are written into the SQL as plain digits.
        SqlStr = SqlStr & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        ' ADO raises an error when Open is called on a recordset that is already open, so the
        ' shared recordset is closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' The function name serves as the string accumulator, and the result is copied to RT only
        ' at the end.
        RefNo_Adj_Item_Qty = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' A null RefNo adds nothing, so that entry starts directly with the ", " before
                ' the item name.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Item_Qty = RefNo_Adj_Item_Qty & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then RefNo_Adj_Item_Qty = RefNo_Adj_Item_Qty & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                ' A null item name still adds a separator, so the quantity lands in the same comma
                ' position for every entry.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then RefNo_Adj_Item_Qty = RefNo_Adj_Item_Qty & ", "
                ' Quantities are multiplied by -1 before formatting, so negative stored
                ' adjustments print as positive values, for example -5 becomes 5.
                RefNo_Adj_Item_Qty = RefNo_Adj_Item_Qty & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                ' The second quantity is printed only when AU exists and differs from MU. The
                ' third quantity is nested inside, so it never prints unless the second does, and
                ' SU is compared with AU rather than MU.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Item_Qty = RefNo_Adj_Item_Qty & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Item_Qty = RefNo_Adj_Item_Qty & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The terminator follows every entry, including the last one, so a non-empty
                ' result always ends in " ; ".
                RefNo_Adj_Item_Qty = RefNo_Adj_Item_Qty & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        RT = RefNo_Adj_Item_Qty
        Return RT
    End Function

    ''' <summary>
    ''' Same query and entry layout as RefNo_Adj_Item_Qty, with DueDate added after the quantities.
    ''' The date is formatted day-month-year as "dd-MM-yyyy".
    ''' </summary>
    Public Function RefNo_Adj_Item_Qty_DueDate(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim RT As String = ""
        Dim SqlStr As String = "select *,(select name from master1 where code=MCode) as MU "
        SqlStr = SqlStr & " ,(select name from master1 where code=ACode) as AU "
        SqlStr = SqlStr & " ,(select name from master1 where code=SCode) as SU "
        SqlStr = SqlStr & " ,(select name from master1 where code=ItemCode) as IName "
        SqlStr = SqlStr & " from ("
        ' DueDate is carried through the derived table, so the outer select * exposes it to the
        ' loop.
        SqlStr = SqlStr & " select refcode,RefNo,DueDate,ItemCode,MainQty,AltQty,SubQty "
        SqlStr = SqlStr & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        SqlStr = SqlStr & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        SqlStr = SqlStr & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        SqlStr = SqlStr & " from VchItemRef"
        SqlStr = SqlStr & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        RefNo_Adj_Item_Qty_DueDate = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & ", "
                RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If

                ' A present DueDate is appended as two-digit day, two-digit month and four-digit
                ' year, separated by dashes.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & ", " & Format(DatabaseHandles.Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                ' A null DueDate still appends ", ", keeping the date slot in place so entries
                ' line up.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & ", "

                RefNo_Adj_Item_Qty_DueDate = RefNo_Adj_Item_Qty_DueDate & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        RT = RefNo_Adj_Item_Qty_DueDate
        Return RT
    End Function

    ''' <summary>
    ''' Same as RefNo_Adj_Item_Qty, with the T4 column of VchItemRef appended after the quantities
    ''' under the alias TrackId.
    ''' </summary>
    Public Function RefNo_Adj_Item_Qty_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim RT As String = ""
        Dim SqlStr As String = "select *,(select name from master1 where code=MCode) as MU "
        SqlStr = SqlStr & " ,(select name from master1 where code=ACode) as AU "
        SqlStr = SqlStr & " ,(select name from master1 where code=SCode) as SU "
        SqlStr = SqlStr & " ,(select name from master1 where code=ItemCode) as IName "
        SqlStr = SqlStr & " from ("
        ' T4 is renamed to TrackId here, and the loop reads it by that alias.
        SqlStr = SqlStr & " select refcode,RefNo,T4 as TrackId,ItemCode,MainQty,AltQty,SubQty "
        SqlStr = SqlStr & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        SqlStr = SqlStr & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        SqlStr = SqlStr & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        SqlStr = SqlStr & " from VchItemRef"
        SqlStr = SqlStr & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        RefNo_Adj_Item_Qty_TrackId = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & ", "
                RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The TrackId value is appended as it stands, with no formatting.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                ' A null TrackId leaves an empty slot after its separator, so every entry has the
                ' same number of commas.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & ", "
                RefNo_Adj_Item_Qty_TrackId = RefNo_Adj_Item_Qty_TrackId & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        RT = RefNo_Adj_Item_Qty_TrackId
        Return RT
    End Function


    ''' <summary>
    ''' Combines both variants: each entry ends with the formatted DueDate followed by TrackId, then
    ''' " ; ". Each of the two fields keeps an empty slot when null.
    ''' </summary>
    Public Function RefNo_Adj_Item_Qty_DueDate_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim RT As String = ""
        Dim SqlStr As String = "select *,(select name from master1 where code=MCode) as MU "
        SqlStr = SqlStr & " ,(select name from master1 where code=ACode) as AU "
        SqlStr = SqlStr & " ,(select name from master1 where code=SCode) as SU "
        SqlStr = SqlStr & " ,(select name from master1 where code=ItemCode) as IName "
        SqlStr = SqlStr & " from ("
        ' Both DueDate and T4 (as TrackId) pass through the derived table to the outer select.
        SqlStr = SqlStr & " select refcode,RefNo,DueDate,T4 as TrackId,ItemCode,MainQty,AltQty,SubQty "
        SqlStr = SqlStr & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        SqlStr = SqlStr & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        SqlStr = SqlStr & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        SqlStr = SqlStr & " from VchItemRef"
        SqlStr = SqlStr & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        RefNo_Adj_Item_Qty_DueDate_TrackId = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", "
                RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If

                ' The order of these four checks fixes the output as date first and TrackId
                ' second; swapping them changes the printed layout.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", " & Format(DatabaseHandles.Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", "
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & ", "
                RefNo_Adj_Item_Qty_DueDate_TrackId = RefNo_Adj_Item_Qty_DueDate_TrackId & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        RT = RefNo_Adj_Item_Qty_DueDate_TrackId
        Return RT
    End Function


    ''' <summary>
    ''' Returns the TrackId (T4) of one Method = 2 row for the voucher and item, or "" when there is
    ''' no row or the value is null. The query has no ORDER BY, so the database decides which row
    ''' top 1 yields when several match.
    ''' </summary>
    Public Function RefNo_Adj_DueDate_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim RT As String = ""
        Dim SqlStr As String
        ' An item serial of 0 is treated as item 1, so Srno 0 and Srno 1 give the same result.
        If Srno = 0 Then Srno = 1

        SqlStr = " select  top 1 T4 as TrackId  "
        SqlStr = SqlStr & " from VchItemRef"
        SqlStr = SqlStr & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2 "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' The value returned is RT, not this function-name variable, so this assignment does not
        ' affect the result.
        RefNo_Adj_DueDate_TrackId = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Because of top 1, the loop body runs at most once, and RT keeps "" when TrackId
                ' is null.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then RT = DatabaseHandles.Recordset2.Fields("TrackId").Value
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return RT
    End Function
    ''' <summary>
    ''' Finds a date in two queries. First it takes the first Method = 2 row for this voucher and
    ''' item, and finds the voucher of the Method = 1 VchItemRef row that shares its refcode. Then
    ''' it reads the first vchjobdetails row of that voucher and returns the dated value of the
    ''' Method = 1 vchjobdetails row with the same refcode, formatted "dd-MM-yyyy". Returns "" when
    ''' nothing is found.
    ''' </summary>
    Public Function RefNo_Adj_DueDate(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim SqlStr As String
        Dim BLVCHCODE As Long
        ' As in RefNo_Adj_DueDate_TrackId, item serial 0 is mapped to 1.
        If Srno = 0 Then Srno = 1

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        SqlStr = "select top 1 refcode"
        ' This scalar subquery expects at most one Method = 1 row per refcode. If more rows share
        ' the refcode, the database raises an error, and if none do, vcode is null.
        SqlStr = SqlStr & ",(select vi.vchcode from VchItemRef as vi where vi.refcode=VchItemRef.refcode and vi.Method=1)  as vcode"
        SqlStr = SqlStr & " from VchItemRef where VchCode= " & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2 "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' BLVCHCODE starts at 0 and stays 0 when no row matches or vcode is null. The second query
        ' then runs with vchcode = 0.
        BLVCHCODE = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF

                ' With top 1, at most one row is read, so BLVCHCODE holds that row's vcode.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("vcode").Value) Then BLVCHCODE = DatabaseHandles.Recordset2.Fields("vcode").Value

                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If

        ' The recordset must be closed again before it is reused for the second query, because it
        ' is still open from the first one.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The second step moves from VchItemRef to vchjobdetails. It uses the voucher found in the
        ' first step and takes dated from the Method = 1 row that shares the refcode.
        SqlStr = " select top 1 refcode,(select vi.dated from vchjobdetails as vi where vi.refcode=vchjobdetails.refcode and vi.Method=1)  as vchdate"
        SqlStr = SqlStr & " from vchjobdetails where vchcode=" & BLVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Starting empty means a missing voucher, a missing row or a null date all give "".
        RefNo_Adj_DueDate = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' The date is formatted with the same "dd-MM-yyyy" pattern the list builders use,
                ' so both kinds of output print dates alike.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("vchdate").Value) Then RefNo_Adj_DueDate = Format(DatabaseHandles.Recordset2.Fields("vchdate").Value, "dd-MM-yyyy")

                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If

        ' The shared recordset is left open after this call, and the next method that uses
        ' Recordset2 closes it before opening its own query.
        Return RefNo_Adj_DueDate
    End Function


End Class
