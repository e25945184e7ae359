' Looks up whether an item, salesman column or voucher setting is referenced in the transaction
' and master tables, finds last transaction dates for reports, and reads GST reference amounts and
' opening reference codes. Each method builds its own SQL and opens a fresh client-side ADODB
' recordset on DatabaseHandles.CacheConnection. It reads only the first row and closes the
' recordset before returning. The methods share no state apart from that connection, so they can
' be called in any order. Codes are joined into the SQL as numbers, and text reference numbers
' have their single quotes doubled.
Partial Public Class MasterService

#Region "GetItemExistInVch"
    ''' <summary>
    ''' Gets the item exist in vch.
    ''' </summary>
    Public Function GetItemExistInVch(ByVal MasterCode As Long) As String
        ' Stays an empty string when none of the tables below has a non-null match, so a non-empty
        ' result means the code is referenced somewhere.
        Dim MasterName As String = ""

        Dim DTTempUpdate As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count that every check below
        ' relies on. The same recordset is closed and reopened for each query in turn.
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim CmdSQL As String

        ' The newest tran2 date for the item is tried first. When it is found, it is returned as
        ' dd-MM-yyyy text and none of the later tables are queried.
        CmdSQL = "Select top 1 dated  from tran2 where  Mastercode1 = " & MasterCode & " order by dated desc"

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                MasterName = Format(DTTempUpdate.Fields(0).Value, "dd-MM-yyyy")
                ' Jumping to Line1 ends the search, so the result comes from the first non-null
                ' hit in this order: tran2, master1, ProcessBomMaster, BomMaster, BundleUID,
                ' MasterBundle ItemCode, MasterBundle GridItemCode.
                GoTo Line1
            End If
        End If

        ' Matches master1 on V1 and returns that row's name. This runs only when tran2 gave no
        ' non-null date.
        CmdSQL = "Select top 1 name  from master1 where  V1 = " & MasterCode & " "

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                MasterName = DTTempUpdate.Fields(0).Value
                GoTo Line1
            End If
        End If

        ' The matching MasterCode is turned into text; a ProcessBomMaster row holding MasterCode
        ' 42 makes the function return "42".
        CmdSQL = "Select top 1 MasterCode  from ProcessBomMaster where  ItemCode = " & MasterCode & " "

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                MasterName = DTTempUpdate.Fields(0).Value
                GoTo Line1
            End If
        End If

        CmdSQL = "Select top 1 BomCode  from BomMaster where  MasterCode = " & MasterCode & " "

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                MasterName = DTTempUpdate.Fields(0).Value
                GoTo Line1
            End If
        End If

        ' Both this query and the two MasterBundle queries select the column they filter on, so a
        ' hit here returns the input code itself as text.
        CmdSQL = "Select top 1 MasterCode1  from BundleUID where  MasterCode1 = " & MasterCode & " "

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                MasterName = DTTempUpdate.Fields(0).Value
                GoTo Line1
            End If
        End If

        CmdSQL = "Select top 1 ItemCode  from MasterBundle where  ItemCode = " & MasterCode & " "

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                MasterName = DTTempUpdate.Fields(0).Value
                GoTo Line1
            End If
        End If

        CmdSQL = "Select top 1 GridItemCode  from MasterBundle where  GridItemCode = " & MasterCode & " "

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        ' This is the last check, so it needs no jump and falls straight through to the shared
        ' exit.
        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                MasterName = DTTempUpdate.Fields(0).Value
            Else

            End If
        Else

        End If

' Every path ends here, so the recordset is closed whichever table matched or if none did.
Line1:

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        Return MasterName

    End Function
#End Region

#Region "GetItemWiseMCExistInVch"
    ''' <summary>
    ''' Checks whether any voucher is not item-wise MC.
    ''' </summary>
    Public Function GetItemWiseMCExistInVch() As Boolean
        ' Becomes True when at least one tran1 row has VchWiseMC equal to 0, whatever the
        ' variable's name suggests.
        Dim NoRecord As Boolean = False

        Dim DTTempUpdate As New ADODB.Recordset
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim CmdSQL As String

        CmdSQL = "Select top 1 vchwiseMC  from tran1 where  VchWiseMC = 0"

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            NoRecord = True
        End If

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()

        Return NoRecord

    End Function
