' Computes an item's stock balance by running summing queries over voucher rows on
' DatabaseHandles.CacheConnection. GetBatchStk_Balance works on one batch, MasterCode1 and bin.
' GetParameterStk_BalanceWoMCBin has no MasterCode1 or bin filter and uses whichever parameter,
' batch, BCN and lot values are supplied. Each method copies the main, alt and sub quantity totals
' into its result structure, then reads the item's three unit names from master1 to build a "( Cur
' .Stock ...)" text. Each opens and closes its own recordset. Both run under On Error Resume Next,
' so a failing step is skipped and its fields keep their previous values.
Imports ADODB

Partial Public Class MasterService

#Region "Stock Balance Functions"

    'Common Stock Variables

    Public Function GetBatchStk_Balance(ByVal ItemMasterCode As Long, ByVal MCMasterCode As Long, ByVal BinMasterCode As Long, ByVal RepDate As Date, ByVal BatchNo As String, Optional ByVal CurrentVchcode As Double = 0) As udtBatchStkBalance
        ' With On Error Resume Next, a failed Open or field read moves on to the next statement,
        ' so StkBalance can stay at the 0 set below.
        On Error Resume Next
        Dim Qry As String
        Dim Rs As ADODB.Recordset
        Dim CurrentStock As Double
        Dim mIgnoreGSTSt As Boolean


        ' StkBalance starts at 0, so a batch with no matching rows reports zero stock.
        GetBatchStk_Balance.StkBalance = 0

        mIgnoreGSTSt = False
        Rs = New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount, which the checks below depend on.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' State 1 is adStateOpen. On a new recordset this check does nothing, but it keeps the
        ' pattern used before each Open.
        If Rs.State = 1 Then Rs.Close()
        ' Reads the B91 flag from one Configuration2 row. If that row is missing, mIgnoreGSTSt
        ' stays False and the second query form is used.
        Rs.Open("Select B91  FROM Configuration2 where masterCode = 6 and MasterType = 5", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            mIgnoreGSTSt = CBool(Rs.Fields("B91").Value)
        End If

        ' A code of 0 becomes -9999 before it is placed in the vchcode<> filter of the second
        ' form. The first form does not use CurrentVchcode.
        If CurrentVchcode = 0 Then CurrentVchcode = -9999


        ' The two forms differ in two ways. This form limits rows to dated<=RepDate but keeps the
        ' current voucher. The other form drops rows of CurrentVchcode and has no date limit.
        If mIgnoreGSTSt Then
            Qry = " select sum(m1) as mainQty1,sum(a1) as altQty1,sum(s1) as subQty1 from ("
            ' The first group takes purchase, sale return, adjustment and opening stock rows,
            ' except vouchers whose tran1 AdjRecType is 25 or 8. BatchNo quotes are doubled so the
            ' literal stays well formed, e.g. B'7 becomes 'B''7'.
            Qry = Qry & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from BatchDetails where MasterCode2=" & ItemMasterCode & " and MasterCode1=" & MCMasterCode & " and Bincode=" & BinMasterCode & " and BatchNo= '" & Replace(BatchNo, "'", "''") & "'  and vchtype in (" & enuVoucherType.Purchase & " , " & enuVoucherType.SaleReturn & " ," & enuVoucherType.Adjustment & " ," & enuVoucherType.OpStock & ") and vchcode not in (select vchcode from tran1 where AdjRecType in (25,8)) and dated<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
            Qry = Qry & " union all"
            ' The second group takes sales, purchase return, additional cost, VATTaDiTDSCredit,
            ' stock journal and types 0, 40 and 41, except vouchers in the listed tran1 series
            ' codes. Its rows are added to the first group as they are stored, with no sign change
            ' here.
            Qry = Qry & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from BatchDetails where MasterCode2=" & ItemMasterCode & " and MasterCode1=" & MCMasterCode & " and Bincode=" & BinMasterCode & "  and BatchNo= '" & Replace(BatchNo, "'", "''") & "'  and vchtype in (" & enuVoucherType.Sales & " ," & enuVoucherType.PurchaseReturn & " ," & enuVoucherType.AdditionalCost & " ," & enuVoucherType.VATTaDiTDSCredit & "  ," & enuVoucherType.StockJournal & " ,0,40,41)  and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and dated<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
            ' The outer select adds the two one-row totals from the union. It returns NULL only
            ' when both groups matched no rows.
            Qry = Qry & ") as v "
        Else
            Qry = " select sum(m1) as mainQty1,sum(a1) as altQty1,sum(s1) as subQty1 from ("
            Qry = Qry & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from BatchDetails where vchcode<>" & CurrentVchcode & " and MasterCode2=" & ItemMasterCode & " and MasterCode1=" & MCMasterCode & " and Bincode=" & BinMasterCode & " and BatchNo= '" & Replace(BatchNo, "'", "''") & "'  and vchtype in (" & enuVoucherType.Purchase & " , " & enuVoucherType.SaleReturn & " ," & enuVoucherType.Adjustment & " ," & enuVoucherType.OpStock & ") and vchcode not in (select vchcode from tran1 where AdjRecType in (25,8))  "
            Qry = Qry & " union all"
            Qry = Qry & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from BatchDetails where vchcode<>" & CurrentVchcode & " and MasterCode2=" & ItemMasterCode & " and MasterCode1=" & MCMasterCode & " and Bincode=" & BinMasterCode & " and BatchNo= '" & Replace(BatchNo, "'", "''") & "'  and vchtype in (" & enuVoucherType.Sales & " ," & enuVoucherType.PurchaseReturn & " ," & enuVoucherType.AdditionalCost & " ," & enuVoucherType.VATTaDiTDSCredit & "  ," & enuVoucherType.StockJournal & " ,0,40,41)  and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            Qry = Qry & ") as v "
        End If

        If Rs.State = 1 Then Rs.Close()
        Rs.Open(Qry, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        ' An aggregate with no GROUP BY always returns one row. An empty result therefore shows up
        ' as a NULL mainQty1, not as zero rows.
        If Rs.RecordCount > 0 Then
            CurrentStock = 0

            If Not IsDBNull(Rs.Fields("mainQty1").Value) Then
                ' FormatNumber rounds to two decimals before the value is stored, so 12.345 is
                ' kept as 12.35. Only mainQty1 is checked for NULL.
                GetBatchStk_Balance.StkBalance = FormatNumber(Rs.Fields("mainQty1").Value, 2)
                GetBatchStk_Balance.MainStkBalance = FormatNumber(Rs.Fields("mainQty1").Value, 2)
                GetBatchStk_Balance.AltStkBalance = FormatNumber(Rs.Fields("altQty1").Value, 2)
                GetBatchStk_Balance.SubStkBalance = FormatNumber(Rs.Fields("subQty1").Value, 2)
            End If

        End If
        Rs.Close()
        ' The recordset was just closed at the line above, so this check reopens nothing. It only
        ' guards the next Open.
        If Rs.State = 1 Then Rs.Close()
        ' v1, v4 and v8 on the item's master1 row point to other master1 rows, whose names are
        ' read as the main, alt and sub unit names.
        Rs.Open("SELECT  (select name from master1 as m1 where m1.code = master1.v1) as Mainqty, (select name from master1 as m1 where m1.code = master1.v4) as Altqty, (select name from master1 as m1 where m1.code = master1.v8) as SubQty from master1 where code = " & ItemMasterCode, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            ' Unit names come from master1 v1, v4 and v8. If only main and sub match, no branch
            ' applies and StkBalanceString stays empty.
            If Rs.Fields("Mainqty").Value = Rs.Fields("Altqty").Value And Rs.Fields("Mainqty").Value = Rs.Fields("SubQty").Value Then
                ' All three units are the same, so only the main total is shown, e.g. "( Cur
                ' .Stock 10.00 Box)".
                GetBatchStk_Balance.StkBalanceString = "( Cur .Stock " & FormatNumber(GetBatchStk_Balance.MainStkBalance, 2) & " " & Rs.Fields("Mainqty").Value & ")"
            ElseIf Rs.Fields("Mainqty").Value <> Rs.Fields("Altqty").Value And Rs.Fields("Altqty").Value = Rs.Fields("SubQty").Value Then
                ' Alt and sub share a unit that differs from main, so two totals are shown, e.g.
                ' "( Cur .Stock 10.00 Box 120.00 Pcs)".
                GetBatchStk_Balance.StkBalanceString = "( Cur .Stock " & FormatNumber(GetBatchStk_Balance.MainStkBalance, 2) & " " & Rs.Fields("Mainqty").Value & " " & FormatNumber(GetBatchStk_Balance.AltStkBalance, 2) & " " & Rs.Fields("Altqty").Value & ")"
            ElseIf Rs.Fields("Mainqty").Value <> Rs.Fields("SubQty").Value Then
                ' Reached when main and alt match but sub differs, or when all three differ. All
                ' three totals and units are shown.
                GetBatchStk_Balance.StkBalanceString = "( Cur .Stock " & FormatNumber(GetBatchStk_Balance.MainStkBalance, 2) & " " & Rs.Fields("Mainqty").Value & " " & FormatNumber(GetBatchStk_Balance.AltStkBalance, 2) & " " & Rs.Fields("Altqty").Value & " " & FormatNumber(GetBatchStk_Balance.SubStkBalance, 2) & " " & Rs.Fields("SubQty").Value & ")"
            End If
        End If
        Rs.Close()
    End Function


    'Added for selecting multiple parameter at time of adjustment/pack vouchers

    Public Function GetParameterStk_BalanceWoMCBin(ByVal ItemMasterCode As Long, ByVal RepDate As Date, Optional ByVal Param1 As String = "", Optional ByVal Param2 As String = "", Optional ByVal Param3 As String = "", Optional ByVal Param4 As String = "", Optional ByVal Param5 As String = "", Optional ByVal BatchNo As String = "", Optional ByVal BCN As String = "", Optional ByVal CurrentVchcode As Double = 0, Optional ByVal LotNo As String = "") As udtParameterStkBalance
        On Error Resume Next
        Dim Qry As String
        Dim Rs As ADODB.Recordset
        Dim CurrentStock As Double
        Dim condition As String

        ' As in the batch version, the balance stays 0 if the query fails or matches nothing.
        GetParameterStk_BalanceWoMCBin.StkBalance = 0
        condition = ""

        ' Each filter is added only when its argument is non-blank after trimming. For example,
        ' Param1="Red" with BatchNo="B'7" gives " and para1='Red' and batchno='B''7'", and
        ' all-blank arguments leave the item as the only filter.
        If Len(Trim(Param1)) > 0 Then condition = condition & " and para1='" & Replace(Param1, "'", "''") & "'"
        If Len(Trim(Param2)) > 0 Then condition = condition & " and para2='" & Replace(Param2, "'", "''") & "'"
        If Len(Trim(Param3)) > 0 Then condition = condition & " and para3='" & Replace(Param3, "'", "''") & "'"
        If Len(Trim(Param4)) > 0 Then condition = condition & " and para4='" & Replace(Param4, "'", "''") & "'"
        If Len(Trim(Param5)) > 0 Then condition = condition & " and para5='" & Replace(Param5, "'", "''") & "'"
        If Len(Trim(BatchNo)) > 0 Then condition = condition & " and batchno='" & Replace(BatchNo, "'", "''") & "'"
        If Len(Trim(BCN)) > 0 Then condition = condition & " and bcn='" & Replace(BCN, "'", "''") & "'"
        If Len(Trim(LotNo)) > 0 Then condition = condition & " and LotNo='" & Replace(LotNo, "'", "''") & "' "

        ' A zero CurrentVchcode adds no voucher exclusion. Any other value drops that voucher's
        ' rows. Both forms keep the v65=1 and vchdate<=RepDate limits.
        If CurrentVchcode = 0 Then
            Qry = " select sum(m1) as mainQty1,sum(a1) as altQty1,sum(s1) as subQty1 from ("
            ' Inward and outward voucher types share one IN list here, so the balance is a single
            ' sum over itemparameterdetails and not a union of two groups.
            Qry = Qry & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from itemparameterdetails where Itemcode=" & ItemMasterCode & "  " & condition & " and vchtype in (" & enuVoucherType.Purchase & " , " & enuVoucherType.SaleReturn & " ," & enuVoucherType.Adjustment & " ," & enuVoucherType.OpStock & "," & enuVoucherType.Sales & " ," & enuVoucherType.PurchaseReturn & " ," & enuVoucherType.AdditionalCost & " ," & enuVoucherType.VATTaDiTDSCredit & "  ," & enuVoucherType.StockJournal & " ,0,40,41) and v65=1 and vchdate<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
            Qry = Qry & ") as v "
        Else
            Qry = " select sum(m1) as mainQty1,sum(a1) as altQty1,sum(s1) as subQty1 from ("
            Qry = Qry & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from itemparameterdetails where vchcode<>" & CurrentVchcode & " and Itemcode=" & ItemMasterCode & "  " & condition & " and vchtype in (" & enuVoucherType.Purchase & " , " & enuVoucherType.SaleReturn & " ," & enuVoucherType.Adjustment & " ," & enuVoucherType.OpStock & "," & enuVoucherType.Sales & " ," & enuVoucherType.PurchaseReturn & " ," & enuVoucherType.AdditionalCost & " ," & enuVoucherType.VATTaDiTDSCredit & "  ," & enuVoucherType.StockJournal & " ,0,40,41) and v65=1 and vchdate<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
            Qry = Qry & ") as v "
        End If

        ' The recordset is created only after the query text is built. It uses a client cursor so
        ' that RecordCount is valid.
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        If Rs.State = 1 Then Rs.Close()
        Rs.Open(Qry, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If Rs.RecordCount > 0 Then
            CurrentStock = 0
            If Not IsDBNull(Rs.Fields("mainQty1").Value) Then
                ' Unlike the batch version, the totals are stored unrounded. FormatNumber is
                ' applied only when the display text is built.
                GetParameterStk_BalanceWoMCBin.StkBalance = Rs.Fields("mainQty1").Value
                GetParameterStk_BalanceWoMCBin.MainStkBalance = Rs.Fields("mainQty1").Value
                GetParameterStk_BalanceWoMCBin.AltStkBalance = Rs.Fields("altQty1").Value
                GetParameterStk_BalanceWoMCBin.SubStkBalance = Rs.Fields("subQty1").Value
            End If

        End If
        Rs.Close()

        If Rs.State = 1 Then Rs.Close()

        ' Uses the same unit-name lookup and three display cases as the batch version. If main and
        ' sub units match but alt differs, StkBalanceString stays empty.
        Rs.Open("SELECT  (select name from master1 as m1 where m1.code = master1.v1) as Mainqty, (select name from master1 as m1 where m1.code = master1.v4) as Altqty, (select name from master1 as m1 where m1.code = master1.v8) as SubQty from master1 where code = " & ItemMasterCode, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            If Rs.Fields("Mainqty").Value = Rs.Fields("Altqty").Value And Rs.Fields("Mainqty").Value = Rs.Fields("SubQty").Value Then
                GetParameterStk_BalanceWoMCBin.StkBalanceString = "( Cur .Stock " & FormatNumber(GetParameterStk_BalanceWoMCBin.MainStkBalance, 2) & " " & Rs.Fields("Mainqty").Value & ")"
            ElseIf Rs.Fields("Mainqty").Value <> Rs.Fields("Altqty").Value And Rs.Fields("Altqty").Value = Rs.Fields("SubQty").Value Then
                GetParameterStk_BalanceWoMCBin.StkBalanceString = "( Cur .Stock " & FormatNumber(GetParameterStk_BalanceWoMCBin.MainStkBalance, 2) & " " & Rs.Fields("Mainqty").Value & " " & FormatNumber(GetParameterStk_BalanceWoMCBin.AltStkBalance, 2) & " " & Rs.Fields("Altqty").Value & ")"
            ElseIf Rs.Fields("Mainqty").Value <> Rs.Fields("SubQty").Value Then
                GetParameterStk_BalanceWoMCBin.StkBalanceString = "( Cur .Stock " & FormatNumber(GetParameterStk_BalanceWoMCBin.MainStkBalance, 2) & " " & Rs.Fields("Mainqty").Value & " " & FormatNumber(GetParameterStk_BalanceWoMCBin.AltStkBalance, 2) & " " & Rs.Fields("Altqty").Value & " " & FormatNumber(GetParameterStk_BalanceWoMCBin.SubStkBalance, 2) & " " & Rs.Fields("SubQty").Value & ")"
            End If

        End If
        ' Closes the recordset after the unit-name read. Nothing is left open on the shared cache
        ' connection.
        Rs.Close()
    End Function

#End Region 'Stock balance functions
End Class
