' Builds the discount and markup texts printed for one line item of a voucher; each method takes a
' voucher code and an item serial number and returns a display string. Each querying method runs
' its own SQL through the shared DatabaseHandles.Recordset2 on Connection2 and closes it first if
' it is still open. Calls must therefore run one at a time, and each result must be read before
' the next call reopens the recordset. Discount amounts come from DiscountMarkup, while the net
' price, the joined markup values and the markup bases come from the TRAN2 row with TRANTYPE 1.
' The five Markup_Basis methods differ only in which disstructure serial number, 1 to 5, supplies
' the basis code, and a missing row gives an empty string.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns an item's discount amounts joined with "+". The highest-numbered nonzero Discount
    ''' column decides how many Disamt columns are joined, always counting from Disamt1.
    ''' </summary>
    Public Function Discount_Amount_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim DiscountAmount As String
        Dim SqlDiscountAmount As String
        Dim MyDiscountAmount As String = ""


        ' Columns 0 to 4 are the Discount1 to Discount5 values tested against zero, and columns 5
        ' to 9 are the Disamt1 to Disamt5 amounts that get printed; the If blocks below index them
        ' by this position.
        SqlDiscountAmount = "SELECT Discount1,Discount2 ,Discount3 ,Discount4,Discount5,Disamt1,Disamt2,Disamt3,Disamt4,Disamt5 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        ' Recordset2 is shared by every querying method here, so a recordset left open by an
        ' earlier call is closed before reuse; State 1 is the ADO open state.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlDiscountAmount, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        DiscountAmount = ""
        MyDiscountAmount = ""

        ' Only the current, first row is read; with no rows the result stays empty.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' The five checks run in order, and each one that passes clears the text and rebuilds
            ' it, so the last passing check wins. Example: Discount1 = 10, Discount2 = 5,
            ' Discount3 to Discount5 = 0, Disamt1 = 12.5 and Disamt2 = 4 give "12.5+4".
            If DatabaseHandles.Recordset2.Fields(0).Value <> 0 Then
                MyDiscountAmount = ""

                MyDiscountAmount = MyDiscountAmount & DatabaseHandles.Recordset2.Fields(5).Value

            End If
            If DatabaseHandles.Recordset2.Fields(1).Value <> 0 Then
                MyDiscountAmount = ""

                MyDiscountAmount = MyDiscountAmount & DatabaseHandles.Recordset2.Fields(5).Value & "+" & DatabaseHandles.Recordset2.Fields(6).Value

            End If
            ' A later check does not need the earlier Discount columns to be nonzero. With only
            ' Discount3 nonzero, the text is still Disamt1+Disamt2+Disamt3, whatever the first two
            ' amounts hold.
            If DatabaseHandles.Recordset2.Fields(2).Value <> 0 Then
                MyDiscountAmount = ""
                MyDiscountAmount = MyDiscountAmount & DatabaseHandles.Recordset2.Fields(5).Value & "+" & DatabaseHandles.Recordset2.Fields(6).Value & "+" & DatabaseHandles.Recordset2.Fields(7).Value
            End If
            If DatabaseHandles.Recordset2.Fields(3).Value <> 0 Then
                MyDiscountAmount = ""

                MyDiscountAmount = MyDiscountAmount & DatabaseHandles.Recordset2.Fields(5).Value & "+" & DatabaseHandles.Recordset2.Fields(6).Value & "+" & DatabaseHandles.Recordset2.Fields(7).Value & "+" & DatabaseHandles.Recordset2.Fields(8).Value

            End If
            If DatabaseHandles.Recordset2.Fields(4).Value <> 0 Then
                MyDiscountAmount = ""

                MyDiscountAmount = MyDiscountAmount & DatabaseHandles.Recordset2.Fields(5).Value & "+" & DatabaseHandles.Recordset2.Fields(6).Value & "+" & DatabaseHandles.Recordset2.Fields(7).Value & "+" & DatabaseHandles.Recordset2.Fields(8).Value & "+" & DatabaseHandles.Recordset2.Fields(9).Value

            End If

        End If

        Discount_Amount_All = MyDiscountAmount

    End Function

    ''' <summary>
    ''' Returns V21 of the item's TRAN2 row, passed through KPPriceFormat, or an empty string when
    ''' no row matches or V21 is null.
    ''' </summary>
    Public Function Nett_Price_After_Discount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Nett_Price_After_Discount = ""

        Dim SqlTotalPrice As String


        ' The row is chosen by SRNO and VCHCODE and limited to TRANTYPE 1, the same filter the
        ' markup queries below use, so they all describe the same line item; if several rows
        ' match, only the first is read.
        SqlTotalPrice = "SELECT V21 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlTotalPrice, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Nett_Price_After_Discount = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The null check keeps DBNull away from KPPriceFormat, so a null V21 prints as empty.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Nett_Price_After_Discount = KPPriceFormat(DatabaseHandles.Recordset2.Fields(0).Value)

        End If
    End Function
    Public Function Multiple_Discount_Item_Total_Opr_On(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Multiple_Discount_Item_Total_Opr_On = "PENDING*******"
    End Function

    ''' <summary>
    ''' Reads V27 to V31 of the matching TRAN2 row as one column. The SQL joins them with " + "
    ''' and the joined text is returned as it is.
    ''' </summary>
    Public Function Multiple_Markup_Basis_Item_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Multiple_Markup_Basis_Item_Total = ""

        Dim SqlTotalPrice As String


        ' The five markup values are joined inside the SQL, so the recordset returns a single
        ' column and field 0 holds the whole text.
        SqlTotalPrice = "SELECT ( V27 & ' + ' & V28 & ' + ' & V29 & ' + ' & V30 & ' + ' & V31 ) AS MARKUP FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlTotalPrice, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Multiple_Markup_Basis_Item_Total = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null joined value leaves the return value empty.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Multiple_Markup_Basis_Item_Total = CStr(DatabaseHandles.Recordset2.Fields(0).Value)

        End If
    End Function

    ''' <summary>
    ''' Returns the unit text for the first markup level of an item. The natureDisc code is taken
    ''' from the disstructure row with srno 1 whose mastercode equals the item's V83, and that code
    ''' picks the text.
    ''' </summary>
    Public Function Markup_Basis1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Basis1 = ""

        Dim MarkupBasis As String


        ' Columns 0 to 2 are the master1 names for the item's V4, V7 and V10 codes, and column 3
        ' is the natureDisc code; the branches below read them by position, so the select order
        ' must stay as built here.
        MarkupBasis = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        MarkupBasis = MarkupBasis + "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        MarkupBasis = MarkupBasis + "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        MarkupBasis = MarkupBasis + "(select natureDisc from disstructure where srno=1 and mastercode =tran2.v83) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Opening replaces whatever an earlier method left in the shared Recordset2.
        DatabaseHandles.Recordset2.Open(MarkupBasis, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        Markup_Basis1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' When no disstructure row matches, the code is null and the result stays empty; codes
            ' outside 0 to 4 also leave it empty.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                ' Code 0 gives "%" and code 1 gives "/Amt"; codes 2, 3 and 4 give "/" followed by
                ' the name in column 0, 1 or 2. Example: code 3 with a V7 master named Box gives
                ' "/Box".
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    Markup_Basis1 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    Markup_Basis1 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    Markup_Basis1 = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    Markup_Basis1 = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    Markup_Basis1 = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup and mapping as Markup_Basis1, but the basis code comes from the disstructure row
    ''' with srno 2.
    ''' </summary>
    Public Function Markup_Basis2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Basis2 = ""

        Dim MarkupBasis As String


        MarkupBasis = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        MarkupBasis = MarkupBasis + "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        MarkupBasis = MarkupBasis + "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        ' Only the srno in this subquery differs from the other Markup_Basis queries; the column
        ' order must match theirs, or the field indexes below point at the wrong values.
        MarkupBasis = MarkupBasis + "(select natureDisc from disstructure where srno=2 and mastercode =tran2.v83) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(MarkupBasis, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        Markup_Basis2 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                ' Same mapping as in Markup_Basis1: 0 gives "%", 1 gives "/Amt", and 2 to 4 append
                ' the V4, V7 or V10 master name.
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    Markup_Basis2 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    Markup_Basis2 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    Markup_Basis2 = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    Markup_Basis2 = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    Markup_Basis2 = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup and mapping as Markup_Basis1, with the basis code read from the disstructure row
    ''' with srno 3.
    ''' </summary>
    Public Function Markup_Basis3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Basis3 = ""

        Dim MarkupBasis As String


        MarkupBasis = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        MarkupBasis = MarkupBasis + "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        MarkupBasis = MarkupBasis + "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        ' The srno 3 here is the only part of this query that differs from its siblings.
        MarkupBasis = MarkupBasis + "(select natureDisc from disstructure where srno=3 and mastercode =tran2.v83) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(MarkupBasis, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        Markup_Basis3 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    Markup_Basis3 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    Markup_Basis3 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    Markup_Basis3 = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    Markup_Basis3 = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    Markup_Basis3 = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Same lookup and mapping as Markup_Basis1, with the basis code read from the disstructure row
    ''' with srno 4.
    ''' </summary>
    Public Function Markup_Basis4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Basis4 = ""

        Dim MarkupBasis As String


        MarkupBasis = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        MarkupBasis = MarkupBasis + "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        MarkupBasis = MarkupBasis + "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        MarkupBasis = MarkupBasis + "(select natureDisc from disstructure where srno=4 and mastercode =tran2.v83) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(MarkupBasis, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        Markup_Basis4 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null code, from a missing disstructure row, leaves the empty string set above.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    Markup_Basis4 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    Markup_Basis4 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    Markup_Basis4 = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    Markup_Basis4 = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    Markup_Basis4 = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup and mapping as Markup_Basis1, with the basis code read from the disstructure row
    ''' with srno 5.
    ''' </summary>
    Public Function Markup_Basis5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Basis5 = ""

        Dim MarkupBasis As String


        MarkupBasis = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        MarkupBasis = MarkupBasis + "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        MarkupBasis = MarkupBasis + "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        MarkupBasis = MarkupBasis + "(select natureDisc from disstructure where srno=5 and mastercode =tran2.v83) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(MarkupBasis, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        Markup_Basis5 = ""
        ' As in the other four methods, a missing TRAN2 row gives an empty result.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    Markup_Basis5 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    Markup_Basis5 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    Markup_Basis5 = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    Markup_Basis5 = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    Markup_Basis5 = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
    End Function
End Class
