' Works out a party account's current balance, and optionally its purchase, sale and receipt
' totals, then builds one display string from them. It reads the company settings from AppGlobals,
' sums the rows the voucher being edited already posted for the party, and reads the party's
' master1 row for its balance type, tax numbers and group. That master1 read must come first,
' because the cash-party, tax-number and balance-type flags it sets choose every later query. The
' ledger balance and the amount already posted are combined, and the currency and turnover totals
' are filled in as the settings allow. Each figure is labelled Dr or Cr, and the party's
' tax-number label is added at the end.
Imports GALRAZO
Imports ADODB

Partial Public Class MasterService

    ''' <summary>
    ''' Returns a udtAccBalance holding the raw numbers and the formatted AccountBalanceString.
    ''' RepDate is the upper date bound when balances run till date. booksdate anchors a one-year
    ''' window otherwise, and is the lower bound for cash parties outside FY1. VchCode, when
    ''' nonzero, is a voucher whose own rows are left out or subtracted, so an edited bill is not
    ''' counted twice.
    ''' </summary>
    Public Function GetAccountBal(ByVal MasterCode As Long, ByVal RepDate As Date, Optional ByVal CurrentAmt As Double = 0, Optional ByVal CurrencyCode As Long = 0, Optional ByVal VchCode As Long = 0, Optional ByVal booksdate As Date = Nothing, Optional ByVal FYNo As String = "FY1", Optional ByVal SubAccount As Long = 0) As udtAccBalance
        Dim timer As New Stopwatch
        timer.Restart()
        timer.Start()
        Dim tmpAccBalance As udtAccBalance
        ' Every result field starts at zero or empty, so any query that finds no row or returns
        ' NULL leaves that figure at 0 instead of unset. It also makes the addition at the ledger
        ' step equal to the ledger value alone.
        tmpAccBalance.AccountBalance = 0
        tmpAccBalance.AccountCurrencyBalance = 0
        tmpAccBalance.AccountBalanceString = ""
        tmpAccBalance.NetSaleBalance = 0
        tmpAccBalance.ReceiptBalance = 0
        tmpAccBalance.NetPurchaseBalance = 0
        Dim qrystr As String = ""
        Dim AcccountBalType As Double
        Dim ismulticurrency As Boolean
        ' When MultiCurrency is on, the text may carry a second, currency-denominated segment;
        ' otherwise that segment is never written.
        ismulticurrency = AppGlobals.AccountSettings.MultiCurrency
        Dim AccountCurrentBalanceTillDate As Boolean
        ' This setting picks the date window for every later query. When it is true, balances stop
        ' at RepDate; when it is false, they stop before booksdate plus one year, or have no upper
        ' bound in the non-cash turnover queries.
        AccountCurrentBalanceTillDate = AppGlobals.AccountSettings.AccountCurrentBalanceTillDate
        Dim CountryName As String
        ' EnableTCS gates both the sale (vchtype 9) and receipt (vchtype 14) totals and their text
        ' segments. EnableTDS gates only the purchase (vchtype 2) total.
        Dim TCSRequiredInBill As Boolean = AppGlobals.TdsTcsSettings.EnableTCS
        Dim TDSRequired As Boolean = AppGlobals.TdsTcsSettings.EnableTDS
        Dim GstinNumber As String = ""
        Dim ItpanNumber As String = ""
        Dim IsPartyGst As Boolean = False
        Dim IsCashParty As Boolean = False

        ' The default country code is resolved to its name, which is compared as an exact string
        ' below to choose between the ITPAN and GSTIN labels.
        CountryName = MasterCode2Name(AppGlobals.DefaultInfoSettings.Country)
        Dim Old_Item_val As Double = 0
        '------------------Get old Item Value if total bill amount forgroup---------
        Dim rstate As New ADODB.Recordset
        ' For an existing voucher, the v8 amounts it already posted against this party are summed
        ' so they can be taken off the ledger balance. VchCode 0 skips this step and Old_Item_val
        ' stays 0.
        If VchCode <> 0 Then
            ' An aggregate with no matching rows still returns one row whose value is NULL, which
            ' is why the NULL check below is needed as well as the row count.
            qrystr = "select round(sum(v8),9) as TranAmt from tran2 where mastercode1=" & MasterCode & " and vchcode=" & VchCode & ""
            rstate = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrystr, 1)
            If rstate.RecordCount > 0 Then
                If Not IsDBNull(rstate("TranAmt").Value) Then
                    Old_Item_val = rstate("TranAmt").Value
                End If
            End If
        End If

        ' B6, t10, t12 and defgrp are the only columns read. If the code has no master1 row, every
        ' flag keeps its default: balance type 0, not a cash party, no tax number.
        qrystr = "SELECT B6,t10,t12,defgrp FROM master1 where code= " & MasterCode & ""
        rstate = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrystr, 1)
        If rstate.RecordCount > 0 Then
            ' Any nonzero B6 makes AcccountBalType 1. That enables the separate currency-balance
            ' query and the currency segment of the text; type 0 simply copies the base balance.
            If rstate("B6").Value = 0 Then
                AcccountBalType = 0
            Else
                AcccountBalType = 1
            End If
            ' NULL columns become empty strings so that the label concatenation below never meets
            ' DBNull.
            GstinNumber = If(IsDBNull(rstate("t10").Value), "", CStr(rstate("t10").Value))
            ItpanNumber = If(IsDBNull(rstate("t12").Value), "", CStr(rstate("t12").Value))
            ' IsPartyGst is true only when t12 holds non-blank text after trimming, so a value of
            ' spaces counts as absent. When true, the turnover queries sum every master1 row
            ' sharing this t12 instead of this code alone.
            If Not IsDBNull(rstate("t12").Value) Then
                If Len(Trim(rstate("t12").Value)) > 0 Then
                    IsPartyGst = True
                Else
                    IsPartyGst = False
                End If
            Else
                IsPartyGst = False
            End If
            ' Group 109 marks a cash party. Cash parties get queries that depend on FYNo and,
            ' outside FY1, are bounded below by booksdate.
            If rstate.Fields("defgrp").Value = 109 Then
                IsCashParty = True
            End If
        End If

        Dim GST As String = ""
        ' For the listed country names the label shows t12 under ITPAN; any other name, including
        ' an empty one, shows t10 under GSTIN /UIN.
        If CountryName = "Oman" Or CountryName = "Bangladesh" Or CountryName = "Pakistan" Or CountryName = "Saudi(Arabia)" Or CountryName = "Srilanka" Or CountryName = "Nepal" Or CountryName = "United Kingdom" Or CountryName = "United States of America" Or CountryName = "United States of America" Or CountryName = "Dubai" Or CountryName = "Abu(Dhabi)" Then
            GST = "(ITPAN : " & ItpanNumber & " )"
        Else
            GST = "(GSTIN /UIN : " & GstinNumber & " )"
        End If

        'Procesing----------------Opertaion-------------------
        If IsCashParty = True Then
            ' For a cash party in FY1 the queries match the non-cash ones, with no lower date
            ' bound. Any other FYNo adds booksdate as a lower bound.
            If FYNo = "FY1" Then
                If AccountCurrentBalanceTillDate = True Then
                    ' Rows are grouped by date and only the latest date on or before RepDate is
                    ' kept. The result is that one day's total of balamt2, not a sum over the
                    ' whole period.
                    qrystr = "   select top 1 date,sum(balamt2) as AccBalance from TB_AccountLedger where mastercode1=" & MasterCode & " and  [date] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " group by date  order by date desc"
                End If
                ' The two Ifs test opposite conditions, so exactly one assignment runs and qrystr
                ' is always replaced here.
                If Not AccountCurrentBalanceTillDate = True Then
                    ' The upper bound is strict and sits one year after booksdate, so the day
                    ' exactly one year after the books start is excluded.
                    qrystr = "  select top 1 date,sum(balamt2) as AccBalance from TB_AccountLedger where mastercode1=" & MasterCode & " and  [date] < " & SqlFormatter.FormatDate(Format(DateAdd(DateInterval.Year, 1, booksdate), "dd-MMM-yyyy"), 0, False) & "  group by date  order by date desc"
                End If
            Else
                If AccountCurrentBalanceTillDate = True Then
                    ' Outside FY1 a cash party's balance is limited to the latest date between
                    ' booksdate and RepDate inclusive. Entries before the books start are ignored.
                    qrystr = "   select top 1 date,sum(balamt2) as AccBalance from TB_AccountLedger where mastercode1=" & MasterCode & " and  [date] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and  [date] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " group by date  order by date desc"
                End If
                If Not AccountCurrentBalanceTillDate = True Then
                    ' Only the lower bound applies here, so the latest ledger date on or after
                    ' booksdate is used, however far in the future it is.
                    qrystr = "  select top 1 date,sum(balamt2) as AccBalance from TB_AccountLedger where mastercode1=" & MasterCode & " and  [date] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " group by date  order by date desc"
                End If
            End If
        Else
            ' Non-cash parties ignore FYNo and have no lower date bound; only the till-date
            ' setting changes the upper bound.
            If AccountCurrentBalanceTillDate = True Then
                qrystr = "   select top 1 date,sum(balamt2) as AccBalance from TB_AccountLedger where mastercode1=" & MasterCode & " and  [date] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " group by date  order by date desc"
            Else
                qrystr = "   select top 1 date,sum(balamt2) as AccBalance from TB_AccountLedger where mastercode1=" & MasterCode & " and  [date] < " & SqlFormatter.FormatDate(Format(DateAdd(DateInterval.Year, 1, booksdate), "dd-MMM-yyyy"), 0, False) & " group by date  order by date desc"
            End If
        End If
        ' If the ledger has no rows in the window, AccountBalance stays 0. In that case
        ' Old_Item_val is not subtracted either, because the subtraction happens only inside this
        ' check.
        rstate = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrystr, 1)
        If rstate.RecordCount > 0 Then
            If Not IsDBNull(rstate("AccBalance").Value) Then
                ' Worked example: a ledger total of 5000 with 1200 already posted by the edited
                ' voucher gives 5000 + 0 - 1200 = 3800.
                tmpAccBalance.AccountBalance = rstate("AccBalance").Value + tmpAccBalance.AccountBalance - Old_Item_val
            End If
        End If
        '--------------Multicurrency calculations---------------
        Dim rstt As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, which every check
        ' below relies on; a forward-only server cursor can report -1.
        rstt.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The currency balance is queried only for balance type 1; otherwise it is set from the
        ' base balance in the Else branch.
        If AcccountBalType = 1 Then
            If IsCashParty = True Then
                If FYNo = "FY1" Then
                    If AccountCurrentBalanceTillDate = True Then
                        ' The opening balance for this currency is negated and unioned with the v3
                        ' amounts of vouchers whose tran1 v23 is this currency, excluding the
                        ' current voucher. The outer sum combines both parts; for example, an
                        ' opening balance of 200 and v3 totalling 500 give -200 + 500 = 300.
                        qrystr = "  select sum(AccCurrBal) as AccCurrBalance  from  (select  sum(Opbal*-1)  as AccCurrBal from multicurrency where code=  " & MasterCode & " and currency = " & CurrencyCode & "  union all   Select sum(v3) as AccCurrBal from tran2 where   (  t3 not like  'PDC'  or  t3 is null ) and [vchcode] in (select vchcode from tran1 where vchcode <> " & VchCode & " and v23=" & CurrencyCode & ")  and  [Mastercode1]  =  " & MasterCode & " and  [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & ") as v"
                    End If
                    If AccountCurrentBalanceTillDate = False Then
                        ' Same as the till-date form, but with the strict bound of booksdate plus
                        ' one year in place of RepDate.
                        qrystr = " select sum(AccCurrBal) as AccCurrBalance  from  (select  sum(Opbal*-1)  as AccCurrBal from multicurrency where code=  " & MasterCode & " and currency = " & CurrencyCode & "  union all   Select sum(v3) as AccCurrBal from tran2 where  (  t3 not like  'PDC'  or  t3 is null ) and  [vchcode] in (select vchcode from tran1 where vchcode <> " & VchCode & " and v23=" & CurrencyCode & ")  and [Mastercode1]  =  " & MasterCode & " and  [dated] < " & SqlFormatter.FormatDate(Format(DateAdd(DateInterval.Year, 1, booksdate), "dd-MMM-yyyy"), 0, False) & " ) as v"
                    End If
                Else
                    If AccountCurrentBalanceTillDate = True Then
                        ' Outside FY1 the opening balance is left out entirely. Only v3 movements
                        ' between booksdate and RepDate are summed, so the result starts from zero
                        ' at the books start.
                        qrystr = "  select sum(AccCurrBal) as AccCurrBalance  from  (Select sum(v3) as AccCurrBal from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and [vchcode] in (select vchcode from tran1 where vchcode <> " & VchCode & " and v23=" & CurrencyCode & ")  and  [Mastercode1]  =  " & MasterCode & " and  [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and  [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & ") as v"
                    End If
                    If AccountCurrentBalanceTillDate = False Then
                        ' Only the lower bound booksdate applies, so every later movement in this
                        ' currency is included.
                        qrystr = " select sum(AccCurrBal) as AccCurrBalance  from  (Select sum(v3) as AccCurrBal from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and [vchcode] in (select vchcode from tran1 where vchcode <> " & VchCode & " and v23=" & CurrencyCode & ")  and [Mastercode1]  =  " & MasterCode & " and  [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & ") as v"
                    End If
                End If
            Else
                If AccountCurrentBalanceTillDate = True Then
                    ' Non-cash parties always include the negated opening balance, whatever FYNo
                    ' is.
                    qrystr = " select sum(AccCurrBal) as AccCurrBalance  from  (select  sum(Opbal*-1)  as AccCurrBal from multicurrency where code=  " & MasterCode & " and currency = " & CurrencyCode & "  union all   Select sum(v3) as AccCurrBal from tran2 where  (  t3 not like  'PDC'  or  t3 is null ) and  [vchcode] in (select vchcode from tran1 where vchcode <> " & VchCode & " and v23=" & CurrencyCode & ")  and  [Mastercode1]  =  " & MasterCode & " and  [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & ") as v"
                Else
                    qrystr = " select sum(AccCurrBal) as AccCurrBalance  from  (select  sum(Opbal*-1)  as AccCurrBal from multicurrency where code=  " & MasterCode & " and currency = " & CurrencyCode & "  union all   Select sum(v3) as AccCurrBal from tran2 where  (  t3 not like  'PDC'  or  t3 is null ) and  [vchcode] in (select vchcode from tran1 where vchcode <> " & VchCode & " and v23=" & CurrencyCode & ")  and [Mastercode1]  =  " & MasterCode & " and  [dated] < " & SqlFormatter.FormatDate(Format(DateAdd(DateInterval.Year, 1, booksdate), "dd-MMM-yyyy"), 0, False) & " ) as v"
                End If
            End If
            ' State 1 is adStateOpen. The recordset is reused for each query, and opening it while
            ' it is still open raises an error, so it is closed first.
            If rstt.State = 1 Then rstt.Close()
            rstt.Open(qrystr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rstt.RecordCount > 0 Then
                If Not IsDBNull(rstt("AccCurrBalance").Value) Then
                    ' AccountCurrencyBalance is still 0 here, so only the database value goes
                    ' through FormatAmount2 before being stored.
                    tmpAccBalance.AccountCurrencyBalance = NumberToWords.FormatAmount2(rstt("AccCurrBalance").Value + tmpAccBalance.AccountCurrencyBalance, 2)
                End If
            End If
        Else
            ' When the account has no currency balance type, the base balance is stored as its
            ' currency balance too.
            tmpAccBalance.AccountCurrencyBalance = NumberToWords.FormatAmount2(tmpAccBalance.AccountBalance, 2)
        End If

        '---------------------Get Gross Purchase Value-------------------
        If TDSRequired = True Then
            If IsCashParty = True Then
                If AccountCurrentBalanceTillDate = True Then
                    If IsPartyGst = True Then
                        ' Cash party with a tax number: purchases (vchtype 2) from booksdate to
                        ' RepDate are summed over every master1 code sharing this party's
                        ' non-empty t12. The inner lookup requires this party's mastertype to be
                        ' 2; otherwise it finds no t12, the IN list is empty and the total stays
                        ' 0.
                        qrystr = "select sum(v8) as PValue from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=2 and  [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')"
                    End If
                    If IsPartyGst = False Then
                        ' Without a tax number, only this party's own rows are summed.
                        qrystr = "select sum(v8) as PValue from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=2 and  [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")"
                    End If
                Else
                    If IsPartyGst = True Then
                        ' Same group sum with only the booksdate lower bound, so purchases after
                        ' RepDate count as well.
                        qrystr = "select sum(v8) as PValue from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=2 and  [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=2 and  [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")"
                    End If
                End If
            Else
                If AccountCurrentBalanceTillDate = True Then
                    If IsPartyGst = True Then
                        ' Non-cash parties have no lower bound; purchases up to RepDate are
                        ' summed. Summing through the derived table pv gives the same result as a
                        ' direct sum.
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=2 and [vchcode] <> " & VchCode & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')) as pv"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=2 and [vchcode] <> " & VchCode & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")) as pv"
                    End If
                Else
                    If IsPartyGst = True Then
                        ' In this branch there is no date bound at all, so the total covers every
                        ' purchase by the t12 group except the current voucher.
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=2  and [vchcode] <> " & VchCode & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')) as pv"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=2 and [vchcode] <> " & VchCode & " and mastercode1 in (" & MasterCode & ")) as pv"
                    End If
                End If
            End If
            ' The recordset is closed again before reuse, for the same reason as in the currency
            ' block.
            If rstt.State = 1 Then rstt.Close()
            rstt.Open(qrystr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rstt.RecordCount > 0 Then
                If Not IsDBNull(rstt.Fields("PValue").Value) Then
                    ' NetPurchaseBalance stays 0 when no purchases match, because SUM then returns
                    ' NULL.
                    tmpAccBalance.NetPurchaseBalance = NumberToWords.FormatAmount2(rstt.Fields("PValue").Value, 2)
                End If
            End If
        End If
        '---------------------Get Gross Sale Value--------------------
        If TCSRequiredInBill = True Then
            If IsCashParty = True Then
                If AccountCurrentBalanceTillDate = True Then
                    If IsPartyGst = True Then
                        ' The sale total repeats the purchase query pattern branch for branch,
                        ' with vchtype 9 in place of 2.
                        qrystr = "select sum(v8) as PValue from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=9 and  [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=9 and  [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")"
                    End If
                Else
                    If IsPartyGst = True Then
                        qrystr = "select sum(v8) as PValue from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=9 and  [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=9 and  [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")"
                    End If
                End If
            Else
                If AccountCurrentBalanceTillDate = True Then
                    If IsPartyGst = True Then
                        ' The sale total for a non-cash party up to RepDate is taken over the t12
                        ' group when the party has a tax number.
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=9 and [vchcode] <> " & VchCode & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')) as pv "
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=9 and [vchcode] <> " & VchCode & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")) as pv"
                    End If
                Else
                    If IsPartyGst = True Then
                        ' No date bound here either, so all-time sales of the group are summed,
                        ' excluding VchCode.
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=9  and [vchcode] <> " & VchCode & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')) as pv"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=9 and [vchcode] <> " & VchCode & " and mastercode1 in (" & MasterCode & ")) as pv"
                    End If
                End If
            End If
            ' The recordset is closed again so it can be reused for the sale query.
            If rstt.State = 1 Then rstt.Close()
            rstt.Open(qrystr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rstt.RecordCount > 0 Then
                If Not IsDBNull(rstt.Fields("PValue").Value) Then
                    ' The sale total is stored in NetSaleBalance, and the receipt total below
                    ' reuses the same recordset and column alias PValue.
                    tmpAccBalance.NetSaleBalance = NumberToWords.FormatAmount2(rstt.Fields("PValue").Value, 2)
                End If
            End If
            '-----------Get Gross Receipt Value--------------------
            If IsCashParty = True Then
                If AccountCurrentBalanceTillDate = True Then
                    If IsPartyGst = True Then
                        ' The receipt total (vchtype 14) is nested inside the TCS block, so it is
                        ' computed only when TCS is enabled. Its date and party branching matches
                        ' the sale query exactly.
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=14 and [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')) as pv"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=14 and [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")) as pv"
                    End If
                Else
                    If IsPartyGst = True Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=14 and [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')) as pv"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=14 and [vchcode] <> " & VchCode & " and [dated] >= " & SqlFormatter.FormatDate(Format(booksdate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")) as pv"
                    End If
                End If

            Else
                If AccountCurrentBalanceTillDate = True Then
                    If IsPartyGst = True Then
                        ' The receipt total for a non-cash party up to RepDate is taken over the
                        ' t12 group when the party has a tax number.
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=14 and [vchcode] <> " & VchCode & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')) as pv"
                    End If
                    If IsPartyGst = False Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=14 and [vchcode] <> " & VchCode & " and [dated] <= " & SqlFormatter.FormatDate(Format(RepDate, "dd-MMM-yyyy"), 0, False) & " and mastercode1 in (" & MasterCode & ")) as pv"
                    End If

                Else
                    If IsPartyGst = True Then
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=14 and [vchcode] <> " & VchCode & " and mastercode1 in (select m1.code from master1 as m1 where m1.t12 = (select m2.t12 from master1 as m2 where m2.code=" & MasterCode & " and m2.mastertype=2) and t12 <>'')) as pv"
                    End If
                    If IsPartyGst = False Then
                        ' No date bound here, so every receipt for this single code except the
                        ' current voucher is included.
                        qrystr = "select sum(v8) as PValue from (select v8 from tran2 where (  t3 not like  'PDC'  or  t3 is null ) and   vchtype=14 and [vchcode] <> " & VchCode & " and mastercode1 in (" & MasterCode & ")) as pv"
                    End If
                End If
            End If
            ' The recordset is closed again so it can be reused for the receipt query.
            If rstt.State = 1 Then rstt.Close()
            rstt.Open(qrystr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rstt.RecordCount > 0 Then
                If Not IsDBNull(rstt.Fields("PValue").Value) Then
                    ' ReceiptBalance stays 0 when TCS is off or no receipts match.
                    tmpAccBalance.ReceiptBalance = NumberToWords.FormatAmount2(rstt.Fields("PValue").Value, 2)
                End If
            End If
        End If

        '-------------Get Account Currency Name-----
        Dim CompanyCurrency As String = ""
        ' The currency's name comes from master1 by CurrencyCode. If no row matches,
        ' CompanyCurrency stays empty and the currency segment shows only the amount.
        If rstt.State = 1 Then rstt.Close()
        rstt.Open("Select Name from master1 where code = " & CurrencyCode, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rstt.RecordCount > 0 Then
            CompanyCurrency = rstt.Fields("Name").Value
        End If
        'Now we have Account Balance, write the text
        If ismulticurrency = True Then
            ' The sign sets the suffix: a negative figure is shown as its absolute value with Dr,
            ' and zero or positive with Cr. For example, -1500 prints as 1500 Dr.
            If tmpAccBalance.AccountBalance < 0 Then
                tmpAccBalance.AccountBalanceString = "(Cur Bal : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.AccountBalance * -1, 2) & " Dr "
            Else
                tmpAccBalance.AccountBalanceString = "(Cur Bal : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.AccountBalance, 2) & " Cr "
            End If
            ' The currency segment is added only in the multi-currency branch and only for balance
            ' type 1, using the same Dr/Cr sign rule.
            If AcccountBalType = 1 Then
                If tmpAccBalance.AccountCurrencyBalance < 0 Then
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & ", " & CompanyCurrency & " " & NumberToWords.FormatAmount2(tmpAccBalance.AccountCurrencyBalance * -1, 2) & " Dr "
                Else
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & ", " & CompanyCurrency & " " & NumberToWords.FormatAmount2(tmpAccBalance.AccountCurrencyBalance, 2) & " Cr "
                End If
            End If
            ' When TCS is on, the sale segment is added first and then the receipt segment, each
            ' with its own Dr/Cr test.
            If TCSRequiredInBill = True Then
                If tmpAccBalance.NetSaleBalance < 0 Then
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Nett Sale : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.NetSaleBalance * -1, 2) & " Dr "
                Else
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Nett Sale : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.NetSaleBalance, 2) & " Cr "
                End If
                If tmpAccBalance.ReceiptBalance < 0 Then
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Gross Receipt : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.ReceiptBalance * -1, 2) & " Dr "
                Else
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Gross Receipt : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.ReceiptBalance, 2) & " Cr "
                End If
            End If
            ' The purchase segment comes last among the figures and only when TDS is on, so the
            ' order of segments in the text is fixed.
            If TDSRequired = True Then
                If tmpAccBalance.NetPurchaseBalance < 0 Then
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Nett Purc. : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.NetPurchaseBalance * -1, 2) & " Dr "
                Else
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Nett Purc. : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.NetPurchaseBalance, 2) & " Cr "
                End If
            End If
            ' The parenthesis is closed before the tax-number label, so the label sits outside the
            ' balance group, as in "(Cur Bal : ... Cr )(GSTIN /UIN : ... )".
            tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & ")" & GST & ""
        Else
            ' Without multi-currency the text is built the same way but never includes the
            ' currency segment, even for balance type 1.
            If tmpAccBalance.AccountBalance < 0 Then
                tmpAccBalance.AccountBalanceString = "(Cur Bal : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.AccountBalance * -1, 2) & " Dr "
            Else
                tmpAccBalance.AccountBalanceString = "(Cur Bal : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.AccountBalance, 2) & " Cr "
            End If
            If TCSRequiredInBill = True Then
                If tmpAccBalance.NetSaleBalance < 0 Then
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Nett Sale : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.NetSaleBalance * -1, 2) & " Dr "
                Else
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Nett Sale : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.NetSaleBalance, 2) & " Cr "
                End If
                If tmpAccBalance.ReceiptBalance < 0 Then
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Gross Receipt : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.ReceiptBalance * -1, 2) & " Dr "
                Else
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Gross Receipt : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.ReceiptBalance, 2) & " Cr "
                End If
            End If
            If TDSRequired = True Then
                If tmpAccBalance.NetPurchaseBalance < 0 Then
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Nett Purc. : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.NetPurchaseBalance * -1, 2) & " Dr "
                Else
                    tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & " , Nett Purc. : Rs. " & NumberToWords.FormatAmount2(tmpAccBalance.NetPurchaseBalance, 2) & " Cr "
                End If
            End If
            ' The parenthesis is closed and the tax-number label appended, just as in the
            ' multi-currency branch.
            tmpAccBalance.AccountBalanceString = tmpAccBalance.AccountBalanceString & ")" & GST & ""
        End If

        ' Callers get the raw numbers for calculations and AccountBalanceString for display. A
        ' balance of zero is shown as Cr.
        GetAccountBal = tmpAccBalance
    End Function

End Class
