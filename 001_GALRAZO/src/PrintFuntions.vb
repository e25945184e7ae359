' Reads single company-level values for printed output, mostly from the COMPANYINFO table through
' DatabaseHandles.CompanyConnection, and a few from master1/tran1 or Configuration2 through
' DatabaseHandles.Connection2. Every lookup runs the same steps on the one shared
' DatabaseHandles.Recordset2: close it if open, reopen it with a keyset cursor, and return the
' first column of the first row. When there are no rows or the value is NULL, a lookup returns ""
' (False for UTStateType). Because the recordset is shared and left open after each call, each
' lookup discards the previous one's result, and other code reading Recordset2 loses its rows when
' any of these is called. setpageNo instead writes to the global AppGlobals.SequenceNumber.
Partial Public Class PrintFuntions
    Public CharSize As Long
    Public CharAlign As String
    Public PRINT_ItemPrintSRNO As Long
    Public DeviceContext As Long
    Public GrpPrinting As Boolean
    Public BasisGrp As Integer
    Public BasisValue As String
    Function NewCreate_SrNo(Optional ByVal GridSrNo As Long = 0, Optional ByVal ItemSrno As Long = 0) As Long

    End Function
    ''' <summary>
    ''' Stores the given value in the global AppGlobals.SequenceNumber, so any other code reading
    ''' that global sees it.
    ''' </summary>
    Function setpageNo(ByVal temptageno)
        AppGlobals.SequenceNumber = temptageno
    End Function
    ''' <summary>
    ''' Returns the NAME column of COMPANYINFO. The result is preset to "" so an empty table or a
    ''' NULL name still yields a string the print layout can place.
    ''' </summary>
    Function Company_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Name = ""
        Dim sql As String
        ' There is no WHERE clause, so if COMPANYINFO held several rows, only the first row the
        ' provider returns would be used. Every COMPANYINFO lookup below relies on the same
        ' single-row read.
        sql = "SELECT NAME FROM COMPANYINFO"
        ' State = 1 is adStateOpen. Calling Open on a recordset that is already open raises an
        ' error, so the recordset left open by the previous lookup must be closed first; this also
        ' drops whatever that lookup had read.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' A keyset cursor reports a real RecordCount, where a forward-only cursor may report -1.
        ' The test below depends on getting 0 for an empty table.
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        ' With no rows, the preset empty string is returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Converting DBNull to a String raises an InvalidCastException, so a NULL column is
            ' skipped and the preset "" stays.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same single-row lookup as Company_Name but on PRINTNAME. Printing both costs two separate
    ''' queries against the same row.
    ''' </summary>
    Function Company_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Print_Name = ""
        Dim sql As String
        sql = "SELECT  PRINTNAME FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    '=================== Company_Short_Name =========================
    Function Company_Short_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Returns SHORTNAME, or "" when the table is empty or the column is NULL.
        Company_Short_Name = ""
        Dim sql As String
        sql = "SELECT  SHORTNAME FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Short_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    '=================== Company_Short_Name =========================
    Public Function UTStateType() As Boolean
        ' Returns UTState converted to Boolean by VB's implicit conversion: a numeric 0 gives
        ' False and any other number gives True, e.g. 1 → True. No row or a NULL value keeps the
        ' preset False, and a text value that cannot convert raises an exception instead of
        ' returning.
        Dim sql As String
        UTStateType = False
        sql = "SELECT UTState FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                UTStateType = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns COUNTRY as stored, with "" for no row or NULL.
    ''' </summary>
    Function Company_Country(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Country = ""
        Dim sql As String
        sql = "SELECT COUNTRY FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Country = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
   
    ''' <summary>
    ''' Returns the STATE column as stored. Unlike UTStateType, it is plain text and no conversion
    ''' is applied.
    ''' </summary>
    Function Company_State(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_State = ""
        Dim sql As String
        sql = "SELECT STATE FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_State = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns ADD1 alone. Company_Add_Line1 to Company_Add_Line4 each read one address column,
    ''' while the 2Line variants join two columns.
    ''' </summary>
    Function Company_Add_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Add_Line1 = ""
        Dim sql As String
        sql = "SELECT ADD1 FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Add_Line1 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns ADD2 alone, with "" for no row or NULL.
    ''' </summary>
    Function Company_Add_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Add_Line2 = ""
        Dim sql As String
        sql = "SELECT ADD2 FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Add_Line2 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Joins ADD1 and ADD2 with one space so two address columns fit on one printed line, e.g. ADD1
    ''' = "X" and ADD2 = "Y" give "X Y".
    ''' </summary>
    Function Company_Add_2Line_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Add_2Line_Line1 = ""
        Dim sql As String
        sql = "SELECT ADD1,ADD2 FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only ADD1 is tested for NULL. If ADD1 is NULL, the result stays "" even when ADD2
            ' holds text, so a layout using this line prints nothing.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Add_2Line_Line1 = DatabaseHandles.Recordset2.Fields(0).Value & " " & DatabaseHandles.Recordset2.Fields(1).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Joins ADD3 and ADD4 with one space, e.g. "P" and "Q" give "P Q". The NULL test again covers
    ''' only the first column, ADD3.
    ''' </summary>
    Function Company_Add_2Line_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Add_2Line_Line2 = ""
        Dim sql As String
        sql = "SELECT ADD3,ADD4 FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' When ADD4 is empty text, the joined value ends with a trailing space, e.g. "P ".
                Company_Add_2Line_Line2 = DatabaseHandles.Recordset2.Fields(0).Value & " " & DatabaseHandles.Recordset2.Fields(1).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns ADD3 alone. A layout may use either this and Line4, or the joined
    ''' Company_Add_2Line_Line2.
    ''' </summary>
    Function Company_Add_Line3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Add_Line3 = ""
        Dim sql As String
        sql = "SELECT ADD3 FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Add_Line3 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns ADD4 alone, with "" for no row or NULL.
    ''' </summary>
    Function Company_Add_Line4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Add_Line4 = ""
        Dim sql As String
        sql = "SELECT ADD4 FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Add_Line4 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the PAN column unchanged, with no formatting or validation.
    ''' </summary>
    Function Company_PAN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_PAN = ""
        Dim sql As String
        sql = "SELECT PAN FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_PAN = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the CIN column unchanged, or "" when absent.
    ''' </summary>
    Function Company_CIN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_CIN = ""
        Dim sql As String
        sql = "SELECT CIN FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_CIN = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    

    ''' <summary>
    ''' Reads the TELNO column, so the value printed as the mobile number is whatever TELNO holds.
    ''' </summary>
    Function Company_Mobile_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Mobile_Number = ""
        Dim sql As String
        sql = "SELECT TELNO FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Mobile_Number = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads the FAX column, not TELNO, so the value printed as the telephone number comes from
    ''' FAX.
    ''' </summary>
    Function Company_Tel_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Tel_Number = ""
        Dim sql As String
        sql = "SELECT FAX FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Tel_Number = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns EMAIL as stored, or "".
    ''' </summary>
    Function Company_Email(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Email = ""
        Dim sql As String
        sql = "SELECT EMAIL FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Email = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    

    ''' <summary>
    ''' Returns the bare GSTIN value, for layouts that print their own label.
    ''' </summary>
    Function Company_GST_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_GST_Number = ""
        Dim sql As String
        sql = "SELECT GSTIN FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_GST_Number = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function


    ''' <summary>
    ''' Reads the same GSTIN column but prefixes a label, e.g. a stored value "ABC" gives "GSTIN :
    ''' ABC". A NULL or missing value gives "" rather than a bare label, so nothing is printed.
    ''' </summary>
    Function Company_GST_Number2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_GST_Number2 = ""
        Dim sql As String
        sql = "SELECT GSTIN FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_GST_Number2 = "GSTIN : " & DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the TANNO column unchanged.
    ''' </summary>
    Function Company_TAN_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_TAN_Number = ""
        Dim sql As String
        sql = "SELECT TANNO FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_TAN_Number = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the TDSCIRCLE column unchanged.
    ''' </summary>
    Function Company_TDS_Circle(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_TDS_Circle = ""
        Dim sql As String
        sql = "SELECT TDSCIRCLE FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_TDS_Circle = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the TypeDealer column as text. No mapping of its values is done here.
    ''' </summary>
    Function Company_Type_of_Dealer(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Type_of_Dealer = ""
        Dim sql As String
        sql = "SELECT TypeDealer FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Type_of_Dealer = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the PayCategory column as text.
    ''' </summary>
    Function Company_Payer_Catogery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Payer_Catogery = ""
        Dim sql As String
        sql = "SELECT PayCategory FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Payer_Catogery = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Company-wide symbol from COMPANYINFO.CurrSymbol. This is the same for every voucher, unlike
    ''' Currency_Symbol, which depends on TMPVCHCODE.
    ''' </summary>
    Function Company_Currency_Symbol(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Currency_Symbol = ""
        Dim sql As String
        sql = "SELECT CurrSymbol FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Currency_Symbol = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Company-wide CurrString from COMPANYINFO, used regardless of the voucher passed.
    ''' </summary>
    Function Company_Currency_String(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Currency_String = ""
        Dim sql As String
        sql = "SELECT CurrString FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Currency_String = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Per-voucher lookup: takes v23 from the tran1 rows of the given vchcode and returns the name
    ''' of the master1 row whose code matches. This is the only kind of lookup here whose result
    ''' depends on an argument.
    ''' </summary>
    Function Currency_Symbol(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Currency_Symbol = ""
        Dim sql As String
        ' The voucher code is concatenated into the text, e.g. TMPVCHCODE = 15 gives "...where
        ' vchcode=15)". IN accepts every v23 the subquery yields; if several tran1 rows point at
        ' different codes, only the first master1 row returned is used.
        sql = "SELECT name from master1 where code in (select v23 from tran1 where vchcode=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' This query goes to Connection2, where tran1 and master1 are read, not to
        ' CompanyConnection. It still reuses the shared Recordset2.
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        ' An unknown voucher code, or a v23 matching no master1 code, gives no rows and returns
        ' "".
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Currency_Symbol = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same voucher-to-master1 path as Currency_Symbol but returns printname. Calling both runs the
    ''' subquery twice.
    ''' </summary>
    Function Currency_String(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Currency_String = ""
        Dim sql As String
        sql = "SELECT printname from master1 where code in (select v23 from tran1 where vchcode=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Currency_String = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Company-wide CurrSubString from COMPANYINFO.
    ''' </summary>
    Function Company_Currency_Sub_String(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Currency_Sub_String = ""
        Dim sql As String
        sql = "SELECT CurrSubString FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Currency_Sub_String = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns CurrFont from COMPANYINFO as text. Applying it to any output is left to the caller.
    ''' </summary>
    Function Company_Currency_Font(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Currency_Font = ""
        Dim sql As String
        sql = "SELECT CurrFont FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Currency_Font = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns CurrChar from COMPANYINFO as text, or "" if missing.
    ''' </summary>
    Function Company_Currency_Char(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_Currency_Char = ""
        Dim sql As String
        sql = "SELECT CurrChar FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_Currency_Char = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads column T8 of the single Configuration2 row filtered by masterCode = 6 and MasterType =
    ''' 6, through Connection2. If that row does not exist, "" is returned.
    ''' </summary>
    Function Company_DL_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_DL_Number = ""
        Dim sql As String
        ' Both filters are fixed literals, so this lookup ignores its arguments like the
        ' COMPANYINFO lookups do.
        sql = "SELECT T8 FROM Configuration2 where masterCode = 6 and MasterType = 6"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_DL_Number = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same Configuration2 row as Company_DL_Number but column T9. Each call reopens the shared
    ''' recordset, so fetching both costs two queries.
    ''' </summary>
    Function Company_DL_Number_2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Company_DL_Number_2 = ""
        Dim sql As String
        sql = "SELECT T9 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, 0)
        ' If several rows match the filter, only the first returned row's T9 is used.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Company_DL_Number_2 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

End Class
