' Builds the discount text printed against one item line of a voucher. Each function assembles a
' SQL query from the voucher code and item serial number. It runs the query through the shared
' DatabaseHandles.Recordset2 on Connection2 and reads only the first row returned. The basis
' functions turn a numeric nature value from disstructure into a suffix: "%", "/Amt", or "/" plus
' a name looked up in master1. The amount functions read DiscountAmount columns from
' DiscountMarkup and pass them through NumberToWords.FormatAmount2. Every call closes and reopens
' the same recordset, so a caller can't keep reading Recordset2 across calls to these functions.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the basis text for the fifth discount slot of one item line: the tran2 row with
    ''' TRANTYPE 1 matching the given SRNO and VCHCODE. An empty string comes back when no row is
    ''' found, when the nature value is null, or when it is outside 0 to 4.
    ''' </summary>
    Public Function Discount_Basis5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim DiscBasis As String = ""
        Dim Grid_DiscBasis5 As String
        ' The three scalar subqueries turn the codes in tran2 columns v4, v7 and v10 into master1
        ' names, giving result columns 0, 1 and 2. Column 3, dsc, is the natureDisc of the
        ' disstructure row with srno 5 whose mastercode equals tran2.v82. The field indexes used
        ' below depend on this column order.
        Dim Mst_string As String = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        Mst_string = Mst_string & "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        Mst_string = Mst_string & "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        Mst_string = Mst_string & "(select natureDisc from disstructure where srno=5 and mastercode =tran2.v82) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""

        ' Recordset2 is shared by every function in this class. If its state is open (1), it must
        ' be closed before it can be reopened with a new query, and any rows a caller was still
        ' reading from it are dropped.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Grid_DiscBasis5 = ""
        ' Reads the first row only if RecordCount reports a positive count; otherwise DiscBasis
        ' keeps its empty initial value.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) = False Then
                ' The same field is compared against each value in turn. A value that matches none
                ' of 0 to 4 falls through every branch and leaves the result empty.
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    DiscBasis = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    DiscBasis = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    ' Values 2, 3 and 4 pick the name in column 0, 1 or 2. Worked example: nature
                    ' 2 with a v4 name of "Box" gives "/Box", nature 0 gives "%", and nature 1
                    ' gives "/Amt".
                    DiscBasis = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    DiscBasis = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    DiscBasis = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
        ' Returns DiscBasis, which was given a value only inside the branches above.
        Return DiscBasis
    End Function

    ''' <summary>
    ''' Builds one combined basis string for discount slots 1 to 5 of an item line by joining each
    ''' slot's basis text with "+". How many slots are joined depends on the v22 to v26 columns of
    ''' the same tran2 row.
    ''' </summary>
    Public Function Discount_Basis_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim Grid_DiscBasis_All As String = ""
        Dim Grid_DiscBasis1 As String
        Dim Grid_DiscBasis2 As String
        Dim Grid_DiscBasis3 As String
        Dim Grid_DiscBasis4 As String
        Dim Grid_DiscBasis5 As String

        ' Columns 0 to 4 are v22 to v26. Columns 5 to 7 are the three master1 names. Columns 8 to
        ' 12 are the natureDisc values for disstructure srno 1 to 5. Every Fields index below
        ' relies on these positions.
        Dim Mst_string As String = "  SELECT v22,v23,v24,v25,v26,"
        Mst_string = Mst_string & "(select m.name from master1 as m where m.code = tran2.v4) as m,"
        Mst_string = Mst_string & "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        Mst_string = Mst_string & "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        Mst_string = Mst_string & "(select b1.natureDisc from disstructure as b1 where b1.srno=1 and b1.mastercode =tran2.v82) as dsc1,"
        Mst_string = Mst_string & "(select b2.natureDisc from disstructure as b2 where b2.srno=2 and b2.mastercode =tran2.v82) as dsc2,"
        Mst_string = Mst_string & "(select b3.natureDisc from disstructure as b3 where b3.srno=3 and b3.mastercode =tran2.v82) as dsc3,"
        Mst_string = Mst_string & "(select b4.natureDisc from disstructure as b4 where b4.srno=4 and b4.mastercode =tran2.v82) as dsc4,"
        Mst_string = Mst_string & "(select b5.natureDisc from disstructure as b5 where b5.srno=5 and b5.mastercode =tran2.v82) as dsc5 "
        ' Uses the same filter as Discount_Basis5, so both functions read the same tran2 row for a
        ' given voucher and serial number.
        Mst_string = Mst_string & " FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        ' As elsewhere, the shared recordset is closed if open, then reopened for this query.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Grid_DiscBasis_All = ""
        Grid_DiscBasis1 = ""
        Grid_DiscBasis2 = ""
        Grid_DiscBasis3 = ""
        Grid_DiscBasis4 = ""
        Grid_DiscBasis5 = ""
        Grid_DiscBasis_All = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Slot 1 is decoded from column 8 with the same 0 to 4 mapping as Discount_Basis5. The
            ' names are always taken from columns 5 to 7. A null or unmatched nature leaves this
            ' slot's text empty.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(8).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(8).Value = 0 Then
                    Grid_DiscBasis1 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 1 Then
                    Grid_DiscBasis1 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 2 Then
                    Grid_DiscBasis1 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 3 Then
                    Grid_DiscBasis1 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 4 Then
                    Grid_DiscBasis1 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If

            ' Slot 2 is decoded from column 9, with the same rules and the same name columns as
            ' slot 1.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(9).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(9).Value = 0 Then
                    Grid_DiscBasis2 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 1 Then
                    Grid_DiscBasis2 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 2 Then
                    Grid_DiscBasis2 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 3 Then
                    Grid_DiscBasis2 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 4 Then
                    Grid_DiscBasis2 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If

            ' Slot 3 is decoded from column 10.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(10).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(10).Value = 0 Then
                    Grid_DiscBasis3 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 1 Then
                    Grid_DiscBasis3 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 2 Then
                    Grid_DiscBasis3 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 3 Then
                    Grid_DiscBasis3 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 4 Then
                    Grid_DiscBasis3 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Slot 4 is decoded from column 11.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(11).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(11).Value = 0 Then
                    Grid_DiscBasis4 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 1 Then
                    Grid_DiscBasis4 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 2 Then
                    Grid_DiscBasis4 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 3 Then
                    Grid_DiscBasis4 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 4 Then
                    Grid_DiscBasis4 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Slot 5 is decoded from column 12.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(12).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(12).Value = 0 Then
                    Grid_DiscBasis5 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 1 Then
                    Grid_DiscBasis5 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 2 Then
                    Grid_DiscBasis5 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 3 Then
                    Grid_DiscBasis5 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 4 Then
                    Grid_DiscBasis5 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Each test below rebuilds the whole string from scratch. The last nonzero column
            ' among v22 to v26 therefore decides how many slot texts are joined, and lower slots
            ' are included even when their own column is zero.
            If DatabaseHandles.Recordset2.Fields(0).Value <> 0 Then
                Grid_DiscBasis_All = ""
                Grid_DiscBasis_All = Grid_DiscBasis_All & Grid_DiscBasis1
            End If
            If DatabaseHandles.Recordset2.Fields(1).Value <> 0 Then
                Grid_DiscBasis_All = ""
                Grid_DiscBasis_All = Grid_DiscBasis_All & Grid_DiscBasis1 & "+" & Grid_DiscBasis2
            End If
            ' Worked example: v22 = 10, v23 = 0, v24 = 5, v25 = 0, v26 = 0, with natures 0, null
            ' and 1 for slots 1 to 3. The v24 test wins and gives "%++/Amt", because the empty
            ' second slot still keeps both of its separators.
            If DatabaseHandles.Recordset2.Fields(2).Value <> 0 Then
                Grid_DiscBasis_All = ""
                Grid_DiscBasis_All = Grid_DiscBasis_All & Grid_DiscBasis1 & "+" & Grid_DiscBasis2 & "+" & Grid_DiscBasis3
            End If
            If DatabaseHandles.Recordset2.Fields(3).Value <> 0 Then
                Grid_DiscBasis_All = ""
                Grid_DiscBasis_All = Grid_DiscBasis_All & Grid_DiscBasis1 & "+" & Grid_DiscBasis2 & "+" & Grid_DiscBasis3 & "+" & Grid_DiscBasis4
            End If
            ' Only a nonzero v26 joins all five slots. When all five columns are zero, none of the
            ' tests fire and the result stays empty.
            If DatabaseHandles.Recordset2.Fields(4).Value <> 0 Then
                Grid_DiscBasis_All = ""
                Grid_DiscBasis_All = Grid_DiscBasis_All & Grid_DiscBasis1 & "+" & Grid_DiscBasis2 & "+" & Grid_DiscBasis3 & "+" & Grid_DiscBasis4 & "+" & Grid_DiscBasis5
            End If
        End If

        ' Also returns an empty string when no tran2 row matched.
        Return Grid_DiscBasis_All
    End Function
    ''' <summary>
    ''' Returns the formatted sum of DiscountAmount1 to DiscountAmount5 for one item line.
    ''' DiscountMarkup is matched on itemsrno and VCHCODE, with the serial number going into
    ''' itemsrno rather than an SRNO column.
    ''' </summary>
    Public Function Multiple_Discount_Amount_Item_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Discount_Amount_Item_Total As String
        Dim Discount_Amount As String = ""

        ' The addition is done in SQL. Under standard SQL rules, a null in any of the five columns
        ' makes the whole sum null, so the function then returns an empty string rather than a
        ' partial total.
        Dim Mst_string2 As String = "SELECT (DiscountAmount1+DiscountAmount2+DiscountAmount3+DiscountAmount4+DiscountAmount5) as amt FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        ' This reopen replaces whatever Recordset2 held, including rows left by the basis
        ' functions above.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string2, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Discount_Amount_Item_Total = ""
        ' Only the first row is read. If several DiscountMarkup rows share the same itemsrno and
        ' voucher, which one comes first is not fixed, because the query has no ORDER BY.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' CDbl converts the database value to Double before it is passed to
                ' NumberToWords.FormatAmount2 with 2 as the second argument. Every amount function
                ' here uses this same call.
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        ' The function returns Discount_Amount, which stays empty when no row or a null sum was
        ' found.
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Returns the formatted DiscountAmount1 of one item line. Discount_Amount2 to
    ''' Discount_Amount10 follow exactly these steps and differ only in the column they select.
    ''' </summary>
    Public Function Discount_Amount1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim Discount_Amount As String = ""

        ' The selected column is the only part of the query that changes between the ten
        ' single-amount functions. The row filter matches Multiple_Discount_Amount_Item_Total.
        Dim Mst_string As String = "SELECT DiscountAmount1 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        ' With no matching row, or a null value in the column, the empty initial value is
        ' returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Worked example: a stored DiscountAmount1 of 12.5 becomes the Double 12.5 and is
                ' passed as FormatAmount2(12.5, 2).
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount2 the same way as Discount_Amount1. Like every function here, it
    ''' discards whatever Recordset2 held before the call.
    ''' </summary>
    Public Function Discount_Amount2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim Discount_Amount As String = ""

        ' Only the column name differs from Discount_Amount1's query.
        Dim Mst_string As String = "SELECT DiscountAmount2 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount3 for the item line, returning an empty string on no row or a null
    ''' value.
    ''' </summary>
    Public Function Discount_Amount3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Discount_Amount As String = ""

        ' The same itemsrno and VCHCODE filter is used, so all the amount functions address the
        ' same DiscountMarkup row.
        Dim Mst_string As String = "SELECT DiscountAmount3 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount4 with the same first-row, null-to-empty behaviour.
    ''' </summary>
    Public Function Discount_Amount4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim Discount_Amount As String = ""

        Dim Mst_string As String = "SELECT DiscountAmount4 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount5 with the same first-row, null-to-empty behaviour.
    ''' </summary>
    Public Function Discount_Amount5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Discount_Amount As String = ""

        Dim Mst_string As String = "SELECT DiscountAmount5 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount6. This column is outside the five summed by
    ''' Multiple_Discount_Amount_Item_Total, so it never appears in that total.
    ''' </summary>
    Public Function Discount_Amount6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Discount_Amount As String = ""

        Dim Mst_string As String = "SELECT DiscountAmount6 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount7, which is likewise excluded from the five-column total.
    ''' </summary>
    Public Function Discount_Amount7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim Discount_Amount As String = ""

        Dim Mst_string As String = "SELECT DiscountAmount7 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount8, which is likewise excluded from the five-column total.
    ''' </summary>
    Public Function Discount_Amount8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim Discount_Amount As String = ""

        Dim Mst_string As String = "SELECT DiscountAmount8 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount9, which is likewise excluded from the five-column total.
    ''' </summary>
    Public Function Discount_Amount9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim Discount_Amount As String = ""

        Dim Mst_string As String = "SELECT DiscountAmount9 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Discount_Amount
    End Function

    ''' <summary>
    ''' Reads DiscountAmount10, the highest amount column read in this class, with the same steps as
    ''' the others.
    ''' </summary>
    Public Function Discount_Amount10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String

        Dim Discount_Amount As String = ""

        ' Selects DiscountAmount10 from the same row that the other amount functions address.
        Dim Mst_string As String = "SELECT DiscountAmount10 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Mst_string, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim Discount_Amount_Tmp As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Discount_Amount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        ' Returns an empty string unless a first row with a non-null DiscountAmount10 was found.
        Return Discount_Amount
    End Function

End Class
