' Translates between stored integer codes and display labels for ITC claim status and GSTR-2A/B
' match status, and decides branch locations from the user's tagged multi-branch master. Both
' branch methods share one gate: a positive TagMultiBranch with both multi-branch switches on.
' When that gate fails, BranchLocationAllowed allows every code and GetBranchLocation keeps its
' default. When it passes, both read a comma-separated code list from column T13 of the tagged
' master1 row with Mastertype 24, through AppGlobals.QueryExecutor. getAdjustmentRefGrp instead
' opens its own recordset on the cache connection to find an opening entry's reference group.
Partial Public Class MasterService

    Dim _isSkipped As Boolean
    Dim _pendingCount As Integer
    Dim _lastMessage As String
    Dim _lastItemCode As Long

    Public udtAccBalanceDetails As udtAccBalance
    Dim _voucherSetting As udtVchSetting


    ''' <summary>
    ''' Codes 0 to 5 map to labels and any other code yields an empty string. GetITCStatus_ITCCode
    ''' is the exact inverse, so a label changed in one function must be changed in the other.
    ''' </summary>
    Public Function GetITCCode_ITCStatus(ITCCode As Integer)
        GetITCCode_ITCStatus = ""
        If ITCCode = 0 Then
            GetITCCode_ITCStatus = "Pending"
        ElseIf ITCCode = 1 Then
            GetITCCode_ITCStatus = "Claimed"
        ElseIf ITCCode = 2 Then
            GetITCCode_ITCStatus = "Section 17(5)-ITC None"
        ElseIf ITCCode = 3 Then
            GetITCCode_ITCStatus = "Section 16(4)-ITC None"
        ElseIf ITCCode = 4 Then
            GetITCCode_ITCStatus = "ITC Restricted Due To Pos Rule"
        ElseIf ITCCode = 5 Then
            GetITCCode_ITCStatus = "Not To Be Claimed"
        Else
            GetITCCode_ITCStatus = ""
        End If
    End Function
    ''' <summary>
    ''' Unrecognised labels return -1, which keeps them distinct from Pending, whose code is 0.
    ''' </summary>
    Public Function GetITCStatus_ITCCode(ITCStatus As String)
        GetITCStatus_ITCCode = 0
        If ITCStatus = "Pending" Then
            GetITCStatus_ITCCode = 0
        ElseIf ITCStatus = "Claimed" Then
            GetITCStatus_ITCCode = 1
        ElseIf ITCStatus = "Section 17(5)-ITC None" Then
            GetITCStatus_ITCCode = 2
        ElseIf ITCStatus = "Section 16(4)-ITC None" Then
            GetITCStatus_ITCCode = 3
        ElseIf ITCStatus = "ITC Restricted Due To Pos Rule" Then
            GetITCStatus_ITCCode = 4
        ElseIf ITCStatus = "Not To Be Claimed" Then
            GetITCStatus_ITCCode = 5
        Else
            GetITCStatus_ITCCode = -1
        End If
    End Function

    ''' <summary>
    ''' GSTR-2A/B match status follows the same pattern: 0 to 2 map to labels and anything else
    ''' gives an empty string. GSTR2ABStatus_Code reverses it and returns -1 for unknown text.
    ''' </summary>
    Public Function GSTR2ABCode_Status(ITCCode As Integer)
        GSTR2ABCode_Status = ""
        If ITCCode = 0 Then
            GSTR2ABCode_Status = "Not Required"
        ElseIf ITCCode = 1 Then
            GSTR2ABCode_Status = "Found"
        ElseIf ITCCode = 2 Then
            GSTR2ABCode_Status = "Not Found"
        Else
            GSTR2ABCode_Status = ""
        End If
    End Function
    Public Function GSTR2ABStatus_Code(ITCStatus As String)
        GSTR2ABStatus_Code = 0
        If ITCStatus = "Not Required" Then
            GSTR2ABStatus_Code = 0
        ElseIf ITCStatus = "Found" Then
            GSTR2ABStatus_Code = 1
        ElseIf ITCStatus = "Not Found" Then
            GSTR2ABStatus_Code = 2
        Else
            GSTR2ABStatus_Code = -1
        End If
    End Function

    Public Function BranchLocationAllowed(MCCode As Integer) As Boolean
        BranchLocationAllowed = False
        Dim Rs As ADODB.Recordset, SQLQuery As String

        If AppGlobals.UserRights.GeneralDetails.TagMultiBranch > 0 And AppGlobals.UserRights.GeneralDetails.EnableTagMultiBranch = True And AppGlobals.InventorySettings.EnableMultiBranch = True Then
            Rs = New ADODB.Recordset
            ' The LIKE filter is only a substring prefilter. With MCCode 5, a list of "15,25"
            ' still matches here, so IsListedCode below rejects it by exact comparison.
            SQLQuery = "select code, t13 from master1 where Code=" & AppGlobals.UserRights.GeneralDetails.TagMultiBranch & " and t13 like '%" & MCCode & "%' and Mastertype=24 "
            Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)
            If Rs.RecordCount > 0 AndAlso IsListedCode(Rs.Fields("t13").Value, MCCode) Then
                BranchLocationAllowed = True
            Else
                BranchLocationAllowed = False
            End If

        Else
            BranchLocationAllowed = True
        End If
    End Function

    ''' <summary>
    ''' Splits on commas and compares each trimmed entry as text, and a null column counts as not
    ''' listed. Example: " 5, 12" contains 12 but does not contain 1.
    ''' </summary>
    Private Function IsListedCode(ByVal codeList As Object, ByVal code As Integer) As Boolean
        If IsDBNull(codeList) Then Return False
        For Each item As String In CStr(codeList).Split(","c)
            If Trim(item) = CStr(code) Then Return True
        Next
        Return False
    End Function

    Public Function GetBranchLocation() As Long
        GetBranchLocation = 201
        Dim BrancLocList As String, Rs As ADODB.Recordset, SQLQuery As String

        If AppGlobals.UserRights.GeneralDetails.TagMultiBranch > 0 And AppGlobals.UserRights.GeneralDetails.EnableTagMultiBranch = True And AppGlobals.InventorySettings.EnableMultiBranch = True Then
            Rs = New ADODB.Recordset
            SQLQuery = "select T13 from master1 where Code=" & AppGlobals.UserRights.GeneralDetails.TagMultiBranch & " and Mastertype=24 "
            Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)
            BrancLocList = ""
            If Rs.RecordCount > 0 Then
                ' If several rows match, the last non-null T13 wins.
                Do While Rs.EOF = False
                    If IsDBNull(Rs.Fields("T13").Value) = False Then
                        BrancLocList = Rs.Fields("T13").Value
                    End If
                    Rs.MoveNext()
                Loop
            End If
            If Len(Trim(BrancLocList)) > 0 Then
                ' The list is placed directly inside IN (...), so it must be a comma-separated
                ' list of numeric codes.
                SQLQuery = "Select Code,name from master1 where code in (" & BrancLocList & ") order by name"
                Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)
                If Rs.RecordCount > 0 Then
                    ' Each row overwrites the result, so the method returns the code whose name
                    ' sorts last. For example, codes 12 named North and 5 named East give 12. With
                    ' no rows, the result stays 201.
                    Do While Rs.EOF = False
                        GetBranchLocation = Rs.Fields("Code").Value
                        Rs.MoveNext()
                    Loop
                End If
            End If
        End If


    End Function
#Region "FORM VCH SETTING & INVENTORY"
    Function getAdjustmentRefGrp(ByVal tempRefNo As String, ByVal tempPartyCode As Long, ByVal tempCurrCode As Long) As Long
        getAdjustmentRefGrp = 0
        Dim myRs, RS As New ADODB.Recordset, sSQL As String
        myRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A client-side cursor makes RecordCount reliable for the check below.
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Single quotes in the reference are doubled to fit the SQL literal. Only New Ref. rows
        ' for this party and currency are considered.
        sSQL = "select refgrp from masteropening where refno='" & Replace(tempRefNo, "'", "''") & "' and mastercode=" & tempPartyCode & " and method='New Ref.' and currcode=" & tempCurrCode & ""
        If RS.State = ADODB.ObjectStateEnum.adStateOpen Then
            RS.Close()
        End If
        RS.Open(sSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first matching row's refgrp is used, and with no match the result stays 0.
        If RS.RecordCount > 0 Then
            getAdjustmentRefGrp = RS.Fields("refgrp").Value
        End If
        RS.Close()
    End Function

#End Region

End Class
