' Looks up per-item values in the master1 table for printing. Ten functions return option fields
' 11 to 20 from columns T61 to T70, and two return the sale and purchase compound discounts from
' T6 and T7. Each function builds a select on master1 by code, reopens the shared
' DatabaseHandles.Recordset2 on DatabaseHandles.Connection2, and returns "" when no row matches or
' the column is null. The option-field functions also accept a code of zero; they then resolve the
' item code from the BulkUBCPrint row whose SrNo equals the optional second argument, and they
' pass the stored value through MasterOptFldCode2Name before returning it. Every function closes
' and reopens Recordset2 and leaves it open, so a caller must be done with any rows it was reading
' from Recordset2 before calling one of them.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns option field 11 of an item, read from column T61. Across the ten option-field
    ''' functions the column number is the field number plus 50, so field 11 maps to T61 and field
    ''' 20 maps to T70. Pass a non-zero master code to look the item up directly, or pass 0 and a
    ''' serial number to resolve the item through BulkUBCPrint first.
    ''' </summary>
    Function Item_Option_Field11_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        ' The result is the empty string whenever no master1 row matches or its T61 value is null,
        ' because the assignments below happen only inside those checks.
        Item_Option_Field11_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        ' A code of zero means the caller has no master code, so the item is found from the bulk
        ' print row numbered TMPSRNO instead.
        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            ' For example, with TMPMASTCODE = 0 and TMPSRNO = 7, this reads ItemCode from the
            ' BulkUBCPrint row with SrNo 7. If that row holds 1234, the next query selects T61 for
            ' code 1234.
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            ' The recordset returned by RunTmpSqlQueryReturn replaces the one created on the line
            ' above, and only the ItemCode of its current row is read.
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                ' A missing row or a null ItemCode leaves TMPOLDMASTCODE at 0. The master1 query
                ' then asks for code 0, and the function returns "" unless such a row exists.
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            TMPSTR = "select T61 from master1 where code= " & TMPOLDMASTCODE & ""
            ' State 1 is ADO's open state. Recordset2 is a shared handle that may still be open
            ' from an earlier lookup, and Open on an already-open recordset raises an error, so it
            ' is closed first.
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' Only the current row is read. Its raw T61 value is handed to
                    ' MasterOptFldCode2Name, and that function's result becomes the return value.
                    Item_Option_Field11_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' With a non-zero code, TMPSRNO is ignored and master1 is queried directly. For
            ' example, code 1234 gives "select T61 from master1 where code= 1234".
            TMPSTR = "select T61 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            ' Recordset2 stays open after the function returns, holding this single-column result
            ' until the next lookup closes it.
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field11_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs the same lookup as Item_Option_Field11_Master, but for option field 12, which is stored
    ''' in column T62 (12 + 50). The ten option-field functions repeat the same steps rather than
    ''' sharing code, so a change to resolution or null handling in one does not reach the others.
    ''' </summary>
    Function Item_Option_Field12_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field12_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        ' TMPSRNO defaults to 0, so a caller that passes a zero code and omits the serial number
        ' makes the next query look for the BulkUBCPrint row with SrNo 0.
        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                ' A null ItemCode is skipped rather than converted, which keeps TMPOLDMASTCODE at
                ' its initial 0.
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            TMPSTR = "select T62 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            ' Closing before opening keeps this call independent of whichever lookup last used
            ' Recordset2.
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' When T62 holds a value, the result is whatever MasterOptFldCode2Name returns
                    ' for it. Otherwise the "" set at the top is kept.
                    Item_Option_Field12_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' For a direct code such as 55, the T62 query runs against that code, and BulkUBCPrint
            ' is not consulted.
            TMPSTR = "select T62 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field12_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns option field 13 from column T63, using the same two-way resolution as fields 11 and
    ''' 12: a direct master code, or a code of 0 that is resolved through the BulkUBCPrint serial
    ''' number.
    ''' </summary>
    Function Item_Option_Field13_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field13_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        ' Only an exact zero takes the BulkUBCPrint route. Any other value, including a negative
        ' one, is used as the master1 code as given.
        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                ' A BulkUBCPrint row that exists but has a null ItemCode is treated the same as no
                ' row at all: the code stays 0.
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            TMPSTR = "select T63 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            ' An empty result from master1 leaves the default "" in place, so callers cannot tell
            ' a missing item from an item whose T63 is null.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field13_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Direct path for field 13: the caller's code goes straight into the T63 select.
            TMPSTR = "select T63 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field13_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns option field 14 from column T64. For example, calling it with (0, 3) first reads
    ''' ItemCode from BulkUBCPrint row 3, then reads T64 for that item.
    ''' </summary>
    Function Item_Option_Field14_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field14_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            ' TMPOLDMASTCODE is either the resolved ItemCode or 0, so this query always has a
            ' numeric code to filter on.
            TMPSTR = "select T64 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' The T64 value reaches the caller only after the MasterOptFldCode2Name call;
                    ' it is never returned raw.
                    Item_Option_Field14_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Direct path for field 14, which reads T64 for the caller's code.
            TMPSTR = "select T64 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field14_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns option field 15 from column T65 (15 + 50). The steps are the same as for the other
    ''' option fields.
    ''' </summary>
    Function Item_Option_Field15_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field15_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                ' Reading the ItemCode field by name means the BulkUBCPrint select must keep
                ' returning a column named ItemCode.
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            TMPSTR = "select T65 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            ' Both branches test RecordCount before touching Fields(0), which keeps them from
            ' reading a field on an empty result.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field15_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Direct path for field 15: master1 is queried by the given code for T65.
            TMPSTR = "select T65 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field15_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns option field 16 from column T66. It accepts either a master code or 0 plus a
    ''' BulkUBCPrint serial number.
    ''' </summary>
    Function Item_Option_Field16_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field16_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            ' The code resolved from BulkUBCPrint is used only for this one query and is not
            ' handed back to the caller.
            TMPSTR = "select T66 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field16_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Direct path for field 16, which reads T66 for the caller's code.
            TMPSTR = "select T66 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field16_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns option field 17 from column T67. The result is "" when the item or its value is
    ''' absent.
    ''' </summary>
    Function Item_Option_Field17_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field17_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            ' For example, if BulkUBCPrint row 12 has ItemCode 88, a call with (0, 12) ends up
            ' running this select for code 88.
            TMPSTR = "select T67 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field17_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Direct path for field 17, which reads T67 for the caller's code.
            TMPSTR = "select T67 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field17_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns option field 18 from column T68, resolved the same way as the other option fields.
    ''' </summary>
    Function Item_Option_Field18_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field18_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            ' Fields(0) below refers to T68, because it is the only column selected.
            TMPSTR = "select T68 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field18_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Direct path for field 18, which reads T68 for the caller's code.
            TMPSTR = "select T68 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field18_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns option field 19 from column T69, resolved the same way as the other option fields.
    ''' </summary>
    Function Item_Option_Field19_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field19_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            ' Only the column name in this select differs from the field 18 function.
            TMPSTR = "select T69 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field19_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Direct path for field 19, which reads T69 for the caller's code.
            TMPSTR = "select T69 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field19_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' This is the last of the option-field functions: field 20 reads column T70, the top of the
    ''' T61 to T70 range.
    ''' </summary>
    Function Item_Option_Field20_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field20_Master = ""
        Dim TMPSTR As String
        Dim TMPOLDMASTCODE As Long
        Dim STOCKMOVCONDITION As String
        Dim TMPRS As ADODB.Recordset
        Dim TMPQRY As String

        If TMPMASTCODE = 0 Then
            TMPOLDMASTCODE = 0
            TMPSTR = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            TMPRS = New ADODB.Recordset
            TMPRS = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TMPSTR, 1)
            If TMPRS.RecordCount > 0 Then
                If Not IsDBNull(TMPRS.Fields("ItemCode").Value) Then TMPOLDMASTCODE = TMPRS.Fields("ItemCode").Value
            End If
            ' After a zero-code resolution, this queries T70 for the item found in BulkUBCPrint.
            TMPSTR = "select T70 from master1 where code= " & TMPOLDMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STOCKMOVCONDITION = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field20_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Direct path for field 20, which reads T70 for the caller's code.
            TMPSTR = "select T70 from master1 where code= " & TMPMASTCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPQRY = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Item_Option_Field20_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the sale compound discount stored in column T6 for the given master code. Unlike the
    ''' option-field functions, it has no zero-code fallback, so a code of 0 simply queries master1
    ''' for code 0.
    ''' </summary>
    Function Item_Sale_Compound_Discount_Master(ByVal TMPMASTCODE As Long) As String
        Item_Sale_Compound_Discount_Master = ""
        Dim TMPSTR As String
        TMPSTR = "select T6 from master1 where code= " & TMPMASTCODE & ""
        ' Closing first lets Recordset2 be reopened even if another lookup in this class left it
        ' open.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim STOCKMOVCONDITION As String
        STOCKMOVCONDITION = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The stored value is returned as it is, without MasterOptFldCode2Name, and the
                ' assignment to the String result converts it to text. A null is skipped, so the
                ' result stays "".
                Item_Sale_Compound_Discount_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' The purchase counterpart of the sale compound discount lookup: the same steps, but reading
    ''' column T7, with the same "" result for a missing row or a null value.
    ''' </summary>
    Function Item_Purchase_Compound_Discount_Master(ByVal TMPMASTCODE As Long) As String
        Item_Purchase_Compound_Discount_Master = ""
        Dim TMPSTR As String
        TMPSTR = "select T7 from master1 where code= " & TMPMASTCODE & ""
        ' This reuses the shared Recordset2, so any open result from an earlier lookup is
        ' discarded here.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim STOCKMOVCONDITION As String
        STOCKMOVCONDITION = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' As with the sale discount, T7 is returned as stored text rather than being
                ' mapped through MasterOptFldCode2Name.
                Item_Purchase_Compound_Discount_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

End Class
