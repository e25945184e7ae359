' Builds printable strings for a voucher or a party by running one SQL lookup per call and turning
' a single field or a grouped result into text. Every function closes the shared
' DatabaseHandles.CacheRecordset if it is open, reopens it on DatabaseHandles.CacheConnection with
' its own query and reads from it. Each call therefore throws away the rows left by the previous
' call, so a caller must take the returned string before calling another of these functions. The
' PR_Party functions key on a MASTER1 code, while Reverse_Charges and the Voucher_Terms functions
' key on a voucher code. Item_Stock_BIN_Wise_Sub_Unit first turns a voucher line into an item code
' and then totals that item's quantity per bin. A missing row or a NULL column gives an empty
' string, except in Reverse_Charges, which falls back to "N".
Partial Public Class PrintFuntions


#Region "Item_Stock_BIN_Wise_Sub_Unit"
    ''' <summary>
    ''' Returns one {TEXT,...} print command that lists the net quantity for each item and bin pair
    ''' of the item on the given voucher line, one pair per &lt;NewRow&gt;-ended row. It returns an
    ''' empty string when the totals query finds no rows.
    ''' </summary>
    Function Item_Stock_BIN_Wise_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Stock_BIN_Wise_Sub_Unit = ""
        Dim TmpMasterCode As Long
        Dim TMPSQLREC As ADODB.Recordset
        Dim TMPSQLQuery As String


        ' Finds the item code of the voucher line: the TRAN2 row with this voucher code and serial
        ' number whose TRANTYPE is 1 or 5. Only the first returned row is read.
        TMPSQLQuery = "SELECT Mastercode1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " + CStr(TMPSRNO) + " AND VCHCODE= " + CStr(TMPVCHCODE) + ""
        TMPSQLREC = New ADODB.Recordset()
        TMPSQLREC = AppGlobals.QueryExecutor.RunSqlQueryReturn(TMPSQLQuery, 1)


        ' Stays 0 when no line matches or its Mastercode1 is NULL. The totals query below still
        ' runs, for master code 0, instead of the function returning early.
        TmpMasterCode = 0

        If TMPSQLREC.RecordCount > 0 Then
            If Not IsDBNull(TMPSQLREC.Fields("Mastercode1").Value) Then TmpMasterCode = CLng(TMPSQLREC.Fields("Mastercode1").Value)
        End If

        ' Sums v3 for each (mastercode1, mastercode2) pair of the item's masterbinitem rows. A
        ' scalar subquery turns each code into its MASTER1 name, giving MCName and BinName, and a
        ' code with no MASTER1 row yields a NULL name.
        TMPSQLQuery = " select * from ( select sum(v3) as qty"
        TMPSQLQuery = TMPSQLQuery + ",mastercode1,(select name from master1 where code =masterbinitem.mastercode1) as MCName"

        TMPSQLQuery = TMPSQLQuery + ",mastercode2,(select name from master1 where code =masterbinitem.mastercode2) as BinName"


        ' Only rows whose vchtype is in this list count toward the totals; a row of any other
        ' vchtype is left out of every sum.
        TMPSQLQuery = TMPSQLQuery + " from masterbinitem where " & _
        "  mastercode=" & TmpMasterCode & "  and vchtype in (2,10,9,3,11,4,8,5,6,7,40,41,35,0) "


        ' Rows are also dropped when their voucher is in TRAN1 with vchtype 2 or 9 and AdjRecType
        ' 25 or 8, or when that voucher's series code is in the listed set. Either condition alone
        ' is enough to exclude the row.
        TMPSQLQuery = TMPSQLQuery + " and vchcode not in (select vchcode from tran1 where " & _
        " (vchtype  in (2,9) and AdjRecType in (25,8)) " & _
        " or  seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"


        ' The grouping sits inside the derived table v so that the outer query can sort on the
        ' aliased names. Rows therefore come back ordered by MCName and then by BinName.
        TMPSQLQuery = TMPSQLQuery + " group by mastercode1,mastercode2 ) as v order by MCName,BinName"

        ' CacheRecordset is shared by every function here. It is closed if an earlier call left it
        ' open (State 1) before this query reopens it.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        Dim StrAgeing As String
        StrAgeing = ""
        DatabaseHandles.CacheRecordset.Open(TMPSQLQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Each row adds "name : bin : qty" followed by <NewRow>. A NULL name or bin leaves its
        ' slot empty but keeps the " : " separator, and a NULL total prints as KPSubQtyFormat(0).
        ' For example, the row (Shirt, NULL, 3) adds "Shirt :  : " & KPSubQtyFormat(3) &
        ' "<NewRow>".
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then
                    StrAgeing = StrAgeing & DatabaseHandles.CacheRecordset.Fields("MCName").Value & " : "
                End If

                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("MCName").Value) Then
                    StrAgeing = StrAgeing & " : "
                End If


                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then
                    StrAgeing = StrAgeing & DatabaseHandles.CacheRecordset.Fields("BinName").Value & " : "
                End If

                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("BinName").Value) Then
                    StrAgeing = StrAgeing & " : "
                End If

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then
                    StrAgeing = StrAgeing & KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields("qty").Value))
                End If

                If IsDBNull(DatabaseHandles.CacheRecordset.Fields("qty").Value) Then
                    StrAgeing = StrAgeing & KPSubQtyFormat(0)
                End If

                StrAgeing = StrAgeing & "<NewRow>"


                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Every row read ends with <NewRow>, so any row at all makes this test true. The rows are
        ' wrapped as {TEXT,rows,CharSize,CharAlign} using the class's current CharSize and
        ' CharAlign. With no rows, the branch is skipped and the empty string set at the start is
        ' returned.
        If Len(Trim(StrAgeing)) > 0 Then
            Item_Stock_BIN_Wise_Sub_Unit = "{TEXT," + StrAgeing & "," + CStr(CharSize) + "," + CharAlign + "}"
            Exit Function
        End If

    End Function
#End Region




    ''' <summary>
    ''' Returns "Y" when the V4 column of the MASTER1 row whose code is stored in the voucher's
    ''' TRAN1 V3 column equals 5, and returns "N" otherwise.
    ''' </summary>
    Function Reverse_Charges(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' "N" is kept as the result when the voucher has no TRAN1 row, when the referenced MASTER1
        ' row is missing, or when its V4 is NULL.
        Reverse_Charges = "N"
        Dim SQuery As String
        ' The IN subquery can match several MASTER1 rows if several TRAN1 rows share the voucher
        ' code. Only the first returned row is tested below.
        SQuery = "SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT V3 FROM TRAN1 WHERE " & _
            " VCHCODE=" & CStr(TMPVCHCODE) & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Any other non-NULL value, for example 4 or 0, sets the result to "N".
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 5 Then
                    Reverse_Charges = "Y"
                Else
                    Reverse_Charges = "N"
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns MASTER1.Name for the given code, or an empty string when no row matches or the name
    ''' is NULL. The PR_Party functions that follow use the same close, reopen and read-first-field
    ''' steps, each with a different column.
    ''' </summary>
    Function PR_Party_Name(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Name = ""
        Dim SQuery As String
        SQuery = "SELECT Name FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Name = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Only the first field of the first row is read. If several MASTER1 rows had the same
            ' CODE, the others would be ignored.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Name = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup as PR_Party_Name, but it reads PrintName, so the two results can differ for the
    ''' same party code.
    ''' </summary>
    Function PR_Party_Print_Name(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Print_Name = ""
        Dim SQuery As String
        SQuery = "SELECT PrintName FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Print_Name = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Print_Name = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the Alias column of the same MASTER1 row and returns an empty string when it is NULL.
    ''' </summary>
    Function PR_Party_Alias(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Alias = ""
        Dim SQuery As String
        SQuery = "SELECT Alias FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Alias = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Alias = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns the party's ParentGrp code into a name through a correlated subquery on a second
    ''' MASTER1 alias, m1. If ParentGrp points to no row, the subquery yields NULL and the result is
    ''' an empty string.
    ''' </summary>
    Function PR_Party_Group(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Group = ""
        Dim SQuery As String
        ' The subquery column has no alias, which is why it is read by position as Fields(0)
        ' rather than by name.
        SQuery = "SELECT (select m1.name from master1 as m1 where m1.code = MASTER1.ParentGrp)  FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Group = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Group = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    Function PR_Party_Address_Line_1(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Address_Line_1 = ""
        Dim SQuery As String
        SQuery = "SELECT T2 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Address_Line_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Address_Line_1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Second address line, read from T3 of the same party row.
    ''' </summary>
    Function PR_Party_Address_Line_2(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Address_Line_2 = ""
        Dim SQuery As String
        SQuery = "SELECT T3 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Address_Line_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Address_Line_2 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Third address line, read from T4 of the same party row.
    ''' </summary>
    Function PR_Party_Address_Line_3(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Address_Line_3 = ""
        Dim SQuery As String
        SQuery = "SELECT T4 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Address_Line_3 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Address_Line_3 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Fourth address line, read from T5 of the same party row.
    ''' </summary>
    Function PR_Party_Address_Line_4(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Address_Line_4 = ""
        Dim SQuery As String
        SQuery = "SELECT T5 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Address_Line_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Address_Line_4 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' The contact name comes from T6, the column right after the last address line.
    ''' </summary>
    Function PR_Party_Contact_Name(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Contact_Name = ""
        Dim SQuery As String
        SQuery = "SELECT T6 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Contact_Name = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Contact_Name = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T14, not the next T column after the contact name's T6. Each function names its own
    ''' column, so moving data to another column means changing the matching function here.
    ''' </summary>
    Function PR_Party_Contact_Number(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Contact_Number = ""
        Dim SQuery As String
        SQuery = "SELECT T14 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Contact_Number = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Contact_Number = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T18 of the party row, which is separate from the T14 column that
    ''' PR_Party_Contact_Number returns.
    ''' </summary>
    Function PR_Party_WhatsApp_Number(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_WhatsApp_Number = ""
        Dim SQuery As String
        SQuery = "SELECT T18 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_WhatsApp_Number = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_WhatsApp_Number = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T8 of the party row; a NULL or missing row gives an empty string.
    ''' </summary>
    Function PR_Party_Email_Id(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Email_Id = ""
        Dim SQuery As String
        SQuery = "SELECT T8 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Email_Id = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Email_Id = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' State, City and Country turn the codes held in v19, v18 and v20 into MASTER1 names, the same
    ''' way PR_Party_Group resolves ParentGrp.
    ''' </summary>
    Function PR_Party_State(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_State = ""
        Dim SQuery As String
        SQuery = "SELECT (select m1.name from master1 as m1 where m1.code = MASTER1.v19) FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_State = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_State = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' The city code is held in v18; a code that names no MASTER1 row gives an empty string.
    ''' </summary>
    Function PR_Party_City(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_City = ""
        Dim SQuery As String
        SQuery = "SELECT (select m1.name from master1 as m1 where m1.code = MASTER1.v18) FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_City = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_City = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' The country code is held in v20 and is resolved like the state and city codes.
    ''' </summary>
    Function PR_Party_Country(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Country = ""
        Dim SQuery As String
        SQuery = "SELECT (select m1.name from master1 as m1 where m1.code = MASTER1.v20) FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Country = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Country = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T10 of the party row and returns the text unchanged.
    ''' </summary>
    Function PR_Party_GSTIN_No(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_GSTIN_No = ""
        Dim SQuery As String
        SQuery = "SELECT T10 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_GSTIN_No = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_GSTIN_No = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T12 of the party row and returns the text unchanged.
    ''' </summary>
    Function PR_Party_PAN_No(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_PAN_No = ""
        Dim SQuery As String
        SQuery = "SELECT T12 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_PAN_No = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_PAN_No = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T7, which sits between the contact name (T6) and the email (T8) columns.
    ''' </summary>
    Function PR_Party_TIN_TRN_No(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_TIN_TRN_No = ""
        Dim SQuery As String
        SQuery = "SELECT T7 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_TIN_TRN_No = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_TIN_TRN_No = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' V24 is assigned straight to the String result, so a numeric value comes back in its default
    ''' string form with no number formatting; for example, 50000 is returned as "50000".
    ''' </summary>
    Function PR_Party_Credit_Limit(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Credit_Limit = ""
        Dim SQuery As String
        SQuery = "SELECT V24 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Credit_Limit = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Credit_Limit = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads V4 of the party's own MASTER1 row. This is the same column that Reverse_Charges
    ''' compares with 5, but here the raw value is returned as text.
    ''' </summary>
    Function PR_Party_Credit_Days(ByVal TMPMasterCode As Long, ByVal TMPSRNO As Long) As String
        PR_Party_Credit_Days = ""
        Dim SQuery As String
        SQuery = "SELECT V4 FROM MASTER1 WHERE CODE = " + CStr(TMPMasterCode) + " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PR_Party_Credit_Days = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                PR_Party_Credit_Days = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the NotesTerms text stored under srno 10 for the voucher, or an empty string when
    ''' there is none.
    ''' </summary>
    Function Voucher_Terms_10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQuery, TmpStrPo As String
        Dim i As Integer

        Voucher_Terms_10 = ""

        ' TmpStrPo holds the SQL text and SQuery holds the result text.
        TmpStrPo = "select  NotesTerms "
        ' The voucher code is joined with & here and with CStr in Voucher_Terms_1 to 3. Both give
        ' the same SQL text for a Long value.
        TmpStrPo = TmpStrPo + " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=10 order by srno "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TmpStrPo, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        SQuery = ""
        i = 1

        ' Each row's non-NULL NotesTerms overwrites SQuery, so when more than one row has srno 10,
        ' the last one read wins. Because all such rows share the same srno, the ORDER BY does not
        ' decide which row comes last. A NULL row leaves the earlier value in place.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    SQuery = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If

                i = i + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Text that is empty or only spaces returns an empty string. Otherwise the untrimmed text
        ' is returned, so leading and trailing spaces are kept.
        If Len(Trim(SQuery)) > 0 Then
            Voucher_Terms_10 = SQuery
        End If

    End Function

    ''' <summary>
    ''' Same steps as Voucher_Terms_10, but for srno 1. Voucher_Terms_2 and Voucher_Terms_3 repeat
    ''' them for srno 2 and 3.
    ''' </summary>
    Function Voucher_Terms_1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SQuery, TmpStrPo As String
        Dim i As Integer

        Voucher_Terms_1 = ""

        TmpStrPo = "select  NotesTerms "
        TmpStrPo = TmpStrPo + " from vchnotesterms where vchcode=" + CStr(TMPVCHCODE) + " and srno= 1 order by srno "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TmpStrPo, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        SQuery = ""
        i = 1

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' As in Voucher_Terms_10, the last non-NULL NotesTerms read is the one kept.
            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    SQuery = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If

                i = i + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Whitespace-only text is treated as no term and returns an empty string.
        If Len(Trim(SQuery)) > 0 Then
            Voucher_Terms_1 = SQuery
        End If
    End Function

    ''' <summary>
    ''' Returns the srno 2 term text of the voucher, or an empty string.
    ''' </summary>
    Function Voucher_Terms_2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SQuery, TmpStrPo As String
        Dim i As Integer

        Voucher_Terms_2 = ""

        TmpStrPo = "select  NotesTerms "
        TmpStrPo = TmpStrPo + " from vchnotesterms where vchcode=" + CStr(TMPVCHCODE) + " and srno= 2 order by srno "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TmpStrPo, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        SQuery = ""
        i = 1

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Later rows with srno 2 overwrite earlier ones, and NULL rows are skipped.
            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    SQuery = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If

                i = i + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(SQuery)) > 0 Then
            Voucher_Terms_2 = SQuery
        End If
    End Function

    ''' <summary>
    ''' Returns the srno 3 term text of the voucher, or an empty string.
    ''' </summary>
    Function Voucher_Terms_3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SQuery, TmpStrPo As String
        Dim i As Integer

        Voucher_Terms_3 = ""

        TmpStrPo = "select  NotesTerms "
        TmpStrPo = TmpStrPo + " from vchnotesterms where vchcode=" + CStr(TMPVCHCODE) + " and srno= 3 order by srno "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TmpStrPo, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        SQuery = ""
        i = 1

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Later rows with srno 3 overwrite earlier ones, and NULL rows are skipped.
            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    SQuery = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If

                i = i + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' The stored text is returned untrimmed once it has at least one non-space character.
        If Len(Trim(SQuery)) > 0 Then
            Voucher_Terms_3 = SQuery
        End If
    End Function

End Class
