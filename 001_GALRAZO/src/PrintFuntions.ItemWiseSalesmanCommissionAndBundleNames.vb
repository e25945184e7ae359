' Supplies print text for one voucher line. Each function takes a voucher code and a serial number
' and returns a string, which stays empty when nothing is found. The salesman functions read TRAN2
' columns V84 to V95 for the row that matches both srno and VCHCODE. Some use a column directly;
' others use the code stored there to fetch a MASTER1 column. The bundle functions read
' masterbundle rows for the voucher, an item serial and a grid number, and turn item and unit
' codes into MASTER1 names. Every function that builds SQL runs it through the shared
' DatabaseHandles.Recordset2 on Connection2, closing it if open and reopening it with its own
' query, so each call replaces what that recordset held and leaves its own rows open afterwards.
Partial Public Class PrintFuntions
 
    ''' <summary>
    ''' Reads column t6 of the MASTER1 row whose CODE is stored in V85 of the TRAN2 line picked by
    ''' srno and VCHCODE. The result stays empty when no TRAN2 line matches, when V85 holds no
    ''' MASTER1 code, or when t6 is NULL.
    ''' </summary>
    Public Function Salesman2_MobileNo_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman2_MobileNo_ItemWise = ""
        ' The IN subquery keeps the outer select valid even if several TRAN2 rows share srno and
        ' VCHCODE. When more than one MASTER1 row comes back, only the first record's t6 is
        ' returned.
        TmpSQLStr = "SELECT t6 FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        
        ' Recordset2 is shared by every query in this class. It must be closed first because ADO
        ' will not open a recordset that is already open. Closing it also drops any rows an
        ' earlier call left behind.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_MobileNo_ItemWise = ""
        ' Only the first record is read. The RecordCount test keeps Fields from being read on an
        ' empty recordset, where the cursor sits at EOF.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman2_MobileNo_ItemWise = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Salesman2_MobileNo_ItemWise, except that the MASTER1 code comes from V86.
    ''' </summary>
    Public Function Salesman3_MobileNo_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman3_MobileNo_ItemWise = ""
        TmpSQLStr = "SELECT t6 FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_MobileNo_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman3_MobileNo_ItemWise = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Reads t5 instead of t6, with the MASTER1 code taken from V84. In this function and the two
    ''' after it, V84, V85 and V86 supply the code for the 1, 2 and 3 variants.
    ''' </summary>
    Public Function Salesman1_Email_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman1_Email_ItemWise = ""
        TmpSQLStr = "SELECT t5 FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Email_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman1_Email_ItemWise = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as Salesman1_Email_ItemWise, but the code column is V85.
    ''' </summary>
    Public Function Salesman2_Email_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman2_Email_ItemWise = ""
        TmpSQLStr = "SELECT t5 FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Email_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman2_Email_ItemWise = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as Salesman1_Email_ItemWise, but the code column is V86.
    ''' </summary>
    Public Function Salesman3_Email_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman3_Email_ItemWise = ""
        TmpSQLStr = "SELECT t5 FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Email_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman3_Email_ItemWise = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Turns the number in V87 into a label: 0 gives "Precentage", 1 gives "Lumpsum Amt" and 2
    ''' gives "Per Main Qty". Any other number, a NULL or a missing row leaves the result empty.
    ''' </summary>
    Public Function Salesman1_Commission_Mode_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman1_Commission_Mode_ItemWise = ""
        ' Reads TRAN2 directly with no MASTER1 lookup. V87, V88 and V89 hold the mode for the 1, 2
        ' and 3 variants.
        TmpSQLStr = "SELECT V87 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Commission_Mode_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Fields(0).Value is an Object, so each comparison is late-bound. A stored 1
                ' therefore matches 1 whatever numeric type the provider returns.
                If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                    Salesman1_Commission_Mode_ItemWise = "Precentage"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                    Salesman1_Commission_Mode_ItemWise = "Lumpsum Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 2 Then
                    Salesman1_Commission_Mode_ItemWise = "Per Main Qty"
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same mapping as Salesman1_Commission_Mode_ItemWise, read from V88.
    ''' </summary>
    Public Function Salesman2_Commission_Mode_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman2_Commission_Mode_ItemWise = ""
        TmpSQLStr = "SELECT V88 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Commission_Mode_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                    Salesman2_Commission_Mode_ItemWise = "Precentage"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                    Salesman2_Commission_Mode_ItemWise = "Lumpsum Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 2 Then
                    Salesman2_Commission_Mode_ItemWise = "Per Main Qty"
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same mapping as Salesman1_Commission_Mode_ItemWise, read from V89.
    ''' </summary>
    Public Function Salesman3_Commission_Mode_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman3_Commission_Mode_ItemWise = ""
        TmpSQLStr = "SELECT V89 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Commission_Mode_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                    Salesman3_Commission_Mode_ItemWise = "Precentage"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                    Salesman3_Commission_Mode_ItemWise = "Lumpsum Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 2 Then
                    Salesman3_Commission_Mode_ItemWise = "Per Main Qty"
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns V90 through CStr with no rounding or amount formatting. CStr follows the current
    ''' culture, so the decimal separator depends on machine settings. A stored 2.5 comes out as 2.5
    ''' or 2,5. NULL or no row gives an empty string.
    ''' </summary>
    Public Function Salesman1_Commission_Value_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman1_Commission_Value_ItemWise = ""
        TmpSQLStr = "SELECT V90 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Commission_Value_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman1_Commission_Value_ItemWise = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as Salesman1_Commission_Value_ItemWise, reading V91.
    ''' </summary>
    Public Function Salesman2_Commission_Value_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman2_Commission_Value_ItemWise = ""
        TmpSQLStr = "SELECT V91 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Commission_Value_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman2_Commission_Value_ItemWise = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as Salesman1_Commission_Value_ItemWise, reading V92.
    ''' </summary>
    Public Function Salesman3_Commission_Value_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman3_Commission_Value_ItemWise = ""
        TmpSQLStr = "SELECT V92 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Commission_Value_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman3_Commission_Value_ItemWise = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' V93 to V95 hold the commission amounts, converted with CDbl and passed to
    ''' NumberToWords.FormatAmount2 with 2 as its second argument. A non-null value that CDbl
    ''' cannot convert raises an exception instead of giving an empty result.
    ''' </summary>
    Public Function Salesman1_Commission_Amount_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman1_Commission_Amount_ItemWise = ""
        TmpSQLStr = "SELECT V93 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman1_Commission_Amount_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The IsDBNull test has to come before CDbl, because CDbl cannot convert DBNull.Value.
            ' A NULL amount therefore gives an empty string rather than a formatted zero.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman1_Commission_Amount_ItemWise = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Identical to Salesman1_Commission_Amount_ItemWise apart from the column, V94.
    ''' </summary>
    Public Function Salesman2_Commission_Amount_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman2_Commission_Amount_ItemWise = ""
        TmpSQLStr = "SELECT V94 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
       
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman2_Commission_Amount_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman2_Commission_Amount_ItemWise = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Identical to Salesman1_Commission_Amount_ItemWise apart from the column, V95.
    ''' </summary>
    Public Function Salesman3_Commission_Amount_ItemWise(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TmpSQLStr As String
        Salesman3_Commission_Amount_ItemWise = ""
        TmpSQLStr = "SELECT V95 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
       
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Salesman3_Commission_Amount_ItemWise = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Salesman3_Commission_Amount_ItemWise = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Joins Voucher_Date and Voucher_Creation_Time for the same voucher and serial with " / "
    ''' between them. The separator still appears when either part is an empty string.
    ''' </summary>
    Public Function CreationTime2(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        CreationTime2 = ""
        CreationTime2 = Voucher_Date(TMPVCHCODE, TMPSRNO) & " / " & Voucher_Creation_Time(TMPVCHCODE, TMPSRNO)
    End Function
    ''' <summary>
    ''' Both parameters are ignored, and the text comes from the clock at the moment of the call.
    ''' Two calls during one print can differ by a minute. The pattern gives a two-digit day, an
    ''' abbreviated month name and a four-digit year, then two spaces, a 12-hour hour and minute,
    ''' the AM/PM designator and a trailing space. The month name, AM/PM text and date separator
    ''' follow the current culture.
    ''' </summary>
    Public Function Print_Creation_Date_Time(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Print_Creation_Date_Time = ""
        Print_Creation_Date_Time = Format(Now, "dd/MMM/yyyy  hh:mm tt ")
    End Function
    ''' <summary>
    ''' Returns the name for the masterbundle row with srno 1 under voucher TMPVCHCODE, item serial
    ''' VchItemSrno and grid GridSN, which defaults to 1. The scalar subquery turns gridItemCode
    ''' into a MASTER1 name. An unknown code yields NULL, and so an empty string, as does a missing
    ''' masterbundle row.
    ''' </summary>
    Public Function Bundle_ItemName1(ByVal TMPVCHCODE As Int64, ByVal VchItemSrno As Int64, Optional ByVal GridSN As Int64 = 1) As String
        Bundle_ItemName1 = ""
        Dim TmpSQLStr As String = "select (select name from master1 where code=masterbundle.gridItemCode) as ItemName "
        ' The srno=1 filter fixes the position. If several rows share that position, only the
        ' first one returned is used.
        TmpSQLStr = TmpSQLStr & " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        
        Bundle_ItemName1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Bundle_ItemName1 = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as Bundle_ItemName1, but with srno fixed at 2.
    ''' </summary>
    Public Function Bundle_ItemName2(ByVal TMPVCHCODE As Int64, ByVal VchItemSrno As Int64, Optional ByVal GridSN As Int64 = 1) As String
        Bundle_ItemName2 = ""
        Dim TmpSQLStr As String = "select (select name from master1 where code=masterbundle.gridItemCode) as ItemName"
        TmpSQLStr = TmpSQLStr & " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        
        Bundle_ItemName2 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Bundle_ItemName2 = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as Bundle_ItemName1, but with srno fixed at 3.
    ''' </summary>
    Public Function Bundle_ItemName3(ByVal TMPVCHCODE As Int64, ByVal VchItemSrno As Int64, Optional ByVal GridSN As Int64 = 1) As String
        Bundle_ItemName3 = ""
        Dim TmpSQLStr As String = "select (select name from master1 where code=masterbundle.gridItemCode) as ItemName"
        TmpSQLStr = TmpSQLStr & " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        
        Bundle_ItemName3 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Bundle_ItemName3 = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Lists the MASTER1 names of all masterbundle rows for the voucher, item serial and grid,
    ''' joined with ", ". With no srno filter and no ORDER BY, the rows come in whatever order the
    ''' database returns them.
    ''' </summary>
    Public Function Bundle_ItemName_Continous(ByVal TMPVCHCODE As Int64, ByVal VchItemSrno As Int64, Optional ByVal GridSN As Int64 = 1) As String
        Bundle_ItemName_Continous = ""
        Dim TmpSQLStr As String = "select (select name from master1 where code=masterbundle.gridItemCode) as ItemName"
        TmpSQLStr = TmpSQLStr & " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Bundle_ItemName_Continous = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' The separator is added before a row only when text has already been collected,
                ' so the result never starts with a comma. For rows named Pen and Ink the result
                ' is "Pen, Ink". The check runs before the NULL test, so a NULL name after a
                ' collected one still adds a separator. Pen, NULL, Ink gives "Pen, , Ink", and
                ' Pen, NULL gives "Pen, ".
                If DatabaseHandles.Recordset2.RecordCount > 1 And Bundle_ItemName_Continous <> "" Then Bundle_ItemName_Continous = Bundle_ItemName_Continous & ", "
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Bundle_ItemName_Continous = Bundle_ItemName_Continous & DatabaseHandles.Recordset2.Fields(0).Value
                ' MoveNext has to run on every pass, including NULL rows, or the loop would never
                ' reach EOF.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' Works like Bundle_ItemName_Continous, but each entry is the item name, three spaces,
    ''' mainqty, one space and the MASTER1 name of mainunit. A row for Pen with quantity 2 in unit
    ''' Box becomes "Pen   2 Box".
    ''' </summary>
    Public Function Bundle_ItemName_Qty_Continous(ByVal TMPVCHCODE As Int64, ByVal VchItemSrno As Int64, Optional ByVal GridSN As Int64 = 1) As String
        Bundle_ItemName_Qty_Continous = ""
        Dim TmpSQLStr As String = "select (select name from master1 where code=masterbundle.gridItemCode) as ItemName , mainqty ,(select name from master1 where code = masterbundle.mainunit) as ut "
        TmpSQLStr = TmpSQLStr & " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Bundle_ItemName_Qty_Continous = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If DatabaseHandles.Recordset2.RecordCount > 1 And Bundle_ItemName_Qty_Continous <> "" Then Bundle_ItemName_Qty_Continous = Bundle_ItemName_Qty_Continous & ", "
                ' Only the item name is checked for NULL. A row whose name is NULL is left out
                ' entirely, including its quantity and unit. mainqty goes into the text through
                ' plain concatenation, with no amount formatting.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Bundle_ItemName_Qty_Continous = Bundle_ItemName_Qty_Continous & (DatabaseHandles.Recordset2.Fields(0).Value & "   " & DatabaseHandles.Recordset2.Fields(1).Value & " " & DatabaseHandles.Recordset2.Fields(2).Value)
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' Builds the same entries as Bundle_ItemName_Qty_Continous, each followed by a space and
    ''' mainprice formatted through NumberToWords.FormatAmount2 with 2 as its second argument.
    ''' </summary>
    Public Function Bundle_ItemQty_Amt_Continous(ByVal TMPVCHCODE As Int64, ByVal VchItemSrno As Int64, Optional ByVal GridSN As Int64 = 1) As String
        Bundle_ItemQty_Amt_Continous = ""
        Dim TmpSQLStr As String = "select (select name from master1 where code=masterbundle.gridItemCode) as ItemName , mainqty ,(select name from master1 where code = masterbundle.mainunit) as ut , mainprice "
        TmpSQLStr = TmpSQLStr & " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpSQLStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Bundle_ItemQty_Amt_Continous = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Same separator rule and row order as Bundle_ItemName_Continous.
                If DatabaseHandles.Recordset2.RecordCount > 1 And Bundle_ItemQty_Amt_Continous <> "" Then Bundle_ItemQty_Amt_Continous = Bundle_ItemQty_Amt_Continous & ", "
                ' mainprice is not checked for NULL. CDbl runs on it whenever the name is present,
                ' and a NULL price there raises an exception. Rows with a NULL name never reach
                ' CDbl.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Bundle_ItemQty_Amt_Continous = Bundle_ItemQty_Amt_Continous & (DatabaseHandles.Recordset2.Fields(0).Value & "   " & DatabaseHandles.Recordset2.Fields(1).Value & " " & DatabaseHandles.Recordset2.Fields(2).Value & " " & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2))
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
    End Function

End Class
