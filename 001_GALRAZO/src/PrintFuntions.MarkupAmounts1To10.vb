' Builds printable text about markups for one voucher line item: a "+"-joined markup-basis label
' read from a TRAN2 row, and single or summed markup amounts read from DiscountMarkup and passed
' through NumberToWords.FormatAmount2 with 2 as the second argument. Every method reuses the
' shared DatabaseHandles.Recordset2 on Connection2, closing it if open and reopening it with its
' own query, so rows a caller was reading from Recordset2 are discarded by the next call, and two
' of these calls cannot be interleaved over one recordset. Each method returns an empty string
' when no row matches or the value read is null.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns a label with up to five suffixes, one per markup slot, joined by "+". The number of
    ''' suffixes comes from the TRAN2 values v27..v31. Each suffix's text comes from a nature code
    ''' looked up in disstructure for slots 1 to 5.
    ''' </summary>
    Public Function Markup_Basis_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim TMPSTR As String = ""
        ' The select order is relied on by index below. Fields 0-4 are v27..v31, fields 5-7 are
        ' master1 names for v4, v7 and v10, and fields 8-12 are the natureDisc codes for srno 1-5
        ' under mastercode v83. Reordering this list breaks every Fields(n) lookup.
        Dim s As String = "  SELECT v27,v28,v29,v30,v31,"
        s = s & "(select m.name from master1 as m where m.code = tran2.v4) as m,"
        s = s & "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        s = s & "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        s = s & "(select b1.natureDisc from disstructure as b1 where b1.srno=1 and b1.mastercode =tran2.v83) as dsc1,"
        s = s & "(select b2.natureDisc from disstructure as b2 where b2.srno=2 and b2.mastercode =tran2.v83) as dsc2,"
        s = s & "(select b3.natureDisc from disstructure as b3 where b3.srno=3 and b3.mastercode =tran2.v83) as dsc3,"
        s = s & "(select b4.natureDisc from disstructure as b4 where b4.srno=4 and b4.mastercode =tran2.v83) as dsc4,"
        s = s & "(select b5.natureDisc from disstructure as b5 where b5.srno=5 and b5.mastercode =tran2.v83) as dsc5 "
        ' Voucher and item numbers are joined into the SQL as numbers, and only TRANTYPE=1 rows
        ' qualify. Only the current (first) row is read if several match.
        s = s & " FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' State 1 is adStateOpen. Closing first is what lets Open reuse the shared recordset;
        ' without it Open would fail on an already-open object.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Each slot suffix stays empty when its nature code is null or is not one of 0 to 4.
        Dim YMKOption As String = ""
        Dim MMKOption As String = ""
        Dim AMKOption As String = ""
        Dim SMKOption As String = ""
        Dim WMKOption As String = ""
        Dim XMKOption As String = ""
        Dim MarkWithoutPrefix As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' Nature code mapping for slot 1: 0 gives "%", 1 gives "/Amt", and 2, 3 or 4 give "/"
            ' plus the master1 name for v4, v7 or v10. For example, code 2 with v4 naming "Pcs"
            ' yields "/Pcs".
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(8).Value) Then
                If DatabaseHandles.Recordset2.Fields(8).Value = 0 Then
                    MMKOption = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 1 Then
                    MMKOption = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 2 Then
                    MMKOption = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 3 Then
                    MMKOption = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 4 Then
                    MMKOption = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Same mapping as slot 1, applied to the slot 2 nature code in field 9.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(9).Value) Then
                If DatabaseHandles.Recordset2.Fields(9).Value = 0 Then
                    AMKOption = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 1 Then
                    AMKOption = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 2 Then
                    AMKOption = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 3 Then
                    AMKOption = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 4 Then
                    AMKOption = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Same mapping, applied to the slot 3 nature code in field 10.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(10).Value) Then
                If DatabaseHandles.Recordset2.Fields(10).Value = 0 Then
                    SMKOption = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 1 Then
                    SMKOption = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 2 Then
                    SMKOption = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 3 Then
                    SMKOption = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 4 Then
                    SMKOption = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Same mapping, applied to the slot 4 nature code in field 11.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(11).Value) Then
                If DatabaseHandles.Recordset2.Fields(11).Value = 0 Then
                    WMKOption = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 1 Then
                    WMKOption = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 2 Then
                    WMKOption = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 3 Then
                    WMKOption = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 4 Then
                    WMKOption = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Same mapping, applied to the slot 5 nature code in field 12.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(12).Value) Then
                If DatabaseHandles.Recordset2.Fields(12).Value = 0 Then
                    XMKOption = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 1 Then
                    XMKOption = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 2 Then
                    XMKOption = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 3 Then
                    XMKOption = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 4 Then
                    XMKOption = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If

            ' These five checks run in order, and each non-zero one replaces the whole label. The
            ' last non-zero of v27..v31 therefore decides how many suffixes appear. For example,
            ' v27=5, v28=0, v29=2, v30=0, v31=0 with suffixes "%", "/Amt", "%" gives "%+/Amt+%".
            If DatabaseHandles.Recordset2.Fields(0).Value <> 0 Then
                MarkWithoutPrefix = ""
                MarkWithoutPrefix = MarkWithoutPrefix & MMKOption
            End If

            ' A non-zero v28 overrides the one-suffix label, whether or not v27 was set.
            If DatabaseHandles.Recordset2.Fields(1).Value <> 0 Then
                MarkWithoutPrefix = ""
                MarkWithoutPrefix = MarkWithoutPrefix & MMKOption & "+" & AMKOption
            End If
            ' A non-zero v29 yields three suffixes. A slot whose suffix is empty still adds its
            ' "+", so text like "%++/Pcs" can appear.
            If DatabaseHandles.Recordset2.Fields(2).Value <> 0 Then
                MarkWithoutPrefix = ""
                MarkWithoutPrefix = MarkWithoutPrefix & MMKOption & "+" & AMKOption & "+" & SMKOption
            End If
            ' A non-zero v30 yields the first four suffixes.
            If DatabaseHandles.Recordset2.Fields(3).Value <> 0 Then
                MarkWithoutPrefix = ""
                MarkWithoutPrefix = MarkWithoutPrefix & MMKOption & "+" & AMKOption & "+" & SMKOption & "+" & WMKOption
            End If
            ' A non-zero v31 always yields all five suffixes, whatever v27..v30 hold.
            If DatabaseHandles.Recordset2.Fields(4).Value <> 0 Then
                MarkWithoutPrefix = ""
                MarkWithoutPrefix = MarkWithoutPrefix & MMKOption & "+" & AMKOption & "+" & SMKOption & "+" & WMKOption & "+" & XMKOption
            End If
        End If
        ' The result is empty when no TRAN2 row matched or when v27..v31 are all zero.
        TMPSTR = MarkWithoutPrefix
        Markup_Basis_All = TMPSTR
    End Function
    ''' <summary>
    ''' Adds MarkupAmount1 through MarkupAmount5 in SQL for the item and formats the sum. Columns 6
    ''' to 10 are not included. If any of the five columns is null, the SQL sum is null and the
    ''' function returns "".
    ''' </summary>
    Public Function Multiple_Markup_Amount_Item_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Multiple_Markup_Amount_Item_Total = ""
        ' TMPSRNO is matched against DiscountMarkup.itemsrno. For example, amounts 10.5, 2, 0, 0
        ' and 0 give 12.5, which is then passed to FormatAmount2.
        Dim s As String = "SELECT (MarkupAmount1+MarkupAmount2+MarkupAmount3+MarkupAmount4+MarkupAmount5) as amt FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' Closes the shared recordset if it is still open from an earlier call, so that Open can
        ' reuse it.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        ' With no matching row, the empty string set at the start is returned unchanged.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' CDbl converts the provider's numeric type before formatting. Only the first matching
            ' row is used.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Multiple_Markup_Amount_Item_Total = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Returns the item's MarkupAmount1 as formatted text, or "" when there is no row or the value
    ''' is null. Markup_Amount2 through Markup_Amount10 follow the same pattern with their own
    ''' column.
    ''' </summary>
    Public Function Markup_Amount1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount1 = ""
        ' The selected column name must match the function's slot number, because the value is
        ' read back positionally as Fields(0).
        Dim s As String = "SELECT MarkupAmount1 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' Reuses the shared recordset, so any rows a caller was reading from it are discarded
        ' here.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        ' Both an absent row and a null column give "", so callers cannot tell these two cases
        ' apart.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount1 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount2 for the voucher item. This value is also part of the total built in
    ''' Multiple_Markup_Amount_Item_Total.
    ''' </summary>
    Public Function Markup_Amount2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount2 = ""
        Dim s As String = "SELECT MarkupAmount2 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount2 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount3 for the voucher item. This value is also part of the total built in
    ''' Multiple_Markup_Amount_Item_Total.
    ''' </summary>
    Public Function Markup_Amount3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount3 = ""
        Dim s As String = "SELECT MarkupAmount3 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount3 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount4 for the voucher item. This value is also part of the total built in
    ''' Multiple_Markup_Amount_Item_Total.
    ''' </summary>
    Public Function Markup_Amount4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount4 = ""
        Dim s As String = "SELECT MarkupAmount4 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount4 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount5, the last column counted in Multiple_Markup_Amount_Item_Total.
    ''' </summary>
    Public Function Markup_Amount5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount5 = ""
        Dim s As String = "SELECT MarkupAmount5 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount5 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount6. This column and those after it are outside the five-column total,
    ''' so printing them does not change that sum.
    ''' </summary>
    Public Function Markup_Amount6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount6 = ""
        Dim s As String = "SELECT MarkupAmount6 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount6 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount7, read alone. It is not part of any total here.
    ''' </summary>
    Public Function Markup_Amount7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount7 = ""
        Dim s As String = "SELECT MarkupAmount7 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount7 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount8, read alone. It is not part of any total here.
    ''' </summary>
    Public Function Markup_Amount8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount8 = ""
        Dim s As String = "SELECT MarkupAmount8 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount8 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount9, read alone. It is not part of any total here.
    ''' </summary>
    Public Function Markup_Amount9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount9 = ""
        Dim s As String = "SELECT MarkupAmount9 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount9 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
    ''' <summary>
    ''' Formatted MarkupAmount10, the highest markup column read in this class.
    ''' </summary>
    Public Function Markup_Amount10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim MyStr As String
        Markup_Amount10 = ""
        ' Same lookup keys as the other amount functions, itemsrno and VCHCODE, so all ten
        ' functions read from the same DiscountMarkup row.
        Dim s As String = "SELECT MarkupAmount10 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(s, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MyStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The value is converted with CDbl and formatted to two places, matching the other
            ' amount functions so printed columns line up consistently.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Markup_Amount10 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If
    End Function
End Class
