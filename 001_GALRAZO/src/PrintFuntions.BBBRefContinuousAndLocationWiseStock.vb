' These functions build text fields for a printed layout from a voucher code and a serial number.
' Each one builds a SQL string, runs it on the shared CacheRecordset over CacheConnection, and
' appends one value per row followed by a "<NewRow>" marker. It then wraps the joined text as
' "{TEXT,<rows>,CharSize,CharAlign}". The five reference functions read masteropening rows for one
' voucher line, and the three stock functions first find a location code and then total stock per
' mastercode2 at that location. Every call closes and reopens CacheRecordset, so each function
' returns a finished string and keeps no recordset open for the caller.
Imports System.Drawing.Printing
Imports System.Math

Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns one row per masteropening row of the voucher line, each showing the total amount of
    ''' its refcode as a positive figure with a Dr./Cr. side. For example, a refcode total of -150
    ''' gives FormatAmount(150, 2) followed by "Cr.", a total of 200 gives FormatAmount(200, 2)
    ''' followed by "Dr.", and a total of 0 counts as Dr.
    ''' </summary>
    Public Function BBB_Ref_Pending_Amount_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BBB_Ref_Pending_Amount_Continuous = ""
        Dim TMPFIELDS As String, TMPSQL As String, TMPSTR As String = ""
        Dim tmparr(4) As String

        ' The correlated subquery sums amount over every masteropening row with the same refcode,
        ' not only the rows of this voucher. So the printed figure is the running balance of the
        ' reference, repeated once for each row of this line.
        tmparr(0) = "select (select sum(amount) FROM masteropening as m1 where m1.refcode=masteropening.refcode) as Pamt FROM masteropening WHERE VCHCODE="
        ' The Long parameters become text when assigned into the String array, and they are
        ' concatenated straight into the SQL.
        tmparr(1) = TMPVCHCODE
        tmparr(2) = " and ItemSrNo="
        tmparr(3) = TMPSRNO
        ' Ordering by SrNo keeps the row order identical across the five reference functions,
        ' which share this WHERE clause. So row N of one printed column belongs to the same
        ' masteropening row as row N of another.
        tmparr(4) = " order by SrNo "

        TMPSQL = String.Concat(tmparr)

        ' CacheRecordset is shared by every function here, and ADO raises an error when Open is
        ' called on a recordset that is already open, so any earlier result is closed first.
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPFIELDS = ""
        ' The loop runs only when the recordset reports a positive row count, and otherwise
        ' TMPFIELDS stays empty.
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    ' A negative total is multiplied by -1 so the amount always prints without a
                    ' sign, and the suffix alone tells the side.
                    If CDbl(CacheRecordset.Fields(0).Value) < 0 Then TMPFIELDS = TMPFIELDS & NumberToWords.FormatAmount(CacheRecordset.Fields(0).Value * -1, 2) & "Cr." & "<NewRow>"
                    If CDbl(CacheRecordset.Fields(0).Value) >= 0 Then TMPFIELDS = TMPFIELDS & NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2) & "Dr." & "<NewRow>"
                End If

                ' A null total still appends an empty row, so later rows keep their position next
                ' to the sibling columns.
                If IsDBNull(CacheRecordset.Fields(0).Value) Then
                    TMPFIELDS = TMPFIELDS & "<NewRow>"
                End If

                CacheRecordset.MoveNext()
            Loop
        End If
        ' Only a query with no rows leaves TMPFIELDS empty. A result made only of "<NewRow>"
        ' markers is not blank to Trim, so it still produces a TEXT token with empty rows.
        If Len(Trim(TMPFIELDS)) > 0 Then
            ' The array is reused to build the token. With rows "A" and "B" the result is
            ' "{TEXT,A<NewRow>B<NewRow>," then CharSize, a comma, CharAlign and "}".
            tmparr = {"{TEXT,", TMPFIELDS, ",", CharSize, ",", CharAlign, "}"}
            BBB_Ref_Pending_Amount_Continuous = String.Concat(tmparr)
        End If
    End Function

    ''' <summary>
    ''' Prints, per masteropening row of the voucher line, the master1 name whose code equals
    ''' RefGrp. If no master1 row matches, or RefGrp is null, the subquery yields null and the row
    ''' is printed blank.
    ''' </summary>
    Public Function BBB_Ref_Group_Name_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BBB_Ref_Group_Name_Continuous = ""
        Dim TMPFIELDS As String, TMPSQL As String, TMPSTR As String = ""
        Dim tmparr(4) As String

        tmparr(0) = "select (select name FROM master1 as m1 where m1.code=masteropening.RefGrp) as RefG FROM masteropening WHERE VCHCODE="
        tmparr(1) = TMPVCHCODE
        tmparr(2) = " and ItemSrNo="
        tmparr(3) = TMPSRNO
        tmparr(4) = " order by SrNo "

        TMPSQL = String.Concat(tmparr)

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPFIELDS = ""
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                ' The name goes into the field text exactly as stored, with no formatting.
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then TMPFIELDS = TMPFIELDS & CacheRecordset.Fields(0).Value & "<NewRow>"
                ' The blank row for a missing name keeps row positions aligned with the other
                ' reference columns.
                If IsDBNull(CacheRecordset.Fields(0).Value) Then TMPFIELDS = TMPFIELDS & "<NewRow>"
                CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(TMPFIELDS)) > 0 Then
            tmparr = {"{TEXT,", TMPFIELDS, ",", CharSize, ",", CharAlign, "}"}
            BBB_Ref_Group_Name_Continuous = String.Concat(tmparr)
        End If
    End Function

    ''' <summary>
    ''' Same row-per-masteropening pattern, but it resolves Saleman1 against master1 codes. A
    ''' missing or unmatched code gives an empty row.
    ''' </summary>
    Public Function BBB_Ref_Salesman1_Name_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BBB_Ref_Salesman1_Name_Continuous = ""
        Dim TMPFIELDS As String, TMPSQL As String, TMPSTR As String = ""
        Dim tmparr(4) As String

        tmparr(0) = "select (select name FROM master1 as m1 where m1.code=masteropening.Saleman1) as S1 FROM masteropening WHERE VCHCODE="
        tmparr(1) = TMPVCHCODE
        tmparr(2) = " and ItemSrNo="
        tmparr(3) = TMPSRNO
        tmparr(4) = " order by SrNo "

        TMPSQL = String.Concat(tmparr)

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPFIELDS = ""
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then TMPFIELDS = TMPFIELDS & CacheRecordset.Fields(0).Value & "<NewRow>"
                If IsDBNull(CacheRecordset.Fields(0).Value) Then TMPFIELDS = TMPFIELDS & "<NewRow>"
                CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(TMPFIELDS)) > 0 Then
            tmparr = {"{TEXT,", TMPFIELDS, ",", CharSize, ",", CharAlign, "}"}
            BBB_Ref_Salesman1_Name_Continuous = String.Concat(tmparr)
        End If
    End Function

    ''' <summary>
    ''' Same as the first salesman field but reads the Saleman2 column. Only the inner column
    ''' differs, so the row order and blank-row handling match the other reference fields.
    ''' </summary>
    Public Function BBB_Ref_Salesman2_Name_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BBB_Ref_Salesman2_Name_Continuous = ""
        Dim TMPFIELDS As String, TMPSQL As String, TMPSTR As String = ""
        Dim tmparr(4) As String

        tmparr(0) = "select (select name FROM master1 as m1 where m1.code=masteropening.Saleman2) as S1 FROM masteropening WHERE VCHCODE="
        tmparr(1) = TMPVCHCODE
        tmparr(2) = " and ItemSrNo="
        tmparr(3) = TMPSRNO
        tmparr(4) = " order by SrNo "

        TMPSQL = String.Concat(tmparr)

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPFIELDS = ""
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then TMPFIELDS = TMPFIELDS & CacheRecordset.Fields(0).Value & "<NewRow>"
                If IsDBNull(CacheRecordset.Fields(0).Value) Then TMPFIELDS = TMPFIELDS & "<NewRow>"
                CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(TMPFIELDS)) > 0 Then
            tmparr = {"{TEXT,", TMPFIELDS, ",", CharSize, ",", CharAlign, "}"}
            BBB_Ref_Salesman2_Name_Continuous = String.Concat(tmparr)
        End If
    End Function


    ''' <summary>
    ''' Same as the other salesman fields but reads the Saleman3 column. Blank rows are still
    ''' emitted for nulls so the column stays aligned.
    ''' </summary>
    Public Function BBB_Ref_Salesman3_Name_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BBB_Ref_Salesman3_Name_Continuous = ""
        Dim TMPFIELDS As String, TMPSQL As String, TMPSTR As String = ""
        Dim tmparr(4) As String

        tmparr(0) = "select (select name FROM master1 as m1 where m1.code=masteropening.Saleman3) as S1 FROM masteropening WHERE VCHCODE="
        tmparr(1) = TMPVCHCODE
        tmparr(2) = " and ItemSrNo="
        tmparr(3) = TMPSRNO
        tmparr(4) = " order by SrNo "

        TMPSQL = String.Concat(tmparr)

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPFIELDS = ""
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then TMPFIELDS = TMPFIELDS & CacheRecordset.Fields(0).Value & "<NewRow>"
                If IsDBNull(CacheRecordset.Fields(0).Value) Then TMPFIELDS = TMPFIELDS & "<NewRow>"
                CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(TMPFIELDS)) > 0 Then
            tmparr = {"{TEXT,", TMPFIELDS, ",", CharSize, ",", CharAlign, "}"}
            BBB_Ref_Salesman3_Name_Continuous = String.Concat(tmparr)
        End If
    End Function

#Region "Fetching Opening Stock Location Wise of Item to Item Grid"

    ''' <summary>
    ''' Works in two steps. It first takes the location code (Mastercode1) from the tran2 row of
    ''' this voucher line with TRANTYPE 1 or 5, then lists every mastercode2 with stock at that
    ''' location as "name : quantity", with quantities in the main-unit format. The stock is the sum
    ''' of three sources: v145 from two groups of tran2 rows and v1 from masteropnitem.
    ''' </summary>
    Public Function Item_Stock_Location_Wise_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Stock_Location_Wise_Main_Unit = ""
        Dim TMPFIELDS As String, TMPSQL As String
        Dim CHNG, LOCCODE As Long

        'TO GET THE LOC CODE
        Dim tmparr(4) As String


        tmparr(0) = "SELECT Mastercode1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = "
        tmparr(1) = TMPSRNO
        tmparr(2) = " AND VCHCODE= "
        tmparr(3) = TMPVCHCODE
        tmparr(4) = ""

        TMPSQL = String.Concat(tmparr)

        Dim rs As New ADODB.Recordset
        ' The lookup goes through QueryExecutor into a separate recordset, so it does not disturb
        ' CacheRecordset. With no ORDER BY, if several tran2 rows match, the first row returned is
        ' used.
        rs = QueryExecutor.RunSqlQueryReturn(TMPSQL, 1)

        ' LOCCODE stays 0 when no row matches or Mastercode1 is null, and the stock query then
        ' runs with mastercode1=0.
        LOCCODE = 0
        If rs.RecordCount > 0 Then
            If Not IsDBNull(rs.Fields.Item("Mastercode1").Value) Then LOCCODE = rs.Fields.Item("Mastercode1").Value

        End If

        ' The outer query wraps a UNION ALL of three per-mastercode2 sums in a derived table named
        ' v, so each source can be filtered on its own before the totals are combined.
        TMPSQL = "select sum(opnstock) as opnstockTotal1,mastercode2,MCName from (  "

        TMPSQL = TMPSQL & " select sum(v145) as opnstock,mastercode2,(select name from master1 where code=t.mastercode2 ) as MCName"
        ' First source: tran2 rows at the location with vchtype 2 or 9, leaving out AdjRecType 25
        ' and 8, summing v145.
        TMPSQL = TMPSQL & " from tran2 as t  where  t.vchtype  in (2,9) and t.mastercode1=" & LOCCODE & " and t.AdjRecType not in (25,8) group by mastercode2"


        TMPSQL = TMPSQL & " union all"
        TMPSQL = TMPSQL & " select sum(v145) as opnstock,mastercode2,(select name from master1 where code=t.mastercode2 ) as MCName "
        ' Second source: tran2 rows with trantype 1 and any of the listed vchtypes at the
        ' location, minus the listed series codes, again summing v145.
        TMPSQL = TMPSQL & " from tran2 as t  where  t.vchtype  in (11,4,8 ,5,6,7,40,41,35,10,3) "
        TMPSQL = TMPSQL & " and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)"
        TMPSQL = TMPSQL & " and t.trantype=1 and t.mastercode1=" & LOCCODE & "  group by mastercode2"

        TMPSQL = TMPSQL & " union all"

        ' Third source: opening quantities from masteropnitem for the location, taken from column
        ' v1.
        TMPSQL = TMPSQL & " select sum(v1) as opnstock,mastercode2,(select name from master1 where code=masteropnitem.mastercode2 ) as MCName "
        TMPSQL = TMPSQL & " from masteropnitem where   mastercode1=" & LOCCODE & "   group by mastercode2 ) as v "

        ' Grouping by mastercode2 and MCName merges the rows that the three branches produce for
        ' the same item. For example, branch sums 10, -4 and 25 for one mastercode2 print as a
        ' single total of 31, and rows are ordered alphabetically by name.
        TMPSQL = TMPSQL & " group by mastercode2,MCName order by MCName"


        ' CacheRecordset is closed before the stock query reuses it.
        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        TMPFIELDS = ""

        CacheRecordset.Open(TMPSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                ' A null name still writes the " : " separator, so every row keeps the "name :
                ' quantity" shape.
                If Not IsDBNull(CacheRecordset.Fields("MCName").Value) Then TMPFIELDS = TMPFIELDS & CacheRecordset.Fields("MCName").Value & " : "

                If IsDBNull(CacheRecordset.Fields("MCName").Value) Then TMPFIELDS = TMPFIELDS & " : "

                ' A null total, which can come from a null column in every branch, is printed as a
                ' formatted 0 instead of being left out.
                If Not IsDBNull(CacheRecordset.Fields("opnstockTotal1").Value) Then TMPFIELDS = TMPFIELDS & KPMainQtyFormat(CacheRecordset.Fields("opnstockTotal1").Value)
                If IsDBNull(CacheRecordset.Fields("opnstockTotal1").Value) Then TMPFIELDS = TMPFIELDS & KPMainQtyFormat(0)
                ' Each row ends with "<NewRow>" even when it is the last one, the same as in the
                ' reference fields.
                TMPFIELDS = TMPFIELDS & "<NewRow>"
                CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(TMPFIELDS)) > 0 Then
            tmparr = {"{TEXT,", TMPFIELDS, ",", CharSize, ",", CharAlign, "}"}
            Item_Stock_Location_Wise_Main_Unit = String.Concat(tmparr)
        End If
    End Function

    ''' <summary>
    ''' Alternate-unit version of the location stock listing. It has the same location lookup,
    ''' filters and grouping, but sums v146 from tran2 and v2 from masteropnitem, and formats with
    ''' KPAltQtyFormat.
    ''' </summary>
    Public Function Item_Stock_Location_Wise_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Stock_Location_Wise_Alt_Unit = ""
        Dim TMPFIELDS As String, TMPSQL As String
        Dim CHNG, LOCCODE As Long
        Dim tmparr(4) As String

        'TO GET THE LOC CODE

        tmparr(0) = "SELECT Mastercode1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = "
        tmparr(1) = TMPSRNO
        tmparr(2) = " AND VCHCODE= "
        tmparr(3) = TMPVCHCODE
        tmparr(4) = ""

        TMPSQL = String.Concat(tmparr)

        Dim rs As New ADODB.Recordset
        ' Location lookup through QueryExecutor, kept apart from CacheRecordset.
        rs = QueryExecutor.RunSqlQueryReturn(TMPSQL, 1)

        ' LOCCODE defaults to 0 when no tran2 row matches or Mastercode1 is null.
        LOCCODE = 0
        If rs.RecordCount > 0 Then
            If Not IsDBNull(rs.Fields.Item("Mastercode1").Value) Then LOCCODE = rs.Fields.Item("Mastercode1").Value

        End If

        TMPSQL = "select sum(opnstock) as opnstockTotal1,mastercode2,MCName from (  "

        ' Unlike the main-unit version, this branch and the next sum column v146.
        TMPSQL = TMPSQL & " select sum(v146) as opnstock,mastercode2,(select name from master1 where code=t.mastercode2 ) as MCName"
        TMPSQL = TMPSQL & " from tran2 as t  where  t.vchtype  in (2,9) and t.mastercode1=" & LOCCODE & " and t.AdjRecType not in (25,8) group by mastercode2"


        TMPSQL = TMPSQL & " union all"
        TMPSQL = TMPSQL & " select sum(v146) as opnstock,mastercode2,(select name from master1 where code=t.mastercode2 ) as MCName "
        TMPSQL = TMPSQL & " from tran2 as t  where  t.vchtype  in (11,4,8 ,5,6,7,40,41,35,10,3) "
        TMPSQL = TMPSQL & " and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)"
        TMPSQL = TMPSQL & " and t.trantype=1 and t.mastercode1=" & LOCCODE & "  group by mastercode2"

        TMPSQL = TMPSQL & " union all"

        ' The opening quantities for this unit come from masteropnitem column v2.
        TMPSQL = TMPSQL & " select sum(v2) as opnstock,mastercode2,(select name from master1 where code=masteropnitem.mastercode2 ) as MCName "
        TMPSQL = TMPSQL & " from masteropnitem where   mastercode1=" & LOCCODE & "   group by mastercode2 ) as v "

        ' The outer grouping adds the three branch sums for each mastercode2 into one row, ordered
        ' by name.
        TMPSQL = TMPSQL & " group by mastercode2,MCName order by MCName"


        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        TMPFIELDS = ""

        CacheRecordset.Open(TMPSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                If Not IsDBNull(CacheRecordset.Fields("MCName").Value) Then TMPFIELDS = TMPFIELDS & CacheRecordset.Fields("MCName").Value & " : "

                If IsDBNull(CacheRecordset.Fields("MCName").Value) Then TMPFIELDS = TMPFIELDS & " : "

                ' Quantities pass through KPAltQtyFormat, and a null total is shown as that format
                ' applied to 0.
                If Not IsDBNull(CacheRecordset.Fields("opnstockTotal1").Value) Then TMPFIELDS = TMPFIELDS & KPAltQtyFormat(CacheRecordset.Fields("opnstockTotal1").Value)
                If IsDBNull(CacheRecordset.Fields("opnstockTotal1").Value) Then TMPFIELDS = TMPFIELDS & KPAltQtyFormat(0)
                TMPFIELDS = TMPFIELDS & "<NewRow>"
                CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(TMPFIELDS)) > 0 Then
            tmparr = {"{TEXT,", TMPFIELDS, ",", CharSize, ",", CharAlign, "}"}
            Item_Stock_Location_Wise_Alt_Unit = String.Concat(tmparr)
        End If
    End Function

    ''' <summary>
    ''' Sub-unit version of the location stock listing. It sums v147 from tran2 and v3 from
    ''' masteropnitem, and formats with KPSubQtyFormat, while the lookup, filters, grouping and row
    ''' layout match the main-unit function.
    ''' </summary>
    Public Function Item_Stock_Location_Wise_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Stock_Location_Wise_Sub_Unit = ""
        Dim TMPFIELDS As String, TMPSQL As String
        Dim CHNG, LOCCODE As Long
        Dim tmparr(4) As String

        'TO GET THE LOC CODE

        tmparr(0) = "SELECT Mastercode1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = "
        tmparr(1) = TMPSRNO
        tmparr(2) = " AND VCHCODE= "
        tmparr(3) = TMPVCHCODE
        tmparr(4) = ""

        TMPSQL = String.Concat(tmparr)

        Dim rs As New ADODB.Recordset
        ' Location lookup through QueryExecutor, independent of CacheRecordset.
        rs = QueryExecutor.RunSqlQueryReturn(TMPSQL, 1)

        ' LOCCODE stays 0 when the lookup finds no row or a null Mastercode1.
        LOCCODE = 0
        If rs.RecordCount > 0 Then
            If Not IsDBNull(rs.Fields.Item("Mastercode1").Value) Then LOCCODE = rs.Fields.Item("Mastercode1").Value

        End If

        TMPSQL = "select sum(opnstock) as opnstockTotal1,mastercode2,MCName from (  "

        ' Both tran2 branches of this version sum column v147.
        TMPSQL = TMPSQL & " select sum(v147) as opnstock,mastercode2,(select name from master1 where code=t.mastercode2 ) as MCName"
        TMPSQL = TMPSQL & " from tran2 as t  where  t.vchtype  in (2,9) and t.mastercode1=" & LOCCODE & " and t.AdjRecType not in (25,8) group by mastercode2"


        TMPSQL = TMPSQL & " union all"
        TMPSQL = TMPSQL & " select sum(v147) as opnstock,mastercode2,(select name from master1 where code=t.mastercode2 ) as MCName "
        TMPSQL = TMPSQL & " from tran2 as t  where  t.vchtype  in (11,4,8 ,5,6,7,40,41,35,10,3) "
        TMPSQL = TMPSQL & " and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)"
        TMPSQL = TMPSQL & " and t.trantype=1 and t.mastercode1=" & LOCCODE & "  group by mastercode2"

        TMPSQL = TMPSQL & " union all"

        ' The opening quantities for this unit come from masteropnitem column v3.
        TMPSQL = TMPSQL & " select sum(v3) as opnstock,mastercode2,(select name from master1 where code=masteropnitem.mastercode2 ) as MCName "
        TMPSQL = TMPSQL & " from masteropnitem where   mastercode1=" & LOCCODE & "   group by mastercode2 ) as v "

        ' The three branch rows for one mastercode2 collapse into one total, listed in name order.
        TMPSQL = TMPSQL & " group by mastercode2,MCName order by MCName"


        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        TMPFIELDS = ""

        CacheRecordset.Open(TMPSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                If Not IsDBNull(CacheRecordset.Fields("MCName").Value) Then TMPFIELDS = TMPFIELDS & CacheRecordset.Fields("MCName").Value & " : "

                If IsDBNull(CacheRecordset.Fields("MCName").Value) Then TMPFIELDS = TMPFIELDS & " : "

                ' Totals are formatted with KPSubQtyFormat, and a null total prints as a formatted
                ' 0.
                If Not IsDBNull(CacheRecordset.Fields("opnstockTotal1").Value) Then TMPFIELDS = TMPFIELDS & KPSubQtyFormat(CacheRecordset.Fields("opnstockTotal1").Value)
                If IsDBNull(CacheRecordset.Fields("opnstockTotal1").Value) Then TMPFIELDS = TMPFIELDS & KPSubQtyFormat(0)
                TMPFIELDS = TMPFIELDS & "<NewRow>"
                CacheRecordset.MoveNext()
            Loop
        End If

        ' Returns an empty string only when the query returned no rows. Otherwise the rows are
        ' wrapped in the TEXT token with CharSize and CharAlign.
        If Len(Trim(TMPFIELDS)) > 0 Then
            tmparr = {"{TEXT,", TMPFIELDS, ",", CharSize, ",", CharAlign, "}"}
            Item_Stock_Location_Wise_Sub_Unit = String.Concat(tmparr)
        End If
    End Function

#End Region

End Class
