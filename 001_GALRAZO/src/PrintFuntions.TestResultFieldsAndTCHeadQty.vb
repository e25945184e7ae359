' Reads single fields from one TRAN2 row, chosen by voucher code and serial number, and returns
' them as strings for printing. Every function follows the same steps: it builds a SELECT from its
' two Long arguments, closes the shared Recordset2 if it is open, and reopens it on Connection2.
' It then copies the first row's field if a row exists and the field is not DBNull, and otherwise
' returns an empty string. The Test_ functions read rows with TRANTYPE 1 or 5, and the TC_Head_
' functions read rows with TRANTYPE 6 or 7, or only 6 for the two quantities. Because every
' function reuses Recordset2, each call discards whatever that recordset held before, so a caller
' must not loop over Recordset2 while calling any of them.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns column t1 of the matching row. An empty result means either that no row matched or
    ''' that t1 was null, and the caller cannot tell which.
    ''' </summary>
    Public Function Test_Parameter(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Parameter = ""
        ' The type list is built from concatenated constants. For TMPSRNO = 3 and TMPVCHCODE = 120
        ' the text becomes "SELECT t1 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = 3 AND VCHCODE=
        ' 120 ". There is no ORDER BY, so if a type 1 row and a type 5 row share these keys, the
        ' database decides which one comes first.
        sSql = "SELECT t1 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' State 1 is the ADO open state. Closing first is required because calling Open on a
        ' recordset that is already open raises an error.
        If Recordset2.State = 1 Then Recordset2.Close()
        ' The values 2 and 3 are the ADO cursor type and lock type for a dynamic cursor with
        ' optimistic locking. Every function here passes the same pair.
        Recordset2.Open(sSql, Connection2, 2, 3)
        ' This guard keeps the field read from running when nothing matched, so the function keeps
        ' its empty default.
        If Recordset2.RecordCount > 0 Then
            ' Only the first row is read. Assigning to the String return value converts the field
            ' value implicitly.
            If IsDBNull(Recordset2("t1").Value) = False Then Test_Parameter = Recordset2("t1").Value
        End If
    End Function

    ''' <summary>
    ''' Same lookup as Test_Parameter, but it returns column t2.
    ''' </summary>
    Public Function Test_Field_Nature(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Field_Nature = ""
        sSql = "SELECT t2 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t2").Value) = False Then Test_Field_Nature = Recordset2("t2").Value
        End If
    End Function

    ''' <summary>
    ''' Same pattern, reading column t5. This file reads neither t3 nor t4.
    ''' </summary>
    Public Function Test_Standard_value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Standard_value = ""
        sSql = "SELECT t5 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t5").Value) = False Then Test_Standard_value = Recordset2("t5").Value
        End If
    End Function

    ''' <summary>
    ''' Reads t18, which lies outside the t6 to t15 block used by the Test_Actual_Value functions.
    ''' </summary>
    Public Function Test_Method_value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Method_value = ""
        sSql = "SELECT t18 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t18").Value) = False Then Test_Method_value = Recordset2("t18").Value
        End If
    End Function

    ''' <summary>
    ''' Test_Actual_ValueN reads column t(N+5). For example, Value1 reads t6, Value5 reads t10 and
    ''' Value10 reads t15. Adding or renumbering one of these functions means keeping that offset of
    ''' five.
    ''' </summary>
    Public Function Test_Actual_Value1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value1 = ""
        sSql = "SELECT t6 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t6").Value) = False Then Test_Actual_Value1 = Recordset2("t6").Value
        End If
    End Function
    ''' <summary>
    ''' The second actual value, read from t7 following the N+5 rule.
    ''' </summary>
    Public Function Test_Actual_Value2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value2 = ""
        sSql = "SELECT t7 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t7").Value) = False Then Test_Actual_Value2 = Recordset2("t7").Value
        End If
    End Function

    Public Function Test_Actual_Value3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value3 = ""
        sSql = "SELECT t8 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t8").Value) = False Then Test_Actual_Value3 = Recordset2("t8").Value
        End If
    End Function

    Public Function Test_Actual_Value4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value4 = ""
        sSql = "SELECT t9 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t9").Value) = False Then Test_Actual_Value4 = Recordset2("t9").Value
        End If
    End Function

    ''' <summary>
    ''' Value5 reads t10 following the N+5 rule.
    ''' </summary>
    Public Function Test_Actual_Value5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value5 = ""
        sSql = "SELECT t10 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t10").Value) = False Then Test_Actual_Value5 = Recordset2("t10").Value
        End If
    End Function
    Public Function Test_Actual_Value6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value6 = ""
        sSql = "SELECT t11 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t11").Value) = False Then Test_Actual_Value6 = Recordset2("t11").Value
        End If
    End Function

    Public Function Test_Actual_Value7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value7 = ""
        sSql = "SELECT t12 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t12").Value) = False Then Test_Actual_Value7 = Recordset2("t12").Value
        End If
    End Function

    Public Function Test_Actual_Value8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value8 = ""
        sSql = "SELECT t13 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t13").Value) = False Then Test_Actual_Value8 = Recordset2("t13").Value
        End If
    End Function
    ''' <summary>
    ''' Value9 reads t14.
    ''' </summary>
    Public Function Test_Actual_Value9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value9 = ""
        sSql = "SELECT t14 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t14").Value) = False Then Test_Actual_Value9 = Recordset2("t14").Value
        End If
    End Function
    ''' <summary>
    ''' Value10 reads t15, which is the last column in the block.
    ''' </summary>
    Public Function Test_Actual_Value10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Actual_Value10 = ""
        sSql = "SELECT t15 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("t15").Value) = False Then Test_Actual_Value10 = Recordset2("t15").Value
        End If
    End Function

    ''' <summary>
    ''' Reads V11 and passes it through KPMainQtyFormat. Unlike the text fields above, the result is
    ''' whatever the formatter returns rather than the raw column.
    ''' </summary>
    Public Function Test_Qty_Main(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Qty_Main = ""
        sSql = "SELECT V11 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            ' A null V11 skips the formatter entirely, so the function returns an empty string and
            ' does not format a zero.
            If IsDBNull(Recordset2("V11").Value) = False Then Test_Qty_Main = KPMainQtyFormat(Recordset2("V11").Value)
        End If
    End Function


    ''' <summary>
    ''' Same as Test_Qty_Main, but it reads V12 and formats it with KPAltQtyFormat.
    ''' </summary>
    Public Function Test_Qty_Alt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Qty_Alt = ""
        sSql = "SELECT V12 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("V12").Value) = False Then Test_Qty_Alt = KPAltQtyFormat(Recordset2("V12").Value)
        End If
    End Function
    ''' <summary>
    ''' Reads V13 and formats it with KPSubQtyFormat. Together with the two functions above, this
    ''' covers the V11 to V13 quantity columns.
    ''' </summary>
    Public Function Test_Qty_Sub(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Qty_Sub = ""
        sSql = "SELECT V13 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("V13").Value) = False Then Test_Qty_Sub = KPSubQtyFormat(Recordset2("V13").Value)
        End If
    End Function


    ''' <summary>
    ''' Returns a name from master1 rather than a TRAN2 value. The correlated subquery finds the
    ''' master1 row whose code equals this TRAN2 row's mastercode2.
    ''' </summary>
    Public Function Test_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Name = ""
        ' If no master1 row has that code, the subquery yields NULL, and the IsDBNull test turns
        ' that into an empty string. The same empty result appears when the TRAN2 row itself is
        ' missing.
        sSql = "SELECT (Select name from master1 where code=TRAN2.mastercode2) as m1 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("m1").Value) = False Then Test_Name = Recordset2("m1").Value
        End If
    End Function

    ''' <summary>
    ''' The main, alt and sub unit names come from master1 rows keyed by V14, V15 and V16
    ''' respectively. Each uses the same subquery pattern as Test_Name and aliases the result as m1.
    ''' </summary>
    Public Function Test_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Main_Unit = ""
        sSql = "SELECT (Select name from master1 where code=TRAN2.V14) as m1 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("m1").Value) = False Then Test_Main_Unit = Recordset2("m1").Value
        End If
    End Function

    ''' <summary>
    ''' Same subquery pattern keyed by V15, so the field lookup below still uses the alias m1.
    ''' </summary>
    Public Function Test_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Alt_Unit = ""
        sSql = "SELECT (Select name from master1 where code=TRAN2.V15) as m1 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("m1").Value) = False Then Test_Alt_Unit = Recordset2("m1").Value
        End If
    End Function
    ''' <summary>
    ''' Same subquery pattern keyed by V16.
    ''' </summary>
    Public Function Test_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        Test_Sub_Unit = ""
        sSql = "SELECT (Select name from master1 where code=TRAN2.V16) as m1 FROM TRAN2 WHERE TRANTYPE in (" & 1 & "," & 5 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("m1").Value) = False Then Test_Sub_Unit = Recordset2("m1").Value
        End If
    End Function

    ''' <summary>
    ''' The TC head functions switch to rows with TRANTYPE 6 or 7. The name comes from master1
    ''' through Mastercode1, not through mastercode2 as in Test_Name.
    ''' </summary>
    Public Function TC_Head_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        TC_Head_Name = ""
        sSql = "SELECT (Select name from master1 where code=TRAN2.Mastercode1) as m1 FROM TRAN2 WHERE TRANTYPE in (" & 6 & "," & 7 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2("m1").Value) = False Then TC_Head_Name = Recordset2("m1").Value
        End If
    End Function

    ''' <summary>
    ''' Reads V1 from type 6 or type 7 rows and returns it formatted rather than as raw text.
    ''' </summary>
    Public Function TC_Head_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        TC_Head_Percentage = ""
        sSql = "SELECT V1 FROM TRAN2 WHERE TRANTYPE in (" & 6 & "," & 7 & ") AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            ' CDbl runs before formatting, so a non-numeric V1 raises a cast exception instead of
            ' returning an empty string. The second argument, 2, is passed through unchanged to
            ' FormatAmount2.
            If IsDBNull(Recordset2("V1").Value) = False Then TC_Head_Percentage = NumberToWords.FormatAmount2(CDbl(Recordset2("V1").Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Only TRANTYPE 6 rows are searched here. A head stored as type 7 therefore still gets a name
    ''' and percentage from the functions above, but an empty main quantity.
    ''' </summary>
    Public Function TC_Head_Qty_Main(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        TC_Head_Qty_Main = ""
        ' The closing bracket is concatenated as its own piece, which gives "TRANTYPE in (6) AND
        ' SRNO = ...". The leading space on the next fragment keeps the SQL words apart.
        sSql = "SELECT V2 FROM TRAN2 WHERE TRANTYPE in (" & 6 & ")" & " AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then

            ' A null V2 returns an empty string without calling KPMainQtyFormat.
            If IsDBNull(Recordset2("V2").Value) = False Then TC_Head_Qty_Main = KPMainQtyFormat(Recordset2("V2").Value)
        End If
    End Function
    ''' <summary>
    ''' Reads v3 from type 6 rows only and formats it with KPAltQtyFormat. The column name is
    ''' spelled in lowercase both in the SELECT and in the field lookup.
    ''' </summary>
    Public Function TC_Head_Qty_Alt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim sSql As String
        TC_Head_Qty_Alt = ""
        sSql = "SELECT v3 FROM TRAN2 WHERE TRANTYPE in (" & 6 & ")" & " AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sSql, Connection2, 2, 3)
        If Recordset2.RecordCount > 0 Then
            ' The alias and the field lookup must stay spelled the same. If the name is changed in
            ' the SELECT but not here, the field read fails at runtime.
            If IsDBNull(Recordset2("v3").Value) = False Then TC_Head_Qty_Alt = KPAltQtyFormat(Recordset2("v3").Value)
        End If
    End Function
End Class
