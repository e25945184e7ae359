' Works out one user's approval and posting rights for a master or voucher type, and builds the
' balance caption shown for an account. Both read rows through AppGlobals.QueryExecutor as ADODB
' recordsets. LoadMasterVchApproval first scans the userapproval rows of all users to learn which
' steps the workflow has. It then reads the user's own rows for their rights and maps the two into
' the status codes in udtMasterVchApproval. AccountClBal2 reads the account's settings and its
' balance as of a date, removes the voucher being edited, and appends sale, receipt and tax-number
' text. The other enums and structures are plain value holders.
Imports ADODB

Partial Public Class MasterService

    ' The voucher types the stock balances sum over, under the names the bin and batch balances
    ' use; each value is the one the same query's literal copy (MasterService.GetParameterStk_Balance) gives.
    Public Enum eVchType
        Purchase = 2
        DeliveryChallan = 3
        Payment = 4
        DebitNote = 5
        PurchaseReturn = 6
        SalesReturn = 7
        CreditNote = 8
        Receipt = 9
        StockTransferInward = 10
        Sales = 11
    End Enum
    ''' <summary>
    ''' Uses its own numbering, separate from eVchType: Sales is 5 here but 11 there, and
    ''' PurchaseReturn is 8 here but 6 there, so values of the two enums must not be mixed.
    ''' </summary>
    Public Enum enuVoucherType
        Purchase = 2
        OpStock = 3
        StockJournal = 4
        Sales = 5
        AdditionalCost = 6
        PurchaseReturn = 8
        Adjustment = 9
        SaleReturn = 10
        VATTaDiTDSCredit = 11
    End Enum

    Structure udtMasterBarcodePriority
        Dim SearchBarcode As String
        Dim BarcodePriority As Double
        Dim ItemName As String
    End Structure


#Region "TDS/TCS"
    Structure udtTDSTCSConfig
        Dim ThreasholdLimit As Double
        Dim TDSWithPANPer As Double
        Dim TDSWithoutPANPer As Double
        Dim SurChargePer As Double
    End Structure
