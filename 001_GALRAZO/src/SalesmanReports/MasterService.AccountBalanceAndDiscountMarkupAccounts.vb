' Computes an account's running balance and collects the discount and markup posting accounts for
' a master code, each by querying tables through the shared cache connection. GetAccountBalance
' adds a stored opening value from master1 to the total of tran2 amounts, then adds that to a
' caller-supplied amount. GetAllDiscountMarkupAccounts reads DisStructure rows in Srno order into
' two parallel arrays. Each method opens a client-side recordset, reads it and closes it before
' returning.
Imports GALRAZO
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Management
Imports ADODB
Partial Public Class MasterService
    ''' <summary>
    ''' SecondCurrency picks master1 column v16 instead of v12 as the opening value, and
    ''' CheckTillDate decides whether tran2 rows are limited by date; the result is CurrentAmt plus
    ''' the combined total.
    ''' </summary>
    Public Function GetAccountBalance(ByVal MasterCode As Long, ByVal RepDate As Date, Optional ByVal CurrentAmt As Double = 0, Optional ByVal CheckTillDate As Boolean = True, Optional ByVal SecondCurrency As Boolean = False) As Double
        Dim AccBalance As Double = CurrentAmt
        Dim TRS As ADODB.Recordset
        Dim SQ As String
        If SecondCurrency = False Then
            If CheckTillDate = True Then
                ' Union all keeps both rows even when their values are equal, and the outer sum
                ' adds them; with the date limit, transactions dated exactly on RepDate are
                ' included. Example: v12 = 100 and tran2 v3 totals -30, so the sum is 70, and with
                ' CurrentAmt 5 the method returns 75.
                SQ = " select sum(AccBal) as AccBalance " _
                      & "from (select v12 " _
                      & " as AccBal from master1 " _
                      & "where code= " & MasterCode _
                      & " union all Select sum(v3) " _
                      & "as AccBal from tran2 where [Mastercode1] " _
                      & " = " & MasterCode _
                      & " and " _
                      & " [dated] <= " & Me.getLongDate(RepDate) _
                      & " ) as v"
            Else
                SQ = " select sum(AccBal) as AccBalance " _
                      & "from (select v12 " _
                      & " as AccBal from master1 " _
                      & "where code= " & MasterCode _
                      & " union all Select sum(v3) " _
                      & "as AccBal from tran2 where [Mastercode1] " _
                      & " = " & MasterCode _
                      & "  " _
                      & " ) as v"
            End If
        Else
            If CheckTillDate = True Then
                SQ = " select sum(AccBal) as AccBalance " _
                      & "from (select v16 " _
                      & " as AccBal from master1 " _
                      & "where code= " & MasterCode _
                      & " union all Select sum(v3) " _
                      & "as AccBal from tran2 where [Mastercode1] " _
                      & " = " & MasterCode _
                      & " and " _
                      & " [dated] <= " & Me.getLongDate(RepDate) _
                      & " ) as v"
            Else
                SQ = " select sum(AccBal) as AccBalance " _
                      & "from (select v16 " _
                      & " as AccBal from master1 " _
                      & "where code= " & MasterCode _
                      & " union all Select sum(v3) " _
                      & "as AccBal from tran2 where [Mastercode1] " _
                      & " = " & MasterCode _
                      & "  " _
                      & " ) as v"
            End If
        End If
        Dim tID As New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        TRS = New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount, which the check below relies on.
        TRS.CursorLocation = CursorLocationEnum.adUseClient
        If (TRS.State = 1) Then TRS.Close()
        TRS.Open(SQ, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If TRS.RecordCount > 0 Then
            ' The aggregate returns one row, which is NULL when neither part has a value; the
            ' balance then stays at CurrentAmt.
            If IsDBNull(TRS("AccBalance").Value) = False Then
                AccBalance = AccBalance + TRS("AccBalance").Value
            End If

        End If
        TRS.Close()
        Return AccBalance
    End Function
    ''' <summary>
    ''' Index 0 of both arrays is left unfilled, and rows are stored from index 1, so with no
    ''' DisStructure rows both arrays have length 1.
    ''' </summary>
    Public Function GetAllDiscountMarkupAccounts(MasterCode As Long) As udtDiscountMarkupAccounts
        Dim MyArray As udtDiscountMarkupAccounts, M1 As Integer, TR As ADODB.Recordset, SQ As String = ""
        ReDim Preserve MyArray.AccountHeadPost(0)
        ReDim Preserve MyArray.AccountPartyHeadPost(0)
        M1 = 1
        Dim tID As New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        TR = New ADODB.Recordset
        TR.CursorLocation = CursorLocationEnum.adUseClient
        If (TR.State = 1) Then TR.Close()
        TR.Open("SELECT * FROM DisStructure where MasterCode = " & MasterCode & " order by Srno ", DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If TR.RecordCount > 0 Then
            Do While TR.EOF = False
                ' Both arrays grow by one per row, keeping them parallel: two rows give length 3,
                ' filled at indices 1 and 2 in Srno order.
                ReDim Preserve MyArray.AccountHeadPost(M1)
                MyArray.AccountHeadPost(M1) = TR("AccHeadPost").Value
                ReDim Preserve MyArray.AccountPartyHeadPost(M1)
                MyArray.AccountPartyHeadPost(M1) = TR("PartyAccHeadPost").Value
                M1 += 1
                TR.MoveNext()
            Loop
        End If
        TR.Close()
        Return MyArray
    End Function
End Class
