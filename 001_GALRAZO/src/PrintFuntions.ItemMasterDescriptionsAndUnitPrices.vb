' Looks up single item-master columns for printing, either through a voucher line or straight from
' an item code. Each lookup builds an SQL string, closes the shared DatabaseHandles.Recordset2 if
' it is open, reopens it on DatabaseHandles.Connection2 and reads the first field of the current
' row. A caller must therefore finish with that recordset before calling any of these functions.
' The description and unit-price functions read a MASTER1 column: with TMPSRNO of zero or more
' they reach the item through the TRAN2 row for that voucher and serial number, and with a
' negative TMPSRNO they treat TMPVCHCODE as the MASTER1 code itself. The three MRP functions
' instead total quantity times price over the matching TRAN2 rows.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns column T4 of the item master for a voucher line, or an empty string when no row
    ''' matches or the value is null. The two parameters mean different things depending on the sign
    ''' of TMPSRNO, as the branch below shows.
    ''' </summary>
    Function Item_Description4_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        ' Voucher-line mode: the subquery takes MASTERCODE1 from the TRAN2 row with TRANTYPE 1,
        ' this serial number and this voucher code, and the outer query reads T4 for that item. If
        ' several TRAN2 rows match, IN can return several items, and only the first row's value is
        ' used.
        TMPSQLSTR = "SELECT T4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        ' A negative TMPSRNO switches to direct mode, where TMPVCHCODE holds the MASTER1 code; for
        ' example (57, -1) reads T4 of the item whose CODE is 57.
        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT T4 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If

        ' State 1 is the ADO open state, and Open on a recordset that is already open raises an
        ' error, so the shared recordset is closed first. This also drops whatever another caller
        ' was reading from it.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        ' Only the current, first row is read; a null column leaves the empty default in place.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Return retStr

    End Function
    ''' <summary>
    ''' Same lookup as Item_Description4_Master but for column T71, with the same negative-TMPSRNO
    ''' direct mode.
    ''' </summary>
    Function Item_Description5_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT T71 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT T71 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If

        ' Closing the shared recordset before reopening is required in every function here, since
        ' they all reuse the same Recordset2 object.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Return retStr

    End Function
    ''' <summary>
    ''' Returns column T72 by the same two lookup modes; a null value or no row gives an empty
    ''' string.
    ''' </summary>
    Function Item_Description6_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT T72 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT T72 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Return retStr

    End Function
    ''' <summary>
    ''' Returns column T73, following the same voucher-line or direct-code lookup.
    ''' </summary>
    Function Item_Description7_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT T73 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT T73 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Return retStr

    End Function

    ''' <summary>
    ''' Returns column T74 by the same rules.
    ''' </summary>
    Function Item_Description8_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT T74 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT T74 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Return retStr

    End Function
    ''' <summary>
    ''' Returns column T75 by the same rules.
    ''' </summary>
    Function Item_Description9_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT T75 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT T75 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Return retStr

    End Function
    ''' <summary>
    ''' Returns column T76 by the same rules; T4 and T71 to T76 are the seven columns read by this
    ''' group of description functions.
    ''' </summary>
    Function Item_Description10_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT T76 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT T76 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Return retStr

    End Function

    ''' <summary>
    ''' Returns one of the columns T51 to T70 of the item master, or all twenty joined together when
    ''' no valid number is given. TMPDESCNO selects the column, and TMPSRNO chooses between
    ''' voucher-line and direct-code lookup as in the description functions.
    ''' </summary>
    Function Item_Opt_Field(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim RESULT As String
        Dim FieldName As String = "T51"

        ' Numbers 1 to 20 map onto the column name by adding 50: TMPDESCNO 3 gives T53 and 20
        ' gives T70. Zero (the default), negatives and values above 20 keep T51 here but take the
        ' combined branch below, so FieldName is not used for them.
        If TMPDESCNO > 0 And TMPDESCNO <= 20 Then
            FieldName = "T" & (50 + TMPDESCNO)
        End If

        Dim TMPSQLSTR As String
        Dim LASTDATE As String

        RESULT = ""

        ' The range test is repeated so that the query shape matches the column choice made above.
        If TMPDESCNO > 0 And TMPDESCNO <= 20 Then
            TMPSQLSTR = "SELECT " & FieldName & " FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

            If TMPSRNO < 0 Then
                TMPSQLSTR = "SELECT " & FieldName & " FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
            End If
        Else
            ' Out-of-range TMPDESCNO: the query joins T51 through T70 in order, with ' ; ' between
            ' them, inside SQL using & as the concatenation operator, so the connected database
            ' must accept that operator. The result comes back as one text column.
            TMPSQLSTR = "SELECT T51 & ' ; ' & T52 & ' ; ' & T53& ' ; ' & T54& ' ; ' & T55& ' ; ' & T56& ' ; ' & T57& ' ; ' & T58 & ' ; ' & T59 & ' ; ' & T60 & ' ; ' & T61 & ' ; ' & T62 & ' ; ' & T63 & ' ; ' & T64 & ' ; ' & T65 & ' ; ' & T66 & ' ; ' & T67 & ' ; ' & T68 & ' ; ' & T69 & ' ; ' & T70  FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

            ' Direct-code mode for the combined list, with TMPVCHCODE as the MASTER1 code.
            If TMPSRNO < 0 Then
                TMPSQLSTR = "SELECT T51 & ' ; ' & T52 & ' ; ' & T53& ' ; ' & T54& ' ; ' & T55& ' ; ' & T56& ' ; ' & T57& ' ; ' & T58 & ' ; ' & T59 & ' ; ' & T60 & ' ; ' & T61 & ' ; ' & T62 & ' ; ' & T63 & ' ; ' & T64 & ' ; ' & T65 & ' ; ' & T66 & ' ; ' & T67 & ' ; ' & T68 & ' ; ' & T69 & ' ; ' & T70 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & " "
            End If
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        ' Whichever query was built, only Fields(0) of the first row is read, and null leaves
        ' RESULT empty.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then RESULT = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Return RESULT

    End Function
    ''' <summary>
    ''' Returns column V19 of the item master as a formatted price string, using the same two lookup
    ''' modes as the description functions.
    ''' </summary>
    Function Item_Sale_Price_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT V19 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT V19 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' CDbl converts the stored value before KPPriceFormat formats it; a value that cannot
            ' be converted to Double raises an exception instead of returning the empty string. No
            ' row or a null gives an empty string, not a formatted zero.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = KPPriceFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Returns column V21 formatted by KPPriceFormat, with the same lookup modes and an empty
    ''' result on null or no row.
    ''' </summary>
    Function Item_Sale_Price_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT V21 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT V21 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = KPPriceFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
        End If
        Return retStr

    End Function

    ''' <summary>
    ''' Returns column V20 formatted the same way; the sale-price columns are not in name order,
    ''' since main is V19, alt is V20 and sub is V21.
    ''' </summary>
    Function Item_Sale_Price_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT V20 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT V20 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = KPPriceFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
        End If
        Return retStr

    End Function
    ''' <summary>
    ''' Returns column V22 formatted by KPPriceFormat, with the same lookup modes.
    ''' </summary>
    Function Item_Purchase_Price_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT V22 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT V22 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = KPPriceFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
        End If
        Return retStr
    End Function

    ''' <summary>
    ''' Returns column V24; as with sale prices, the sub unit uses the highest column and the alt
    ''' unit the middle one.
    ''' </summary>
    Function Item_Purchase_Price_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT V24 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT V24 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = KPPriceFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
        End If
        Return retStr
    End Function

    ''' <summary>
    ''' Returns column V23 formatted by KPPriceFormat; purchase prices run main V22, alt V23, sub
    ''' V24.
    ''' </summary>
    Function Item_Purchase_Price_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim TMPSQLSTR, LASTDATE As String

        TMPSQLSTR = "SELECT V23 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "

        If TMPSRNO < 0 Then
            TMPSQLSTR = "SELECT V23 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & "  "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then retStr = KPPriceFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
        End If
        Return retStr

    End Function

    ''' <summary>
    ''' Totals v56 times v145 over every TRAN2 row with TRANTYPE 1 for this voucher and serial
    ''' number, reading TRAN2 directly rather than MASTER1. There is no direct-code mode here: a
    ''' negative TMPSRNO is put into the WHERE clause as it is.
    ''' </summary>
    Function Item_MRP_Price_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim retStr = ""
        Dim LASTDATE As String
        Dim TmpQty, Tmpprice, tmpnetprice As Double
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT v56,v145 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        ' The total starts at zero, so no matching rows still produce a formatted zero rather than
        ' an empty string.
        tmpnetprice = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF

                ' Both values are reset on each row so that a null in one row counts as zero
                ' instead of carrying over the previous row's value.
                TmpQty = 0
                Tmpprice = 0

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TmpQty = CDbl(DatabaseHandles.Recordset2.Fields(0).Value)
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                    Tmpprice = CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If

                ' Worked example: rows (2, 10.5) and (-1, 4) give 21 + (-4) = 17.
                tmpnetprice = tmpnetprice + (TmpQty * Tmpprice)
                ' MoveNext is needed to reach EOF; without it the loop would never end.
                DatabaseHandles.Recordset2.MoveNext()
            End While

        End If

        retStr = NumberToWords.FormatAmount2(tmpnetprice, 2)
        ' A negative total is formatted as its absolute value, so -15 prints the same as 15 and
        ' the sign is lost in the result.
        If tmpnetprice < 0 Then
            retStr = NumberToWords.FormatAmount2(tmpnetprice * -1, 2)
        End If
        Return retStr


    End Function
    ''' <summary>
    ''' Same totalling as Item_MRP_Price_Main_Unit but with v147 as the per-unit price column.
    ''' </summary>
    Function Item_MRP_Price_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr = ""
        Dim LASTDATE As String
        Dim TmpQty, Tmpprice, tmpnetprice As Double
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT v56,v147 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        tmpnetprice = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Every matching row adds v56 times v147; a null in either column contributes zero.
            While Not DatabaseHandles.Recordset2.EOF

                TmpQty = 0
                Tmpprice = 0

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TmpQty = CDbl(DatabaseHandles.Recordset2.Fields(0).Value)
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                    Tmpprice = CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If

                tmpnetprice = tmpnetprice + (TmpQty * Tmpprice)
                DatabaseHandles.Recordset2.MoveNext()
            End While

        End If

        retStr = NumberToWords.FormatAmount2(tmpnetprice, 2)
        ' Negative totals are again printed without their sign.
        If tmpnetprice < 0 Then
            retStr = NumberToWords.FormatAmount2(tmpnetprice * -1, 2)
        End If
        Return retStr
    End Function

    ''' <summary>
    ''' Same totalling with v146 as the price column; across the three MRP functions main uses v145,
    ''' alt v146 and sub v147.
    ''' </summary>
    Function Item_MRP_Price_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr = ""
        Dim LASTDATE As String
        Dim TmpQty, Tmpprice, tmpnetprice As Double
        Dim TMPSQLSTR As String
        TMPSQLSTR = "SELECT v56,v146 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSQLSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        LASTDATE = ""
        tmpnetprice = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF

                TmpQty = 0
                Tmpprice = 0

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TmpQty = CDbl(DatabaseHandles.Recordset2.Fields(0).Value)
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                    Tmpprice = CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If

                ' Example: a single row with v56 of -3 and v146 of 5 gives -15, which the sign
                ' check below turns into 15 before formatting.
                tmpnetprice = tmpnetprice + (TmpQty * Tmpprice)
                DatabaseHandles.Recordset2.MoveNext()
            End While

        End If

        retStr = NumberToWords.FormatAmount2(tmpnetprice, 2)
        If tmpnetprice < 0 Then
            retStr = NumberToWords.FormatAmount2(tmpnetprice * -1, 2)
        End If
        Return retStr


    End Function

End Class