#End Region

#Region "GetSaleman1ExistInVch"
    ''' <summary>
    ''' Checks whether salesman 1 is used in any voucher.
    ''' </summary>
    Public Function GetSaleman1ExistInVch() As Boolean
        Dim NoRecord As Boolean = False

        Dim DTTempUpdate As New ADODB.Recordset
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim CmdSQL As String

        ' Count always yields one row, so the RecordCount test passes even with no matches and the
        ' count value decides. For example, three rows with V84 above 0 give 3 and return True,
        ' while none give 0 and return False.
        CmdSQL = "Select Count(V84)  from tran2 where  V84 > 0"

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If DTTempUpdate.Fields(0).Value > 0 Then
                NoRecord = True
            End If
        End If
        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        Return NoRecord

    End Function
#End Region

#Region "GetSaleman2ExistInVch"
    ''' <summary>
    ''' Checks whether salesman 2 is used in any voucher.
    ''' </summary>
    Public Function GetSaleman2ExistInVch() As Boolean
        Dim NoRecord As Boolean = False

        Dim DTTempUpdate As New ADODB.Recordset
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim CmdSQL As String

        ' Same check as GetSaleman1ExistInVch, made on column V85.
        CmdSQL = "Select Count(V85)  from tran2 where  V85 > 0"

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If DTTempUpdate.Fields(0).Value > 0 Then
                NoRecord = True
            End If
        End If

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        Return NoRecord

    End Function
#End Region

