' Reads single columns from the master1 row of an item and returns them as strings for printing,
' giving "" when no row matches or the column is null. Two methods return a column as stored: T76
' and T5. Ten option-field methods read T51 through T60, with option field n mapping to column
' T(50+n), and pass the stored value through MasterOptFldCode2Name before returning it. The
' option-field methods also accept a code of 0 with a serial number; in that case they first look
' up the item code in the BulkUBCPrint table through QueryExecutor.RunTmpSqlQueryReturn and then
' read master1 with that code. Every master1 read goes through the shared Recordset2 on
' Connection2 and closes it first if it is open, so each call replaces the rows left by the
' previous one.
Imports GALRAZO
Imports System.Data.OleDb
Imports ADODB
Imports Microsoft.VisualBasic.DateAndTime
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns column T76 of the master1 row whose code equals TMPMASTCODE, unconverted; for
    ''' example, code 1250 builds "select T76 from master1 where code= 1250".
    ''' </summary>
    Public Function Item_Description10_Master(ByVal TMPMASTCODE As Long) As String
        ' Assigning the return value first means a missing row or a null column yields "" rather
        ' than Nothing.
        Item_Description10_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO As String
        TmpStr = "select T76 from master1 where code= " & TMPMASTCODE & ""

        ' State 1 is adStateOpen. Recordset2 is shared by every method here, and ADO refuses to
        ' open a recordset that is already open, so the previous call's result is closed first.
        If Recordset2.State = 1 Then Recordset2.Close()
        ' Opened with a dynamic cursor and optimistic locking on Connection2, although only the
        ' first column of the current row is read afterwards.
        Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TMPSRNO = ""

        ' The column is read only when the recordset reports rows; otherwise the initial "" is
        ' returned.
        If Recordset2.RecordCount > 0 Then
            ' A DBNull is skipped rather than assigned, so it cannot reach the String return; any
            ' other value is converted implicitly to its string form, so a stored numeric 42 comes
            ' back as "42".
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Description10_Master = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Same lookup as Item_Description10_Master but for column T5, again returned as stored with no
    ''' code-to-name translation.
    ''' </summary>
    Public Function Item_HSN_Code_Master(ByVal TMPMASTCODE As Long) As String
        Item_HSN_Code_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO As String
        TmpStr = "select T5 from master1 where code= " & TMPMASTCODE & ""

        ' Closing first lets this method run straight after another one here that left Recordset2
        ' open.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        TMPSRNO = ""

        If Recordset2.RecordCount > 0 Then
            ' Only the row the recordset is positioned on is read; if several master1 rows share
            ' the code, the others are ignored.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_HSN_Code_Master = Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Returns option field 1 (column T51) of an item. A nonzero TMPMASTCODE is used directly as
    ''' the master1 code; zero means the item is identified by TMPSRNO, a serial number in
    ''' BulkUBCPrint.
    ''' </summary>
    Public Function Item_Option_Field1_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        ' Default result when either lookup finds no row or the stored value is null.
        Item_Option_Field1_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        ' Only exactly zero takes the BulkUBCPrint path; every other value, negative ones
        ' included, goes straight to master1 in the Else branch.
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            ' Starts at 0 so that, when no BulkUBCPrint row matches, master1 is still queried with
            ' code 0 and the result is whatever that row holds, or "" if there is none.
            TmpITEMCODE = 0
            ' Example: TMPMASTCODE 0 and TMPSRNO 7 give "select ItemCode from BulkUBCPrint where
            ' SrNo=7"; if that row holds ItemCode 1250, the next query reads T51 where code= 1250.
            ' With TMPSRNO left at its default, the query looks for SrNo=0.
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            ' This query runs through QueryExecutor.RunTmpSqlQueryReturn with argument 1 and
            ' returns its own recordset, so it does not touch the shared Recordset2.
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    ' ItemCode is converted implicitly to Long; a null ItemCode leaves TmpITEMCODE
                    ' at 0.
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            ' The two branches differ only in where the code comes from; the master1 query and the
            ' handling that follows are the same.
            TmpStr = "select T51 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                ' The raw T51 value goes to MasterOptFldCode2Name, and whatever string it returns
                ' becomes the result; a null T51 skips that call and leaves "".
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field1_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            ' Direct path: TMPMASTCODE is the master1 code and TMPSRNO is not used.
            TmpStr = "select T51 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field1_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Identical to Item_Option_Field1_Master except that it reads column T52, following the
    ''' T(50+n) mapping for option field 2.
    ''' </summary>
    Public Function Item_Option_Field2_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field2_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            ' Resolved-code path for T52; ItemCode 1250 from BulkUBCPrint gives "select T52 from
            ' master1 where code= 1250".
            TmpStr = "select T52 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field2_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            ' Direct path for T52, taken whenever TMPMASTCODE is nonzero.
            TmpStr = "select T52 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field2_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Option field 3, column T53, with the same two-path lookup and name translation as the other
    ''' option fields.
    ''' </summary>
    Public Function Item_Option_Field3_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field3_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            ' If the BulkUBCPrint row for the serial is absent, this reads T53 from the master1
            ' row with code 0.
            TmpStr = "select T53 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field3_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            TmpStr = "select T53 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field3_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Option field 4, column T54. Calling several option-field methods for one item runs one
    ''' master1 query each, plus one BulkUBCPrint query each when the code is 0, because no resolved
    ''' code is kept between calls.
    ''' </summary>
    Public Function Item_Option_Field4_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field4_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            ' Resolved-code path for T54; the Long TmpITEMCODE is concatenated as plain digits, so
            ' 1250 becomes "code= 1250".
            TmpStr = "select T54 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field4_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            TmpStr = "select T54 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                ' Translated through MasterOptFldCode2Name, unlike the T5 and T76 readers, which
                ' return stored values unchanged.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field4_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Option field 5, column T55; a nonzero code bypasses BulkUBCPrint entirely.
    ''' </summary>
    Public Function Item_Option_Field5_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field5_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            ' Resolved-code path for T55; Recordset2 is closed and reopened here even if the
            ' previous call read the same item.
            TmpStr = "select T55 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field5_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            TmpStr = "select T55 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field5_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Option field 6, column T56, following the same sequence: resolve the code if it is 0, read
    ''' one column, then translate it if it is not null.
    ''' </summary>
    Public Function Item_Option_Field6_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field6_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            TmpStr = "select T56 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                ' A null T56 leaves the result at "" without calling MasterOptFldCode2Name.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field6_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            TmpStr = "select T56 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field6_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Option field 7, column T57; TMPSRNO matters only when TMPMASTCODE is 0.
    ''' </summary>
    Public Function Item_Option_Field7_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field7_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            ' Resolved-code path for T57; with TMPSRNO 7 mapping to ItemCode 1250, this reads T57
            ' of master1 code 1250.
            TmpStr = "select T57 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field7_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            TmpStr = "select T57 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field7_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Option field 8, column T58; the returned string reflects only the first matching master1
    ''' row.
    ''' </summary>
    Public Function Item_Option_Field8_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field8_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            ' Resolved-code path for T58, reusing the shared Recordset2 that the previous master1
            ' read left open.
            TmpStr = "select T58 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field8_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            TmpStr = "select T58 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field8_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Option field 9, column T59, with the same zero-code fallback through BulkUBCPrint.
    ''' </summary>
    Public Function Item_Option_Field9_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field9_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            TmpStr = "select T59 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field9_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            ' Direct path for T59 with TMPMASTCODE as the master1 code.
            TmpStr = "select T59 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field9_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Option field 10, column T60, the last of the T51 to T60 range these option-field methods
    ''' cover.
    ''' </summary>
    Public Function Item_Option_Field10_Master(ByVal TMPMASTCODE As Long, Optional ByVal TMPSRNO As Long = 0) As String
        Item_Option_Field10_Master = ""
        Dim TmpStr As String
        Dim TMPSRNO1 As String
        Dim Rs As Recordset
        If TMPMASTCODE = 0 Then
            Dim TmpITEMCODE As Long
            TmpITEMCODE = 0
            ' Serial lookup for field 10; the serial is concatenated as digits, so TMPSRNO 7 gives
            ' "SrNo=7".
            TmpStr = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Rs = New Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields("ItemCode").Value) Then
                    TmpITEMCODE = Rs.Fields("ItemCode").Value
                End If
            End If

            ' Resolved-code path for T60; falls back to code 0 when the serial lookup found
            ' nothing.
            TmpStr = "select T60 from master1 where code= " & TmpITEMCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field10_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        Else
            ' Direct path for T60; after this, Recordset2 stays open on this query until the next
            ' method here closes it.
            TmpStr = "select T60 from master1 where code= " & TMPMASTCODE & ""
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPSRNO1 = ""
            If Recordset2.RecordCount > 0 Then
                ' The result is "" when no row is reported or T60 is null; otherwise it is the
                ' translated name.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Option_Field10_Master = MasterOptFldCode2Name(Recordset2.Fields(0).Value)
            End If
        End If
    End Function
End Class
