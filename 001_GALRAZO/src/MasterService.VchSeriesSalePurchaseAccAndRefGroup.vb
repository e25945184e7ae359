' Looks up voucher and master data for voucher entry: duplicate purchase bills, the last voucher
' number or voucher code in a series, the sale or purchase account for an item line, currency
' rates, and reference-group limits. Each method builds a SQL string and opens a client-side ADODB
' recordset on DatabaseHandles.CacheConnection. Each method returns a fixed default (an empty
' string, 0, 1, 4 or "NOVchFound") when no row comes back. The methods do not call each other.
' GetLastVchNo_Series and GetVchCode_Series also write a year label into the shared
' DatabaseHandles.TextValue8 whenever a books start date is passed.
Imports System.Data.SqlClient

Partial Public Class MasterService

    ''' <summary>
    ''' Returns an empty string when no clash is found, otherwise a ready-to-show confirmation
    ''' prompt. A clash is an earlier tran1 row of the same voucher type and series whose PurcBillNo
    ''' equals VchNo and whose v1 equals PartyCode. Passing the current Vchcode keeps a voucher
    ''' being edited from matching itself. With the default 0, every stored voucher can match.
    ''' NepaliDate is only read here.
    ''' </summary>
    Public Function GetCheckDuplicateGSTPurchaseVch(MasterVchType As Integer, SeriesCode As Long, VchNo As String,
                    PartyCode As Long, Optional Vchcode As Long = 0, Optional ByRef NepaliDate As Boolean = False) As String

        Dim ErrMsg As String = ""


        ' A zero series skips the check entirely, and the caller sees "no duplicate".
        If SeriesCode = 0 Then
            Return ErrMsg
        End If
        Dim GetRS As ADODB.Recordset
        Dim strSQL As String
        GetRS = New ADODB.Recordset
        GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in VchNo are doubled so the bill number stays inside the SQL literal. The
        ' numeric arguments are concatenated as they are. Ordering by vchcode descending reports
        ' the most recent clashing voucher.
        strSQL = "Select top 1 dated,NepaliDate ,(select name from master1 where code = tran1.v1) as VchParty ,vchno from tran1 where [VchType] = " & MasterVchType & " and " &
        " [SeriesCode] = " & SeriesCode & "  and PurcBillNo = '" & Replace(VchNo, "'", "''") & "' and v1 = " & PartyCode & " and vchcode <> " & Vchcode &
        " order by vchcode desc"
        If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
        GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' RecordCount gives a real count here because the cursor location is client-side. A
        ' server-side cursor can report -1.
        If GetRS.RecordCount > 0 Then
            If NepaliDate = False Then
                ErrMsg = "This Voucher No. : " & Trim(GetRS.Fields("vchno").Value) & " , Dated : " _
                    & Format(GetRS.Fields("dated").Value, "dd-MM-yyyy") & " with Party : " & Trim(GetRS.Fields("VchParty").Value) _
                         & " already exist. Do you want to Continue ?"
            ElseIf NepaliDate = True Then
                ' Field 1 is the NepaliDate column, read as a text date laid out year, month, day.
                ' Characters 9–10, 6–7 and 1–4 are rearranged into day-month-year, so "2080-05-17"
                ' becomes "17-05-2080".
                ErrMsg = "This Voucher No. : " & Trim(GetRS.Fields("vchno").Value) & " , Dated : " _
                      & Mid(GetRS.Fields(1).Value, 9, 2) & "-" & Mid(GetRS.Fields(1).Value, 6, 2) & "-" & Mid(GetRS.Fields(1).Value, 1, 4) & " with Party : " & Trim(GetRS.Fields("VchParty").Value) _
                           & " already exist. Do you want to Continue ?"
            End If
        End If

        Return ErrMsg


    End Function

    ''' <summary>
    ''' Returns the Vchno of the highest vchcode in the series, or "NOVchFound" when the series is 0
    ''' or has no vouchers. When BooksFromDate is left at its default of midnight on the earliest
    ''' date, all years are searched. Otherwise the search is limited to the one-year window
    ''' starting at BooksFromDate.
    ''' </summary>
    Public Function GetLastVchNo_Series(ByVal MasterVchType As Integer, ByVal SeriesCode As Long, Optional ByRef DDMMType As Integer = 0, Optional ByRef DDMMSeprator As Integer = 0, Optional ByRef BooksFromDate As Date = #12:00:00 AM#) As String

        GetLastVchNo_Series = "NOVchFound"
        If SeriesCode = 0 Then
            Exit Function
        End If
        Dim GetRS As ADODB.Recordset
        Dim YearBack As Date
        Dim strSQL As String
        If BooksFromDate = #12:00:00 AM# Then
            GetRS = New ADODB.Recordset
            GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            strSQL = "Select top 1 Vchno  from tran1 where [VchType] = " & MasterVchType & " and " &
            " [SeriesCode] = " & SeriesCode & "    order by vchcode desc"
            If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
            GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            ' The value is returned as the stored Vchno text. The caller must test for the
            ' "NOVchFound" sentinel rather than an empty string.
            If GetRS.RecordCount > 0 Then GetLastVchNo_Series = GetRS.Fields(0).Value


        Else

            ' Writes a short year label into shared state before querying. The + binds tighter
            ' than &, so the second part is the two-digit year plus 1 as a number. For a start
            ' date in 2023 this gives "23" & "-" & 24 = "23-24".
            DatabaseHandles.TextValue8 = Mid(Year(BooksFromDate), 3, 2) & "-" & Mid(Year(BooksFromDate), 3, 2) + 1
            ' The window ends one day before the anniversary of BooksFromDate, and both ends are
            ' inclusive. For example, 01-04-2023 gives YearBack 31-03-2024.
            YearBack = DateAdd("d", -1, DateAdd("yyyy", 1, BooksFromDate))

            GetRS = New ADODB.Recordset
            GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            strSQL = "Select top 1 Vchno  from tran1 where [VchType] = " & MasterVchType & " and " &
                      " [SeriesCode] = " & SeriesCode & " and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(YearBack, 0, False) &
                      "   order by vchcode desc"
            If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
            GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If GetRS.RecordCount > 0 Then GetLastVchNo_Series = GetRS.Fields(0).Value

        End If

    End Function

    ''' <summary>
    ''' Resolves the sale or purchase ledger for a line and returns its name and master code.
    ''' ConfigType chooses which master1 row supplies the account. 0 is the tax-type row (STPTCode),
    ''' 1 the item, 2 the item group and 3 the party (MCCode). Columns v34 and v35 hold the item's
    ''' sale and purchase accounts. v2 to v4 are used for the other rows. The row's v1 value is also
    ''' read. When it is 3 under ConfigType 0, a per-rate override from masterSTPTMultiTax replaces
    ''' the account.
    ''' </summary>
    Public Function GetSalePurchaseAccFromConfig(ItemCode As Long, ItemGrpCode As Long, STPTCode As Long, MCCode As Long, ConfigType As Integer, Optional ByVal IGSTTaxPer As Double = 0, Optional ByVal CGSTTaxPer As Double = 0, Optional ByVal SGSTTaxPer As Double = 0, Optional ByVal Vchtype As Long = 2) As AccResult

        Dim GetRS As ADODB.Recordset


        GetSalePurchaseAccFromConfig = New AccResult

        GetSalePurchaseAccFromConfig.AccName = "Sales"
        GetSalePurchaseAccFromConfig.AccCode = 4

        ' Voucher types 9, 3, 12 and 26 are treated as the sale side and fall back to account 4
        ' "Sales". All other types fall back to account 5 "Purchase".
        If Vchtype = 9 Or Vchtype = 3 Or Vchtype = 12 Or Vchtype = 26 Then
            GetSalePurchaseAccFromConfig.AccName = "Sales"
            GetSalePurchaseAccFromConfig.AccCode = 4
        Else
            GetSalePurchaseAccFromConfig.AccName = "Purchase"
            GetSalePurchaseAccFromConfig.AccCode = 5
        End If
        Dim strSQL As String
        Dim Sale_Pur_STPT As Integer = 0

        GetRS = New ADODB.Recordset
        GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' This query stays in force for any ConfigType outside 0 to 3, so such values behave like
        ' tax-type selection.
        strSQL = "Select  (Select name from master1 where code = m.v2) as SalePurAcc ,v1 ,v2  from Master1 as m where code = " & STPTCode

        'STPT Selection
        If ConfigType = 0 Then
            strSQL = "Select  (Select name from master1 where code = m.v2) as SalePurAcc ,v1 ,v2  from Master1 as m where code = " & STPTCode
            'Item Selection
        ElseIf ConfigType = 1 Then
            If Vchtype = 9 Or Vchtype = 3 Or Vchtype = 12 Or Vchtype = 26 Then
                strSQL = "Select  (Select name from master1 where code = m.v34) as SalePurAcc ,v1 ,v34  from Master1 as m where code = " & ItemCode
            Else
                strSQL = "Select  (Select name from master1 where code = m.v35) as SalePurAcc ,v1 ,v35  from Master1 as m where code = " & ItemCode
            End If
            'Itemgroup Selection
        ElseIf ConfigType = 2 Then
            If Vchtype = 9 Or Vchtype = 3 Or Vchtype = 12 Or Vchtype = 26 Then
                strSQL = "Select  (Select name from master1 where code = m.v2) as SalePurAcc ,v1 ,v2  from Master1 as m where code = " & ItemGrpCode
            Else
                strSQL = "Select  (Select name from master1 where code = m.v2) as SalePurAcc ,v1 ,v3  from Master1 as m where code = " & ItemGrpCode
            End If
            'Party Selection
        ElseIf ConfigType = 3 Then
            If Vchtype = 9 Or Vchtype = 3 Or Vchtype = 12 Or Vchtype = 26 Then
                strSQL = "Select  (Select name from master1 where code = m.v3) as SalePurAcc ,v1 ,v3  from Master1 as m where code = " & MCCode
            Else
                strSQL = "Select  (Select name from master1 where code = m.v4) as SalePurAcc, v1 , v4 from Master1 as m where code = " & MCCode
            End If
        End If


        If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
        GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If GetRS.RecordCount > 0 Then
            ' If the linked account name is null, the sale or purchase fallback is kept. The code
            ' is then also left unchanged, so name and code always come from the same source.
            If IsDBNull(GetRS.Fields(0).Value) = False Then
                GetSalePurchaseAccFromConfig.AccName = GetRS.Fields(0).Value
                GetSalePurchaseAccFromConfig.AccCode = GetRS.Fields(2).Value
            End If
            ' Field 1 is the selected row's v1. It is read even when the account name was null, so
            ' the multi-tax step can still run.
            Sale_Pur_STPT = GetRS.Fields(1).Value

        End If

        ' Only tax-type selection (ConfigType 0) consults the multi-tax table. The row must match
        ' all three percentages exactly. For example, IGST 18 with CGST and SGST 0 needs a stored
        ' row holding exactly 18, 0 and 0. With no match, the account found above is kept.
        If Sale_Pur_STPT = 3 Then
            If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()

            If ConfigType = 0 Then

                strSQL = "SELECT  (Select name from master1 where code = m.SaleAcc) as  SalePurAcc , SaleAcc from masterSTPTMultiTax " &
                " as m where mastercode = " & STPTCode & " and IGSTPer = " & IGSTTaxPer & "  and SGSTPer = " & SGSTTaxPer & " and CGSTPer = " & CGSTTaxPer & " "

                If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
                GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If GetRS.RecordCount > 0 Then
                    GetSalePurchaseAccFromConfig.AccName = GetRS.Fields(0).Value
                    GetSalePurchaseAccFromConfig.AccCode = GetRS.Fields(1).Value

                End If

            End If

        End If


    End Function


    ''' <summary>
    ''' Returns only the account code for the same ConfigType choices as
    ''' GetSalePurchaseAccFromConfig, defaulting to 4 when nothing is found. The voucher-type rules
    ''' differ from that method. For items, types 9, 11, 40, 41, 5, 31, 12, 26 and 3 read v34 and
    ''' every other type reads v35. The item group always reads v2. For parties, only type 9 reads
    ''' v3 and all others read v4.
    ''' </summary>
    Public Function GetSalePurchaseAcc_Code_FromConfig(ItemCode As Long, ItemGrpCode As Long, STPTCode As Long, MCCode As Long, ConfigType As Integer, Optional ByVal IGSTTaxPer As Double = 0, Optional ByVal CGSTTaxPer As Double = 0, Optional ByVal SGSTTaxPer As Double = 0, Optional ByVal Vchtype As Long = 2) As Long

        Dim GetRS As ADODB.Recordset

        Dim Sale_Pur_STPT As Integer = 0
        GetSalePurchaseAcc_Code_FromConfig = 4
        Dim strSQL As String
        GetRS = New ADODB.Recordset
        GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        strSQL = "Select  v2,v1 as SalePurAcc   from Master1 as m where code = " & STPTCode

        If ConfigType = 0 Then
            strSQL = "Select  v2,v1 as SalePurAcc   from Master1 as m where code = " & STPTCode
            'Item
        ElseIf ConfigType = 1 And (Vchtype = 9 Or Vchtype = 11 Or Vchtype = 40 Or Vchtype = 41 Or Vchtype = 5 Or Vchtype = 40 Or Vchtype = 41 Or Vchtype = 31 Or Vchtype = 12 Or Vchtype = 40 Or Vchtype = 41 Or Vchtype = 5 Or Vchtype = 31 Or Vchtype = 26 Or Vchtype = 3) Then
            strSQL = "Select  v34,v1 as SalePurAcc   from Master1 as m where code = " & ItemCode
        ElseIf ConfigType = 1 And (Vchtype = 2 Or Vchtype = 4 Or Vchtype = 13 Or Vchtype = 27 Or Vchtype = 10) Then
            strSQL = "Select  v35,v1 as SalePurAcc   from Master1 as m where code = " & ItemCode
        ElseIf ConfigType = 1 Then
            ' Any item voucher type not listed above also reads v35, so this branch and the one
            ' before it give the same result.
            strSQL = "Select  v35,v1 as SalePurAcc   from Master1 as m where code = " & ItemCode
            'Itemgroup
        ElseIf ConfigType = 2 Then
            strSQL = "Select  v2,v1 as SalePurAcc   from Master1 as m where code = " & ItemGrpCode
            'Party
        ElseIf ConfigType = 3 Then
            If Vchtype = 9 Then
                strSQL = "Select  v3,v1 as SalePurAcc   from Master1 as m where code = " & MCCode
            Else
                strSQL = "Select  v4,v1 as SalePurAcc   from Master1 as m where code = " & MCCode
            End If
        End If

        If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
        GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        ' Field 0 is the account column chosen above. Field 1 is v1, aliased SalePurAcc, which
        ' decides whether the multi-tax lookup runs.
        If GetRS.RecordCount > 0 Then
            GetSalePurchaseAcc_Code_FromConfig = GetRS.Fields(0).Value
            Sale_Pur_STPT = GetRS.Fields(1).Value
        End If
        ' The recordset is closed before it is reused for the optional second query.
        If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()

        If Sale_Pur_STPT = 3 Then

            If ConfigType = 0 Then

                ' Reads SaleAcc for the tax type whose IGST, SGST and CGST percentages all match.
                ' The code from the first query stays when no rate row matches.
                strSQL = "SELECT  SaleAcc as  SalePurAcc from masterSTPTMultiTax " &
                " as m where mastercode = " & STPTCode & " and IGSTPer = " & IGSTTaxPer & "  and SGSTPer = " & SGSTTaxPer & " and CGSTPer = " & CGSTTaxPer & " "

                If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
                GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If GetRS.RecordCount > 0 Then GetSalePurchaseAcc_Code_FromConfig = GetRS.Fields(0).Value
            End If

        End If

    End Function


    ''' <summary>
    ''' Returns the StdRate of the latest currencyconver row dated on or before tmpVchDate. It
    ''' returns 1 when MasterCode is 0 or no such row exists, so an amount multiplied by the result
    ''' is left unchanged. With the default date argument, only rates on or before the earliest Date
    ''' value qualify.
    ''' </summary>
    Public Function GetCurrencyConverRate(ByVal MasterCode As Long, Optional ByVal tmpVchDate As Date = #12:00:00 AM#) As Double
        GetCurrencyConverRate = 1
        Dim GetRS As ADODB.Recordset
        Dim strSQL As String
        If MasterCode = 0 Then Exit Function
        GetRS = New ADODB.Recordset
        GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        strSQL = "select top 1 StdRate from currencyconver  where MasterCode = " & MasterCode & " and date <= " & SqlFormatter.FormatDateLiteral(tmpVchDate, 0, False) & " order by date desc "
        If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
        GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If GetRS.RecordCount > 0 Then GetCurrencyConverRate = GetRS.Fields(0).Value
    End Function


    ''' <summary>
    ''' Finds the vchcode of the voucher with this number, series, type and exact date. It returns
    ''' the code as text, or "NOVchFound" when the series is 0 or nothing matches. With a
    ''' BooksFromDate, the date must also fall inside that one-year window. A tmpDate outside the
    ''' window therefore never matches.
    ''' </summary>
    Public Function GetVchCode_Series(ByVal MasterVchType As Integer, ByVal SeriesCode As Long, ByVal VchNo As String, Optional ByVal tmpDate As Date = #12:00:00 AM#, Optional ByRef BooksFromDate As Date = #12:00:00 AM#) As String
        GetVchCode_Series = "NOVchFound"
        If SeriesCode = 0 Then
            Exit Function
        End If
        Dim GetRS As ADODB.Recordset
        Dim YearBack As Date
        Dim strSQL As String
        Dim strSQL1 As String

        If BooksFromDate = #12:00:00 AM# Then
            strSQL1 = "Select top 1 Vchcode  from tran1 where [VchType] = " & MasterVchType & " and " &
                        " [SeriesCode] = " & SeriesCode & "  and VchNo = '" & Replace(VchNo, "'", "''") & "'  and Dated = " & SqlFormatter.FormatDateLiteral(tmpDate, 0, False) & "     order by vchcode desc"

            GetRS = New ADODB.Recordset
            GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
            GetRS.Open(strSQL1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If GetRS.RecordCount > 0 Then GetVchCode_Series = GetRS.Fields(0).Value
        Else

            ' Same side effect and window calculation as in GetLastVchNo_Series. For a start date
            ' in 2023, TextValue8 becomes "23-24".
            DatabaseHandles.TextValue8 = Mid(Year(BooksFromDate), 3, 2) & "-" & Mid(Year(BooksFromDate), 3, 2) + 1
            YearBack = DateAdd("d", -1, DateAdd("yyyy", 1, BooksFromDate))


            ' Doubling the quotes in VchNo keeps the voucher number inside its SQL literal.
            strSQL = "Select top 1 Vchcode  from tran1 where [VchType] = " & MasterVchType & " and " &
                       " [SeriesCode] = " & SeriesCode & "  and VchNo = '" & Replace(VchNo, "'", "''") & "'  and Dated = " & SqlFormatter.FormatDateLiteral(tmpDate, 0, False) & " and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(YearBack, 0, False) & "    order by vchcode desc"


            GetRS = New ADODB.Recordset
            GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
            GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If GetRS.RecordCount > 0 Then GetVchCode_Series = GetRS.Fields(0).Value
        End If


    End Function

    ''' <summary>
    ''' Returns the series code stored on a voucher, or 0 when the vchcode does not exist.
    ''' </summary>
    Public Function GetVchCode2SeriesCode(ByVal Vchcode As Long) As Long
        Dim GetRS As ADODB.Recordset
        Dim strSQL As String
        GetVchCode2SeriesCode = 0
        GetRS = New ADODB.Recordset

        GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        strSQL = "Select top 1 SeriesCode  from tran1 where [vchcode] = " & Vchcode
        If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
        GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If GetRS.RecordCount > 0 Then GetVchCode2SeriesCode = GetRS.Fields(0).Value

    End Function

    ''' <summary>
    ''' Takes the most recent voucher of this type that has a second line (SrNo 2) in tran2. It
    ''' returns the name of that line's MasterCode1 account via MasterCode2Name. It returns an empty
    ''' string when there is no such line or the account is null.
    ''' </summary>
    Public Function GetSecondLineAccount(ByVal MasterVchType As Integer) As String
        GetSecondLineAccount = ""
        Dim GetRS As ADODB.Recordset
        Dim strSQL As String
        GetRS = New ADODB.Recordset
        GetRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        strSQL = "Select top 1 MasterCode1  from tran2 where [VchType] = " & MasterVchType & "" & " and " &
        " [SrNo] = 2  order by vchcode desc"
        If GetRS.State = ADODB.ObjectStateEnum.adStateOpen Then GetRS.Close()
        GetRS.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If GetRS.RecordCount > 0 Then
            If Not IsDBNull(GetRS.Fields(0).Value) Then
                GetSecondLineAccount = MasterCode2Name(GetRS.Fields(0).Value)
            Else
                GetSecondLineAccount = ""
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns master1.v8 for the given code, or 0 when the code is not found.
    ''' </summary>
    Public Function MasterCode2RefGrp(ByVal Master_Code As Long) As Long
        Dim strsql As String
        Dim RsTmp As ADODB.Recordset
        MasterCode2RefGrp = 0
        strsql = "Select v8  from master1 where [code] = " & Master_Code & ""
        RsTmp = New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RsTmp.State = ADODB.ObjectStateEnum.adStateOpen Then RsTmp.Close()
        RsTmp.Open(strsql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then MasterCode2RefGrp = RsTmp.Fields(0).Value
    End Function


    ''' <summary>
    ''' The limit column depends on the voucher type. Types 9 and 3 read v7, and types 2 and 10 read
    ''' v6. Any other type, or a missing master, returns 0.
    ''' </summary>
    Public Function MasterCode2RefGrpSaleLimit(ByVal Master_Code As Long, ByVal Vchtype As Long) As Double
        Dim strsql As String
        Dim RsTmp As ADODB.Recordset
        MasterCode2RefGrpSaleLimit = 0
        RsTmp = New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        strsql = "Select v7,v6  from master1 where [code] = " & Master_Code & ""
        If RsTmp.State = ADODB.ObjectStateEnum.adStateOpen Then RsTmp.Close()
        RsTmp.Open(strsql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            If Vchtype = 9 Or Vchtype = 3 Then
                MasterCode2RefGrpSaleLimit = RsTmp.Fields("v7").Value
            ElseIf Vchtype = 2 Or Vchtype = 10 Then
                MasterCode2RefGrpSaleLimit = RsTmp.Fields("v6").Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the same v6 column that MasterCode2RefGrpSaleLimit uses for types 2 and 10, so both
    ''' give the same figure for those types. It returns 0 when the code is not found.
    ''' </summary>
    Public Function MasterCode2RefGrpPurchaseLimit(ByVal Master_Code As Long) As Double
        Dim strsql As String
        Dim RsTmp As ADODB.Recordset
        MasterCode2RefGrpPurchaseLimit = 0

        strsql = "Select v6  from master1 where [code] = " & Master_Code & ""
        RsTmp = New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RsTmp.State = ADODB.ObjectStateEnum.adStateOpen Then RsTmp.Close()
        RsTmp.Open(strsql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            MasterCode2RefGrpPurchaseLimit = RsTmp.Fields(0).Value
        End If
    End Function

End Class