#Region "GetSaleman3ExistInVch"
    ''' <summary>
    ''' Checks whether salesman 3 is used in any voucher.
    ''' </summary>
    Public Function GetSaleman3ExistInVch() As Boolean
        Dim NoRecord As Boolean = False

        Dim DTTempUpdate As New ADODB.Recordset
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim CmdSQL As String

        ' Same check as GetSaleman1ExistInVch, made on column V86.
        CmdSQL = "Select Count(V86)  from tran2 where  V86 > 0"

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If DTTempUpdate.Fields(0).Value > 0 Then
                NoRecord = True
            End If
        End If

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        Return NoRecord

    End Function
#End Region


    ''' <summary>
    ''' Gets Last Trans Report date
    ''' </summary>
    Public Function GetLastTransReportDate(ByVal BooksFromDate As Date) As String
        ' Preset to BooksFromDate, which is what gets returned when tran1 has no rows.
        Dim LastTransDate As String = Format(BooksFromDate, "dd-MM-yyyy")


        Dim DTTempUpdate As New ADODB.Recordset
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim CmdSQL As String

        ' Takes the newest date across all of tran1, with no upper limit.
        CmdSQL = "Select top 1 dated  from tran1  order by dated desc"

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                ' Clamps the result so it is never earlier than BooksFromDate. A latest voucher
                ' dated before the books start returns the books start date instead.
                If DTTempUpdate.Fields(0).Value < BooksFromDate Then
                    LastTransDate = Format(BooksFromDate, "dd-MM-yyyy")
                Else
                    LastTransDate = Format(DTTempUpdate.Fields(0).Value, "dd-MM-yyyy")
                End If
            Else
                LastTransDate = Format(BooksFromDate, "dd-MM-yyyy")
            End If
        Else

        End If

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        Return LastTransDate
    End Function

    '''<summary>
    ''' Gets Last Trans Report date for current financial year
    ''' </summary>
    Public Function GetLastTransReportDateCurrentFy(ByVal BooksFromDate As Date, ByVal FYFromDate As Date) As String
        ' This starting value is always replaced by one of the two branches below.
        Dim FromDate As Date = BooksFromDate
        ' The cut-off is one year after the earlier of the two dates. If the books start three
        ' months after FYFromDate, the cut-off is one year after FYFromDate; if they start on or
        ' before it, the cut-off is one year after BooksFromDate.
        If BooksFromDate > FYFromDate Then
            FromDate = DateAdd(DateInterval.Year, 1, FYFromDate)
        Else
            FromDate = DateAdd(DateInterval.Year, 1, BooksFromDate)
        End If


        Dim LastTransDate As String = Format(BooksFromDate, "dd-MM-yyyy")


        Dim DTTempUpdate As New ADODB.Recordset
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim CmdSQL As String

        ' The strict less-than leaves out vouchers dated on the cut-off itself. SqlFormatter turns
        ' the cut-off into the date literal used in the SQL text.
        CmdSQL = "Select top 1 dated  from tran1 where dated < " & SqlFormatter.FormatDateLiteral(FromDate, 0, False) & " order by dated desc"

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open((CmdSQL), DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)


        If DTTempUpdate.RecordCount > 0 Then
            If Not IsDBNull(DTTempUpdate.Fields(0).Value) Then
                ' Applies the same clamp as GetLastTransReportDate, so the result is never before
                ' BooksFromDate.
                If DTTempUpdate.Fields(0).Value < BooksFromDate Then
                    LastTransDate = Format(BooksFromDate, "dd-MM-yyyy")
                Else
                    LastTransDate = Format(DTTempUpdate.Fields(0).Value, "dd-MM-yyyy")
                End If
            Else
                LastTransDate = Format(BooksFromDate, "dd-MM-yyyy")
            End If
        Else

        End If

        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        Return LastTransDate
    End Function




    ''' <summary>
    ''' Gets the ref amount to consider in GST.
    ''' </summary>
    Public Function GetGSTRefCode_Amount(ByVal Master_Code As Long, ByVal RefNo As String, Optional ByVal vchcode As Long = 0) As Double
        ' Returns 0 when no GSTSummary rows match or their sum is NULL.
        GetGSTRefCode_Amount = 0

        Dim DTTempUpdate As New ADODB.Recordset
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim CmdSql As String

        ' Adds ActualAmt for the party and reference number, leaving out the voucher given in
        ' vchcode so that its own rows are not counted. With the default 0, only rows whose
        ' vchcode is 0 are left out. Leading spaces are trimmed only on the stored RefNo, so an
        ' argument that starts with spaces matches nothing.
        CmdSql = "SELECT sum(ActualAmt) as refAmount FROM GSTSummary where vchcode <> " & vchcode & " and  PartyCode = " & Master_Code & " and LTrim(RefNo)='" & Replace(RefNo, "'", "''") & "' "
        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open(CmdSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DTTempUpdate.RecordCount > 0 Then
            ' SUM over zero matching rows still returns one row with a NULL value, which this test
            ' turns into the default 0.
            If Not IsDBNull(DTTempUpdate.Fields("refAmount").Value) Then
                GetGSTRefCode_Amount = DTTempUpdate.Fields("refAmount").Value
            End If
        End If
        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
    End Function
#Region "GetAdjustment_Refcode"
    ''' <summary>
    ''' Gets MasterCode and RefNo from MasterOpening and returns refCode
    ''' </summary>
    Public Function GetAdjustment_RefCode(ByVal Master_Code As Long, ByVal RefNo As String) As Long
        ' Stays 0 when MasterOpening has no matching row.
        GetAdjustment_RefCode = 0
        Dim DTTempUpdate As New ADODB.Recordset
        DTTempUpdate.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim CmdSql As String
        ' Only rows whose Method is exactly 'New Ref.' count. The RefNo comparison trims the
        ' stored value in the same way as GetGSTRefCode_Amount.
        CmdSql = "SELECT RefCode FROM MasterOpening where Method = 'New Ref.' and  MasterCode = " & Master_Code & " and LTrim(RefNo)='" & Replace(RefNo, "'", "''") & "' "
        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()
        DTTempUpdate.Open(CmdSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DTTempUpdate.RecordCount > 0 Then
            ' Takes RefCode from the first row returned. The query has no ORDER BY, so when
            ' several rows match, which one comes first is not fixed by this SQL.
            GetAdjustment_RefCode = DTTempUpdate.Fields("RefCode").Value
        End If
        If DTTempUpdate.State = 1 Then DTTempUpdate.Close()

    End Function
#End Region

End Class
