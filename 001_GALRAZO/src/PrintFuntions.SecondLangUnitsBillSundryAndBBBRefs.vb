' Looks up text from the MasterSecondLang table for TRAN2 rows of a voucher (TRANTYPE 1 or 2). It
' also builds multi-row text blocks from the masteropening rows tied to one voucher line. Every
' function builds an SQL string by joining in its numeric arguments, runs it on the shared
' DatabaseHandles.Recordset2 over Connection2, and reads column 0. Because all of them reuse that
' one recordset, each call closes whatever the previous call left open, so a caller must take each
' result before making the next call. The lookups mostly return an empty string when no row or
' only a null is found; the masteropening functions return one {TEXT,...} block with one
' <NewRow>-terminated entry per row.
Imports ADODB
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns column T2 of the MasterSecondLang row whose Mastercode equals the V4 of the MASTER1
    ''' record named by MASTERCODE1 of the TRAN2 row (TRANTYPE 1) at the given voucher and serial
    ''' number, all resolved inside one query.
    ''' </summary>
    Function Item_Alt_Unit_Alias_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        ' The IN chain makes a missing link at any level produce no rows rather than an error,
        ' which ends in the empty result.
        SQLQuery = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        ' A negative serial number switches mode and skips TRAN2, treating TMPVCHCODE as a MASTER1
        ' code; for example TMPSRNO = -1 with TMPVCHCODE = 120 reads V4 of MASTER1 CODE 120
        ' directly.
        If TMPSRNO < 0 Then SQLQuery = "SELECT T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT V4 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        ' State 1 is the ADO open state; closing first is needed because Open raises an error on
        ' an already open recordset, and the previous call of any function here leaves it open.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Connection2 must already be open; every function in this class uses the same dynamic
        ' cursor with optimistic locking.
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the current, first row is read, so extra matches are ignored; a null T2 leaves
            ' the empty string.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Same chain as the function above but follows V1 and returns T3; a negative TMPSRNO again
    ''' treats TMPVCHCODE as a MASTER1 code.
    ''' </summary>
    Function Item_Main_Unit_Print_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then SQLQuery = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Same as above with V8 in place of V1, returning T3.
    ''' </summary>
    Function Item_Sub_Unit_Print_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT V8 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then SQLQuery = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT V8 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Follows V4, as the first function does, but returns T3 instead of T2.
    ''' </summary>
    Function Item_Alt_Unit_Print_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )) "
        If TMPSRNO < 0 Then SQLQuery = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT V4 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " )"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Gives one label for the whole voucher: T1 for the single v141 value shared by all its
    ''' TRANTYPE 1 rows, or the literal "Unit" when they differ; TMPSRNO plays no part in the query.
    ''' </summary>
    Function Unit_Total_As_Per_Vch_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        Dim A As String
        A = " "
        ' Grouping by v141 yields one row per distinct value, so the row count is the number of
        ' distinct v141 values on the voucher; the correlated subquery supplies that value's T1,
        ' or null if no MasterSecondLang row matches.
        SQLQuery = "select (select T1  FROM MasterSecondLang WHERE Mastercode = tran2.v141),v141 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by v141"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        ' Example: lines with v141 of 5, 5, 5 form one group and return T1 for 5; lines with 5, 5,
        ' 7 form two groups and return "Unit", as does a voucher with no TRANTYPE 1 lines at all.
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            ' If the single group's T1 is null, A keeps its initial single space instead of
            ' becoming empty.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then A = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            A = "Unit"
        End If
        Return A
    End Function

    ''' <summary>
    ''' Returns T1 keyed by the v141 of one TRAN2 line (TRANTYPE 1, given voucher and serial);
    ''' unlike Unit_Total_As_Per_Vch_AL it looks at one line only and gives an empty string when
    ''' nothing matches.
    ''' </summary>
    Function Unit_As_Per_Vch_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "select T1  FROM MasterSecondLang WHERE Mastercode in ( SELECT v141 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Same single-line lookup on v141, returning T3.
    ''' </summary>
    Function Unit_As_Per_Vch_PrintName_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "select T3  FROM MasterSecondLang WHERE Mastercode in ( SELECT v141 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Same single-line lookup on v141, returning T2.
    ''' </summary>
    Function Unit_As_Per_Vch_Alias_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "select T2  FROM MasterSecondLang WHERE Mastercode in ( SELECT v141 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Uses TRAN2 rows with TRANTYPE 2 and reads T1 keyed by MASTERCODE1 directly, with no MASTER1
    ''' step and no negative-serial branch.
    ''' </summary>
    Function BS_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "SELECT  T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' As above, returning T2.
    ''' </summary>
    Function BS_Alias_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "SELECT  T2  FROM MasterSecondLang WHERE Mastercode IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function
    ''' <summary>
    ''' As above, returning T3.
    ''' </summary>
    Function BS_Print_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        SQLQuery = "SELECT  T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim BillNo As String
        BillNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then EE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Lists the Method of every masteropening row for one voucher line. The five functions below
    ''' use the same WHERE and ORDER BY, so their blocks hold the same number of entries in the same
    ''' SrNo order and line up row for row when printed side by side.
    ''' </summary>
    Function BBB_Method_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        Dim BBB As String
        BBB = ""
        ' TMPSRNO is compared with ItemSrNo; SrNo only sets the order of the entries.
        SQLQuery = "select Method FROM masteropening WHERE VCHCODE=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " order by SrNo "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        BBB = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' A null still adds a bare <NewRow>, so the entry count keeps matching the row
                ' count; dropping it would shift later entries against the other columns.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then BBB = BBB & DatabaseHandles.Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then BBB = BBB & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Each row adds at least the <NewRow> marker, so this fails only when no rows matched, and
        ' then the empty string is returned rather than an empty block.
        If Len(Trim(BBB)) > 0 Then
            ' With rows A and B the result is {TEXT,A<NewRow>B<NewRow>,size,align}, where size and
            ' align are the class's CharSize and CharAlign at call time; the marker also follows
            ' the last entry.
            EE = "{TEXT," & BBB & "," & CharSize & "," & CharAlign & "}"
        End If
        Return EE
    End Function
    ''' <summary>
    ''' Same scan as BBB_Method_Continuous, reading Refno.
    ''' </summary>
    Function BBB_Ref_No_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        Dim BBB As String
        BBB = ""
        SQLQuery = "select Refno FROM masteropening WHERE VCHCODE=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " order by SrNo "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        BBB = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then BBB = BBB & DatabaseHandles.Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then BBB = BBB & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(BBB)) > 0 Then
            EE = "{TEXT," & BBB & "," & CharSize & "," & CharAlign & "}"
        End If
        Return EE
    End Function
    ''' <summary>
    ''' For each masteropening row of the voucher line, lists a date taken from the rows sharing its
    ''' refcode rather than the row's own Dated.
    ''' </summary>
    Function BBB_Ref_Date_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        Dim BBB As String
        BBB = ""
        ' The correlated subquery picks the latest Dated among rows with the same refcode whose
        ' Method is not 'Adj. Ref.'; when every such row is 'Adj. Ref.', it yields null and the
        ' entry is blank.
        SQLQuery = "select (select top 1 Dated FROM masteropening as m1 where m1.refcode=masteropening.refcode and Method<>'Adj. Ref.' order by dated desc ) as dd"
        SQLQuery = SQLQuery & " FROM masteropening WHERE VCHCODE=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " order by SrNo "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        BBB = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' Dates print as two-digit day, two-digit month and four-digit year joined by
                ' hyphens.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then BBB = BBB & Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy") & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then BBB = BBB & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(BBB)) > 0 Then
            EE = "{TEXT," & BBB & "," & CharSize & "," & CharAlign & "}"
        End If
        Return EE
    End Function

    ''' <summary>
    ''' Lists each row's Amount with a side marker: the sign picks Cr. or Dr. and the figure passed
    ''' for formatting is never negative.
    ''' </summary>
    Function BBB_Ref_Amount_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        Dim BBB As String
        BBB = ""
        SQLQuery = "select Amount FROM masteropening WHERE VCHCODE=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " order by SrNo "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        BBB = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ' Example: -1500 becomes FormatAmount(1500, 2) followed by Cr.; 1500 and 0
                    ' both take Dr. because the next test is >= 0, so exactly one of the two lines
                    ' fires for any non-null value.
                    If CDbl(DatabaseHandles.Recordset2.Fields(0).Value) < 0 Then BBB = BBB & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2) & "Cr.<NewRow>"
                    If CDbl(DatabaseHandles.Recordset2.Fields(0).Value) >= 0 Then BBB = BBB & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "Dr.<NewRow>"
                End If
                ' Sits outside the non-null block so that a null amount still holds its place in
                ' the list.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then BBB = BBB & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(BBB)) > 0 Then
            EE = "{TEXT," & BBB & "," & CharSize & "," & CharAlign & "}"
        End If
        Return EE
    End Function
    ''' <summary>
    ''' Same scan, reading OrginalBillAmt with two decimal places and no Cr./Dr. marker, so a
    ''' negative value reaches FormatAmount with its sign.
    ''' </summary>
    Function BBB_Ref_Original_Amount_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        Dim BBB As String
        BBB = ""
        SQLQuery = "select OrginalBillAmt FROM masteropening WHERE VCHCODE=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " order by SrNo "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        BBB = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then BBB = BBB & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then BBB = BBB & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(BBB)) > 0 Then
            EE = "{TEXT," & BBB & "," & CharSize & "," & CharAlign & "}"
        End If
        Return EE
    End Function
    ''' <summary>
    ''' Same scan, reading each row's own Dated, unlike BBB_Ref_Date_Continuous, which looks across
    ''' rows sharing a refcode.
    ''' </summary>
    Function BBB_Ref_Adjustment_Date_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim EE As String
        Dim Rsitem As Recordset
        Dim SQLQuery As String
        EE = ""
        Dim BBB As String
        BBB = ""
        SQLQuery = "select Dated FROM masteropening WHERE VCHCODE=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " order by SrNo "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        BBB = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' Uses the same dd-MM-yyyy layout as the reference date list, so the two columns
                ' print alike.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then BBB = BBB & Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy") & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then BBB = BBB & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        If Len(Trim(BBB)) > 0 Then
            EE = "{TEXT," & BBB & "," & CharSize & "," & CharAlign & "}"
        End If
        Return EE
    End Function

End Class