#End Region

    ''' <summary>
    ''' Result of LoadMasterVchApproval. MasterApprovalStatus ends as 0, 1, 3, 4 or 6 and
    ''' MasterTransactionStatus as 0 or 1. For masters every flag comes from the user's own rows;
    ''' for vouchers AllowedPrinting and PostUnApprovedVch come from the all-user rows instead.
    ''' </summary>
    Structure udtMasterVchApproval

        Dim ConditionType As Long
        Dim AppovalApplicable As Boolean
        Dim GroupCode As String
        Dim AllowedMasterVerification As Boolean
        Dim AllowedTransaction As Boolean
        Dim AllowedApproval As Boolean
        Dim MasterApprovalStatus As Int32
        Dim MasterTransactionStatus As Int32
        Dim AllowedPrinting As Boolean
        Dim PostUnApprovedVch As Boolean
    End Structure

    Structure udtAccBalance
        Dim AccountBalance As Double
        Dim AccountCurrencyBalance As Double
        Dim AccountBalanceString As String
        Dim NetSaleBalance As Double
        Dim NetPurchaseBalance As Double
        Dim ReceiptBalance As Double
    End Structure

    Structure udtBatchStkBalance
        Dim StkBalance As Double
        Dim MainStkBalance As Double
        Dim AltStkBalance As Double
        Dim SubStkBalance As Double
        Dim StkBalanceString As String
    End Structure

    Structure udtBinMcCurrStock
        Dim BinMainQty As Double
        Dim BinAltQty As String
        Dim BinSubQty As String
    End Structure

    Structure udtBinStkBalance
        Dim StkBalance As Double
        Dim MainStkBalance As Double
        Dim AltStkBalance As Double
        Dim SubStkBalance As Double
        Dim StkBalanceString As String
    End Structure

    Structure udtDiscountMarkupAccounts
        Dim AccountHeadPost() As Long
        Dim AccountPartyHeadPost() As Long
    End Structure

    Structure udtItemCriticalLevel
        Dim MaxDays As Double
        Dim MaxQty As Double
        Dim MinDays As Double
        Dim MinQty As Double
        Dim ReOrdDays As Double
        Dim ReOrdQty As Double
    End Structure

    Structure udtParameterStkBalance
        Dim StkBalance As Double
        Dim MainStkBalance As Double
        Dim AltStkBalance As Double
        Dim SubStkBalance As Double
        Dim MainEffStkBalance As Double
        Dim AltEffStkBalance As Double
        Dim SubEffStkBalance As Double
        Dim StkBalanceString As String
    End Structure

    Structure udtPurchaseVch_Details
        Dim VchCode As Long
        Dim VchDate As Date
        Dim VchTaxableAmt As Double
        Dim IGSTAmt As Double
        Dim CGSTAmt As Double
        Dim SGSTAmt As String
        Dim Response As String
        Dim DateString As String
    End Structure

    Structure udtStkBalance
        Dim StkBalance As Double
        Dim MainStkBalance As Double
        Dim AltStkBalance As Double
        Dim SubStkBalance As Double
        Dim MainEffectiveStkBalance As Double
        Dim AltEffectiveStkBalance As Double
        Dim SubEffectiveStkBalance As Double
        Dim StkBalanceString As String
        Dim StkBalance2 As Double
        Dim MainStkBalance2 As Double
        Dim AltStkBalance2 As Double
        Dim SubStkBalance2 As Double
        Dim MainEffectiveStkBalance2 As Double
        Dim AltEffectiveStkBalance2 As Double
        Dim SubEffectiveStkBalance2 As Double
        Dim StkBalanceString2 As String
    End Structure

    Structure udtStkBalanceBudle
        Dim StkBalance As Double
        Dim MainStkBalance As Double
        Dim AltStkBalance As Double
        Dim SubStkBalance As Double
        Dim StkBalanceString As String
    End Structure

    Structure udtSubAccountDet
        Dim AccountType As Integer
        Dim AccountCode As Integer
    End Structure

    Structure udtVchSetting
        Dim AutoVchNo As Long
        Dim VchNo As String
    End Structure

    Public Class AccResult
        Public Property AccName As String
        Public Property AccCode As Long
    End Class

    ''' <summary>
    ''' Type 1 takes the master branch, gated by EnableMasterApproval, and Type 2 the voucher
    ''' branch, gated by EnableVoucherApproval; any other Type returns the defaults. SeriesCode is
    ''' used only for vouchers, when no series-0 row exists. Type, Master_Type and the code from
    ''' UserName2Code are concatenated into the SQL.
    ''' </summary>
    Function LoadMasterVchApproval(Master_Type As Int64, Type As Int64, UserName As String, Optional SeriesCode As Int64 = 0) As udtMasterVchApproval

        ' Defaults kept when no approval setting applies: only printing and posting unapproved
        ' vouchers are allowed, approval status 0, transaction status 1.
        With LoadMasterVchApproval
            .ConditionType = 0
            .GroupCode = "-1,-10"
            .AllowedMasterVerification = False
            .AllowedTransaction = False
            .AllowedApproval = False
            .AppovalApplicable = False
            .MasterApprovalStatus = 0
            .MasterTransactionStatus = 1
            .AllowedPrinting = True
            .PostUnApprovedVch = True
        End With
        Dim strSql As String = ""

        Dim MasterAppovalDt As ADODB.Recordset
        Dim VchAppovalDt As ADODB.Recordset

        '' ------------- Master

        If Type = 1 Then
            ' Masters may always be transacted unless approval is enabled and a userapproval row
            ' clears it; for Type 2 this flag stays False until a user row sets it.
            LoadMasterVchApproval.AllowedTransaction = True
        End If
        If Type = 1 And AppGlobals.GeneralSettings.EnableMasterApproval Then
            LoadMasterVchApproval.MasterApprovalStatus = 0
            LoadMasterVchApproval.MasterTransactionStatus = 1

            ' These latch to True once any scanned row has v4 or v5 set (the columns the per-user
            ' query reads as verification and approval rights), telling whether the workflow has
            ' those steps for anyone.
            Dim IsPermEditTrue As Boolean = False
            Dim IsVchAfpTrue As Boolean = False
            ' No user filter: rows of every user for this master type are scanned.
            strSql = "select v4,v5,v6,v7,v9,v10,t2,t1 from userapproval  where v1=" & Type & " and v3=" & Master_Type & "   "
            MasterAppovalDt = New ADODB.Recordset
            MasterAppovalDt = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 0)
            ' An empty result leaves both latches False, so the approval status stays 0 below.
            If MasterAppovalDt.RecordCount > 0 Then
                Do While Not MasterAppovalDt.EOF
                    If Not IsPermEditTrue Then
                        IsPermEditTrue = MasterAppovalDt.Fields("v4").Value
                    End If
                    If Not IsVchAfpTrue Then
                        IsVchAfpTrue = MasterAppovalDt.Fields("v5").Value
                    End If
                    ' Taken from each row read until the loop stops, so the last row scanned wins;
                    ' the per-user query below overwrites it when the user has a row.
                    LoadMasterVchApproval.AllowedTransaction = MasterAppovalDt.Fields("v6").Value
                    ' Once both latches are True later rows cannot change them, so scanning stops.
                    If IsPermEditTrue And IsVchAfpTrue Then
                        Exit Do
                    End If
                    MasterAppovalDt.MoveNext()
                Loop
            End If

            ' The user's own rows; if several match, each field ends with the last row's value. No
            ' RecordCount check is needed here because an empty recordset is already at EOF.
            strSql = "select v4,v5,v6,v7,v9,v10,t2,t1 from userapproval  where v1=" & Type & " and v3=" & Master_Type & " and v20=" & UserName2Code(UserName) & " "
            MasterAppovalDt = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 0)
            Do While Not MasterAppovalDt.EOF
                LoadMasterVchApproval.AllowedMasterVerification = MasterAppovalDt.Fields("v4").Value
                LoadMasterVchApproval.AllowedApproval = MasterAppovalDt.Fields("v5").Value
                LoadMasterVchApproval.AllowedTransaction = MasterAppovalDt.Fields("v6").Value
                LoadMasterVchApproval.AllowedPrinting = MasterAppovalDt.Fields("v9").Value
                LoadMasterVchApproval.PostUnApprovedVch = MasterAppovalDt.Fields("v10").Value
                LoadMasterVchApproval.ConditionType = MasterAppovalDt.Fields("V7").Value
                LoadMasterVchApproval.GroupCode = MasterAppovalDt.Fields("t2").Value
                ' Set only when the user has at least one row, marking that the result comes from
                ' configuration rather than defaults.
                LoadMasterVchApproval.AppovalApplicable = True
                MasterAppovalDt.MoveNext()
            Loop
            ' MasterTransactionStatus mirrors AllowedTransaction: 1 when True, 0 when False.
            If LoadMasterVchApproval.AllowedTransaction = True Then
                LoadMasterVchApproval.MasterTransactionStatus = 1
            End If
            If LoadMasterVchApproval.AllowedTransaction = False Then
                LoadMasterVchApproval.MasterTransactionStatus = 0
            End If
            ' When both steps exist: neither right gives 1, verification only gives 3, approval
            ' gives 6 with or without verification. E.g. user row v4 True, v5 False yields 3. If
            ' only verification exists, or neither step, the status stays 0.
            If IsPermEditTrue And IsVchAfpTrue Then
                If LoadMasterVchApproval.AllowedApproval = False And LoadMasterVchApproval.AllowedMasterVerification = False Then
                    LoadMasterVchApproval.MasterApprovalStatus = 1
                End If
                If LoadMasterVchApproval.AllowedApproval = False And LoadMasterVchApproval.AllowedMasterVerification = True Then
                    LoadMasterVchApproval.MasterApprovalStatus = 3
                End If
                If LoadMasterVchApproval.AllowedApproval = True And LoadMasterVchApproval.AllowedMasterVerification = True Then
                    LoadMasterVchApproval.MasterApprovalStatus = 6
                End If

                If LoadMasterVchApproval.AllowedApproval = True And LoadMasterVchApproval.AllowedMasterVerification = False Then
                    LoadMasterVchApproval.MasterApprovalStatus = 6
                End If
            End If
            ' Approval without a verification step: 4 for users lacking approval rights, 6 for
            ' approvers.
            If IsPermEditTrue = False And IsVchAfpTrue = True Then
                LoadMasterVchApproval.MasterApprovalStatus = 4
                If LoadMasterVchApproval.AllowedApproval Then
                    LoadMasterVchApproval.MasterApprovalStatus = 6
                End If
            End If
        End If

        '' ======================================================================transaction

        If AppGlobals.GeneralSettings.EnableVoucherApproval = True And Type = 2 Then
            ' Unlike the master branch, AllowedTransaction is not preset to True, so a user with
            ' no matching row ends with MasterTransactionStatus 0.
            LoadMasterVchApproval.MasterApprovalStatus = 0

            Dim IsPermEditTrue As Boolean = False
            Dim IsVchAfpTrue As Boolean = False
            ' Series-independent rows (V8 = 0) of all users are tried first; rows for the given
            ' SeriesCode are scanned only if none exist.
            strSql = "select v4,v5,v6,v7,v9,v10,t2,t1 from userapproval  where v1=" & Type & " and v3=" & Master_Type & "  and V8 = 0 "
            VchAppovalDt = New ADODB.Recordset
            VchAppovalDt = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 0)
            If VchAppovalDt.RecordCount > 0 Then
                Do While Not VchAppovalDt.EOF
                    If Not IsPermEditTrue Then
                        IsPermEditTrue = VchAppovalDt.Fields("v4").Value
                    End If
                    If Not IsVchAfpTrue Then
                        IsVchAfpTrue = VchAppovalDt.Fields("v5").Value
                    End If
                    ' Printing and unapproved-posting rights come from these all-user rows, the
                    ' last row scanned winning, not from the user's own row as in the master
                    ' branch.
                    LoadMasterVchApproval.AllowedPrinting = VchAppovalDt.Fields("v9").Value
                    LoadMasterVchApproval.PostUnApprovedVch = VchAppovalDt.Fields("v10").Value
                    If IsPermEditTrue And IsVchAfpTrue Then
                        Exit Do
                    End If
                    VchAppovalDt.MoveNext()
                Loop
            Else
                ' Fallback to series-specific rows. With the default SeriesCode of 0 this reruns
                ' the same filter and again finds nothing.
                strSql = "select v4,v5,v6,v7,v9,v10,t2,t1 from userapproval  where v1=" & Type & " and v3=" & Master_Type & "  and V8 = " & SeriesCode & " "
                VchAppovalDt = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 0)
                If VchAppovalDt.RecordCount > 0 Then
                    Do While Not VchAppovalDt.EOF
                        If Not IsPermEditTrue Then
                            IsPermEditTrue = VchAppovalDt.Fields("v4").Value
                        End If
                        If Not IsVchAfpTrue Then
                            IsVchAfpTrue = VchAppovalDt.Fields("v5").Value
                        End If
                        LoadMasterVchApproval.AllowedPrinting = VchAppovalDt.Fields("v9").Value
                        LoadMasterVchApproval.PostUnApprovedVch = VchAppovalDt.Fields("v10").Value
                        If IsPermEditTrue And IsVchAfpTrue Then
                            Exit Do
                        End If
                        VchAppovalDt.MoveNext()
                    Loop
                End If
            End If

            ' The user's series-0 rows take precedence; rows for SeriesCode are read only when the
            ' user has none.
            strSql = "select v4,v5,v6,v7,v9,v10,t2,t1 from userapproval  where v1=" & Type & " and v3=" & Master_Type & " and v20=" & UserName2Code(UserName) & " and V8 = 0 "
            VchAppovalDt = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 0)
            If VchAppovalDt.RecordCount > 0 Then
                Do While Not VchAppovalDt.EOF
                    LoadMasterVchApproval.AllowedMasterVerification = VchAppovalDt.Fields("v4").Value
                    LoadMasterVchApproval.AllowedApproval = VchAppovalDt.Fields("v5").Value
                    LoadMasterVchApproval.AllowedTransaction = VchAppovalDt.Fields("v6").Value
                    LoadMasterVchApproval.ConditionType = VchAppovalDt.Fields("V7").Value
                    LoadMasterVchApproval.GroupCode = VchAppovalDt.Fields("t2").Value
                    LoadMasterVchApproval.AppovalApplicable = True
                    VchAppovalDt.MoveNext()
                Loop
            Else
                strSql = "select v4,v5,v6,v7,v9,v10,t2,t1 from userapproval  where v1=" & Type & " and v3=" & Master_Type & " and v20=" & UserName2Code(UserName) & " and V8 = " & SeriesCode & " "
                VchAppovalDt = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 0)
                Do While Not VchAppovalDt.EOF
                    LoadMasterVchApproval.AllowedMasterVerification = VchAppovalDt.Fields("v4").Value
                    LoadMasterVchApproval.AllowedApproval = VchAppovalDt.Fields("v5").Value
                    LoadMasterVchApproval.AllowedTransaction = VchAppovalDt.Fields("v6").Value
                    LoadMasterVchApproval.ConditionType = VchAppovalDt.Fields("V7").Value
                    LoadMasterVchApproval.GroupCode = VchAppovalDt.Fields("t2").Value
                    LoadMasterVchApproval.AppovalApplicable = True
                    VchAppovalDt.MoveNext()
                Loop
            End If
            ' From here the transaction and approval statuses are derived exactly as in the master
            ' branch.
            If LoadMasterVchApproval.AllowedTransaction = True Then
                LoadMasterVchApproval.MasterTransactionStatus = 1
            End If
            If LoadMasterVchApproval.AllowedTransaction = False Then
                LoadMasterVchApproval.MasterTransactionStatus = 0
            End If
            If IsPermEditTrue And IsVchAfpTrue Then
                If LoadMasterVchApproval.AllowedApproval = False And LoadMasterVchApproval.AllowedMasterVerification = False Then
                    LoadMasterVchApproval.MasterApprovalStatus = 1
                End If

                If LoadMasterVchApproval.AllowedApproval = False And LoadMasterVchApproval.AllowedMasterVerification = True Then
                    LoadMasterVchApproval.MasterApprovalStatus = 3
                End If

                If LoadMasterVchApproval.AllowedApproval = True And LoadMasterVchApproval.AllowedMasterVerification = True Then
                    LoadMasterVchApproval.MasterApprovalStatus = 6
                End If
                If LoadMasterVchApproval.AllowedApproval = True And LoadMasterVchApproval.AllowedMasterVerification = False Then
                    LoadMasterVchApproval.MasterApprovalStatus = 6
                End If
            End If
            If IsPermEditTrue = False And IsVchAfpTrue = True Then
                LoadMasterVchApproval.MasterApprovalStatus = 4
                If LoadMasterVchApproval.AllowedApproval Then
                    LoadMasterVchApproval.MasterApprovalStatus = 6
                End If
            End If
            ' An approver (status 6) may always print and post unapproved vouchers, overriding v9
            ' and v10.
            If LoadMasterVchApproval.MasterApprovalStatus = 6 Then
                LoadMasterVchApproval.AllowedPrinting = True
                LoadMasterVchApproval.PostUnApprovedVch = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns a String as Object: "(Cur Bal : Rs. ... Cr./Dr.)", then, when the account's b6 flag
    ''' (read as TcsEnable) is set, nett sale and gross receipt text, then a GSTIN/UIN or ITPAN
    ''' label. McCode above 0 narrows to that MasterCode2; vchmodify names a voucher whose own
    ''' amounts are left out.
    ''' </summary>
    Function AccountClBal2(Mastercode1 As Double, Optional dated1 As Date = Nothing, Optional McCode As Double = -9999, Optional vchmodify As Double = -9999) As Object
        Dim sn As Object = ""
        Dim curbal As Double
        curbal = 0
        ' A missing date (Nothing) makes the cutoff one year after the company's books-from date.
        If IsDBNull(dated1) OrElse dated1 = Nothing Then
            dated1 = DateAdd(DateInterval.Year, 1, StockValuationReport.ReportOptions.Comp_BooksFrom_Roman)
        End If
        Dim nett As String
        Dim grossre As String
        Dim CriList As String
        Dim CLBL As String
        Dim Tcsbl As String
        Dim BookFromDt As String
        Dim strSql As String
        Dim DRtb As ADODB.Recordset
        Dim Result As ADODB.Recordset
        Dim Country_Name As String
        Dim ItPanNo As String
        Dim TcsEnable As Boolean

        ItPanNo = ""
        BookFromDt = ""
        CLBL = ""
        CriList = ""
        Tcsbl = ""

        ' For McCode above 0, the ledger filter CriList and the tran2 filter Tcsbl agree.
        ' Otherwise the ledger reads only MasterCode2 0 rows while Tcsbl stays empty. The voucher
        ' subtraction and the sale and receipt totals then span every MasterCode2.
        If McCode > 0 Then
            CriList = " and MasterCode2 = " & McCode & " "
            Tcsbl = " and MasterCode2 = " & McCode & " "
        Else
            CriList = " and MasterCode2 = 0 "
        End If
        Country_Name = ""
        ' Three unioned parts are collapsed by the aggregates into one row. The Configuration2
        ' masterCode 2 row gives v5 and that master1 record's name. The account's master1 row
        ' gives b6, t10, t12 and v55, and the masterCode 5 part adds zeros. Since the others carry
        ' 0 or empty strings, each sum or Max yields that single source's value; MultiCurrency and
        ' TcsEnable are both the sum of b_6.
        strSql = "  select sum(v_5) as C_code, Max(CName) as C_Name,sum(B_6) as MultiCurrency  "
        strSql = strSql & " ,Max(t_10) as gst,Max(t_12) as Tin,sum(v_55) as Primarygrp ,sum(b_6) as TcsEnable  "
        strSql = strSql & " from (SELECT v5 as v_5,(select name from master1 where code=Configuration2.v5) as CName ,0 as b_6, ''as t_10, ''as t_12,0 as v_55 ,0 as b_2 "
        strSql = strSql & " FROM  Configuration2 where masterCode = 2 and MasterType=2"
        strSql = strSql & "  union all"
        strSql = strSql & " Select 0 as v_5,'' as CName , b6 as b_6,t10 as t_10 ,t12  as t_12,v55  as v_55 ,0 as b_2  from master1 where code = " & Mastercode1 & "    "
        strSql = strSql & "  union all SELECT   0 as v_5,'' as CName ,0 as b_6 , '' as t_10 ,''  as t_12,0  as v_55 ,  0 as b_2  "
        strSql = strSql & "  FROM Configuration2 where masterCode = 5 and MasterType=5 ) as v "
        Result = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)
        ' Any nonzero b6 converts to True.
        TcsEnable = Result.Fields("TcsEnable").Value
        Country_Name = Result.Fields("C_Name").Value
        ' Exactly "India" shows t10 under the GSTIN/UIN label; any other country shows t12 as
        ' ITPAN. An empty value still prints the label with blank content.
        If Country_Name <> "India" Then
            If Not IsDBNull(Result.Fields("Tin").Value) Then
                ItPanNo = Trim(Result.Fields("Tin").Value)
            End If
            ItPanNo = "(ITPAN : " & ItPanNo & " )"
        Else
            If Not IsDBNull(Result.Fields("gst").Value) Then
                ItPanNo = Trim(Result.Fields("gst").Value)
            End If
            ItPanNo = "(GSTIN /UIN : " & ItPanNo & " )"
        End If

        ' Accounts whose v55 is 109 get a period total, Inamt2 plus OutAmt2 from books-from up to
        ' the cutoff. BookFromDt then also limits the sale and receipt totals to that period.
        If Result.Fields("Primarygrp").Value = 109 Then
            BookFromDt = " and dated >= " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & ""
            strSql = " select (sum(Inamt2) + sum(OutAmt2)) as amt from TB_AccountLedger  where mastercode1 = " & Mastercode1 & CriList & "   and date >= " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   and date <= " & SqlFormatter.FormatDateLiteral(dated1, 0, False) & "   "
        Else
            ' Other accounts take a running balance with no lower date bound: grouping by BalAmt2
            ' and ordering by each group's latest date returns the balance last recorded on or
            ' before the cutoff.
            strSql = " select top 1 BalAmt2 as amt from TB_AccountLedger  where mastercode1 = " & Mastercode1 & CriList & "     and date <= " & SqlFormatter.FormatDateLiteral(dated1, 0, False) & "   group by BalAmt2 order by max(date) desc "
        End If
        DRtb = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)
        ' With no ledger row or a NULL total the balance stays 0.
        If DRtb.RecordCount > 0 Then
            If Not IsDBNull(DRtb.Fields("amt").Value) Then
                curbal = DRtb.Fields("amt").Value
            End If
        End If
        Dim VchMinusAmt As Double
        Dim SqlQuery As String
        VchMinusAmt = 0
        ' This voucher's own TranType 0 amounts are taken off the balance, and the sale and
        ' receipt queries below exclude it as well. The match here is on vchcode and this account,
        ' plus MasterCode2 when McCode is given.
        SqlQuery = "Select sum(v8) from tran2 where trantype = 0 and vchcode = " & vchmodify & " and Mastercode1 = " & Mastercode1 & Tcsbl
        DRtb = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
        If DRtb.RecordCount > 0 Then
            If Not IsDBNull(DRtb.Fields(0).Value) Then
                VchMinusAmt = DRtb.Fields(0).Value
            End If
        End If
        ' E.g. a balance of 5000 with 1200 from the edited voucher gives 3800, so the caption
        ' shows the balance without that voucher.
        curbal = curbal - VchMinusAmt
        nett = ""
        grossre = ""
        If TcsEnable Then
            strSql = "   select sum(sale) as sales,sum(Receipt) as Receipts from ("
            ' Sales are VchType 3 and 9 rows and receipts VchType 14 rows, all TranType 0, up to
            ' the cutoff and excluding vchmodify. Each half puts a literal 0 in the other column,
            ' so the outer sums are 0 rather than NULL when nothing matches.
            strSql = strSql & " select sum(v8) as sale , 0 as Receipt  from tran2 where TranType = 0 and Mastercode1 = " & Mastercode1 & Tcsbl & " and VchType in (9,3) " & BookFromDt & " and dated <= " & SqlFormatter.FormatDateLiteral(dated1, 0, False) & " and [vchcode] <> " & vchmodify & " union all"
            strSql = strSql & " select 0 as sale, sum(v8) as Receipt from tran2 where TranType = 0 and Mastercode1 = " & Mastercode1 & Tcsbl & " and VchType = 14 " & BookFromDt & " and dated <= " & SqlFormatter.FormatDateLiteral(dated1, 0, False) & " and [vchcode] <> " & vchmodify & " ) as v"
            DRtb = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)

            ' Positive totals are labelled Cr., zero or negative ones Dr.; the value passed to
            ' FormatAmount keeps its sign.
            If DRtb.Fields("sales").Value > 0 Then
                nett = " ( Nett Sale : " & NumberToWords.FormatAmount(CDbl(DRtb.Fields("sales").Value), 2) & " Cr.) "
            Else
                nett = " ( Nett Sale : " & NumberToWords.FormatAmount(CDbl(DRtb.Fields("sales").Value), 2) & " Dr.) "
            End If
            If DRtb.Fields("Receipts").Value > 0 Then
                grossre = " ( Gross Receipt :  Rs. " & NumberToWords.FormatAmount(CDbl(DRtb.Fields("Receipts").Value), 2) & " Cr.) "
            Else
                grossre = " ( Gross Receipt :  Rs. " & NumberToWords.FormatAmount(CDbl(DRtb.Fields("Receipts").Value), 2) & " Dr.) "
            End If
        End If
        ' E.g. curbal 2500 gives Cr., while 0 or -2500 gives Dr.; the parts follow in the order
        ' balance, nett sale, gross receipt, tax label.
        If curbal > 0 Then
            CLBL = "(Cur Bal : Rs. " & NumberToWords.FormatAmount(curbal, 2) & " Cr.) " & nett & grossre & ItPanNo
        Else
            CLBL = "(Cur Bal : Rs. " & NumberToWords.FormatAmount(curbal, 2) & " Dr.) " & nett & grossre & ItPanNo
        End If
        sn = CLBL
        AccountClBal2 = sn

    End Function

End Class
