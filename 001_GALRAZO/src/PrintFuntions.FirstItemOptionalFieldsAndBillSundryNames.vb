Imports ADODB

Partial Public Class PrintFuntions


    ''' <summary>
    ''' Resolves the item on TRAN2 row TRANTYPE 1, SRNO 4 of the voucher to its master, then that
    ''' master's PARENTGRP to another MASTER1 row, and returns that row's ALIAS. Example: if the row
    ''' points to master 50, and master 50 has PARENTGRP 7, the ALIAS of master 7 is returned.
    ''' </summary>
    Public Function Item_Group_Alias_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String

        ' The empty default stands when the voucher has no fourth item row, when the parent group
        ' code matches no master, or when ALIAS is NULL.
        Item_Group_Alias_Fourth = ""
        ' The Long voucher code is joined in as plain digits, so 1001 gives "VCHCODE=1001". The
        ' nested IN clauses let several matching rows through, and only the first one the query
        ' returns is read below.
        TMPSTR = "SELECT ALIAS FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE=" & TMPVCHCODE & ")) "
        ' The recordset is shared with every other lookup in this class, and ADO will not open a
        ' recordset that is already open, so it is closed first.
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        ' The recordset stays open after the method returns and is only closed by the next lookup
        ' that reuses it.
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        ' Only the first field of the current record is read. Right after Open, that is the first
        ' row the query returns.
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The value is converted to String when it is assigned to the function result.
                Item_Group_Alias_Fourth = CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Works the same way as Item_Group_Alias_Fourth but for the row with SRNO 5. For example, a
    ''' voucher with only four item rows returns an empty string here.
    ''' </summary>
    Public Function Item_Group_Alias_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPSTR, TMPGRP As String

        Item_Group_Alias_Fifth = ""
        ' The subquery differs from the fourth-row version only in SRNO=5. A change to the group
        ' lookup has to be made in both queries.
        TMPSTR = "SELECT ALIAS FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        ' No matching row leaves the empty default set at the start of the method.
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Item_Group_Alias_Fifth = CacheRecordset.Fields(0).Value
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns optional field 1 of the item on row SRNO 1 of the voucher. Field N reads column
    ''' T(50+N) of that item's MASTER1 row, so field 1 reads T51 and field 20 reads T70. The raw
    ''' value is passed through MasterOptFldCode2Name before it is returned.
    ''' </summary>
    Public Function Optional_Field1_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field1_Of_First_Item = ""
        ' The item's master code comes from TRAN2 with TRANTYPE 1 and SRNO 1, so only the first
        ' item line of the voucher is consulted.
        TMPSTR = "SELECT T51 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            ' A NULL column is never handed to MasterOptFldCode2Name. The result then stays the
            ' empty string.
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The stored value goes through MasterOptFldCode2Name, so the printed text is that
                ' function's result and not the raw column content.
                Optional_Field1_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 2 of the first item, read from column T52 (50 + 2) and passed through
    ''' MasterOptFldCode2Name.
    ''' </summary>
    Public Function Optional_Field2_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field2_Of_First_Item = ""
        TMPSTR = "SELECT T52 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        ' This reopen discards whatever an earlier call left in CacheRecordset.
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field2_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 3 of the first item, read from T53. Apart from the column and the result
    ''' name, the body matches field 1.
    ''' </summary>
    Public Function Optional_Field3_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field3_Of_First_Item = ""
        TMPSTR = "SELECT T53 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field3_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 4 of the first item, taken from column T54.
    ''' </summary>
    Public Function Optional_Field4_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field4_Of_First_Item = ""
        TMPSTR = "SELECT T54 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field4_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 5 of the first item, taken from column T55.
    ''' </summary>
    Public Function Optional_Field5_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field5_Of_First_Item = ""
        TMPSTR = "SELECT T55 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field5_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 6 of the first item, taken from column T56.
    ''' </summary>
    Public Function Optional_Field6_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field6_Of_First_Item = ""
        TMPSTR = "SELECT T56 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field6_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 7 of the first item. 50 + 7 gives column T57.
    ''' </summary>
    Public Function Optional_Field7_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field7_Of_First_Item = ""
        TMPSTR = "SELECT T57 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field7_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 8 of the first item, taken from column T58.
    ''' </summary>
    Public Function Optional_Field8_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field8_Of_First_Item = ""
        TMPSTR = "SELECT T58 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field8_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 9 of the first item, taken from column T59.
    ''' </summary>
    Public Function Optional_Field9_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field9_Of_First_Item = ""
        TMPSTR = "SELECT T59 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field9_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 10 of the first item. The column number continues the offset of 50, so it
    ''' reads T60.
    ''' </summary>
    Public Function Optional_Field10_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field10_Of_First_Item = ""
        TMPSTR = "SELECT T60 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field10_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 11 of the first item, read from T61 (50 + 11).
    ''' </summary>
    Public Function Optional_Field11_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String

        Optional_Field11_Of_First_Item = ""
        TMPSTR = "SELECT T61 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field11_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Optional field 12 of the first item, taken from column T62.
    ''' </summary>
    Public Function Optional_Field12_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field12_Of_First_Item = ""
        TMPSTR = "SELECT T62 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field12_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 13 of the first item, taken from column T63.
    ''' </summary>
    Public Function Optional_Field13_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field13_Of_First_Item = ""
        TMPSTR = "SELECT T63 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field13_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 14 of the first item, taken from column T64.
    ''' </summary>
    Public Function Optional_Field14_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field14_Of_First_Item = ""
        TMPSTR = "SELECT T64 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field14_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 15 of the first item, taken from column T65.
    ''' </summary>
    Public Function Optional_Field15_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field15_Of_First_Item = ""
        TMPSTR = "SELECT T65 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field15_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 16 of the first item, taken from column T66.
    ''' </summary>
    Public Function Optional_Field16_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field16_Of_First_Item = ""
        TMPSTR = "SELECT T66 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field16_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 17 of the first item, taken from column T67.
    ''' </summary>
    Public Function Optional_Field17_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field17_Of_First_Item = ""
        TMPSTR = "SELECT T67 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field17_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 18 of the first item, taken from column T68.
    ''' </summary>
    Public Function Optional_Field18_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field18_Of_First_Item = ""
        TMPSTR = "SELECT T68 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field18_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 19 of the first item, taken from column T69.
    ''' </summary>
    Public Function Optional_Field19_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field19_Of_First_Item = ""
        TMPSTR = "SELECT T69 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field19_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Optional field 20 of the first item. This is the last column of the range, T70 (50 + 20).
    ''' </summary>
    Public Function Optional_Field20_Of_First_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Optional_Field20_Of_First_Item = ""
        TMPSTR = "SELECT T70 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        ' As in the other field lookups, no matching item row and a NULL column both end in an
        ' empty string.
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Optional_Field20_Of_First_Item = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns column t1 of the master that the TRANTYPE 2 row at the caller's serial number points
    ''' to. Unlike the lookups above, the row is chosen by TMPSRNO, so one method serves any
    ''' position.
    ''' </summary>
    Public Function BS_SubTotal_Heading(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPNAME As String

        BS_SubTotal_Heading = ""

        ' Both arguments are joined into the query. For example, voucher 1001 and serial number 3
        ' give "SRNO=3 AND VCHCODE=1001".
        TMPSTR = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPNAME = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                BS_SubTotal_Heading = CacheRecordset.Fields(0).Value
            Else
                BS_SubTotal_Heading = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the NAME of the master that the TRANTYPE 2 row at serial number TMPSRNO points to.
    ''' Bill_Sundry1_Name to Bill_Sundry3_Name give the same result as this method called with 1, 2
    ''' and 3.
    ''' </summary>
    Public Function BS_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPNAME As String

        BS_Name = ""

        ' This is the same row selection as BS_SubTotal_Heading, but it reads NAME instead of t1.
        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPNAME = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                BS_Name = CacheRecordset.Fields(0).Value
            Else
                BS_Name = ""
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the NAME of the master on the voucher's TRANTYPE 2 row with SRNO 1. The position is
    ''' fixed in the query, so the result equals BS_Name(TMPVCHCODE, 1).
    ''' </summary>
    Public Function Bill_Sundry1_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Bill_Sundry1_Name = ""
        ' Here SRNO is the literal 1, not a value taken from the arguments.
        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Bill_Sundry1_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry1_Name = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup as Bill_Sundry1_Name for the TRANTYPE 2 row with SRNO 2, equal to
    ''' BS_Name(TMPVCHCODE, 2).
    ''' </summary>
    Public Function Bill_Sundry2_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Bill_Sundry2_Name = ""
        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=2 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        ' A voucher with fewer than two such rows returns an empty string.
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Bill_Sundry2_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry2_Name = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup for the TRANTYPE 2 row with SRNO 3, equal to BS_Name(TMPVCHCODE, 3).
    ''' </summary>
    Public Function Bill_Sundry3_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR, TMPGRP As String
        Bill_Sundry3_Name = ""
        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=3 AND VCHCODE=" & TMPVCHCODE & ") "
        ' Like every lookup here, this call closes the recordset that the previous method left
        ' open before reusing it.
        If CacheRecordset.State = ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(TMPSTR, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPGRP = ""
        If CacheRecordset.RecordCount > 0 Then
            ' If several masters match, only the first returned row's NAME is used.
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Bill_Sundry3_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry3_Name = ""
            End If
        End If
    End Function


End Class
