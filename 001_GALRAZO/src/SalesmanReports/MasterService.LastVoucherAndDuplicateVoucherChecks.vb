' Looks up facts about earlier vouchers for use during voucher entry: the last number, date and
' goods description of a series, the last discount or markup strings for an item, whether a
' voucher or party document number is already in use, and minimum purchase and sale prices. Each
' method builds a SQL string, opens a new client-side recordset on CacheConnection, and keeps a
' preset default unless a row comes back. The two minimum price methods also read the backup
' database through the shared BackupRecordset, replacing whatever that recordset held before. No
' method here needs another to be called first.
Imports GALRAZO
Partial Public Class MasterService


    ''' <summary>
    ''' Builds a yes/no prompt for copying from the voucher with this code, or returns "" when no
    ''' Tran1 row matches. A VchType of 9 gets the sales wording and any other type gets the general
    ''' wording. A voucher dated 5 March 2024 shows as "05-03-2024".
    ''' </summary>
    Public Function GetCopiedVchInfo(ByVal VchCode As Long) As String
        GetCopiedVchInfo = ""
        Dim RsTmp As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the RecordCount
        ' > 0 test below depends on.
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select VchType,VchNo,Dated from Tran1 where vchcode = " & VchCode & " "
        ' A newly created recordset starts closed, so this close does not run here.
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            If RsTmp.Fields("VchType").Value = 9 Then
                GetCopiedVchInfo = "Copy data from Sales Voucher No.  - " & Trim(RsTmp.Fields("VchNo").Value) & ", Dated - " & Format(RsTmp.Fields("Dated").Value, "dd-MM-yyyy") & " ?"
            Else
                GetCopiedVchInfo = "Copy data from Voucher No.  - " & Trim(RsTmp.Fields("VchNo").Value) & ", Dated - " & Format(RsTmp.Fields("Dated").Value, "dd-MM-yyyy") & " ?"
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks whether a party document number, held in T1, already appears on a VchType 28 voucher
    ''' other than the one with code Vchcode. When rows match, the prompt names the one with the
    ''' highest vchcode. Otherwise it returns "".
    ''' </summary>
    Public Function GetCheckDuplicateGatePassDocNo(ByVal VchNo As String, Optional ByVal Vchcode As Long = 0) As String
        GetCheckDuplicateGatePassDocNo = ""
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes are doubled so the number stays one SQL literal, for example AB'1 becomes
        ' 'AB''1'.
        Dim Str As String = "Select top 1 dated ,vchno from tran1 where [VchType] =  28   and T1 = '" & Replace(VchNo, "'", "''") & "' and vchcode <> " & Vchcode & " order by vchcode desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            GetCheckDuplicateGatePassDocNo = "This Party Doc. No. : " & Trim(RsTmp.Fields("vchno").Value) & " , Dated : " & Format(RsTmp.Fields("dated").Value, "dd-MM-yyyy") & "  already exist. Do you want to Continue ?"
        End If
    End Function

    ''' <summary>
    ''' Returns True when VchNo already exists in the given series. A blank or all-space number
    ''' returns False without running the query. On a match, DuplicateWarning is set through ByRef
    ''' to the series' master1 v4 value. VchNo is passed ByRef but is not changed.
    ''' </summary>
    Public Function GetDuplicateVch(ByVal SelectVchSeriesCode As Long, ByRef VchNo As String, Optional ByRef DuplicateWarning As Integer = 0) As Boolean
        GetDuplicateVch = False
        If Trim(VchNo) = "" Then Exit Function
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The subquery repeats the series' v4 value as WarnMsg on every matching row, so reading
        ' it from the first row is enough.
        Dim Str As String = "Select *,(select top 1 v4 from master1 where code = " & SelectVchSeriesCode & " ) as WarnMsg  from tran1 where  VchNo = '" & Replace(VchNo, "'", "''") & "' and SeriesCode = " & SelectVchSeriesCode & " "
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            GetDuplicateVch = True
            DuplicateWarning = RsTmp.Fields("WarnMsg").Value
        End If
    End Function

    ''' <summary>
    ''' The result depends only on whether master1 has a row for the series, never on VchNo. VchNo
    ''' only chooses what DuplicateWarning receives. For example, a blank number gets the series' v5
    ''' value, and "A12" gets 100.
    ''' </summary>
    Public Function GetBlankVchWarning(ByVal SelectVchSeriesCode As Long, ByRef VchNo As String, Optional ByRef DuplicateWarning As Integer = 0) As Boolean
        GetBlankVchWarning = False
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "select top 1 v5  as WarnMsg from master1 where code = " & SelectVchSeriesCode & "   "
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            GetBlankVchWarning = True
            ' Trim means a number made only of spaces counts as blank here.
            If Trim(VchNo) = "" Then
                DuplicateWarning = RsTmp.Fields("WarnMsg").Value
            Else
                DuplicateWarning = 100
            End If
        End If
    End Function

    ''' <summary>
    ''' Starts with BooksFromDate as dd-MM-yyyy. It replaces that with the latest voucher date in
    ''' the series, but never returns a date earlier than BooksFromDate.
    ''' </summary>
    Public Function GetLastVchDate(ByVal SelectVchSeriesCode As Long, ByVal BooksFromDate As Date) As String
        GetLastVchDate = Format(BooksFromDate, "dd-MM-yyyy")
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select top 1 dated  from tran1 where  SeriesCode = " & SelectVchSeriesCode & " order by dated desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            If Not IsDBNull(RsTmp.Fields(0).Value) Then
                ' This is the clamp. With a last voucher dated 10-03-2023 and books from
                ' 01-04-2023 the result is "01-04-2023". With a last voucher dated 15-05-2023 it
                ' is "15-05-2023".
                If RsTmp.Fields(0).Value < BooksFromDate Then GetLastVchDate = Format(BooksFromDate, "dd-MM-yyyy") Else GetLastVchDate = Format(RsTmp.Fields(0).Value, "dd-MM-yyyy")
            Else
                GetLastVchDate = Format(BooksFromDate, "dd-MM-yyyy")
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the latest voucher date of the series without clamping to BooksFromDate. DDMMType
    ''' picks the order, where 0 is day first and 1 is month first. DDMMSeprator picks the
    ''' separator, where 0 is '-', 1 is '/' and 2 is '.'. The separators are quoted in the format
    ''' strings so they are written literally rather than replaced by the culture's date separator.
    ''' </summary>
    Public Function GetLastVchDateDDMM(ByVal SelectVchSeriesCode As Long, ByVal BooksFromDate As Date, Optional ByRef DDMMType As Integer = 0, Optional ByRef DDMMSeprator As Integer = 0) As String
        If DDMMType = 0 And DDMMSeprator = 0 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'-'MM'-'yyyy")
        If DDMMType = 0 And DDMMSeprator = 1 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'/'MM'/'yyyy")
        If DDMMType = 0 And DDMMSeprator = 2 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'.'MM'.'yyyy")
        If DDMMType = 1 And DDMMSeprator = 0 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'-'dd'-'yyyy")
        If DDMMType = 1 And DDMMSeprator = 1 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'/'dd'/'yyyy")
        If DDMMType = 1 And DDMMSeprator = 2 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'.'dd'.'yyyy")

        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select top 1 dated  from tran1 where  SeriesCode = " & SelectVchSeriesCode & " order by dated desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no voucher in the series, the BooksFromDate value set above is kept in the
        ' requested layout. If the pair falls outside types 0-1 and separators 0-2, the result
        ' is today's date as dd-MM-yyyy.
        If GetLastVchDateDDMM Is Nothing Then GetLastVchDateDDMM = Now.ToString("dd'-'MM'-'yyyy")
        If RsTmp.RecordCount > 0 Then
            If Not IsDBNull(RsTmp.Fields(0).Value) Then
                ' The ByVal parameter is reused to hold the fetched date so the same six format
                ' lines apply, and the caller's variable is unaffected. For example, with type 1,
                ' separator 1 and a last voucher on 5 March 2024, the result is "03/05/2024".
                BooksFromDate = RsTmp.Fields(0).Value
                If DDMMType = 0 And DDMMSeprator = 0 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'-'MM'-'yyyy")
                If DDMMType = 0 And DDMMSeprator = 1 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'/'MM'/'yyyy")
                If DDMMType = 0 And DDMMSeprator = 2 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'.'MM'.'yyyy")
                If DDMMType = 1 And DDMMSeprator = 0 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'-'dd'-'yyyy")
                If DDMMType = 1 And DDMMSeprator = 1 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'/'dd'/'yyyy")
                If DDMMType = 1 And DDMMSeprator = 2 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'.'dd'.'yyyy")
            Else
                ' A Null date re-formats BooksFromDate, giving the same text as the first block at
                ' the top of the method.
                If DDMMType = 0 And DDMMSeprator = 0 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'-'MM'-'yyyy")
                If DDMMType = 0 And DDMMSeprator = 1 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'/'MM'/'yyyy")
                If DDMMType = 0 And DDMMSeprator = 2 Then GetLastVchDateDDMM = BooksFromDate.ToString("dd'.'MM'.'yyyy")
                If DDMMType = 1 And DDMMSeprator = 0 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'-'dd'-'yyyy")
                If DDMMType = 1 And DDMMSeprator = 1 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'/'dd'/'yyyy")
                If DDMMType = 1 And DDMMSeprator = 2 Then GetLastVchDateDDMM = BooksFromDate.ToString("MM'.'dd'.'yyyy")
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the trimmed PurcDesofGoods of the series voucher with the highest vchcode, not the
    ''' latest date. It returns "" when the series has no voucher or the value is Null.
    ''' </summary>
    Public Function GetPurchase_DescriptionofGoods(ByVal SelectVchSeriesCode As Long) As String
        GetPurchase_DescriptionofGoods = ""
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select top 1 PurcDesofGoods  from tran1 where  SeriesCode = " & SelectVchSeriesCode & " order by vchcode desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            If Not IsDBNull(RsTmp.Fields(0).Value) Then
                GetPurchase_DescriptionofGoods = Trim(RsTmp.Fields(0).Value)
            Else
                GetPurchase_DescriptionofGoods = ""
            End If
        End If
    End Function


    ''' <summary>
    ''' Takes the last voucher number by highest vchcode, so the text ordering of VchNo values such
    ''' as "9" and "10" plays no part. It returns "" when there is none or it is Null.
    ''' </summary>
    Public Function GetLastVchNo(ByVal SelectVchSeriesCode As Long) As String
        GetLastVchNo = ""
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select top 1 Vchno  from tran1 where  SeriesCode = " & SelectVchSeriesCode & " order by vchcode desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            If Not IsDBNull(RsTmp.Fields(0).Value) Then
                GetLastVchNo = Trim(RsTmp.Fields(0).Value)
            Else
                GetLastVchNo = ""
            End If
        End If
    End Function


    ''' <summary>
    ''' Joins discount parts v22 to v26 with '+' from the most recently dated tran2 row of TranType
    ''' 1 for this item and this party, matched on V80. The default appends five "+0" parts. A
    ''' default of "5" gives "5+0+0+0+0+0", and an empty default gives "+0+0+0+0+0".
    ''' </summary>
    Public Function GetLastVchPartyItemDiscount(ByVal PartyCode As Long, ByVal ItemCode As Long, Optional ByVal ItemDefaultDiscount As String = "") As String
        GetLastVchPartyItemDiscount = ItemDefaultDiscount & "+0+0+0+0+0"
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select top 1 *  from tran2 where TranType = 1 and  Mastercode1 = " & ItemCode & " and  V80 = " & PartyCode & " order by dated desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            ' Only v22 is checked for Null before the five parts are joined.
            If Not IsDBNull(RsTmp.Fields("v22").Value) Then
                GetLastVchPartyItemDiscount = RsTmp.Fields("v22").Value & "+" & RsTmp.Fields("v23").Value & "+" & RsTmp.Fields("v24").Value & "+" & RsTmp.Fields("v25").Value & "+" & RsTmp.Fields("v26").Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup as the party discount method, but joins the markup parts v27 to v31. The default
    ''' is ItemDefaultMarkup followed by "+0+0+0+0+0".
    ''' </summary>
    Public Function GetLastVchPartyItemMarkup(ByVal PartyCode As Long, ByVal ItemCode As Long, Optional ByVal ItemDefaultMarkup As String = "") As String
        GetLastVchPartyItemMarkup = ItemDefaultMarkup & "+0+0+0+0+0"
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select top 1 *  from tran2 where TranType = 1 and  Mastercode1 = " & ItemCode & " and  V80 = " & PartyCode & " order by dated desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            If Not IsDBNull(RsTmp.Fields("v27").Value) Then
                GetLastVchPartyItemMarkup = RsTmp.Fields("v27").Value & "+" & RsTmp.Fields("v28").Value & "+" & RsTmp.Fields("v29").Value & "+" & RsTmp.Fields("v30").Value & "+" & RsTmp.Fields("v31").Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Starts from the item's master1 v22 value, or 0 when it is missing or Null. A v3 value from
    ''' the latest DateWisePriceStracture row with VchType 1 and Type 1, dated on or before
    ''' VchDated, then overrides it. VchDated defaults to midnight of the earliest Date value.
    ''' </summary>
    Public Function GetItemMinimumPurchasePrice(ByVal ItemCode As Long, Optional ByRef VchDated As Date = #12:00:00 AM#) As Double
        GetItemMinimumPurchasePrice = 0
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select v22  from Master1 where Code =  " & ItemCode & "  "
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            If Not IsDBNull(RsTmp.Fields("v22").Value) Then
                GetItemMinimumPurchasePrice = RsTmp.Fields("v22").Value
            End If
        End If
        ' BackupRecordset is shared, so it is closed before reopening, and any rows it held for
        ' other code are discarded.
        If BackupRecordset.State = 1 Then BackupRecordset.Close()
        BackupRecordset.Open("SELECT top 1 *   FROM DateWisePriceStracture where VchType = 1 and  Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & ItemCode & "   and  Type =1 order by Dated desc", BackupConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' If no dated row applies, or its v3 is Null, the master1 value stands.
        If BackupRecordset.RecordCount > 0 Then
            If Not IsDBNull(BackupRecordset.Fields("v3").Value) Then
                GetItemMinimumPurchasePrice = BackupRecordset.Fields("v3").Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Same two-step lookup as the minimum purchase price. The base is master1 v28, and the dated
    ''' override uses VchType 0 rows.
    ''' </summary>
    Public Function GetItemMinimumSalePrice(ByVal ItemCode As Long, Optional ByRef VchDated As Date = #12:00:00 AM#) As Double
        GetItemMinimumSalePrice = 0
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select v28  from Master1 where Code =  " & ItemCode & "  "
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            If Not IsDBNull(RsTmp.Fields("v28").Value) Then
                GetItemMinimumSalePrice = RsTmp.Fields("v28").Value
            End If
        End If
        ' This reuses the shared BackupRecordset in the same way as the purchase price method, so
        ' calling one after the other replaces the earlier rows.
        If BackupRecordset.State = 1 Then BackupRecordset.Close()
        BackupRecordset.Open("SELECT top 1 *   FROM DateWisePriceStracture where VchType = 0 and  Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & ItemCode & "   and  Type =1 order by Dated desc", BackupConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If BackupRecordset.RecordCount > 0 Then
            If Not IsDBNull(BackupRecordset.Fields("v3").Value) Then
                GetItemMinimumSalePrice = BackupRecordset.Fields("v3").Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Like the party discount lookup, but it takes the latest TranType 1 row for the item from any
    ''' party. PartyCode is accepted but takes no part in the query.
    ''' </summary>
    Public Function GetLastVchAnyItemDiscount(ByVal PartyCode As Long, ByVal ItemCode As Long, Optional ByVal ItemDefaultDiscount As String = "") As String
        GetLastVchAnyItemDiscount = ItemDefaultDiscount & "+0+0+0+0+0"
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select top 1 *  from tran2 where TranType = 1 and  Mastercode1 = " & ItemCode & "  order by dated desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            ' Only v22 is tested for Null, and the other four parts are joined as they stand.
            If Not IsDBNull(RsTmp.Fields("v22").Value) Then
                GetLastVchAnyItemDiscount = RsTmp.Fields("v22").Value & "+" & RsTmp.Fields("v23").Value & "+" & RsTmp.Fields("v24").Value & "+" & RsTmp.Fields("v25").Value & "+" & RsTmp.Fields("v26").Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Like the party markup lookup, but it takes the latest TranType 1 row for the item from any
    ''' party, and PartyCode does not affect the result.
    ''' </summary>
    Public Function GetLastVchAnyItemMarkup(ByVal PartyCode As Long, ByVal ItemCode As Long, Optional ByVal ItemDefaultMarkup As String = "") As String
        GetLastVchAnyItemMarkup = ItemDefaultMarkup & "+0+0+0+0+0"
        Dim RsTmp As New ADODB.Recordset
        RsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Str As String = "Select top 1 *  from tran2 where TranType = 1 and  Mastercode1 = " & ItemCode & "  order by dated desc"
        If RsTmp.State = 1 Then RsTmp.Close()
        RsTmp.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTmp.RecordCount > 0 Then
            ' When v27 is Null, the default of ItemDefaultMarkup plus five "+0" parts is returned
            ' unchanged.
            If Not IsDBNull(RsTmp.Fields("v27").Value) Then
                GetLastVchAnyItemMarkup = RsTmp.Fields("v27").Value & "+" & RsTmp.Fields("v28").Value & "+" & RsTmp.Fields("v29").Value & "+" & RsTmp.Fields("v30").Value & "+" & RsTmp.Fields("v31").Value
            End If
        End If
    End Function

End Class
