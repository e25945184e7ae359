' Builds the printable text for one voucher line's quantities and stock figures, each function
' keyed by voucher code and line serial number. Most functions query TRAN2 through the shared
' Recordset2 on Connection2, closing it first if an earlier call left it open. Calls therefore run
' one at a time, and a caller cannot keep reading Recordset2 after another of these functions has
' run. Quantities are printed through KPMainQtyFormat, KPAltQtyFormat or KPSubQtyFormat for the
' main, alternate and sub units, and stored negatives usually print as positives. The three stock
' functions use their own local recordsets and return a single space, not an empty string, when no
' figure is found.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the T20 column of the trantype 1 line as text, or an empty string when no row
    ''' matches or the column is null.
    ''' </summary>
    Public Function Item_Description20(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""
        Dim A As String = ""

        TmpSqlStr = "SELECT T20 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        ' State 1 is adStateOpen; Recordset2 is shared by the functions of this class, so it is
        ' closed before it is reopened with a new query.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        A = ""

        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then tmpStr = Recordset2.Fields(0).Value
        End If
        Return tmpStr
    End Function
    ''' <summary>
    ''' When PRINT_ItemPrintSRNO is positive it is used instead of the stored value, so the line
    ''' prints that number; otherwise the line's own SRNO is read back. TMPDESCNO is not used.
    ''' </summary>
    Public Function Sr_No(TMPVCHCODE As Long, TMPSRNO As Long, Optional TMPDESCNO As Long = 0) As String
        Dim TmpSqlStr As String
        Dim tmpStr As String
        Dim tmpStr1 As String

        If PRINT_ItemPrintSRNO > 0 Then
            tmpStr = PRINT_ItemPrintSRNO
        Else
            tmpStr = ""
            ' The WHERE clause already fixes SRNO to TMPSRNO, so the query only confirms that the
            ' line exists; a missing row or a null value leaves the result empty.
            TmpSqlStr = "SELECT SRNO FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & "  "

            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


            tmpStr1 = ""

            If Recordset2.RecordCount > 0 Then
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    tmpStr = Recordset2.Fields(0).Value
                    ' Stored numbers above 1000 print with 1000 removed: SRNO 1004 prints "4",
                    ' while 1000 itself is not above the limit and prints "1000".
                    If Recordset2.Fields(0).Value > 1000 Then
                        tmpStr = Recordset2.Fields(0).Value - 1000
                    End If

                End If
            End If

        End If

        Sr_No = tmpStr
    End Function
    Public Function Item_Converrtion_Factor_Voucher_AU(TMPVCHCODE As Long, TMPSRNO As Long, Optional TMPDESCNO As Long = 0) As String
        Return "PENDING ****************"

    End Function

    Public Function Item_Converrtion_Factor_Voucher_SU(TMPVCHCODE As Long, TMPSRNO As Long, Optional TMPDESCNO As Long = 0) As String
        Return "PENDING ****************"

    End Function

    ''' <summary>
    ''' Current stock for the item on this line: the first query finds the item's
    ''' mastercode1/mastercode2 pair and the line date, and the second adds every tran2 V1 for that
    ''' pair dated on or before it to the item's opening figure.
    ''' </summary>
    Public Function Item_Current_Stock(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim tmpstr As String
        Dim t1 As New ADODB.Recordset
        Dim t2 As New ADODB.Recordset
        Item_Current_Stock = " "
        tmpstr = ("select mastercode1,mastercode2 ,dated,vchcode from tran2 where trantype=1 and vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " ")
        If t1.State = 1 Then t1.Close()
        ' Here 1 and 3 are adOpenKeyset and adLockOptimistic.
        t1.Open(tmpstr, Connection2, 1, 3)
        If t1.RecordCount > 0 Then
            Dim A As String
            ' The inner UNION ALL gives one transaction-sum row plus one row per masteropnitem
            ' entry, and the outer SUM adds them, ignoring a null side. For example, tran2 V1
            ' values 10 and -4 with an opening of 20 give 26. The current voucher is counted
            ' because its date meets the <= test.
            A = (" select sum(opnstock) as opnstockTotal from ( select sum(v1) as opnstock" &
            " from tran2 as t " &
            " where t.mastercode1=" & t1.Fields(0).Value & " and t.mastercode2 = " & t1.Fields(1).Value & " and t.dated <=  " & FormatDate(t1.Fields(2).Value, 0, False) & "")
            A = A + " union all"
            A = A + (" select (v1) as opnstock " & "   from masteropnitem where   mastercode1=" & t1.Fields(0).Value & "  and mastercode2 =  " & t1.Fields(1).Value & "  ) as v")
            If t2.State = 1 Then t2.Close()
            t2.Open(A, Connection2, 1, 3)
            If t2.RecordCount <> 0 Then
                ' A null sum, with no rows on either side, keeps the single-space default.
                If IsDBNull(t2.Fields(0).Value) = False Then Item_Current_Stock = KPMainQtyFormat(t2.Fields(0).Value)
                If t2.State = 1 Then t2.Close()
            End If
        End If
        If t1.State = 1 Then t1.Close()
    End Function
    ''' <summary>
    ''' Stock for an item with parameters: reads the line's ItemParameterDetails row and, through
    ''' the mc subquery, the mastercode1 of another line of the same item in the same voucher.
    ''' </summary>
    Public Function Para_Current_Stock(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim tmpstr As String
        Dim t1 As New ADODB.Recordset
        Dim t2 As New ADODB.Recordset
        Para_Current_Stock = " "
        tmpstr = "select itemcode, mastercode1,mastercode2,(select mastercode1 " & _
                 " from itemparameterdetails where itemcode = q.itemcode and vchcode = q.vchcode and itemsrno <>  q.itemsrno  ) as mc," & _
                 "vchdate,vchcode,para1 , para2 , para3 , para4 , para5 from ItemParameterDetails as q where vchcode= " & TMPVCHCODE & " and itemsrno= " & TMPSRNO & " "

        If t1.State = 1 Then t1.Close()
        t1.Open(tmpstr, Connection2, 1, 3)
        If t1.RecordCount > 0 Then
            Dim A As String
            ' Sums mainqty for the item over this voucher and vchcode 0, dated on or before this
            ' line's date.
            A = ( _
                "  select sum(mainqty) as qty" &
                " from itemparameterdetails as a " &
                " where itemcode = " & t1.Fields("itemcode").Value & " " &
                " and vchcode in ( " & t1.Fields("vchcode").Value & " , 0) and vchdate <=  " & FormatDate(t1.Fields("vchdate").Value, 0, False) & " ")
            ' Further limits the sum to vouchers that hold a row of the same item whose
            ' mastercode1 equals mc; a null mc is written into the SQL as NULL.
            A = A &
                "   and " &
                " vchcode in (select vchcode from ItemParameterDetails where " & _
                " mastercode1 = " & If(IsDBNull(t1.Fields("mc").Value), "NULL", t1.Fields("mc").Value) & "  and itemcode  = a.itemcode )  "



            ' The values from t1 are already copied into A, so t1 is closed before the sum query
            ' runs.
            If t1.State = 1 Then t1.Close()
            If t2.State = 1 Then t2.Close()
            t2.Open(A, Connection2, 1, 3)
            If t2.RecordCount <> 0 Then
                ' A null sum keeps the single-space default.
                If IsDBNull(t2.Fields(0).Value) = False Then Para_Current_Stock = KPMainQtyFormat(t2.Fields(0).Value)
                If t2.State = 1 Then t2.Close()
            End If
        End If
        If t1.State = 1 Then t1.Close()
    End Function

    ''' <summary>
    ''' Bin stock: reads the MasterBinItem row for this voucher and mcsrno, then sums v1 for the
    ''' same mastercode dated on or before that row's date.
    ''' </summary>
    Public Function Bin_Current_Stock(TMPVCHCODE As Long, TMPSRNO As Long) As String

        Dim tmpstr As String
        Dim t1 As New ADODB.Recordset
        Dim t2 As New ADODB.Recordset

        Bin_Current_Stock = " "
        tmpstr = ("select mastercode,mastercode2 ,dated,vchcode from MasterBinItem where  vchcode=" & TMPVCHCODE & " and mcsrno=" & TMPSRNO & " ")
        If t2.State = 1 Then t2.Close()
        t2.Open(tmpstr, Connection2, 1, 3)
        If t2.RecordCount > 0 Then
            Dim A As String
            A = ("  select sum(v1) as opnstock" &
                   " from MasterBinItem as t " &
                   " where t.mastercode=" & t2.Fields(0).Value & "" &
                   " and t.dated <=  " & FormatDate(t2.Fields(2).Value, 0, False) & "")
            ' Leaves out the row's own voucher, so the figure covers other vouchers only, unlike
            ' Item_Current_Stock, which counts the current voucher.
            A = A & " and t.vchcode <> " & t2.Fields(3).Value & ""
            If t1.State = 1 Then t1.Close()
            ' 3 is adUseClient; a client-side cursor lets RecordCount report the actual row count.
            t1.CursorLocation = 3
            t1.Open(A, Connection2, 1, 3)
            If t1.RecordCount > 0 Then
                If IsDBNull(t1.Fields(0).Value) = False Then Bin_Current_Stock = KPMainQtyFormat(t1.Fields(0).Value)
                If t1.State = 1 Then t1.Close()
            End If
        End If
        If t2.State = 1 Then t2.Close()


    End Function
    ''' <summary>
    ''' Main-unit quantity as "billed" or "billed + free", taken from V1 and v66. Trantype 1001 is
    ''' accepted here but not by the alternate-unit and sub-unit functions.
    ''' </summary>
    Public Function Quantity_Main_Unit(TMPVCHCODE As Long, TMPSRNO As Long, Optional TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""
        Dim BILLEDQTY As Double
        Dim FREEQTY As Double

        TmpSqlStr = "SELECT V1,v66,vchtype FROM TRAN2 WHERE TRANTYPE in (1,5,1001) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Quantity_Main_Unit = ""

        If Recordset2.RecordCount > 0 Then
            BILLEDQTY = 0.0
            FREEQTY = 0.0
            ' The values pass through KPMainQtyFormat here, before the sign handling, and again
            ' when the output is built.
            If IsDBNull(Recordset2.Fields(0).Value) = False Then BILLEDQTY = KPMainQtyFormat(Recordset2.Fields(0).Value)
            If IsDBNull(Recordset2.Fields(1).Value) = False Then FREEQTY = KPMainQtyFormat(Recordset2.Fields(1).Value)


            ' For vchtype 9 both signs are flipped instead of made positive, so V1 5 prints -5 and
            ' V1 -5 prints 5. Other types print absolute values: V1 -5 with v66 -1 gives "5 + 1".
            If Recordset2.Fields(2).Value = 9 Then
                BILLEDQTY = BILLEDQTY * -1
                FREEQTY = FREEQTY * -1
            Else
                If BILLEDQTY < 0 Then BILLEDQTY = BILLEDQTY * -1
                If FREEQTY < 0 Then FREEQTY = FREEQTY * -1
            End If


            ' A zero free quantity drops the " + free" part, so only the billed figure prints.
            If FREEQTY = 0 Then
                tmpStr = KPMainQtyFormat(BILLEDQTY)
            Else
                tmpStr = KPMainQtyFormat(BILLEDQTY) & " + " & KPMainQtyFormat(FREEQTY)
            End If
        End If
        Return tmpStr
    End Function

    ''' <summary>
    ''' Same shape as Quantity_Main_Unit for the alternate unit, using V5 and v69 with
    ''' KPAltQtyFormat, without the vchtype 9 rule and without trantype 1001.
    ''' </summary>
    Public Function Quantity_Alt_Unit(TMPVCHCODE As Long, TMPSRNO As Long, Optional TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""
        Dim BILLEDQTY As Double
        Dim FREEQTY As Double

        TmpSqlStr = "SELECT V5,v69 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Quantity_Alt_Unit = ""

        If Recordset2.RecordCount > 0 Then
            BILLEDQTY = 0.0
            FREEQTY = 0.0
            If IsDBNull(Recordset2.Fields(0).Value) = False Then BILLEDQTY = KPAltQtyFormat(Recordset2.Fields(0).Value)
            If IsDBNull(Recordset2.Fields(1).Value) = False Then FREEQTY = KPAltQtyFormat(Recordset2.Fields(1).Value)
            If BILLEDQTY < 0 Then BILLEDQTY = BILLEDQTY * -1
            If FREEQTY < 0 Then FREEQTY = FREEQTY * -1

            If FREEQTY = 0 Then
                tmpStr = KPAltQtyFormat(BILLEDQTY)
            Else
                tmpStr = KPAltQtyFormat(BILLEDQTY) & " + " & KPAltQtyFormat(FREEQTY)
            End If
        End If
        Return tmpStr
    End Function

    ''' <summary>
    ''' Sub-unit version, using V8 and v72 with KPSubQtyFormat; negatives print as positives and a
    ''' zero free quantity drops the " + free" part.
    ''' </summary>
    Public Function Quantity_Sub_Unit(TMPVCHCODE As Long, TMPSRNO As Long, Optional TMPDESCNO As Long = 0) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""
        Dim BILLEDQTY As Double
        Dim FREEQTY As Double

        TmpSqlStr = "SELECT V8,v72 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Quantity_Sub_Unit = ""

        If Recordset2.RecordCount > 0 Then
            BILLEDQTY = 0.0
            FREEQTY = 0.0
            If IsDBNull(Recordset2.Fields(0).Value) = False Then BILLEDQTY = KPSubQtyFormat(Recordset2.Fields(0).Value)
            If IsDBNull(Recordset2.Fields(1).Value) = False Then FREEQTY = KPSubQtyFormat(Recordset2.Fields(1).Value)
            If BILLEDQTY < 0 Then BILLEDQTY = BILLEDQTY * -1
            If FREEQTY < 0 Then FREEQTY = FREEQTY * -1

            If FREEQTY = 0 Then
                tmpStr = KPSubQtyFormat(BILLEDQTY)
            Else
                tmpStr = KPSubQtyFormat(BILLEDQTY) & " + " & KPSubQtyFormat(FREEQTY)
            End If
        End If
        Return tmpStr
    End Function



    ''' <summary>
    ''' Billed main-unit quantity V1 alone, printed without sign; the result is empty when the row
    ''' is missing or the value is null.
    ''' </summary>
    Public Function Quantity_Billed_Main_Unit(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""

        TmpSqlStr = "SELECT V1  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                tmpStr = KPMainQtyFormat(Recordset2.Fields(0).Value)
                ' A negative value is negated and formatted again, so -3 prints as 3.
                If Recordset2.Fields(0).Value < 0 Then tmpStr = KPMainQtyFormat(Recordset2.Fields(0).Value * (-1))

            End If
        End If
        Return tmpStr
    End Function


    ''' <summary>
    ''' Billed alternate-unit quantity V5, with the same rules: no sign, and empty when missing or
    ''' null.
    ''' </summary>
    Public Function Quantity_Billed_Alt_Unit(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""

        TmpSqlStr = "SELECT V5  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                tmpStr = KPAltQtyFormat(Recordset2.Fields(0).Value)
                If Recordset2.Fields(0).Value < 0 Then tmpStr = KPAltQtyFormat(Recordset2.Fields(0).Value * (-1))

            End If
        End If
        Return tmpStr
    End Function

    ''' <summary>
    ''' Billed sub-unit quantity V8, with the same rules: no sign, and empty when missing or null.
    ''' </summary>
    Public Function Quantity_Billed_Sub_Unit(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""

        TmpSqlStr = "SELECT V8  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                tmpStr = KPSubQtyFormat(Recordset2.Fields(0).Value)
                If Recordset2.Fields(0).Value < 0 Then tmpStr = KPSubQtyFormat(Recordset2.Fields(0).Value * (-1))
            End If
        End If
        Return tmpStr
    End Function

    ''' <summary>
    ''' Free main-unit quantity from v136, negated in the SQL. Unlike Quantity_Main_Unit, which
    ''' reads v66 for free goods, this reads v136. The sign is dropped afterwards either way.
    ''' </summary>
    Public Function Quantity_Free_Main_Unit(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""

        TmpSqlStr = "SELECT v136 * -1  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                tmpStr = KPMainQtyFormat(Recordset2.Fields(0).Value)
                If Recordset2.Fields(0).Value < 0 Then tmpStr = KPMainQtyFormat(Recordset2.Fields(0).Value * (-1))
                ' A zero free quantity prints as empty, not as a formatted zero, so lines without
                ' free goods show nothing.
                If Recordset2.Fields(0).Value = 0 Then tmpStr = ""
            End If
        End If

        Return tmpStr
    End Function


    ''' <summary>
    ''' Free alternate-unit quantity from v69, with the same rules: -2 prints "2", and 0 prints an
    ''' empty string.
    ''' </summary>
    Public Function Quantity_Free_Alt_Unit(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim TmpSqlStr As String = ""

        TmpSqlStr = "SELECT v69 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TmpSqlStr, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                tmpStr = KPAltQtyFormat(Recordset2.Fields(0).Value)
                If Recordset2.Fields(0).Value < 0 Then tmpStr = KPAltQtyFormat(Recordset2.Fields(0).Value * (-1))
                If Recordset2.Fields(0).Value = 0 Then tmpStr = ""
            End If
        End If

        Return tmpStr
    End Function

End Class
