' Looks up details of the latest tran1 row for a given series code through the shared cache
' connection, alongside a block of public integer code constants. Each lookup builds its SQL by
' concatenation, opens a client-side recordset ordered by dated descending, reads the first row
' and closes the recordset. The date lookup limits rows to a one-year window and falls back to its
' input date. The two name lookups resolve the v2 or v3 column to a name in master1. One last
' method turns on SqlFormatter and returns its flag.
Partial Public Class NewMasterService
    Public Const SALE_ORDER As Integer = 12
    Public Const CR_NOTE As Integer = 18
    Public Const QCMaterial_Out As Integer = 34
    Public Const QCMaterial_In As Integer = 33
    Public Const Purchase_Requisition As Integer = 32
    Public Const Indent As Integer = 31
    Public Const Work_Order As Integer = 30
    Public Const Gate_Pass_Out As Integer = 29
    Public Const Gate_Pass_IN As Integer = 28
    Public Const PURCHASE_QUOTATION As Integer = 27
    Public Const SALE_QUOTATION As Integer = 26
    Public Const PAYMENT As Integer = 19
    Public Const Packing_List As Integer = 35
    Public Const SALE As Integer = 9
    Public Const PURCHASE As Integer = 2
    Public Const SALE_RETURN As Integer = 3
    Public Const MATERIAL_RECEIPT As Integer = 4
    Public Const STOCK_TRANSFER As Integer = 5
    Public Const PRODUCTION As Integer = 6
    Public Const RECEIPT As Integer = 14
    Public Const STOCK_JOURNAL As Integer = 8
    Public Const DR_NOTE As Integer = 17
    Public Const PURCHASE_RETURN As Integer = 10
    Public Const MATERIAL_ISSUE As Integer = 11
    Public Const PStk_Verification As Integer = 36

    Public Const PURCHASE_ORDER As Integer = 13
    Public Const CONTRA As Integer = 15
    Public Const JOURNAL As Integer = 16
    Public Const UNASSEMBLE As Integer = 7
    Public Const UNASSEMBLEPurchase As Integer = 700

    ''' <summary>
    ''' Returns the latest dated value for the series within the year that starts at BooksFromDate,
    ''' or BooksFromDate unchanged when no row matches or the date is null.
    ''' </summary>
    Public Function GetLastVchDate(SelectVchSeriesCode As Long, BooksFromDate As Date) As Date

        Dim RsChk As New ADODB.Recordset
        Dim SqlChk As String
        Dim LastDated As Date

        RsChk.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The window ends one day before the same day a year later, so a start on the first of a
        ' month ends on the last day of the previous month a year on, and both ends are inclusive.
        LastDated = DateAdd("d", -1, DateAdd("yyyy", 1, BooksFromDate))

        SqlChk = "Select top 1 dated  from tran1 where  SeriesCode = " & SelectVchSeriesCode & "  " & _
        " and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(LastDated, 0, False) & "  order by dated desc"
        If RsChk.State = 1 Then RsChk.Close()
        RsChk.Open(SqlChk, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' A client-side cursor gives an accurate RecordCount, so this check tells apart an empty
        ' result.
        If RsChk.RecordCount > 0 Then
            If Not IsDBNull(RsChk.Fields(0).Value) Then BooksFromDate = RsChk.Fields(0).Value
        End If
        RsChk.Close()
        GetLastVchDate = BooksFromDate
    End Function
    ''' <summary>
    ''' Finds the most recent row of the series regardless of date and returns the master1 name
    ''' matching its v2 code. It returns Nothing when the series has no rows or the name is null.
    ''' </summary>
    Public Function GetLastVchMCName(SelectVchSeriesCode As Long) As String
        Dim RsChk As New ADODB.Recordset
        Dim SqlChk As String

        RsChk.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        SqlChk = "Select top 1 v2 ,(Select name from master1 where code = tran1.v2) as TempName  from tran1 where  SeriesCode = " & SelectVchSeriesCode & " order by dated desc"
        If RsChk.State = 1 Then RsChk.Close()
        RsChk.Open(SqlChk, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsChk.RecordCount > 0 Then
            If Not IsDBNull(RsChk.Fields(1).Value) Then GetLastVchMCName = RsChk.Fields(1).Value
        End If
        RsChk.Close()
    End Function

    ''' <summary>
    ''' Works like the v2 lookup but resolves the v3 column instead.
    ''' </summary>
    Public Function GetLastVchSTPTName(SelectVchSeriesCode As Long) As String
        Dim RsChk As New ADODB.Recordset
        Dim SqlChk As String

        RsChk.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        SqlChk = "Select top 1 v3,(Select name from master1 where code = tran1.v3) as TempName   from tran1 where  SeriesCode = " & SelectVchSeriesCode & " order by dated desc"
        If RsChk.State = 1 Then RsChk.Close()
        RsChk.Open(SqlChk, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsChk.RecordCount > 0 Then
            If Not IsDBNull(RsChk.Fields(1).Value) Then GetLastVchSTPTName = RsChk.Fields(1).Value
        End If
        RsChk.Close()
    End Function

    ''' <summary>
    ''' Returns whatever the IsActive getter reports after being set, not simply the constant True.
    ''' </summary>
    Public Function TestingQueryActive() As Boolean
        SqlFormatter.IsActive = True
        TestingQueryActive = SqlFormatter.IsActive
    End Function

End Class
