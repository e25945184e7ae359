Imports ADODB
Imports System.Data.SqlClient

Partial Public Class MasterService

    ''' <summary>
    ''' Sums v1 over MasterBinItem rows whose MasterCode2 is the given bin, skipping rows whose
    ''' voucher has an excluded series code. The Vchcode argument takes no part in the query.
    ''' </summary>
    Function GetBinStock(ByVal MasterCode As Long, Optional ByRef Vchcode As Long = 0) As Double
        ' On any error the message is shown and the function returns whatever value it already
        ' holds, which is 0 if the failure comes before the sum is read.
        On Error GoTo err_Renamed
        Dim rsTmp As ADODB.Recordset

        Dim tmpSQL As String
        Dim CompCode As Long

        rsTmp = New ADODB.Recordset
        ' A client-side cursor makes RecordCount give a real count instead of -1, so the
        ' RecordCount checks below can be trusted.
        rsTmp.CursorLocation = CursorLocationEnum.adUseClient
        If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rsTmp.Close()
        End If

        GetBinStock = 0.0#
        ' An aggregate with no GROUP BY always returns one row, so an empty bin gives RecordCount
        ' 1 with a NULL sum. The IsDBNull check then leaves the result at 0. Example: rows with v1
        ' of 10, 4 and -3, where the -3 row's voucher is in an excluded series, give 14.
        rsTmp.Open("select Sum(v1) as BinStk from MasterBinItem where   MasterCode2 = " & MasterCode & "   and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) ", DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            If Not IsDBNull(rsTmp.Fields("BinStk").Value) Then
                GetBinStock = CDbl(rsTmp.Fields("BinStk").Value)
            End If
        End If
        rsTmp.Close()

        Exit Function
err_Renamed:
        MsgBox(Err.Description)
        If Not rsTmp Is Nothing Then
            If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
                rsTmp.Close()
            End If
        End If
    End Function
    ''' <summary>
    ''' Same bin total as GetBinStock, but rows for ItemCode itself are left out, so the result is
    ''' the quantity that other items hold in the bin. Example: item 7 with 5 units and item 9 with
    ''' 3 units in the bin, asked for item 7, gives 3.
    ''' </summary>
    Function GetBinStock_ItemMaster(ByVal MasterCode As Long, ByVal ItemCode As Long) As Double
        On Error GoTo err_Renamed
        Dim rsTmp As ADODB.Recordset

        Dim tmpSQL As String
        Dim CompCode As Long

        rsTmp = New ADODB.Recordset
        rsTmp.CursorLocation = CursorLocationEnum.adUseClient
        If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rsTmp.Close()
        End If

        GetBinStock_ItemMaster = 0.0#
        rsTmp.Open("select Sum(v1) as BinStk from MasterBinItem where   MasterCode2 = " & MasterCode & " and MasterCode <> " & ItemCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) ", DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            If Not IsDBNull(rsTmp.Fields("BinStk").Value) Then
                GetBinStock_ItemMaster = CDbl(rsTmp.Fields("BinStk").Value)
            End If
        End If

        Exit Function
' Errors are reported in a message box, and the caller gets the value held so far, normally 0.
err_Renamed:
        MsgBox(Err.Description)
    End Function

    ''' <summary>
    ''' Returns column v2 of the master1 row whose code is MasterCode, or 0 when no such row exists.
    ''' </summary>
    Function GetBinMasterLimit(ByVal MasterCode As Long) As Double
        Dim rsTmp As ADODB.Recordset
        Dim tmpSQL As String
        GetBinMasterLimit = 0.0#

        tmpSQL = ""


        rsTmp = New ADODB.Recordset
        rsTmp.CursorLocation = CursorLocationEnum.adUseClient
        If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rsTmp.Close()
        End If
        rsTmp.Open("SELECT * FROM master1 where code = " & MasterCode, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            GetBinMasterLimit = rsTmp.Fields("v2").Value
        End If
    End Function

    ''' <summary>
    ''' Formats the date as day, three-letter month and four-digit year. The month abbreviation
    ''' comes from the current culture. Leading and trailing spaces let the result be concatenated
    ''' straight into a WHERE clause.
    ''' </summary>
    Public Function getDateDDMM(ByRef KPDate As Date) As String
        Dim tmpSql As String = ""
        Dim myArrMonth() As String
        tmpSql = ""

        If DatabaseHandles.ActiveModel = "Acc_Model" Then
            tmpSql = " #" & KPDate.ToString("dd-MMM-yyyy") & "# "
        Else
            tmpSql = " '" & KPDate.ToString("dd-MMM-yyyy") & "' "
        End If

        getDateDDMM = tmpSql
    End Function

    ''' <summary>
    ''' The string is wrapped exactly as given, with no parsing. The caller must therefore pass text
    ''' the target database already accepts as a date.
    ''' </summary>
    Public Function getDate(ByRef KPDate As String) As String
        Dim tmpSql As String = ""
        Dim myArrMonth() As String
        tmpSql = ""

        If DatabaseHandles.ActiveModel = "Acc_Model" Then
            tmpSql = " #" & KPDate & "# "
        Else
            tmpSql = " '" & KPDate & "' "
        End If

        getDate = tmpSql
    End Function

    ''' <summary>
    ''' CDate parses the text using the current culture before it is reformatted. Text that cannot
    ''' be read as a date throws, and nothing here catches it.
    ''' </summary>
    Public Function getLongDate(ByRef KPDate As String) As String
        Dim tmpSql As String = ""
        Dim myArrMonth() As String
        tmpSql = ""

        If DatabaseHandles.ActiveModel = "Acc_Model" Then
            tmpSql = " #" & Format(CDate(KPDate), "dd-MMM-yyyy") & "# "
        Else
            tmpSql = " '" & Format(CDate(KPDate), "dd-MMM-yyyy") & "' "
        End If

        getLongDate = tmpSql
    End Function

    ''' <summary>
    ''' Returns the month number, 1 to 12, of the parsed date. The value is first formatted as text
    ''' and then parsed back.
    ''' </summary>
    Public Function getMonthDate(ByRef KPDate As String) As Integer
        Dim tmpSql As Integer = 4
        tmpSql = Month(CDate(Format(CDate(KPDate), "dd-MMM-yyyy")))
        getMonthDate = tmpSql
    End Function

    ''' <summary>
    ''' Builds the balance of an account group as of RepDate, plus its balance in CurrencyCode and a
    ''' display string. Only the direct children returned by GetChildGroupCodes are summed.
    ''' CurrentAmt is not read.
    ''' </summary>
    Function GetAccountGrpBal(ByVal MasterCode As Long, ByVal RepDate As Date, Optional ByVal CurrentAmt As Double = 0, Optional ByVal CurrencyCode As Long = 0) As udtAccBalance
        Dim rsTmp As ADODB.Recordset
        Dim tmpSQL As String = ""
        Dim tmpGrpCodes As String
        Dim IsTmpGodownBalance As Boolean
        Dim CurrencyName As String
        GetAccountGrpBal.AccountBalance = 0
        GetAccountGrpBal.AccountCurrencyBalance = 0
        GetAccountGrpBal.AccountBalanceString = ""

        IsTmpGodownBalance = False

        rsTmp = New ADODB.Recordset
        rsTmp.CursorLocation = CursorLocationEnum.adUseClient
        Dim ShowAccountWiseBalanceEachEntry As Boolean

        If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rsTmp.Close()
        End If
        ' The OtherConfig type 1 flag b3 decides whether transactions are cut off at RepDate. When
        ' the flag is off, every tran2 row for the group counts whatever its date.
        rsTmp.Open("SELECT * FROM OtherConfig where type = 1", DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            IsTmpGodownBalance = (rsTmp.Fields("b3").Value)
        End If

        If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rsTmp.Close()
        End If
        ' Config v2 for masterCode 1 decides whether the foreign-currency balance is added to the
        ' display string.
        rsTmp.Open("SELECT v2 FROM Config where masterCode = 1", DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            ShowAccountWiseBalanceEachEntry = rsTmp.Fields("v2").Value
        End If

        ' The list looks like "0,12,15,-1". The sentinels keep the IN clause valid even when the
        ' group has no children.
        tmpGrpCodes = GetChildGroupCodes(MasterCode)

        If IsTmpGodownBalance = True Then
            ' Opening balances (master1.v12) and transaction amounts (tran2.v3) are stacked with
            ' UNION ALL and summed again. A NULL from one side is ignored by the outer SUM.
            ' Example: opening 1000 and transactions totalling -1500 give -500.
            tmpSQL = " select sum(AccBal) as AccBalance  " & _
                      "from (" & _
                      "select sum(v12)  as AccBal  from master1 where code in (" & tmpGrpCodes & ") " & _
                      "union all " & _
                      "Select sum(v3) as AccBal from tran2 where [Mastercode1]  in (" & tmpGrpCodes & ") and  [dated] <= " & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & " ) as v"
        Else
            tmpSQL = " select sum(AccBal) as AccBalance  " & _
                   "from (" & _
                    "select sum(v12)  as AccBal from master1 where code in  (" & tmpGrpCodes & ") " & _
                     "union all " & _
                     "Select sum(v3) as AccBal from tran2 where [Mastercode1]  in (" & tmpGrpCodes & ")   ) as v"
        End If


        If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rsTmp.Close()
        End If
        rsTmp.Open(tmpSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            If Not IsDBNull(rsTmp.Fields("AccBalance").Value) Then
                ' The fetched sum is added to the 0 set at the start. The balance stays 0 when
                ' both sides are NULL.
                GetAccountGrpBal.AccountBalance = rsTmp.Fields("AccBalance").Value + GetAccountGrpBal.AccountBalance
            End If
        End If

        ' Repeats the sum for the foreign currency: multicurrency opening amounts for
        ' CurrencyCode, plus tran2.v1. The same date rule applies. GetChildGroupCodes runs its
        ' query again for each use here.
        If IsTmpGodownBalance = True Then
            tmpSQL = " select sum(AccCurrBal) as AccCurrBalance  " & _
                    "from  " & _
                    "(select  sum(Opbal)  as AccCurrBal from multicurrency where code in ( " & GetChildGroupCodes(MasterCode) & ") and currency = " & CurrencyCode & " " & _
                    " union all  " & _
                    " Select sum(v1) as AccCurrBal from tran2 where [Mastercode1]  in ( " & GetChildGroupCodes(MasterCode) & " ) and  [dated] <= " & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & " ) as v"
        Else
            tmpSQL = " select sum(AccCurrBal) as AccCurrBalance  " & _
                   "from  " & _
                   "(select  sum(Opbal)  as AccCurrBal from multicurrency where code in ( " & GetChildGroupCodes(MasterCode) & ") and currency = " & CurrencyCode & " " & _
                   " union all  " & _
                   " Select sum(v1) as AccCurrBal from tran2 where [Mastercode1]  in ( " & GetChildGroupCodes(MasterCode) & " )  ) as v"
        End If

        If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rsTmp.Close()
        End If

        rsTmp.Open(tmpSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            If Not IsDBNull(rsTmp.Fields("AccCurrBalance").Value) Then
                GetAccountGrpBal.AccountCurrencyBalance = rsTmp.Fields("AccCurrBalance").Value + GetAccountGrpBal.AccountCurrencyBalance
            End If
        End If

        CurrencyName = ""

        If (rsTmp.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rsTmp.Close()
        End If
        ' The currency name is the master1 Name for CurrencyCode. It stays empty when no row
        ' matches, as with the default CurrencyCode of 0.
        rsTmp.Open("Select Name from master1 where code = " & CurrencyCode, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsTmp.RecordCount > 0 Then
            CurrencyName = rsTmp.Fields("Name").Value
        End If
        rsTmp.Close()

        ' A negative balance is shown as a positive number marked Dr, and zero or more is marked
        ' Cr. Example: -500 becomes "(Cur Bal : Rs. 500 Dr )". Numbers use default
        ' Double-to-string conversion, so decimals are not fixed.
        If ShowAccountWiseBalanceEachEntry = True Then
            If GetAccountGrpBal.AccountBalance < 0 Then
                GetAccountGrpBal.AccountBalanceString = "(Cur Bal : Rs. " & GetAccountGrpBal.AccountBalance * -1 & " Dr "
            Else
                GetAccountGrpBal.AccountBalanceString = "(Cur Bal : Rs. " & GetAccountGrpBal.AccountBalance & " Cr "
            End If

            If GetAccountGrpBal.AccountCurrencyBalance < 0 Then
                GetAccountGrpBal.AccountBalanceString = GetAccountGrpBal.AccountBalanceString & ", " & CurrencyName & " " & GetAccountGrpBal.AccountCurrencyBalance * -1 & " Dr "
            Else
                GetAccountGrpBal.AccountBalanceString = GetAccountGrpBal.AccountBalanceString & ", " & CurrencyName & " " & GetAccountGrpBal.AccountCurrencyBalance & " Cr "
            End If

            GetAccountGrpBal.AccountBalanceString = GetAccountGrpBal.AccountBalanceString + ")"
        Else
            If GetAccountGrpBal.AccountBalance < 0 Then
                GetAccountGrpBal.AccountBalanceString = "(Cur Bal : Rs. " & GetAccountGrpBal.AccountBalance * -1 & " Dr "
            Else
                GetAccountGrpBal.AccountBalanceString = "(Cur Bal : Rs. " & GetAccountGrpBal.AccountBalance & " Cr "
            End If
            GetAccountGrpBal.AccountBalanceString = GetAccountGrpBal.AccountBalanceString + ")"
        End If

    End Function

    ''' <summary>
    ''' Collects the codes of master1 rows whose parentgrp is the given code, one level deep only.
    ''' Neither the parent itself nor grandchildren are included.
    ''' </summary>
    Private Function GetChildGroupCodes(ByVal parentGroupCode As Long) As String
        Dim rstStock As Recordset
        Dim strRetValue As String
        rstStock = New ADODB.Recordset
        rstStock.CursorLocation = CursorLocationEnum.adUseClient
        If (rstStock.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rstStock.Close()
        End If
        rstStock.Open("select code from master1 where parentgrp=" & parentGroupCode & " ", DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' The leading "0," and the trailing "-1" mean the list always has at least two entries and
        ' never ends in a comma. A parent with no children yields "0,-1".
        strRetValue = "0,"

        If rstStock.RecordCount > 0 Then
            Do Until rstStock.EOF
                strRetValue = strRetValue & rstStock.Fields("code").Value & ","
                rstStock.MoveNext()
            Loop
        End If

        rstStock.Close()
        GetChildGroupCodes = strRetValue & "-1"
    End Function



    ''' <summary>
    ''' Current stock of an item under the given second master code. It adds inward voucher rows,
    ''' outward voucher rows with trantype 1, and the masteropnitem opening row, and counts main
    ''' quantity plus free quantity v66.
    ''' </summary>
    Function GetVchItemMcCurrStk(ByVal ItemMasterCode As Long, ByVal MCMasterCode As Long) As Double
        Dim rstStock As Recordset
        Dim tmpSQl As String
        GetVchItemMcCurrStk = CDbl("0.00")

        rstStock = New ADODB.Recordset
        rstStock.CursorLocation = CursorLocationEnum.adUseClient
        If (rstStock.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rstStock.Close()
        End If

        ' The inward part leaves out AdjRecType 25 and 8 but applies no series exclusion.
        tmpSQl = " select (sum(opnstock) + sum(freeqty1)) as m from ( select sum(v1) as opnstock,sum(v5) as opnstock2,sum(v8) as opnstock3,sum(v66) as freeqty1,sum(v69) as freeqty2,sum(v72) as freeqty3 from tran2 as t  where  t.vchtype  in (" _
                & eVchType.Purchase & " , " & eVchType.StockTransferInward & " ," & eVchType.Receipt & " ," & eVchType.DeliveryChallan & ") and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode & " and t.AdjRecType not in (25,8)   "

        tmpSQl = tmpSQl + " union all"

        ' Outward rows are added as stored, not subtracted, so any decrease comes from the sign
        ' held in v1. This part alone drops vouchers in the excluded series.
        tmpSQl = tmpSQl + " select sum(v1) as opnstock,sum(v5) as opnstock2,sum(v8) as opnstock3,sum(v66) as freeqty1,sum(v69) as freeqty2,sum(v72) as freeqty3 from tran2 as t  where  t.vchtype  in (" _
        & eVchType.Sales & "," & eVchType.Payment & "," & eVchType.CreditNote & " ," & eVchType.DebitNote & "," & eVchType.PurchaseReturn & "," & eVchType.SalesReturn & ",40,41," & 35 & _
        "  )  and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and t.trantype=1 and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode & "    "

        tmpSQl = tmpSQl + " union all"


        ' The opening row supplies zeros for the free-quantity columns, so it only adds to main
        ' stock. Example: opening 20, purchase 100 with 5 free, and sale -30 give 95.
        tmpSQl = tmpSQl + " select (v1) as opnstock,(v2) as opnstock2,(v3) as opnstock3,0,0,0    from masteropnitem where   mastercode1=" & ItemMasterCode & "  and mastercode2 = " & MCMasterCode & "  ) as v"



        ' The outer query returns one row named m. When m is NULL the result stays 0.
        rstStock.Open(tmpSQl, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rstStock.RecordCount > 0 Then
            If IsDBNull(rstStock.Fields("m").Value) = True Then
                GetVchItemMcCurrStk = CDbl("0.00")
            Else
                GetVchItemMcCurrStk = rstStock.Fields("m").Value
            End If
        End If
        rstStock.Close()
        Exit Function
    End Function

    ''' <summary>
    ''' Total v1 in a bin across every MasterBinItem row, with no voucher or series filter, unlike
    ''' GetBinStock.
    ''' </summary>
    Function GetVchEmptyBin(ByVal BinCode As Long) As Double
        Dim rstStock As ADODB.Recordset
        GetVchEmptyBin = CDbl("0.00")

        rstStock = New ADODB.Recordset
        rstStock.CursorLocation = CursorLocationEnum.adUseClient
        If (rstStock.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rstStock.Close()
        End If

        rstStock.Open("select sum(v1) as tmpTotal from masterbinitem where  mastercode2 = " & BinCode & " ", DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rstStock.RecordCount > 0 Then
            If IsDBNull(rstStock.Fields("tmpTotal").Value) = True Then
                GetVchEmptyBin = CDbl("0.00")
            Else
                GetVchEmptyBin = rstStock.Fields("tmpTotal").Value
            End If
        End If
        rstStock.Close()
        Exit Function
    End Function

    ''' <summary>
    ''' Returns the main, alternate and sub quantities of one item in one bin. Rows from the voucher
    ''' TempVchcode are left out, so a voucher being edited is not counted against itself.
    ''' </summary>
    Function GetVchBinMcCurrStk(ByVal ItemMasterCode As Long, ByVal BinCode As Long, ByVal RepDate As Date, Optional ByVal TempVchcode As Long = 0) As udtBinMcCurrStock
        Dim rstStock As ADODB.Recordset
        Dim Configuration2tbl As Boolean

        GetVchBinMcCurrStk.BinMainQty = 0
        GetVchBinMcCurrStk.BinAltQty = CDbl(0)
        GetVchBinMcCurrStk.BinSubQty = CDbl(0)

        Configuration2tbl = False

        rstStock = New ADODB.Recordset
        rstStock.CursorLocation = CursorLocationEnum.adUseClient
        If (rstStock.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rstStock.Close()
        End If
        ' When Configuration2 flag b38 is set, only rows dated on or before RepDate count.
        ' Otherwise all dates count.
        rstStock.Open("Select b38 from Configuration2 where mastertype=6 and mastercode=6", DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rstStock.RecordCount > 0 Then
            Configuration2tbl = rstStock.Fields("b38").Value
        End If

        If (rstStock.State = ADODB.ObjectStateEnum.adStateOpen) Then
            rstStock.Close()
        End If

        If Configuration2tbl = False Then
            ' "(vchcode<>TempVchcode or vchcode=0)" always keeps rows with vchcode 0. With the
            ' default TempVchcode of 0 the condition keeps every row with a non-NULL vchcode. The
            ' voucher type list includes 0.
            rstStock.Open("select sum(v1) as tmpTotal,sum(v2) as altQty,sum(v3) as subQty from masterbinitem where mastercode=  " & ItemMasterCode & " and (vchcode<>" & TempVchcode & " or vchcode=0) and vchtype in (" _
                          & eVchType.Purchase & " , " & eVchType.StockTransferInward & " ," & eVchType.Receipt & " ," & eVchType.DeliveryChallan & " , " & eVchType.DebitNote & " ," & eVchType.CreditNote & " ," & eVchType.PurchaseReturn & " ," & eVchType.Sales & _
                          "  ," & eVchType.Payment & " ,0  ) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and mastercode2 = " & BinCode & " " _
                , DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Else
            rstStock.Open("select sum(v1) as tmpTotal,sum(v2) as altQty,sum(v3) as subQty from masterbinitem where mastercode=  " & ItemMasterCode & " and (vchcode<>" & TempVchcode & " or vchcode=0) and vchtype in (" _
                          & eVchType.Purchase & " , " & eVchType.StockTransferInward & " ," & eVchType.Receipt & " ," & eVchType.DeliveryChallan & " , " & eVchType.DebitNote & " ," & eVchType.CreditNote & " ," & eVchType.PurchaseReturn & " ," & eVchType.Sales & _
                          "  ," & eVchType.Payment & " ,0  ) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and mastercode2 = " & BinCode & " and dated<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & "" _
                , DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        End If


        ' The three totals are reset before reading. Each NULL sum maps to 0 on its own, so a bin
        ' with main quantities but no alternate quantities returns only the main figure.
        GetVchBinMcCurrStk.BinMainQty = 0
        GetVchBinMcCurrStk.BinAltQty = CDbl(0)
        GetVchBinMcCurrStk.BinSubQty = CDbl(0)
        If rstStock.RecordCount > 0 Then
            If IsDBNull(rstStock.Fields("tmpTotal").Value) = True Then
                GetVchBinMcCurrStk.BinMainQty = 0
            Else
                GetVchBinMcCurrStk.BinMainQty = rstStock.Fields("tmpTotal").Value
            End If
            If IsDBNull(rstStock.Fields("altQty").Value) = True Then
                GetVchBinMcCurrStk.BinAltQty = 0
            Else
                GetVchBinMcCurrStk.BinAltQty = rstStock.Fields("altQty").Value
            End If
            If IsDBNull(rstStock.Fields("subQty").Value) = True Then
                GetVchBinMcCurrStk.BinSubQty = 0
            Else
                GetVchBinMcCurrStk.BinSubQty = rstStock.Fields("subQty").Value
            End If
        End If
        rstStock.Close()
        Exit Function
    End Function

End Class
