' Works out a per-unit cost rate for one item under one MC code as of a given date, picking a
' valuation rule by StkValueMethod and returning a Double passed through
' NumberToWords.FormatAmount with 2 places. One ADO recordset on DatabaseHandles.Connection2 is
' reused for every query, so each step closes it if open before the next Open, and the end closes
' it. A decimal-places setting read first from Configuration2 feeds the intermediate formatting of
' the running-average method 3. Methods 1 and 2 start from a rate stored on Master1 and let later
' sources override it, 5 takes a stored Master1 rate, and 0 takes the rate of the first
' non-negative layer. Any other method value leaves the rate at zero.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.OleDb
Imports System
Imports Microsoft.Office.Interop
Partial Public Class MasterService

    ' ''***************************************************** Costing Sheet
    ' '' CHANGE ON 15-APR-2008 FOR ITEMWISE COSTING SHEET (WEIGHTED AVERAGE)
    ' ''***************************************************** Costing Sheet

    Public Function CostSheetCostingMCWise(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal StkValueMethod As Integer) As Double
        ' Stays 0 if the Configuration2 row is missing; only method 3 uses it, as the places
        ' argument of FormatAmount.
        Dim DecPlc As Integer
        CostSheetCostingMCWise = 0
        Dim rsTemp As Recordset
        Dim SqlStr4 As String, rsTemp4 As Recordset
        Dim Vch As String
        Dim MCQty As Double, ItemRate As Double
        Dim SqlStr5 As String


        Dim PQTY As Double, PAmt As Double, BQty As Double, BalQty As Double, LayerFlag As Double, LayerAmt As Double
        ' AvgRate, OPQty, CLOStk and CLOStkVal carry method 3's running average; CSQty and CSAmt
        ' belong to method 0's layer walk.
        Dim AvgRate As Double, CSQty As Double, CSAmt As Double, OPQty As Double
        Dim CLOStk As Double, CLOStkVal As Double


        Dim MainQty As Double

        MainQty = 0
        ItemRate = 0
        MCQty = 0
        SqlStr5 = "Select v1,v8 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        rsTemp = New Recordset
        rsTemp.CursorLocation = CursorLocationEnum.adUseClient
        If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
        ' A client-side cursor is set on the line above so that RecordCount is filled in, which
        ' every RecordCount > 0 test below relies on.
        rsTemp.Open(SqlStr5, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsTemp.RecordCount > 0 Then
            DecPlc = rsTemp.Fields("v8").Value
        End If
        ' Voucher types left out of the main movement queries; 9 and 2 are in this list and come
        ' back through a second union branch that also filters on adjrectype, so those rows are
        ' counted once.
        Vch = "and vchtype not in (12,13,26,27,30,31,32,39,9,2,0,36,42,43,44)"
        rsTemp4 = New Recordset
        SqlStr4 = ""
        If StkValueMethod = 1 Or StkValueMethod = 5 Or StkValueMethod = 2 Then
            ' SUM without GROUP BY always returns one row, with NULL when nothing matches, which
            ' is why the value is checked with IsDBNull rather than relying on RecordCount.
            SqlStr4 = "select sum(v1) as MainOpnStock,sum(v4) as MainOpnAmt from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " "
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                If Not IsDBNull(rsTemp.Fields("MainOpnStock").Value) Then
                    MainQty = rsTemp.Fields("MainOpnStock").Value
                End If
            End If

            SqlStr4 = ""
            SqlStr4 = SqlStr4 & "select sum(V145) as T_Main from ( "
            ' First branch: type-1 movements up to and including Dated, minus the excluded voucher
            ' types and any voucher whose tran1 series is in the listed set.
            SqlStr4 = SqlStr4 & "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & Vch & " and mastercode2=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            SqlStr4 = SqlStr4 & " union all "
            ' Second branch: the type 9 and 2 rows the Vch filter removed, kept only when
            ' adjrectype is not 25 or 8, with the same series exclusion.
            SqlStr4 = SqlStr4 & "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            SqlStr4 = SqlStr4 & " ) as v "
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                If Not IsDBNull(rsTemp.Fields("T_Main").Value) Then
                    MainQty = MainQty + rsTemp.Fields("T_Main").Value
                End If
            End If
        Else
            MainQty = 0
        End If

        SqlStr4 = ""
        ' Method 1 takes a rate from three sources in turn, each overriding the last when it gives
        ' a nonzero result: Master1.V22, the opening amount over the opening quantity, then the
        ' latest type-2 row.
        If StkValueMethod = 1 Then
            SqlStr4 = "select V22 from Master1 where Code=" & ItemCode & ""
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                Do While Not rsTemp.EOF
                    ' If more than one row matches, the last one read wins.
                    If Not IsDBNull(rsTemp.Fields("V22").Value) Then MCQty = rsTemp.Fields("V22").Value
                    rsTemp.MoveNext()
                Loop
            End If

            SqlStr4 = "select sum(v1) as MQty,Sum(v4) as MAmt from masteropnitem where mastercode1=" & ItemCode & "   and mastercode2=" & MCCode & " "
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                Do While Not rsTemp.EOF
                    ' The zero-quantity guard avoids dividing by zero; e.g. an opening quantity of
                    ' 50 worth 600 sets MCQty to 12.
                    If Not IsDBNull(rsTemp.Fields("MQty").Value) AndAlso CDbl(rsTemp.Fields("MQty").Value) <> 0 Then MCQty = CDbl(rsTemp.Fields("MAmt").Value) / CDbl(rsTemp.Fields("MQty").Value)
                    rsTemp.MoveNext()
                Loop
            End If

            ' TOP 1 with ORDER BY dated DESC picks the most recent type-2 row on or before Dated;
            ' rows sharing that date come back in no fixed order.
            SqlStr4 = "select top 1 v145 ,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
            SqlStr4 = SqlStr4 & " and mastercode2=" & MCCode & " "
            SqlStr4 = SqlStr4 & " order by dated desc "
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                Do While Not rsTemp.EOF
                    ' e.g. v145 = 20 and v151 = 260 replaces the earlier figure with 13.
                    If Not IsDBNull(rsTemp.Fields("v145").Value) AndAlso CDbl(rsTemp.Fields("v145").Value) <> 0 Then MCQty = CDbl(rsTemp.Fields("v151").Value) / CDbl(rsTemp.Fields("v145").Value)
                    rsTemp.MoveNext()
                Loop
            End If
            ' When every source gave zero, ItemRate stays 0 and the function returns 0.
            If MCQty <> 0 Then ItemRate = MCQty

        ElseIf StkValueMethod = 5 Then
            SqlStr4 = "select v31 from master1 where code=" & ItemCode & " "
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                Do While Not rsTemp.EOF
                    ' Method 5 uses the stored Master1 v31 value directly as the rate, with no
                    ' transaction lookup.
                    ItemRate = rsTemp.Fields("v31").Value
                    rsTemp.MoveNext()
                Loop
            End If

        ElseIf StkValueMethod = 2 Then
            SqlStr4 = "select v19 from Master1 where Code=" & ItemCode & ""
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                Do While Not rsTemp.EOF
                    ' Method 2 starts from Master1.V19 and then prefers the latest type-9 row on
                    ' or before Dated.
                    If Not IsDBNull(rsTemp.Fields("V19").Value) Then MCQty = rsTemp.Fields("V19").Value
                    rsTemp.MoveNext()
                Loop
            End If

            SqlStr4 = "select top 1 v145,v146,v147,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  "
            SqlStr4 = SqlStr4 & " and mastercode2=" & MCCode & " "
            SqlStr4 = SqlStr4 & " order by dated desc "
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                Do While Not rsTemp.EOF
                    ' v145 is negated before dividing, so e.g. v145 = -4 with v151 = 48 gives a
                    ' positive rate of 12.
                    If Not IsDBNull(rsTemp.Fields("v145").Value) Then MCQty = CDbl(rsTemp.Fields("v151").Value) / CDbl(rsTemp.Fields("v145").Value * -1)
                    rsTemp.MoveNext()
                Loop
            End If
            If MCQty <> 0 Then ItemRate = MCQty

        ElseIf StkValueMethod = 0 Then
            ' Opening rows are given vchcode 0 so that, sorted by vchcode ascending, they come
            ' before every transaction row.
            SqlStr4 = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & ItemCode & ""
            SqlStr4 = SqlStr4 & " and mastercode2=" & MCCode & " "
            SqlStr4 = SqlStr4 & "   union all"
            SqlStr4 = SqlStr4 & " select  v145,v151,vchcode from tran2 where mastercode1=" & ItemCode & " and vchtype in (" & 3 & "," & 2 & "," & 5 & " ," & 8 & "," & 6 & "," & 4 & ") and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            SqlStr4 = SqlStr4 & " and mastercode2=" & MCCode & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (" & 9 & "," & 2 & ")) "
            SqlStr4 = SqlStr4 & "   ) as v order by vchcode asc"
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            BQty = 0
            BalQty = 0
            LayerAmt = 0
            CSAmt = 0
            LayerFlag = 0
            CSQty = 0
            BalQty = 0
            If rsTemp.RecordCount > 0 Then
                Do While Not rsTemp.EOF
                    ' With CSQty starting at zero, the first row whose v1 is zero or more sets
                    ' CSAmt to its v4 / v1 and ends the loop, and rows with a negative v1 before
                    ' it are passed over; e.g. an opening v1 = 100 worth 1250 gives 12.5.
                    If CDbl(rsTemp.Fields("v1").Value) - CSQty >= 0 Then
                        CSAmt = CDbl(rsTemp.Fields("v4").Value) / CDbl(rsTemp.Fields("v1").Value)
                        LayerFlag = 0
                        Exit Do
                    ElseIf CDbl(rsTemp.Fields("v1").Value) - BalQty <= 0 And BalQty <> 0 Then
                        If LayerFlag = 0 Then
                            BalQty = CSQty - CDbl(rsTemp.Fields("v1").Value)
                            CSQty = CDbl(rsTemp.Fields("v1").Value) - ItemRate
                            LayerFlag = 1
                        Else
                            BalQty = BalQty - CDbl(rsTemp.Fields("v1").Value)
                            CSQty = CDbl(rsTemp.Fields("v1").Value)
                        End If
                        LayerAmt = CDbl(rsTemp.Fields("v4").Value) / CDbl(rsTemp.Fields("v1").Value) * CSQty
                        CSAmt = CSAmt + LayerAmt
                        MainQty = MainQty + rsTemp.Fields("v1").Value
                        LayerFlag = 1
                    ElseIf CDbl(rsTemp.Fields("v1").Value) - BalQty >= 0 And BalQty <> 0 Then
                        MainQty = MainQty + rsTemp.Fields("v1").Value
                        BalQty = CDbl(rsTemp.Fields("v4").Value) / CDbl(rsTemp.Fields("v1").Value) * BalQty
                        CSAmt = CSAmt + BalQty
                        BalQty = 0
                        LayerFlag = 1
                    End If
                    rsTemp.MoveNext()
                Loop
            End If

            ' Both the single-layer and the layered outcome, whatever the sign of MainQty, return
            ' CSAmt as the rate.
            If LayerFlag = 0 Then
                ItemRate = CSAmt
            ElseIf LayerFlag = 1 Then
                If MainQty < 0 Then
                    ItemRate = CSAmt
                Else
                    ItemRate = CSAmt
                End If
            End If

        ElseIf StkValueMethod = 3 Then
            SqlStr4 = ""
            SqlStr4 = SqlStr4 & "select sum(v1) as MainOpnStock,sum(v4) as OpnValue from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " "
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            PQTY = 0
            AvgRate = 0
            CLOStk = 0
            OPQty = 0
            CLOStkVal = 0
            PAmt = 0
            If rsTemp.RecordCount > 0 Then
                ' Opening quantity seeds both the running closing stock and the quantity the
                ' average is based on, and the opening value seeds the running stock value.
                If Not IsDBNull(rsTemp.Fields("MainOpnStock").Value) Then CLOStk = rsTemp.Fields("MainOpnStock").Value
                If Not IsDBNull(rsTemp.Fields("MainOpnStock").Value) Then OPQty = rsTemp.Fields("MainOpnStock").Value
                If Not IsDBNull(rsTemp.Fields("OpnValue").Value) Then CLOStkVal = rsTemp.Fields("OpnValue").Value
            End If

            ' Movements are summed per voucher line (dated, vchcode, vchno, vchtype, srno) and
            ' replayed in date, type and number order, using the same two-branch filter as MainQty
            ' above.
            SqlStr4 = "select dated,vchcode,vchno,vchtype,srno"
            SqlStr4 = SqlStr4 & ",sum(V145) as T_Main,sum(V151) as T_Total from ("
            SqlStr4 = SqlStr4 & " select dated,vchcode,vchno,vchtype,srno"
            SqlStr4 = SqlStr4 & ",v145,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & Vch & " and mastercode2=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            SqlStr4 = SqlStr4 & " union all "
            SqlStr4 = SqlStr4 & " select dated,vchcode,vchno,vchtype,srno"
            SqlStr4 = SqlStr4 & ",v145,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            SqlStr4 = SqlStr4 & " ) as v group by dated,vchcode,vchno,vchtype,srno order by dated,vchtype,vchno"
            If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp.Open(SqlStr4, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            ' Each group updates closing stock first, then adjusts the stock value by the sign of
            ' its quantity: receipts, value-only lines, or issues.
            Do While Not rsTemp.EOF
                PAmt = 0
                If Not IsDBNull(rsTemp.Fields("T_Main").Value) Then PQTY = rsTemp.Fields("T_Main").Value
                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then PAmt = rsTemp.Fields("T_Total").Value
                CLOStk = CLOStk + PQTY
                If PQTY > 0 Then
                    ' The stock being negative in both quantity and value is handled separately so
                    ' that the averages below are not taken from a negative base.
                    If OPQty < 0 And CLOStkVal < 0 Then
                        If rsTemp.Fields("vchtype").Value = 9 Or rsTemp.Fields("vchtype").Value = 3 Then
                            CLOStkVal = CLOStkVal
                            ' Adds the incoming quantity at the old average; e.g. OPQty -5, value
                            ' -50 and PQTY 8 give -50 / -5 * 8 - 50 = 30.
                            CLOStkVal = CLOStkVal / OPQty * PQTY + CLOStkVal
                        Else
                            CLOStkVal = PAmt
                            ' Prices the whole new closing stock at this receipt's own rate; e.g.
                            ' PAmt 96 for PQTY 8 with CLOStk 3 gives 12 * 3 = 36.
                            CLOStkVal = CDbl(NumberToWords.FormatAmount(CLOStkVal / PQTY, DecPlc)) * CLOStk
                        End If
                    Else
                        If rsTemp.Fields("vchtype").Value = 9 Or rsTemp.Fields("vchtype").Value = 3 Then
                            CLOStkVal = CLOStkVal
                            ' Types 9 and 3 revalue the new closing stock at the previous average
                            ' rather than adding PAmt.
                            CLOStkVal = CDbl(NumberToWords.FormatAmount(CLOStkVal / OPQty, DecPlc)) * CLOStk
                        ElseIf PQTY > CLOStk Then
                            CLOStkVal = CLOStkVal + PAmt
                            CLOStkVal = CDbl(NumberToWords.FormatAmount(CLOStkVal / PQTY, DecPlc)) * CLOStk
                        Else
                            ' Normal receipt: e.g. 10 units worth 100 plus 5 for 60 gives 15 units
                            ' worth 160.
                            CLOStkVal = CLOStkVal + PAmt
                        End If
                    End If
                    ' The average base moves only on receipts and on issues outside the negative
                    ' case.
                    OPQty = CLOStk
                ElseIf PQTY = 0 Then
                    ' A zero-quantity line changes value only; type 10 reduces it and every other
                    ' type adds to it.
                    If rsTemp.Fields("vchtype").Value = 10 Then
                        CLOStkVal = CLOStkVal - PAmt
                    Else
                        CLOStkVal = CLOStkVal + PAmt
                    End If
                Else
                    If OPQty < 0 And CLOStkVal < 0 Then
                        CLOStkVal = CLOStkVal
                    Else
                        ' Issues go out at the current average; e.g. 15 units worth 160 averaging
                        ' 10.6667, less 5, leave 10 units worth about 106.67. With OPQty at zero,
                        ' AvgRate keeps its previous value, initially 0.
                        If OPQty <> 0 Then AvgRate = CLOStkVal / OPQty
                        OPQty = CLOStk
                        CLOStkVal = AvgRate * CLOStk
                    End If
                End If
                ' Keeps the value's sign in line with the quantity when stock has gone negative.
                If CLOStk < 0 And CLOStkVal > 0 Then CLOStkVal = CLOStkVal * -1
                rsTemp.MoveNext()
            Loop
            ' With zero closing stock the remaining value itself becomes the rate, since there is
            ' no quantity to divide by.
            If CLOStk <> 0 Then
                ItemRate = CDbl(NumberToWords.FormatAmount(CLOStkVal / CLOStk, DecPlc))
            Else
                ItemRate = CLOStkVal
            End If
        End If

        ' Both branches go through FormatAmount with 2 places, so a zero rate comes back in the
        ' same form as a nonzero one.
        If ItemRate <> 0 Then
            CostSheetCostingMCWise = CDbl(NumberToWords.FormatAmount(ItemRate, 2))
        Else
            CostSheetCostingMCWise = CDbl(NumberToWords.FormatAmount(0, 2))
        End If
        ' Only rsTemp was opened on this path, and it is closed here before returning.
        If rsTemp.State = ObjectStateEnum.adStateOpen Then rsTemp.Close()

    End Function

End Class
