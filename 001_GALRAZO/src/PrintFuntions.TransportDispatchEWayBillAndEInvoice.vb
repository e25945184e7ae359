' Supplies printable text for a voucher's transport, dispatch, e-way bill, e-invoice and
' optional-field details. Each public function takes a voucher code and returns one string. Every
' function runs its own SELECT keyed on VCHCODE against VCHTRANSPORT, VCHOTHERINFO or master1, and
' reads it through the shared CacheRecordset over CacheConnection. Each function closes that
' recordset if it is open and then reopens it, so calls must run one after another, and no caller
' can keep results from one call while making the next. Only the first row is read, and a missing
' row or a null field yields an empty string instead of an error.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Joins the GR number and its date into one string, taking both from the same first
    ''' VCHTRANSPORT row.
    ''' </summary>
    Public Function GR_No_And_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ST As String = ""
        Dim MasterName As String
        Dim tmpGRNo As String
        ' TMPVCHCODE is a Long, so concatenating it puts a bare integer into the WHERE clause with
        ' no quotes; every function below builds its SQL this same way.
        Dim SQRY As String = "SELECT GRNo , Dated FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        ' ADO state 1 means open, and opening a Recordset that is still open raises an error, so
        ' whatever the previous function left open is closed first.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        ' In ADO terms, cursor type 2 is dynamic and lock type 3 is optimistic; most of the
        ' sibling functions open with cursor type 1, keyset, instead.
        CacheRecordset.Open(SQRY, CacheConnection, 2, 3)
        MasterName = "" : tmpGRNo = "" : MasterName = ""
        ' When the voucher has no VCHTRANSPORT row, the result stays empty.
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                tmpGRNo = CacheRecordset.Fields(0).Value
            End If
            If IsDBNull(CacheRecordset.Fields(1).Value) = False Then
                ' The date is rendered with a two-digit day, a two-digit month and a four-digit
                ' year; a null date leaves MasterName empty.
                MasterName = Format(CacheRecordset.Fields(1).Value, "dd-MM-yyyy")
            End If
            ' The output depends on the GR number alone. A blank or whitespace-only GR number
            ' suppresses the whole string even when a date exists, while a GR number with a null
            ' date still gives the number followed by " And " and nothing after it. For GR number
            ' 45 the result is "45 And " followed by the formatted date.
            If Len(Trim(tmpGRNo)) > 0 Then
                ST = tmpGRNo & " And " & MasterName
            End If
        End If
        GR_No_And_Date = ST
    End Function

    ''' <summary>
    ''' Returns the Station column as stored, or an empty string when there is no row or the value
    ''' is null.
    ''' </summary>
    Public Function Station_of_Transport(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT Station FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Station_of_Transport = MasterName
    End Function
    ''' <summary>
    ''' Reads the column spelled Vechile in VCHTRANSPORT; the query depends on that exact column
    ''' name.
    ''' </summary>
    Public Function Vehicle_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String : Dim k As String
        SQRY = "SELECT Vechile FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 2, 3) : k = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Vehicle_Number = MasterName
    End Function
    ''' <summary>
    ''' Returns PinNo, converted to String on assignment, so a numeric column comes back as its
    ''' digits.
    ''' </summary>
    Public Function Pin_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT PinNo FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Pin_No = MasterName
    End Function
    ''' <summary>
    ''' DisInKm is returned as text rather than a number, so callers doing arithmetic must convert
    ''' it; a null distance gives an empty string, not zero.
    ''' </summary>
    Public Function Distance_In_Km(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT DisInKm FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Distance_In_Km = MasterName
    End Function
    ''' <summary>
    ''' Turns the stored numeric transport mode into a word.
    ''' </summary>
    Public Function Mode_Of_Transport(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT ModeTransport FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                ' Val reads the number from the field, so 1 gives Road, 2 Rail, 3 Air and 4 Ship.
                ' The four tests are separate Ifs, but at most one can match a value. Any other
                ' value, such as 0 or 5, matches none of them and leaves the result empty.
                If Val(CacheRecordset.Fields(0).Value) = 1 Then MasterName = "Road"
                If Val(CacheRecordset.Fields(0).Value) = 2 Then MasterName = "Rail"
                If Val(CacheRecordset.Fields(0).Value) = 3 Then MasterName = "Air"
                If Val(CacheRecordset.Fields(0).Value) = 4 Then MasterName = "Ship"
            End If
        End If
        Mode_Of_Transport = MasterName
    End Function
    ''' <summary>
    ''' The dispatch details sit in generic columns of VCHTRANSPORT, and this function and the ones
    ''' after it each pick one column: T1 name, T2 to T5 address lines, T6 location, T7 pin code, T8
    ''' GSTIN.
    ''' </summary>
    Public Function Dispatch_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT T1 FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_Name = MasterName
    End Function
    ''' <summary>
    ''' Reads T2, the first of the four address lines held in T2 through T5.
    ''' </summary>
    Public Function Dispatch_Add1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT T2 FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_Add1 = MasterName
    End Function
    ''' <summary>
    ''' Reads T3. Like its neighbours, it returns an empty string for a missing line rather than
    ''' skipping it, so a caller printing address lines has to handle blanks itself.
    ''' </summary>
    Public Function Dispatch_Add2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT T3 FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_Add2 = MasterName
    End Function
    ''' <summary>
    ''' Reads T4, the third address line.
    ''' </summary>
    Public Function Dispatch_Add3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT T4 FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_Add3 = MasterName
    End Function
    ''' <summary>
    ''' Reads T5, the last address line.
    ''' </summary>
    Public Function Dispatch_Add4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT T5 FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_Add4 = MasterName
    End Function
    ''' <summary>
    ''' Reads T6 for the dispatch location.
    ''' </summary>
    Public Function Dispatch_Location(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT T6 FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_Location = MasterName
    End Function
    ''' <summary>
    ''' Reads T7 for the dispatch pin code, which is separate from the PinNo column that Pin_No
    ''' reads.
    ''' </summary>
    Public Function Dispatch_PinCode(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT T7 FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_PinCode = MasterName
    End Function
    ''' <summary>
    ''' The transport row stores the state only as a code in DispatchState. The subquery resolves
    ''' that code against master1 rows of master type 56 and returns that row's v2 value.
    ''' </summary>
    Public Function Dispatch_State_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        ' If the voucher has no transport row, or DispatchState is null, the subquery yields NULL
        ' and the equality matches nothing. The function then returns an empty string.
        Dim SQRY As String = "select v2 from master1 where mastertype=56 and code=(SELECT DispatchState FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_State_Code = MasterName
    End Function
    ''' <summary>
    ''' Uses the same lookup as Dispatch_State_Code but returns the master1 name instead of v2.
    ''' </summary>
    Public Function Dispatch_State_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "select name from master1 where mastertype=56 and code=(SELECT DispatchState FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_State_Name = MasterName
    End Function
    ''' <summary>
    ''' Reads T8 for the dispatch GSTIN and returns it unchanged.
    ''' </summary>
    Public Function Dispatch_GSTIN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT T8 FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        Dispatch_GSTIN = MasterName
    End Function
    ''' <summary>
    ''' Builds one labelled line from the e-way bill number, the company GSTIN and the e-way bill
    ''' date.
    ''' </summary>
    Public Function E_Way_Bill_QR(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Company_GST_Number is called before this function opens CacheRecordset. If that call
        ' uses the same shared recordset, calling it between the Open and the field reads below
        ' could replace the rows being read.
        Dim GSTIN As String = Company_GST_Number(TMPVCHCODE, TMPSRNO)
        Dim MasterName As String = ""
        Dim tmpDate As String
        Dim SQRY As String = "select EWayBillNo,EWayBillDate from vchtransport where vchcode=" & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 2, 3)
        tmpDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                ' The string is built only when the number is non-null and not blank after
                ' trimming; otherwise the result is empty, even if a date is stored. With number
                ' 1234 and GSTIN G, the result reads "EWB No. : 1234 / GSTIN : G / Date : "
                ' followed by the two-digit day, the abbreviated month name and the four-digit
                ' year.
                If Len(Trim(CacheRecordset.Fields(0).Value)) > 0 Then
                    MasterName = "EWB No. : " & CacheRecordset.Fields(0).Value & " / GSTIN : " & GSTIN & " / Date : " & Format(CacheRecordset.Fields(1).Value, "dd-MMM-yyyy")
                End If
            End If
        End If
        E_Way_Bill_QR = MasterName
    End Function
    ''' <summary>
    ''' Returns EWayBillNo as stored. Unlike E_Way_Bill_QR, it does not trim or test for blanks, so
    ''' a whitespace-only value comes back as is.
    ''' </summary>
    Public Function E_Way_Bill_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim tmpDate As String
        Dim SQRY As String = "select EWayBillNo from vchtransport where vchcode=" & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 2, 3)
        tmpDate = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        E_Way_Bill_No = MasterName
    End Function
    ''' <summary>
    ''' Formats EWayBillDate with a numeric month, while E_Way_Bill_QR uses the abbreviated month
    ''' name, so the two texts for the same date differ.
    ''' </summary>
    Public Function E_Way_Bill_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT EWayBillDate FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        E_Way_Bill_Date = MasterName
    End Function
    ''' <summary>
    ''' Returns the e-invoice acknowledgement number as stored, or an empty string when there is no
    ''' row or the value is null.
    ''' </summary>
    Public Function E_Invoice_Ack_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT EInvAckNo FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        E_Invoice_Ack_No = MasterName
    End Function
    ''' <summary>
    ''' Formats EInvAckDate in the same dd-MM-yyyy form used for the GR and e-way bill dates.
    ''' </summary>
    Public Function E_Invoice_Ack_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT EInvAckDate FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        E_Invoice_Ack_Date = MasterName
    End Function
    ''' <summary>
    ''' Returns EInvIRN unchanged, with no trimming or length check.
    ''' </summary>
    Public Function E_Invoice_IRN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim MasterName As String = ""
        Dim SQRY As String = "SELECT EInvIRN FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                MasterName = CacheRecordset.Fields(0).Value
            End If
        End If
        E_Invoice_IRN = MasterName
    End Function
    ''' <summary>
    ''' The seven optional-field functions share one pattern: read column OPn from VCHOTHERINFO for
    ''' the voucher, pass the stored value to MasterOptFldCode2Name, and return its result. Field n
    ''' maps to column OPn, so Voucher_Optional_Field3 reads OP3.
    ''' </summary>
    Public Function Voucher_Optional_Field1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FldName As String = ""
        Dim SQRY As String = "SELECT OP1 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                ' A null OP1 skips MasterOptFldCode2Name entirely and returns an empty string, so
                ' that function only ever receives a non-null value from here.
                FldName = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
        Voucher_Optional_Field1 = FldName
    End Function
    ''' <summary>
    ''' Same lookup as field 1, against OP2.
    ''' </summary>
    Public Function Voucher_Optional_Field2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FldName As String = ""
        Dim SQRY As String = "SELECT OP2 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                FldName = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
        Voucher_Optional_Field2 = FldName
    End Function
    ''' <summary>
    ''' Same lookup, against OP3.
    ''' </summary>
    Public Function Voucher_Optional_Field3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FldName As String = ""
        Dim SQRY As String = "SELECT OP3 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                FldName = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
        Voucher_Optional_Field3 = FldName
    End Function
    ''' <summary>
    ''' Same lookup, against OP4.
    ''' </summary>
    Public Function Voucher_Optional_Field4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FldName As String = ""
        Dim SQRY As String = "SELECT OP4 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                FldName = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
        Voucher_Optional_Field4 = FldName
    End Function
    ''' <summary>
    ''' Same lookup, against OP5.
    ''' </summary>
    Public Function Voucher_Optional_Field5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FldName As String = ""
        Dim SQRY As String = "SELECT OP5 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                FldName = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
        Voucher_Optional_Field5 = FldName
    End Function
    ''' <summary>
    ''' Same lookup, against OP6.
    ''' </summary>
    Public Function Voucher_Optional_Field6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FldName As String = ""
        Dim SQRY As String = "SELECT OP6 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                FldName = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
        Voucher_Optional_Field6 = FldName
    End Function
    ''' <summary>
    ''' Same lookup, against OP7.
    ''' </summary>
    Public Function Voucher_Optional_Field7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FldName As String = ""
        Dim SQRY As String = "SELECT OP7 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQRY, CacheConnection, 1, 3)
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                FldName = MasterOptFldCode2Name(CacheRecordset.Fields(0).Value)
            End If
        End If
        Voucher_Optional_Field7 = FldName
    End Function
End Class
