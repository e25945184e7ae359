' Supplies the text fields printed on a voucher. Each public function takes a voucher code and a
' serial number and returns a string, mostly read from TRAN1, TRAN2 or checklist through
' DatabaseHandles.Connection2, or from COMPANYINFO through DatabaseHandles.CompanyConnection.
' Every function that reads the database shares the one DatabaseHandles.Recordset2: it closes it
' if open, opens its own query and leaves it open on return, so these calls must run one at a time
' and a caller must not hold rows from Recordset2 across any of them. The unit-total functions get
' their SQL from BuildGroupQuery, which also reads the GrpPrinting, BasisGrp and BasisValue state
' to decide which voucher lines count. The tax summary headers query nothing and return layout
' markup chosen by the serial number.
Imports ADODB
Partial Public Class PrintFuntions

#Region "Common_Printing_Items_NotTypeSpecific"

    ''' <summary>
    ''' Returns USERNAME from TRAN1 for the voucher, or a single space when there is no row or the
    ''' value is null; unlike the other TRAN1 lookups here it opens a keyset cursor.
    ''' </summary>
    Public Function User_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = "SELECT [USERNAME] FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""
        User_Name = " "
        ' State 1 is adStateOpen; because Recordset2 is shared by every lookup in this class, it
        ' has to be closed before Open can reuse it for a new query.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' Only the first row is read, so a voucher with several TRAN1 rows prints whichever row
        ' the provider returns first.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                User_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a time string in two stages: first the checklist entry with method=1 and type=2, then
    ''' TRAN1's [Creation Time] when the first stage gives nothing printable.
    ''' </summary>
    Public Function Voucher_Creation_Time(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim strto As String
        Dim TMPSTR, ExtractString As String
        Voucher_Creation_Time = ""
        'TM00191 TO GET ENTRY DATE AND TIME FROM CHECKLIST
        TMPSTR = "SELECT entrydate AS ExtractString from checklist where method=1 and type=2 and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The checklist filter may match more than one row; only the first row's entrydate is
        ' used.
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Mid takes up to 11 characters starting at position 12 of the trimmed entrydate
                ' text, skipping the first 11 characters; a value of 11 or fewer characters yields
                ' an empty string, which sends control to the fallback below.
                Voucher_Creation_Time = Mid(Trim(DatabaseHandles.Recordset2.Fields(0).Value), 12, 11)
            End If
        End If
        ' Trim makes a whitespace-only result count as missing, the same as no checklist row or a
        ' null entrydate.
        If Len(Trim(Voucher_Creation_Time)) = 0 Then
            TMPSTR = "select [Creation Time]  as CTime from tran1 where  vchcode=" & TMPVCHCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            ' Reopening Recordset2 discards the checklist result, which is no longer needed once
            ' the fallback starts.
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    strto = DatabaseHandles.Recordset2.Fields(0).Value
                    ' The marker is remembered with a leading space before both markers are
                    ' stripped, so it can be re-appended after the fixed-position cut; PM is
                    ' tested first, and the test is case-sensitive, so lowercase markers are
                    ' neither kept nor removed.
                    ExtractString = If(strto.Contains("PM"), " PM", If(strto.Contains("AM"), " AM", ""))
                    strto = strto.Replace("AM", "")
                    strto = strto.Replace("PM", "")
                    ' After stripping, a value shorter than 19 characters leaves the result empty.
                    ' A 19-character value gives characters 12 to 19, a longer one gives
                    ' characters 13 to 20, always 8 characters, followed by " AM", " PM" or
                    ' nothing.
                    If Len(Trim(strto)) >= 19 Then
                        If Len(Trim(strto)) > 19 Then
                            Voucher_Creation_Time = Mid(Trim(strto), 13, 8) & ExtractString
                        Else
                            Voucher_Creation_Time = Mid(Trim(strto), 12, 8) & ExtractString
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' hh gives a 12-hour clock and tt the AM/PM designator, both taken from the current time at
    ''' the moment of printing rather than from the voucher.
    ''' </summary>
    Public Function Voucher_Printing_Time(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Voucher_Printing_Time = " "
        Voucher_Printing_Time = Format(Now, "hh:mm:ss tt")
    End Function

    ''' <summary>
    ''' Same two-stage lookup as Voucher_Creation_Time, but keeps the first 10 characters of the
    ''' checklist entrydate. The single-space starting value also counts as blank, so the fallback
    ''' runs whenever the checklist gives nothing.
    ''' </summary>
    Public Function Voucher_Creation_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR, ExtractString As String
        Voucher_Creation_Date = " "
        'TM00191 TO GET ENTRY DATE AND TIME FROM CHECKLIST
        TMPSTR = "SELECT entrydate AS ExtractString from checklist where method=1 and type=2 and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Creation_Date = Mid(Trim(DatabaseHandles.Recordset2.Fields(0).Value), 1, 10)
            End If
        End If
        If Len(Trim(Voucher_Creation_Date)) = 0 Then
            TMPSTR = "select [Creation Date] as creDate from tran1 where  vchcode=" & TMPVCHCODE & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ' The fallback reads the field by its alias creDate and formats it as
                    ' day-month-year with dashes, the same pattern Voucher_Printing_Date uses.
                    Voucher_Creation_Date = Format(DatabaseHandles.Recordset2.Fields("creDate").Value, "dd-MM-yyyy")
                End If
            End If
        End If
    End Function

    Public Function Voucher_Printing_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Voucher_Printing_Date = " "
        ' Today's date at print time in dd-MM-yyyy, whatever voucher is passed.
        Voucher_Printing_Date = Format(Now, "dd-MM-yyyy")
    End Function

    Public Function Vch_Notes(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Vch_Notes = "PENDING******"
    End Function

    ''' <summary>
    ''' Returns [APPROVED BY] from the first TRAN1 row of the voucher, or a single space when there
    ''' is no row or the value is null.
    ''' </summary>
    Public Function Vch_Approved_By(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT [APPROVED BY] FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""
        Vch_Approved_By = " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Vch_Approved_By = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns [AUDIT BY] from the first TRAN1 row of the voucher, or a single space when there is
    ''' no row or the value is null.
    ''' </summary>
    Public Function Vch_Audited_By(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT [AUDIT BY] FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""
        Vch_Audited_By = " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Vch_Audited_By = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns TRAN1's [CURRENCY] for the voucher; Tran_Currency below runs the identical query, so
    ''' both names print the same value.
    ''' </summary>
    Public Function Transaction_Currency(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT [CURRENCY] FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""
        Transaction_Currency = " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Transaction_Currency = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Public Function Tran_Currency(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT [CURRENCY] FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""
        Tran_Currency = " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Tran_Currency = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns column v24 of the voucher's first TRAN1 row, converted to String by the assignment,
    ''' or a single space when there is no row or the value is null.
    ''' </summary>
    Public Function Transaction_Currency_Con_Factor(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT v24 FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""
        Transaction_Currency_Con_Factor = " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Transaction_Currency_Con_Factor = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' The symbol comes from COMPANYINFO on the company connection rather than from the voucher, so
    ''' every voucher prints the same symbol. The query has no filter, so the first row returned is
    ''' used; Tran_Currency_Symbol and Tran_Cur_Conv_Symbol run the same query.
    ''' </summary>
    Public Function Transaction_Currency_Symbol(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT CurrSymbol FROM COMPANYINFO"
        ' Defaults to an empty string, not the single space the TRAN1 lookups use, so a missing
        ' symbol prints nothing at all.
        Transaction_Currency_Symbol = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.CompanyConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 0)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Transaction_Currency_Symbol = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Public Function Tran_Currency_Symbol(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT CurrSymbol FROM COMPANYINFO"
        Tran_Currency_Symbol = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.CompanyConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 0)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Tran_Currency_Symbol = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Public Function Tran_Cur_Conv_Symbol(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT CurrSymbol FROM COMPANYINFO"
        Tran_Cur_Conv_Symbol = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.CompanyConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 0)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Tran_Cur_Conv_Symbol = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads Currstring from the first COMPANYINFO row; Tran_Currency_String returns the same value
    ''' with the same empty-string default.
    ''' </summary>
    Public Function Tran_Cur_Conv_String(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT Currstring FROM COMPANYINFO"
        Tran_Cur_Conv_String = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.CompanyConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 0)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Tran_Cur_Conv_String = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Public Function Tran_Currency_String(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT Currstring FROM COMPANYINFO"
        Tran_Currency_String = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.CompanyConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 0)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Tran_Currency_String = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads Currsubstring from the first COMPANYINFO row in the same way; Tran_Currency_Sub_String
    ''' is identical.
    ''' </summary>
    Public Function Tran_Cur_Conv_Sub_String(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT Currsubstring FROM COMPANYINFO"
        Tran_Cur_Conv_Sub_String = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.CompanyConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 0)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Tran_Cur_Conv_Sub_String = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Public Function Tran_Currency_Sub_String(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "SELECT Currsubstring FROM COMPANYINFO"
        Tran_Currency_Sub_String = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.CompanyConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 0)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Tran_Currency_Sub_String = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reports the highest srno among the voucher's trantype=1 rows, not a row count, so it equals
    ''' the number of lines only when serial numbers run 1, 2, 3 without gaps; srno values 1, 2 and
    ''' 5 give 5 before formatting.
    ''' </summary>
    Public Function Total_No_of_Items(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "select top 1 srno from tran2 where vchcode= " & TMPVCHCODE & "  and trantype=1 order by  srno desc"
        Total_No_of_Items = " "
        'TM00050 Total NO of Items Changes
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' With top 1 and order by srno desc, the only row holds the largest srno; a voucher with
        ' no trantype=1 lines keeps the single-space default.
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Total_No_of_Items = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Counts distinct mastercode1 values on trantype=1 lines by grouping them in a subquery and
    ''' counting the groups. Lines with mastercode1 7, 7 and 9 give 2, and count(mastercode1) does
    ''' not count a null group. Total_No_of_Unique_Items runs the same query.
    ''' </summary>
    Public Function Total_No_of_Items_Unique(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "select count(mastercode1) from ( select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by mastercode1)"
        Total_No_of_Items_Unique = " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Total_No_of_Items_Unique = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        End If
    End Function

    Public Function Total_No_of_Unique_Items(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String = "select count(mastercode1) from ( select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by mastercode1)"
        Total_No_of_Unique_Items = " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Total_No_of_Unique_Items = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Builds a grouped query returning one row per distinct value of FIELDNAME among the voucher's
    ''' trantype=1 lines: column 0 is the master1 name for that code and column 1 is the code
    ''' itself. FIELDNAME is pasted into the SQL as a column name, and the callers here pass only
    ''' v4, v7 or v10.
    ''' </summary>
    Private Function BuildGroupQuery(TMPVCHCODE As Long, TMPSRNO As Long, ByVal FIELDNAME As String) As String
        Dim TMPSTR As String = Nothing
        If GrpPrinting = False Then
            TMPSTR = "select (select name from master1 where code = tran2." & FIELDNAME & ")," & FIELDNAME & " from tran2 where vchcode=" & TMPVCHCODE & " and srno<=" & TMPSRNO & " and trantype=1 group by " & FIELDNAME & ""
        Else
            ' BasisGrp 0 matches mastercode1 directly, 1 matches mastercode1 codes whose master1
            ' parentgrp equals the basis, and 2 matches mastercode2. Val turns BasisValue into a
            ' number, so "12" gives 12 and non-numeric text gives 0.
            If BasisGrp = 0 Then
                TMPSTR = "select (select name from master1 where code = tran2." & FIELDNAME & ")," & FIELDNAME & " from tran2 where vchcode=" & TMPVCHCODE & " and mastercode1=" & Val(BasisValue) & "  and trantype=1 group by " & FIELDNAME & ""
            ElseIf BasisGrp = 1 Then
                TMPSTR = "select (select name from master1 where code = tran2." & FIELDNAME & ")," & FIELDNAME & " from tran2 where vchcode=" & TMPVCHCODE & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " )  and trantype=1 group by " & FIELDNAME & ""
            ElseIf BasisGrp = 2 Then
                TMPSTR = "select (select name from master1 where code = tran2." & FIELDNAME & ")," & FIELDNAME & " from tran2 where vchcode=" & TMPVCHCODE & " and mastercode2 = " & Val(BasisValue) & "  and trantype=1 group by " & FIELDNAME & ""
            ElseIf BasisGrp = 3 Then
                ' BasisGrp 3 compares the text column T21, so BasisValue is quoted and any single
                ' quote is doubled to keep the literal intact.
                TMPSTR = "select (select name from master1 where code = tran2." & FIELDNAME & ")," & FIELDNAME & " from tran2 where vchcode=" & TMPVCHCODE & " and T21 = '" & Replace(BasisValue, "'", "''") & "'  and trantype=1 group by " & FIELDNAME & ""
            End If
        End If

        ' For a BasisGrp outside 0 to 3 in group printing, the string is still Nothing when
        ' returned.
        Return TMPSTR
    End Function
    ''' <summary>
    ''' Names the unit shared by the selected lines: when every line has the same v4, the grouped
    ''' query yields exactly one row and its master1 name is printed. Codes 3 and 3 give the name of
    ''' 3; codes 3 and 5, or no lines at all, give the lowercase fallback "unit".
    ''' </summary>
    Public Function Unit_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String
        Unit_Total = " "
        TMPSTR = BuildGroupQuery(TMPVCHCODE, TMPSRNO, "v4")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        ' Exactly one row is required; both zero rows and several rows take the Else branch.
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            'TM00040 20/05/2016
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' A single group whose code has no master1 row gives a null name, which leaves the
                ' single-space default rather than the fallback.
                Unit_Total = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        Else
            Unit_Total = "unit"   'TM00040 20/05/2016
        End If
    End Function

    ''' <summary>
    ''' Like Unit_Total, this skips a null name on the single row, but it falls back
    ''' to "Unit" with a capital U.
    ''' </summary>
    Public Function Unit_Total_Alt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String
        Unit_Total_Alt = " "
        ' Groups on v7 instead of v4; Alt_Unit_Total runs the same query with the same results.
        TMPSTR = BuildGroupQuery(TMPVCHCODE, TMPSRNO, "v7")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            'TM00040 20/05/2016
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Unit_Total_Alt = DatabaseHandles.Recordset2.Fields(0).Value
            End If

        Else
            Unit_Total_Alt = "Unit"
        End If
    End Function

    ''' <summary>
    ''' Applies the Unit_Total rule to v10 with the fallback "Unit"; a null name on the single row
    ''' leaves a single space. Sub_Unit_Total is identical.
    ''' </summary>
    Public Function Unit_Total_Sub(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String
        Unit_Total_Sub = " "
        TMPSTR = BuildGroupQuery(TMPVCHCODE, TMPSRNO, "v10")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            'TM00040 20/05/2016
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Unit_Total_Sub = DatabaseHandles.Recordset2.Fields(0).Value

        Else
            Unit_Total_Sub = "Unit"
        End If
    End Function

    ''' <summary>
    ''' Runs the same v4 query as Unit_Total; only the fallback's capital U differs. Main_Unit_Total
    ''' is identical to this function.
    ''' </summary>
    Public Function Unit_Total_Main(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String
        Unit_Total_Main = " "
        TMPSTR = BuildGroupQuery(TMPVCHCODE, TMPSRNO, "v4")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            'TM00040 20/05/2016
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Unit_Total_Main = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            Unit_Total_Main = "Unit"
        End If
    End Function
    ''' <summary>
    ''' Same as Unit_Total_Alt: v7 groups, a null name gives a single space, and zero or several
    ''' groups give "Unit".
    ''' </summary>
    Public Function Alt_Unit_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String
        Alt_Unit_Total = " "
        TMPSTR = BuildGroupQuery(TMPVCHCODE, TMPSRNO, "v7")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            'TM00040 20/05/2016
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Alt_Unit_Total = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            Alt_Unit_Total = "Unit"
        End If
    End Function
    ''' <summary>
    ''' Identical to Unit_Total_Sub: one v10 group prints its master1 name, otherwise "Unit".
    ''' </summary>
    Public Function Sub_Unit_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String
        Sub_Unit_Total = " "
        TMPSTR = BuildGroupQuery(TMPVCHCODE, TMPSRNO, "v10")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            'TM00040 20/05/2016
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Sub_Unit_Total = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            Sub_Unit_Total = "Unit"
        End If
    End Function
    ''' <summary>
    ''' Identical to Unit_Total_Main: one v4 group prints its master1 name, otherwise "Unit".
    ''' </summary>
    Public Function Main_Unit_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR As String
        Dim TMPSTR As String
        Main_Unit_Total = " "
        TMPSTR = BuildGroupQuery(TMPVCHCODE, TMPSRNO, "v4")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            'TM00040 20/05/2016
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Main_Unit_Total = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            Main_Unit_Total = "Unit"
        End If
    End Function
    Public Function Stock_Updation_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Stock_Updation_Date = "PENDING******"
    End Function

#End Region

#Region "Tax_Summary"

    ''' <summary>
    ''' Picks a header layout by TMPSRNO: 1 gives separate CGST and SGST columns, 2 gives a single
    ''' IGST column, and any other value returns an empty string. In each layout the HLINE2 second
    ''' argument is one more than the sum of the TEXT widths: 49 and 50 for the first, 39 and 40 for
    ''' the second.
    ''' </summary>
    Public Function Tax_Summary_Header(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""

        If TMPSRNO = 1 Then
            TMPSTR = TMPSTR & "{BOLD_OFF}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,10,R}{TEXT,CGST,10,R}{TEXT,SGST,10,R}{TEXT,Total Tax,10,R}{HLINE2,10,50} " 'AC00062 TAX ON QUANTITY
        ElseIf TMPSRNO = 2 Then
            TMPSTR = TMPSTR & "{BOLD_OFF}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,10,R}{TEXT,IGST,10,R}{TEXT,Total Tax,10,R}{HLINE2,10,40} " 'AC00062 TAX ON QUANTITY
        End If
        Return TMPSTR
    End Function
    ''' <summary>
    ''' Same choice as Tax_Summary_Header with a 15-wide HSN Code column in front; the TEXT widths
    ''' sum to 64 and 54, against HLINE2 values of 65 and 55.
    ''' </summary>
    Public Function Tax_Summary_Header_With_HSN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""

        If TMPSRNO = 1 Then
            TMPSTR = TMPSTR & "{BOLD_OFF}{TEXT,HSN Code,15,L}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,10,R}{TEXT,CGST,10,R}{TEXT,SGST,10,R}{TEXT,Total Tax,10,R}{HLINE2,10,65} " 'AC00079
        ElseIf TMPSRNO = 2 Then
            TMPSTR = TMPSTR & "{BOLD_OFF}{TEXT,HSN Code,15,L}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,10,R}{TEXT,IGST,10,R}{TEXT,Total Tax,10,R}{HLINE2,10,55} " 'AC00079
        End If
        Return TMPSTR
    End Function

#End Region

End Class
