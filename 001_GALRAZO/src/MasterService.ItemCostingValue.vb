' Computes the stock value of one item for one MCCode as of a date, running every query through a
' single ADODB recordset r on DatabaseHandles.Connection2. The costing mode is read from
' Configuration2 and can be replaced per item from master1. Modes 1, 5 and 2 multiply a quantity
' on hand by a rate taken from master fields or the latest matching transaction. Mode 0 rebuilds
' quantity layers from receipts and prices the balance across them, and mode 3 reads a stored
' balance from TB_StockLedger. Results go through NumberToWords.FormatAmount with two places, and
' a zero value returns 0.
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class MasterService

    ''' <summary>
    ''' ItemCode and MCCode are matched against mastercode1 and mastercode2 in every query, and
    ''' Dated is an inclusive upper bound on transaction dates.
    ''' </summary>
    Public Function ItemCostingValue(ItemCode As Long, MCCode As Long, ByVal Dated As Date) As Double
        Dim sql As String
        Dim r As ADODB.Recordset
        Dim BalAmt As Double = 0
        ' With no Configuration2 row these defaults stand, so ItemCostingOn 0 sends the item into
        ' the layer branch and rates use two places.
        Dim ItemCostingOn = 0
        Dim Decimals = 2

        sql = "Select v1,v8 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        r = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which every
        ' RecordCount > 0 test below relies on.
        r.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' State 1 means the recordset is open, and it must be closed before the same object is
        ' reopened; every later query repeats this step.
        If r.State = 1 Then r.Close()
        r.Open(sql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

        If r.RecordCount > 0 Then
            ItemCostingOn = r.Fields("v1").Value
            ' v8 is the place count passed to FormatAmount for the rates in modes 1, 5 and 2;
            ' final results always use 2.
            Decimals = r.Fields("v8").Value
        End If

        sql = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If r.State = 1 Then r.Close()
        r.Open(sql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

        If r.RecordCount > 0 Then
            ' Only when b23 is -1 does the item's own v56 replace the configured mode.
            If r.Fields("b23").Value = -1 Then
                ItemCostingOn = r.Fields("v56").Value
            End If
        End If
        '20-May-2014
        'Code added to find Stock Value in case of average
        Dim OneAvgRate As Double = 0, BalStk As Double = 0, BalValue As Double = 0
        Dim Cond As String
        Dim rfpi As ADODB.Recordset
        Dim Csql As String


        ' Cond drops these voucher types from the main stock sum; types 9 and 2 come back through
        ' the second union branch only when adjrectype is not 25 or 8.
        Cond = "and vchtype not in (12,13,26,27,30,31,32,39,9,2,0,36,42,43,44)"
        rfpi = New ADODB.Recordset
        Csql = ""

        ' Modes 1, 5 and 2 share this quantity on hand: opening stock plus signed movements up to
        ' Dated.
        If ItemCostingOn = 1 Or ItemCostingOn = 5 Or ItemCostingOn = 2 Then
            'Finding Opening Stock
            Csql = "select sum(v1) as MainOpnStock,sum(v4) as MainOpnAmt from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " "
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If r.RecordCount > 0 Then
                If Not IsDBNull(r.Fields("MainOpnStock").Value) Then
                    BalStk = r.Fields("MainOpnStock").Value
                End If
            End If
            Csql = ""
            Csql = Csql + "select sum(V145) as T_Main from ( "
            ' Rows whose vchcode belongs to one of the listed series in tran1 are left out of both
            ' union branches.
            Csql = Csql + "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & Cond & " and mastercode2=" & MCCode &
                        " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            Csql = Csql + " union all "
            Csql = Csql + "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode2=" & MCCode &
                        " and vchtype in (9,2) and adjrectype not in (25,8) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            Csql = Csql + " ) as v "
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            ' T_Main is null when no rows match, leaving BalStk at the opening quantity.
            If r.RecordCount > 0 Then
                If Not IsDBNull(r.Fields("T_Main").Value) Then
                    BalStk = BalStk + r.Fields("T_Main").Value
                End If
            End If
        Else
            ' Other modes start from zero; mode 0 computes its own quantity and mode 3 never uses
            ' it.
            BalStk = 0
        End If


        Csql = ""
        ' Mode 1 takes its rate from V22, then from opening amount over opening quantity, then
        ' from the latest type 2 row, and each value found replaces the one before. Example: V22
        ' 10, opening 50 for 600 gives 12, latest row 20 for 260 gives 13, and BalStk 70 yields
        ' 910.
        If ItemCostingOn = 1 Then
            Csql = "select V22 from Master1 where Code=" & ItemCode & ""
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            If r.RecordCount > 0 Then
                While Not r.EOF
                    If Not IsDBNull(r.Fields("V22").Value) Then OneAvgRate = NumberToWords.FormatAmount(r.Fields("V22").Value, Decimals)
                    r.MoveNext()
                End While

            End If

            Csql = "select sum(v1) as MQty,Sum(v4) as MAmt from masteropnitem where mastercode1=" & ItemCode & "   and mastercode2=" & MCCode & " "
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If r.RecordCount > 0 Then
                While Not r.EOF
                    ' The MQty test keeps a zero opening quantity from dividing; the V22 rate then
                    ' stands.
                    If Not IsDBNull(r.Fields("MQty").Value) AndAlso CDbl(r.Fields("MQty").Value) <> 0 Then OneAvgRate = NumberToWords.FormatAmount(CDbl(r.Fields("MAmt").Value) / CDbl(r.Fields("MQty").Value), Decimals)
                    r.MoveNext()
                End While

            End If

            ' Top 1 with dated descending picks the most recent type 2 row on or before Dated;
            ' rows sharing that date have no further ordering.
            Csql = "select top 1 v145 ,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
            Csql = Csql & " and mastercode2=" & MCCode & " "
            Csql = Csql & " order by dated desc "
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            If r.RecordCount > 0 Then
                While Not r.EOF
                    If Not IsDBNull(r.Fields("v145").Value) Then OneAvgRate = NumberToWords.FormatAmount(CDbl(r.Fields("v151").Value) / CDbl(r.Fields("v145").Value), Decimals)
                    r.MoveNext()
                End While

            End If

            ' A zero rate leaves BalValue at 0, so the method returns 0.
            If OneAvgRate <> 0 Then
                BalValue = BalStk * OneAvgRate
            End If
            '20-May-2014


        ElseIf ItemCostingOn = 5 Then
            Csql = "select v31 from master1 where code=" & ItemCode & " "
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            If r.RecordCount > 0 Then
                While Not r.EOF
                    ' BalStk times the item's v31 after FormatAmount with Decimals; no null check
                    ' is made on v31.
                    BalValue = BalStk * NumberToWords.FormatAmount(r.Fields("v31").Value, Decimals)
                    r.MoveNext()
                End While

            End If

        ElseIf ItemCostingOn = 2 Then
            ' Mode 2 takes V19 first, then replaces it with the rate from the latest type 9 row
            ' when one exists.
            Csql = "select v19 from Master1 where Code=" & ItemCode & ""
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            If r.RecordCount > 0 Then
                While Not r.EOF
                    If Not IsDBNull(r.Fields("V19").Value) Then OneAvgRate = NumberToWords.FormatAmount(r.Fields("V19").Value, Decimals)
                    r.MoveNext()
                End While

            End If

            Csql = "select top 1 v145,v146,v147,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  "
            Csql = Csql & " and mastercode2=" & MCCode & " "
            Csql = Csql & " order by dated desc "
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            If r.RecordCount > 0 Then
                While Not r.EOF
                    ' v145 is negated, so a row with quantity -4 and amount 100 gives a rate of
                    ' 25.
                    If Not IsDBNull(r.Fields("v145").Value) Then OneAvgRate = (CDbl(r.Fields("v151").Value) / CDbl(r.Fields("v145").Value * (-1)))
                    r.MoveNext()
                End While

            End If
            If OneAvgRate <> 0 Then
                ' The rate goes through FormatAmount only here, after the division.
                BalValue = BalStk * NumberToWords.FormatAmount(OneAvgRate, Decimals)
            End If

        ElseIf ItemCostingOn = 0 Then    'Moving Average Code
            Dim vchtype As Integer, openingstock As Double, opvchcode As Long, vchcode As Long
            Dim OneAvgRate1 As Double = 0, BalAmt1 As Double = 0, cls As Double = 0
            Dim RecdDate As Date, ovchdate As Date
            Dim vch As Long, stk As Double, ovchtype As Integer, srno As String
            Dim vchqty(), vchrate(), vchamt() As Double, tvchqty1, rnoamt As Double
            Dim rno As Integer, rno1 As Integer, trno As Integer
            Dim sql1 As String
            Dim rfp As ADODB.Recordset
            Dim negstk As Double

            Dim One As Double = 0, One1 As Double = 0, Two As Double = 0, Two1 As Double = 0, Three As Double = 0, Three1 As Double = 0, BalRate As Double = 0
            openingstock = 0
            BalStk = 0
            rnoamt = 0
            '19-May-2014
            ReDim vchqty(1000), vchrate(1000), vchamt(1000)
            OneAvgRate = 0
            Dim rnopi As Integer
            ' Net quantity for this mode: opening rows plus movements of types 9 and 2 (adjrectype
            ' not 25 or 8) and of the other non-excluded types.
            Csql = " select sum(v1) as ItmStk from ( "
            Csql = Csql & " select v1 from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & "  "
            Csql = Csql & " union all"
            Csql = Csql & " select v145  from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "   and mastercode2=" & MCCode & " and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Csql = Csql & " and vchtype in (9,2) and adjrectype not in (25,8)"
            Csql = Csql & " union all"
            Csql = Csql & " select v145  from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) &
                        "   and mastercode2=" & MCCode & " and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Csql = Csql & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36)"
            Csql = Csql & " ) as v    "
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If r.RecordCount > 0 Then
                While Not r.EOF
                    If Not IsDBNull(r.Fields("ItmStk").Value) Then BalStk = r.Fields("ItmStk").Value
                    r.MoveNext()
                End While
            End If
            ' negstk sums outward quantities, meaning negative v145 rows plus every type 3 row, so
            ' it is zero or negative.
            Csql = " select sum(v145) as negstk from (  "
            Csql = Csql & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Csql = Csql & " and vchtype in (9,2) and adjrectype not in (25,8)  and v145<0"
            Csql = Csql & " union all"
            Csql = Csql & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Csql = Csql & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36,3)  and v145<0"
            Csql = Csql & " union all"
            Csql = Csql & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Csql = Csql & " and vchtype in (3) "
            Csql = Csql & " ) as v  "
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            negstk = 0
            If r.RecordCount > 0 Then
                While Not r.EOF
                    If Not IsDBNull(r.Fields("negstk").Value) Then negstk = r.Fields("negstk").Value
                    r.MoveNext()
                End While
            End If

            ' Incoming lots only (positive quantity), from opening rows and receipts, sorted by
            ' dated, vchcode and vchtype so the loop meets them in that order.
            Csql = " select * from ( "
            Csql = Csql & " select v1,v4,0 as vchtype,'' as dated,0 as vchcode from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " and v1>0 "
            Csql = Csql & " union all"
            Csql = Csql & " select v145,v151,vchtype,dated,vchcode from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and mastercode2=" & MCCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and v145>0 and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Csql = Csql & " and vchtype in (2) and adjrectype not in (25,8)"
            Csql = Csql & " union all"
            Csql = Csql & " select v145,v151,vchtype,dated,vchcode from tran2 where trantype=1 and mastercode1=" & ItemCode & "   and mastercode2=" & MCCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and v145>0 and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Csql = Csql & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36,3)"
            Csql = Csql & " ) as v order by dated,vchcode,vchtype asc"
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            rnopi = 0

            rnoamt = 0
            rnopi = 0
            ' Clears indices 0 to 999; index 1000 is still zero from the ReDim.
            For trno = 0 To 999
                vchqty(trno) = 0
                vchrate(trno) = 0
                vchamt(trno) = 0
            Next

            rnopi = 0
            ' Outflows are charged against the earliest lots first. Example: lots 10 at 5 and 20
            ' at 6 with negstk -15 give Two1 -5 for the first lot (nothing stored, negstk -5),
            ' then Two1 15 for the second, stored as 15 at 6 worth 90.
            If r.RecordCount > 0 Then
                While Not r.EOF
                    'EOS Issue
                    If BalStk >= 0 Then
                        Two = 0
                        Two1 = 0
                        OneAvgRate1 = 0
                        ' Two1 is the lot quantity left after absorbing the outflow still owed,
                        ' and Two re-prices that remainder at the lot's own rate.
                        Two1 = CDbl(r.Fields("v1").Value) + negstk
                        If Not IsDBNull(r.Fields("v4").Value) Then Two = r.Fields("v4").Value
                        OneAvgRate1 = Two / CDbl(r.Fields("v1").Value)
                        Two = OneAvgRate1 * Two1
                        ' A lot that is used up carries the unabsorbed outflow forward in negstk
                        ' to the next lot.
                        If CDbl(r.Fields("v1").Value) + negstk > 0 Then
                            negstk = negstk
                        Else
                            negstk = CDbl(r.Fields("v1").Value) + negstk
                        End If
                        ' Once a lot survives, the whole outflow has been absorbed, so negstk is
                        ' cleared and later lots are stored whole.
                        If Two1 > 0 Then
                            negstk = 0
                            ' Grows all three arrays by 1000 before the index reaches the upper
                            ' bound, so a trailing zero slot always remains.
                            If rnopi >= UBound(vchqty) Then ReDim Preserve vchqty(UBound(vchqty) + 1000), vchrate(UBound(vchrate) + 1000), vchamt(UBound(vchamt) + 1000)
                            vchqty(rnopi) = Two1
                            vchrate(rnopi) = OneAvgRate1
                            vchamt(rnopi) = Two
                            rnopi = rnopi + 1
                        End If
                    Else
                        ' With a negative balance no layers are stored, and because the walk below
                        ' runs only when BalStk > 0 the value stays 0.
                        OneAvgRate1 = 0
                        OneAvgRate1 = CDbl(r.Fields("v4").Value) / CDbl(r.Fields("v1").Value)
                    End If

                    r.MoveNext()
                End While

            End If

            ' Walks layers from the first, taking whole lots until one covers the remaining
            ' quantity. Example: layers 15 at 6 (90) and 10 at 7 (70) with BalStk 25 leave 10
            ' after the first lot, and the second adds 70, for 160.
            If BalStk > 0 Then
                Two1 = BalStk
                Two = 0
                OneAvgRate1 = 0
                One = 0
                One1 = 0
                rno = 0
                Do While rno <= UBound(vchqty)
                    ' The lot is smaller than the quantity still to value, so its full amount is
                    ' taken and the remainder shrinks by its quantity.
                    If vchqty(rno) <> 0 AndAlso vchqty(rno) - Two1 < 0 Then
                        Two1 = vchqty(rno) - Two1
                        If Two1 < 0 Then Two1 = Two1 * -1

                        Two = Two + vchamt(rno)
                        One1 = vchrate(rno)
                    Else
                        ' This lot covers what is left, so only the remainder is priced at its
                        ' rate and the walk stops.
                        If vchqty(rno) <> 0 Then
                            If Two1 < 0 Then
                                One = Two1 * -1 * vchrate(rno)
                            Else
                                One = Two1 * vchrate(rno)
                            End If

                            Two = Two + One

                            ' Setting rno to the last index makes the increment below end the loop after
                            ' this pass.
                            rno = UBound(vchqty)
                        Else
                            ' An empty slot means the layers ran out; the rest is priced at the
                            ' last whole lot's rate One1, which is zero if no lot was taken.
                            If Two1 < 0 Then
                                One = Two1 * -1 * One1
                            Else
                                One = Two1 * One1
                            End If
                            Two = Two + One

                            rno = UBound(vchqty)
                        End If
                    End If
                    rno = rno + 1
                Loop
            End If
            'EOS Issue
            BalValue = Two

            'Isue Doc No 13644
        ElseIf ItemCostingOn = 3 Then
            Dim BalAmt3 As Double

            ' Mode 3 uses the most recent ledger balance on or before Dated, and 0 when there is
            ' none.
            Csql = "Select Top 1 BalAmt From  " &
                    " TB_StockLedger Where MasterCode1=" & ItemCode & " and MasterCode2=" & MCCode & " and date<=" & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " Order By Date Desc"
            If r.State = 1 Then r.Close()
            r.Open(Csql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            BalValue = 0
            If r.RecordCount > 0 Then
                BalValue = r.Fields("BalAmt").Value
            End If

            ' Returns at once, skipping the zero test below, so an empty ledger yields
            ' FormatAmount of 0.
            Return NumberToWords.FormatAmount(BalValue, 2)

        End If

        ' Every mode except 3 ends here; any ItemCostingOn value not handled above keeps BalValue
        ' 0 and returns 0.
        If BalValue <> 0 Then
            Return NumberToWords.FormatAmount(BalValue, 2)
        Else
            Return 0
        End If
    End Function


End Class
