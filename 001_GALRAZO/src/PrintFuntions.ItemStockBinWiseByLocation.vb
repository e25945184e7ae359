' Builds printable bin-wise stock text for the item on one voucher line, in the main, alternate or
' sub unit. Each function first reads the line's codes from TRAN2 by voucher code and serial
' number. It then sums one quantity column of masterbinitem per mastercode1 and mastercode2 pair,
' leaving out vouchers matched through tran1, and joins each pair's names and formatted quantity
' into rows ended by <NewRow>. The Current_Location variants also keep only rows whose mastercode1
' equals the line's mastercode2. All functions close and reopen the shared
' DatabaseHandles.CacheRecordset, so they must not run while other code is reading that recordset.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the main-unit (v1) stock per bin, limited to the location held in the voucher line's
    ''' mastercode2, as a {TEXT,...} print tag, or an empty string when nothing is found.
    ''' </summary>
    Public Function Item_Stock_BIN_Wise_Main_Unit_Current_Location(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ItmCode As Long
        Dim tmpmanlst As String
        Dim RSITMSRL As ADODB.Recordset
        Dim ITMSRLSTR As String
        Dim Mastercode2 As Long

        ' The empty default is what the caller gets whenever the bin query returns no rows.
        Item_Stock_BIN_Wise_Main_Unit_Current_Location = ""

        ' TMPVCHCODE and TMPSRNO pick one line of the voucher; only TRANTYPE 1 or 5 rows qualify,
        ' and only the first returned row is read.
        ITMSRLSTR = "SELECT Mastercode1,mastercode2 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        RSITMSRL = New ADODB.Recordset
        RSITMSRL = AppGlobals.QueryExecutor.RunSqlQueryReturn(ITMSRLSTR, 1)
        ' When no TRAN2 row matches, or its codes are null, both stay 0 and the bin query below
        ' still runs with these zeros instead of stopping early.
        ItmCode = 0
        Mastercode2 = 0
        If RSITMSRL.RecordCount > 0 Then
            ' Field values arrive as Object; with Option Strict Off they are converted to Long
            ' implicitly here.
            If Not IsDBNull(RSITMSRL.Fields("Mastercode1").Value) Then ItmCode = RSITMSRL.Fields("Mastercode1").Value
            If Not IsDBNull(RSITMSRL.Fields("mastercode2").Value) Then Mastercode2 = RSITMSRL.Fields("mastercode2").Value
        End If

        ' v1 is summed across all matching movements, so qty is the net main-unit quantity for
        ' each location and bin pair rather than one movement.
        ITMSRLSTR = " select * from ( select sum(v1) as qty"
        ITMSRLSTR = ITMSRLSTR + ",mastercode1,(select name from master1 where code =masterbinitem.mastercode1) as MCName"
        ITMSRLSTR = ITMSRLSTR + ",mastercode2,(select name from master1 where code =masterbinitem.mastercode2) as BinName"
        ' The transaction's mastercode2 is compared with the bin table's mastercode1 column, which
        ' narrows the output to that single value; the vchtype list decides which movements count
        ' at all.
        ITMSRLSTR = ITMSRLSTR + " from masterbinitem where   mastercode=" & ItmCode & " and mastercode1 = " & Mastercode2 & "  and vchtype in (2,10,9,3,11,4,8,5,6,7,40,41,35,0) "
        ' Any voucher found in tran1 with vchtype 2 or 9 and AdjRecType 25 or 8, or in one of the
        ' listed series, is dropped from the sum.
        ITMSRLSTR = ITMSRLSTR + " and vchcode not in (select vchcode from tran1 where  (vchtype  in (2,9) and AdjRecType in (25,8)) "
        ITMSRLSTR = ITMSRLSTR + " or  seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
        ' Grouping by both codes gives one row per pair; the outer select exists so the result can
        ' be ordered by the looked-up names instead of the codes.
        ITMSRLSTR = ITMSRLSTR + " group by mastercode1,mastercode2 ) as v order by MCName,BinName"

        ' CacheRecordset is shared state; it must be closed before Open, which fails on an already
        ' open recordset, and whatever it held before is lost.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        tmpmanlst = ""
        DatabaseHandles.CacheRecordset.Open(ITMSRLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Rows are appended only when RecordCount reports a positive count; otherwise tmpmanlst
        ' stays empty and the function returns "".
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF

                ' A null name still writes its " : " separator, so every row keeps three fields.
                ' Example: MCName "A", BinName null, qty 5 gives "A :  : " followed by
                ' KPMainQtyFormat(5).
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("MCName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst + " : "
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("BinName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst + " : "
                ' A null sum is printed as a formatted zero, so the quantity field is never empty.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields("qty").Value)
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPMainQtyFormat(0)
                ' <NewRow> separates rows inside the single TEXT value; the last row also ends
                ' with it.
                tmpmanlst = tmpmanlst + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Trim guards against a string of blanks; the tag carries the rows followed by the current
        ' CharSize and CharAlign values.
        If Len(Trim(tmpmanlst)) > 0 Then Item_Stock_BIN_Wise_Main_Unit_Current_Location = "{TEXT," & tmpmanlst & "," & CharSize & "," & CharAlign & "}"

    End Function
    ''' <summary>
    ''' Same lookup and output as the main-unit location version, but sums v2 and formats it with
    ''' KPAltQtyFormat.
    ''' </summary>
    Public Function Item_Stock_BIN_Wise_Alt_Unit_Current_Location(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ItmCode As Long
        Dim tmpmanlst As String
        Dim RSITMSRL As ADODB.Recordset
        Dim ITMSRLSTR As String
        Dim Mastercode2 As Long

        Item_Stock_BIN_Wise_Alt_Unit_Current_Location = ""

        ' Reads both codes of the voucher line, because mastercode2 limits the bins shown below.
        ITMSRLSTR = "SELECT Mastercode1,mastercode2 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        RSITMSRL = New ADODB.Recordset
        RSITMSRL = AppGlobals.QueryExecutor.RunSqlQueryReturn(ITMSRLSTR, 1)
        ItmCode = 0
        Mastercode2 = 0
        If RSITMSRL.RecordCount > 0 Then
            If Not IsDBNull(RSITMSRL.Fields("Mastercode1").Value) Then ItmCode = RSITMSRL.Fields("Mastercode1").Value
            If Not IsDBNull(RSITMSRL.Fields("mastercode2").Value) Then Mastercode2 = RSITMSRL.Fields("mastercode2").Value
        End If

        ' v2 replaces v1; the filters, grouping and ordering match the main-unit location query,
        ' so the two outputs list the same pairs.
        ITMSRLSTR = " select * from ( select sum(v2) as qty"
        ITMSRLSTR = ITMSRLSTR + ",mastercode1,(select name from master1 where code =masterbinitem.mastercode1) as MCName"
        ITMSRLSTR = ITMSRLSTR + ",mastercode2,(select name from master1 where code =masterbinitem.mastercode2) as BinName"
        ITMSRLSTR = ITMSRLSTR + " from masterbinitem where   mastercode=" & ItmCode & " and mastercode1 = " & Mastercode2 & "  and vchtype in (2,10,9,3,11,4,8,5,6,7,40,41,35,0) "
        ITMSRLSTR = ITMSRLSTR + " and vchcode not in (select vchcode from tran1 where  (vchtype  in (2,9) and AdjRecType in (25,8)) "
        ITMSRLSTR = ITMSRLSTR + " or  seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
        ITMSRLSTR = ITMSRLSTR + " group by mastercode1,mastercode2 ) as v order by MCName,BinName"

        ' Closing here also discards any rows a previous call left in the shared recordset.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        tmpmanlst = ""
        DatabaseHandles.CacheRecordset.Open(ITMSRLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("MCName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst + " : "
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("BinName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst + " : "
                ' Alternate-unit sums go through KPAltQtyFormat, and a null sum is printed as
                ' KPAltQtyFormat(0).
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields("qty").Value)
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPAltQtyFormat(0)
                tmpmanlst = tmpmanlst + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Returns "" unless at least one non-blank row was built.
        If Len(Trim(tmpmanlst)) > 0 Then
            Item_Stock_BIN_Wise_Alt_Unit_Current_Location = "{TEXT," & tmpmanlst & "," & CharSize & "," & CharAlign & "}"
        End If

    End Function
    ''' <summary>
    ''' Sub-unit counterpart of the location versions: sums v3 and formats with KPSubQtyFormat,
    ''' otherwise following the same steps.
    ''' </summary>
    Public Function Item_Stock_BIN_Wise_Sub_Unit_Current_Location(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ItmCode As Long
        Dim tmpmanlst As String
        Dim RSITMSRL As ADODB.Recordset
        Dim ITMSRLSTR As String
        Dim Mastercode2 As Long

        Item_Stock_BIN_Wise_Sub_Unit_Current_Location = ""

        ' With no matching line, ItmCode and Mastercode2 remain 0 and the bin query searches for
        ' item 0.
        ITMSRLSTR = "SELECT Mastercode1,mastercode2 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        RSITMSRL = New ADODB.Recordset
        RSITMSRL = AppGlobals.QueryExecutor.RunSqlQueryReturn(ITMSRLSTR, 1)
        ItmCode = 0
        Mastercode2 = 0
        If RSITMSRL.RecordCount > 0 Then
            If Not IsDBNull(RSITMSRL.Fields("Mastercode1").Value) Then ItmCode = RSITMSRL.Fields("Mastercode1").Value
            If Not IsDBNull(RSITMSRL.Fields("mastercode2").Value) Then Mastercode2 = RSITMSRL.Fields("mastercode2").Value
        End If

        ' v3 is the column summed for the sub unit; only this location-filtered form exists for it
        ' here.
        ITMSRLSTR = " select * from ( select sum(v3) as qty"
        ITMSRLSTR = ITMSRLSTR + ",mastercode1,(select name from master1 where code =masterbinitem.mastercode1) as MCName"
        ITMSRLSTR = ITMSRLSTR + ",mastercode2,(select name from master1 where code =masterbinitem.mastercode2) as BinName"
        ITMSRLSTR = ITMSRLSTR + " from masterbinitem where   mastercode=" & ItmCode & " and mastercode1 = " & Mastercode2 & "  and vchtype in (2,10,9,3,11,4,8,5,6,7,40,41,35,0) "
        ITMSRLSTR = ITMSRLSTR + " and vchcode not in (select vchcode from tran1 where  (vchtype  in (2,9) and AdjRecType in (25,8)) "
        ITMSRLSTR = ITMSRLSTR + " or  seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
        ITMSRLSTR = ITMSRLSTR + " group by mastercode1,mastercode2 ) as v order by MCName,BinName"

        ' Same shared-recordset rule as above: close if open, then reopen with the new query.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        tmpmanlst = ""
        DatabaseHandles.CacheRecordset.Open(ITMSRLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("MCName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst + " : "
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("BinName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst + " : "
                ' Each row reads name, then bin, then sub-unit quantity, for example "A : B : "
                ' followed by KPSubQtyFormat(2) and then <NewRow>.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields("qty").Value)
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPSubQtyFormat(0)
                tmpmanlst = tmpmanlst + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' The tag is built only from a non-empty row list.
        If Len(Trim(tmpmanlst)) > 0 Then
            Item_Stock_BIN_Wise_Sub_Unit_Current_Location = "{TEXT," & tmpmanlst & "," & CharSize & "," & CharAlign & "}"
        End If

    End Function
    ''' <summary>
    ''' Main-unit stock per bin with no location filter: every mastercode1 and mastercode2 pair of
    ''' the item appears, one row each.
    ''' </summary>
    Public Function Item_Stock_BIN_Wise_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ItmCode As Long
        Dim tmpmanlst As String
        Dim RSITMSRL As ADODB.Recordset
        Dim ITMSRLSTR As String

        Item_Stock_BIN_Wise_Main_Unit = ""

        ' Only Mastercode1 is needed, because this version does not restrict the location.
        ITMSRLSTR = "SELECT Mastercode1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        RSITMSRL = New ADODB.Recordset
        RSITMSRL = AppGlobals.QueryExecutor.RunSqlQueryReturn(ITMSRLSTR, 1)
        ' Stays 0 when the voucher line is missing or its item code is null.
        ItmCode = 0
        If RSITMSRL.RecordCount > 0 Then
            If Not IsDBNull(RSITMSRL.Fields("Mastercode1").Value) Then ItmCode = RSITMSRL.Fields("Mastercode1").Value
        End If

        ' Sums v1 per pair, as in the location version, so the totals cover all locations.
        ITMSRLSTR = " select * from ( select sum(v1) as qty"
        ITMSRLSTR = ITMSRLSTR + ",mastercode1,(select name from master1 where code =masterbinitem.mastercode1) as MCName"
        ITMSRLSTR = ITMSRLSTR + ",mastercode2,(select name from master1 where code =masterbinitem.mastercode2) as BinName"
        ' Without the mastercode1 condition, the item code and the voucher-type list alone select
        ' the movements.
        ITMSRLSTR = ITMSRLSTR + " from masterbinitem where   mastercode=" & ItmCode & "  and vchtype in (2,10,9,3,11,4,8,5,6,7,40,41,35,0) "
        ITMSRLSTR = ITMSRLSTR + " and vchcode not in (select vchcode from tran1 where  (vchtype  in (2,9) and AdjRecType in (25,8)) "
        ITMSRLSTR = ITMSRLSTR + " or  seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
        ITMSRLSTR = ITMSRLSTR + " group by mastercode1,mastercode2 ) as v order by MCName,BinName"

        ' Reuses the shared CacheRecordset in the same way as the other functions, replacing its
        ' earlier contents.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        tmpmanlst = ""
        DatabaseHandles.CacheRecordset.Open(ITMSRLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("MCName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst + " : "
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("BinName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst + " : "
                ' Quantities use KPMainQtyFormat, and a null sum prints as a formatted zero.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields("qty").Value)
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPMainQtyFormat(0)
                tmpmanlst = tmpmanlst + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' The row list is wrapped with CharSize and CharAlign only when it is not blank.
        If Len(Trim(tmpmanlst)) > 0 Then Item_Stock_BIN_Wise_Main_Unit = "{TEXT," & tmpmanlst & "," & CharSize & "," & CharAlign & "}"

    End Function
    ''' <summary>
    ''' Alternate-unit version of the unfiltered bin listing: sums v2 over all pairs for the item.
    ''' </summary>
    Public Function Item_Stock_BIN_Wise_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ItmCode As Long
        Dim tmpmanlst As String
        Dim RSITMSRL As ADODB.Recordset
        Dim ITMSRLSTR As String

        Item_Stock_BIN_Wise_Alt_Unit = ""

        ' Reads the item code of the line picked by voucher code and serial number.
        ITMSRLSTR = "SELECT Mastercode1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        RSITMSRL = New ADODB.Recordset
        RSITMSRL = AppGlobals.QueryExecutor.RunSqlQueryReturn(ITMSRLSTR, 1)
        ItmCode = 0
        If RSITMSRL.RecordCount > 0 Then
            If Not IsDBNull(RSITMSRL.Fields("Mastercode1").Value) Then ItmCode = RSITMSRL.Fields("Mastercode1").Value
        End If

        ' v2 summed per pair; the exclusions and ordering are the same as in every other query
        ' here.
        ITMSRLSTR = " select * from ( select sum(v2) as qty"
        ITMSRLSTR = ITMSRLSTR + ",mastercode1,(select name from master1 where code =masterbinitem.mastercode1) as MCName"
        ITMSRLSTR = ITMSRLSTR + ",mastercode2,(select name from master1 where code =masterbinitem.mastercode2) as BinName"
        ITMSRLSTR = ITMSRLSTR + " from masterbinitem where   mastercode=" & ItmCode & "  and vchtype in (2,10,9,3,11,4,8,5,6,7,40,41,35,0) "
        ITMSRLSTR = ITMSRLSTR + " and vchcode not in (select vchcode from tran1 where  (vchtype  in (2,9) and AdjRecType in (25,8)) "
        ITMSRLSTR = ITMSRLSTR + " or  seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
        ITMSRLSTR = ITMSRLSTR + " group by mastercode1,mastercode2 ) as v order by MCName,BinName"

        ' Shared recordset: closed if open, then reopened for this query.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        tmpmanlst = ""
        DatabaseHandles.CacheRecordset.Open(ITMSRLSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("MCName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then tmpmanlst = tmpmanlst + " : "
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst & DatabaseHandles.CacheRecordset.Fields("BinName").Value & " : "
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then tmpmanlst = tmpmanlst + " : "
                ' Formats each alternate-unit sum with KPAltQtyFormat, using KPAltQtyFormat(0) for
                ' a null sum.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields("qty").Value)
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then tmpmanlst = tmpmanlst + KPAltQtyFormat(0)
                tmpmanlst = tmpmanlst + "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Produces the TEXT tag only when at least one row was appended; otherwise the empty
        ' default set at entry is returned.
        If Len(Trim(tmpmanlst)) > 0 Then
            Item_Stock_BIN_Wise_Alt_Unit = "{TEXT," & tmpmanlst & "," & CharSize & "," & CharAlign & "}"
        End If

    End Function

End Class
