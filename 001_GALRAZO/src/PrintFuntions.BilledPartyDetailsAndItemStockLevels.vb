' Looks up single values for a printed voucher from a voucher code and a serial number, and
' returns each one as a string. Each method that reads the database builds a SQL string, closes
' the shared Recordset2 if it is open, reopens it on Connection2 and reads only the first row.
' Because all of them reuse that one recordset, a call discards whatever an earlier call left in
' it, so callers must finish reading one result before calling the next method. Item methods reach
' the item's MASTER1 row through the matching TRAN2 line, billed-party methods read the voucher's
' billsettlement row, and Transaction_Type combines both sources to choose between B2B and B2C.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Finds the item through the TRAN2 line with TRANTYPE=1 and the given SRNO and VCHCODE, then
    ''' reads V28 from that item's MASTER1 row and passes it through KPPriceFormat; a missing row or
    ''' a null value leaves the result as an empty string.
    ''' </summary>
    Public Function Item_Min_Price_Main_Unit(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Item_Min_Price_Main_Unit = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT V28 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )"
        ' A negative serial number changes the meaning of TMPVCHCODE: it is then taken as the
        ' MASTER1 code itself, and the TRAN2 lookup is skipped entirely.
        If TMPSRNO < 0 Then TSQL = "SELECT V28 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  " ''After Tax Calucations (Freight,packing etc)
        ' State 1 is the ADO open state; an open recordset has to be closed before Open can be
        ' called on it again, or ADO raises an error.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        ' Only the current first record is read, so if the IN subquery matches several item rows,
        ' the value comes from whichever row the provider returns first.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Min_Price_Main_Unit = KPPriceFormat(Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Follows the same lookup path as Item_Min_Price_Main_Unit but reads V30, including the
    ''' negative serial number case that reads MASTER1 directly.
    ''' </summary>
    Public Function Item_Min_Price_Sub_Unit(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Item_Min_Price_Sub_Unit = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT V30 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )"
        If TMPSRNO < 0 Then TSQL = "SELECT V30 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  " ''After Tax Calucations (Freight,packing etc)
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Min_Price_Sub_Unit = KPPriceFormat(Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same pattern again, reading V29 of the item row and formatting it with KPPriceFormat when it
    ''' is not null.
    ''' </summary>
    Public Function Item_Min_Price_Alt_Unit(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Item_Min_Price_Alt_Unit = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT V29 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )"
        If TMPSRNO < 0 Then TSQL = "SELECT V29 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  " ''After Tax Calucations (Freight,packing etc)
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Min_Price_Alt_Unit = KPPriceFormat(Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same pattern, reading V31 of the item row; the result stays empty when no TRAN2 line matches
    ''' the serial number.
    ''' </summary>
    Public Function Item_Self_Val_Price_MU(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Item_Self_Val_Price_MU = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT V31 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )"
        If TMPSRNO < 0 Then TSQL = "SELECT V31 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  " ''After Tax Calucations (Freight,packing etc)
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Self_Val_Price_MU = KPPriceFormat(Recordset2.Fields(0).Value)
        End If
    End Function

    ''' <summary>
    ''' Reads dealertype from the voucher's billsettlement row and turns the stored number into a
    ''' label; the serial number plays no part in the query.
    ''' </summary>
    Public Function Billed_Party_DealerType(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_DealerType = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT dealertype FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' Only the values 0 to 3 have labels; for example 2 gives "Composition", while 5
                ' or any other number leaves the result as an empty string.
                If Recordset2.Fields(0).Value = 0 Then
                    Billed_Party_DealerType = "Un-Registered"
                ElseIf Recordset2.Fields(0).Value = 1 Then
                    Billed_Party_DealerType = "Registered"
                ElseIf Recordset2.Fields(0).Value = 2 Then
                    Billed_Party_DealerType = "Composition"
                ElseIf Recordset2.Fields(0).Value = 3 Then
                    Billed_Party_DealerType = "UIN Holder"
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies partyname from the voucher's billsettlement row unchanged, giving an empty string
    ''' when the row is missing or the field is null.
    ''' </summary>
    Public Function Billed_Party_Name(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Name = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT partyname FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Name = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns add1 of the voucher's billsettlement row, or an empty string when there is no row or
    ''' the field is null.
    ''' </summary>
    Public Function Billed_Party_Add1(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Add1 = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT add1 FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Add1 = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns add2 of the voucher's billsettlement row under the same empty-string rules.
    ''' </summary>
    Public Function Billed_Party_Add2(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Add2 = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT add2 FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Add2 = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Joins add1 and add2 into one printable line, which pairs with Billed_Party_Add_2Line_Line2
    ''' to print a four-part address in two lines.
    ''' </summary>
    Public Function Billed_Party_Add_2Line_Line1(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Add_2Line_Line1 = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT add1,add2 FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            ' Only the first field is checked for null, and a single space always goes between the
            ' two parts; for example "12 Main St" and "Block B" give "12 Main St Block B".
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Add_2Line_Line1 = Recordset2.Fields(0).Value & " " & Recordset2.Fields(1).Value
        End If
    End Function
    ''' <summary>
    ''' Second half of the two-line address, joining add3 and add4 the same way add1 and add2 are
    ''' joined for the first line.
    ''' </summary>
    Public Function Billed_Party_Add_2Line_Line2(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Add_2Line_Line2 = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT add3,add4 FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Add_2Line_Line2 = Recordset2.Fields(0).Value & " " & Recordset2.Fields(1).Value
        End If
    End Function
    ''' <summary>
    ''' Returns add3 of the voucher's billsettlement row, or an empty string.
    ''' </summary>
    Public Function Billed_Party_Add3(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Add3 = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT add3 FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Add3 = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns add4 of the voucher's billsettlement row, or an empty string.
    ''' </summary>
    Public Function Billed_Party_Add4(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Add4 = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT add4 FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Add4 = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' statename in billsettlement holds a MASTER1 code rather than text, so the query follows that
    ''' code and returns the name of the MASTER1 row.
    ''' </summary>
    Public Function Billed_Party_State(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_State = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "select name from master1 where code in (SELECT statename FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ")"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_State = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Uses the same MASTER1 row as Billed_Party_State but reads v2 and pads it to at least two
    ''' characters.
    ''' </summary>
    Public Function Billed_Party_State_code(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_State_code = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "select v2 from master1 where code in (SELECT statename FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ")"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' Values under 10 get a leading zero, so 7 prints as "07" while 27 stays "27"; a
                ' value that CDbl cannot convert raises an exception, and nothing here catches it.
                If CDbl(Recordset2.Fields(0).Value) < 10 Then
                    Billed_Party_State_code = "0" & Recordset2.Fields(0).Value
                Else
                    Billed_Party_State_code = Recordset2.Fields(0).Value
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns mobileno of the voucher's billsettlement row, or an empty string.
    ''' </summary>
    Public Function Billed_Party_MobileNo(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_MobileNo = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT mobileno FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_MobileNo = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns emailid of the voucher's billsettlement row, or an empty string.
    ''' </summary>
    Public Function Billed_Party_Email_ID(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Email_ID = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT emailid FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Email_ID = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns itpan of the voucher's billsettlement row, or an empty string.
    ''' </summary>
    Public Function Billed_Party_ITPAN(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_ITPAN = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT itpan FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_ITPAN = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Reads the column spelled gsttin in billsettlement and returns it as stored, or an empty
    ''' string.
    ''' </summary>
    Public Function Billed_Party_GSTIN(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_GSTIN = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT gsttin FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_GSTIN = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns aadharno of the voucher's billsettlement row, or an empty string.
    ''' </summary>
    Public Function Billed_Party_Aadhar(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Billed_Party_Aadhar = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT aadharno FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Billed_Party_Aadhar = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Decides between B2B and B2C from a dealer type number taken either from billsettlement or
    ''' from the account master, depending on the gstreport flag.
    ''' </summary>
    Public Function Transaction_Type(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Transaction_Type = ""
        Dim TSQL As String
        Dim P1 As Integer
        Dim p2 As Integer
        ' These defaults decide the result when rows are missing: with no billsettlement row, P1
        ' stays 1, so the account master is consulted, and if that also finds nothing, p2 stays 0
        ' and the result is B2C.
        P1 = 1
        p2 = 0
        TSQL = "SELECT gstreport,DealerType FROM billsettlement WHERE VCHCODE= " & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ' P1 holds gstreport and p2 holds DealerType, the same column that
            ' Billed_Party_DealerType labels, where 1 to 3 mean Registered, Composition and UIN
            ' Holder.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then P1 = Recordset2.Fields(0).Value
            If Not IsDBNull(Recordset2.Fields(1).Value) Then p2 = Recordset2.Fields(1).Value 'GST
        End If
        ' When gstreport is 1, the dealer type is replaced by v11 of the MASTER1 row named by
        ' tran1.v1 for this voucher; if that v11 is null, p2 keeps the DealerType value read
        ' above.
        If P1 = 1 Then
            TSQL = "SELECT v11 from master1 WHERE code in  (select v1 from tran1 where vchcode =  " & TMPVCHCODE & ")"
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then p2 = Recordset2.Fields(0).Value
            End If
        End If
        ' For example, gstreport 0 with DealerType 1 gives B2B, gstreport 0 with DealerType 0
        ' gives B2C, and gstreport 1 with v11 equal to 24 gives B2B; any value outside this set
        ' gives B2C.
        If p2 = 22 Or p2 = 23 Or p2 = 24 Or p2 = 26 Or p2 = 1 Or p2 = 2 Or p2 = 3 Then
            Transaction_Type = "B2B"
        Else
            Transaction_Type = "B2C"
        End If
    End Function
    ''' <summary>
    ''' Follows tran1.v1 of the voucher to a row in MAster2 and returns its t4 field, or an empty
    ''' string when no row is found or the field is null.
    ''' </summary>
    Public Function Party_Udhyam_No(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim RPTSTR As String = ""
        Dim TSQL As String
        TSQL = "SELECT t4 FROM MAster2 WHERE  code in (select v1 from tran1 where VCHCODE= " & TMPVCHCODE & " )"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Party_Udhyam_No = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                RPTSTR = Recordset2.Fields(0).Value
            End If
        End If
        ' The returned value is RPTSTR, which starts empty and is set only when a non-null t4 is
        ' found.
        Return RPTSTR
    End Function
    Public Function Item_Min_Level(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Return "PENDING ****************"
    End Function
    Public Function Item_Max_Level(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Return "PENDING ****************"
    End Function
    Public Function Item_Re_Order_Level(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Return "PENDING ****************"
    End Function
    ''' <summary>
    ''' Resolves two levels of codes: from the TRAN2 line to the item's MASTER1 row, then from that
    ''' row's V45 to another MASTER1 row, whose NAME is returned.
    ''' </summary>
    Public Function Item_Type(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Item_Type = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V45 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ))"
        ' With a negative serial number, TMPVCHCODE is taken as the item's own MASTER1 code, so
        ' only the V45 hop is left.
        If TMPSRNO < 0 Then TSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V45 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ")  " ''After Tax Calucations (Freight,packing etc)
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Type = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same two-level lookup as Item_Type, but it follows V34 of the item row and returns the NAME
    ''' of the MASTER1 row it points to.
    ''' </summary>
    Public Function Item_Sales_Account(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Item_Sales_Account = ""
        Dim TSQL As String
        Dim Act_Name As String
        ' The alias m1 keeps the inner MASTER1 reference apart from the outer MASTER1 in the same
        ' statement; the negative-serial form below relies on unqualified names instead.
        TSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT m1.V34 FROM MASTER1 as m1 WHERE m1.CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & "))"
        If TMPSRNO < 0 Then TSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V34 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ")  " ''After Tax Calucations (Freight,packing etc)
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Sales_Account = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same two-level lookup, following V35 of the item row to the MASTER1 row whose NAME is
    ''' returned, or an empty string when any step finds nothing.
    ''' </summary>
    Public Function Item_Purchase_Account(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Item_Purchase_Account = ""
        Dim TSQL As String
        Dim Act_Name As String
        TSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V35 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ))"
        If TMPSRNO < 0 Then TSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V35 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ")  " ''After Tax Calucations (Freight,packing etc)
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Act_Name = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Purchase_Account = Recordset2.Fields(0).Value
        End If
    End Function
End Class
