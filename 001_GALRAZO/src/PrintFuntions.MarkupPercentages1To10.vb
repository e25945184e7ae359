' Produces the discount and markup text printed for one line of a voucher, by querying the
' database for one voucher code and one item serial number at a time. Discount_Percentage_All
' reads five discount values, each value's nature code and three names tied to the line, and joins
' them into one string such as 5%+2/Amt. Markup_Percentage1 through Markup_Percentage10 each read
' one markup column and pass it with the argument 2 to
' NumberToWords.ConvDecimalDigits_DCCurrencies. Every function reuses DatabaseHandles.Recordset2
' on DatabaseHandles.Connection2. Each closes whatever that recordset held and leaves its own rows
' open afterwards, so a call replaces rows a caller was still reading. Each returns an empty
' string when no row matches or the value is null.
Imports ADODB
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Builds the discount text for one voucher line. It lists each nonzero discount among the
    ''' five, in slot order 1 to 5, puts after each a suffix chosen by that slot's nature code, and
    ''' joins the pieces with plus signs. Only the current row of the query is read. With no row, or
    ''' when every discount is null or zero, the result is an empty string.
    ''' </summary>
    Public Function Discount_Percentage_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        ' Suffix for discount slot 1, set from the nature code in field 8; the other four play the
        ' same part for fields 9 to 12. It stays empty when the code is null or outside 0 to 4, so
        ' the number then prints with no suffix.
        Dim Dsc1Drcr As String
        Dim Dsc2Drcr As String
        Dim Dsc3Drcr As String
        Dim Dsc4Drcr As String
        Dim Dsc5Drcr As String
        Discount_Percentage_All = ""

        Dim Markup As String
        Dim Discount As String
        Dim qrystring As String


        ' The column order fixes every Fields(n) index read below. Fields 0 to 4 are Discount1 to
        ' Discount5. Fields 5 to 7 are names from master1 for the codes in tran2.v4, v7 and v10.
        ' Fields 8 to 12 are the natureDisc codes for disstructure srno 1 to 5. Reordering this
        ' SELECT shifts all of them.
        qrystring = "  SELECT dm.Discount1,dm.Discount2,dm.Discount3,dm.Discount4,dm.discount5,"
        qrystring = qrystring + "(select m.name from master1 as m where m.code = tran2.v4) as m,"
        qrystring = qrystring + "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        qrystring = qrystring + "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        ' Each discount slot n is paired with the disstructure row whose srno is n under the
        ' master code in tran2.v82, so slot 3's nature comes from srno 3.
        qrystring = qrystring + "(select b1.natureDisc from disstructure as b1 where b1.srno=1 and b1.mastercode =tran2.v82) as dsc1,"
        qrystring = qrystring + "(select b2.natureDisc from disstructure as b2 where b2.srno=2 and b2.mastercode =tran2.v82) as dsc2,"
        qrystring = qrystring + "(select b3.natureDisc from disstructure as b3 where b3.srno=3 and b3.mastercode =tran2.v82) as dsc3,"
        qrystring = qrystring + "(select b4.natureDisc from disstructure as b4 where b4.srno=4 and b4.mastercode =tran2.v82) as dsc4,"
        qrystring = qrystring + "(select b5.natureDisc from disstructure as b5 where b5.srno=5 and b5.mastercode =tran2.v82) as dsc5 "
        ' The left join keeps the TRAN2 row even when no DiscountMarkup row exists; the discount
        ' fields then come back null and are skipped, while the nature codes and names may still
        ' be filled.
        qrystring = qrystring + " FROM TRAN2  left join DiscountMarkup as dm on dm.vchcode = tran2.vchcode and dm.itemsrno = tran2.srno "
        ' Both keys are Long, so they enter the text as plain digits. TRANTYPE=1 limits the match
        ' to that transaction type, which the markup queries below do not check.
        qrystring = qrystring & "  WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND tran2.VCHCODE= " & TMPVCHCODE & " "


        ' State 1 is adStateOpen. An open recordset must be closed before Open can run on the same
        ' object, and closing it drops whatever the shared recordset held before.
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)


        ' Discount must start as an empty string: when no row comes back, the StartsWith call near
        ' the end would otherwise run on Nothing and throw.
        Markup = ""
        Dsc1Drcr = ""
        Dsc2Drcr = ""
        Dsc3Drcr = ""
        Dsc4Drcr = ""
        Dsc5Drcr = ""
        Discount = ""

        ' Only the row the recordset is positioned on is read; if the keys match more than one
        ' TRAN2 row, the others are ignored.
        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            ' Nature code for slot 1: 0 gives a percent sign and 1 gives /Amt. Codes 2, 3 and 4
            ' give a slash followed by the name in field 5, 6 or 7. For example, code 3 with field
            ' 6 holding Dozen gives /Dozen.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(8).Value) = False Then
                If (DatabaseHandles.Recordset2.Fields(8).Value = 0) Then
                    Dsc1Drcr = "%"
                ElseIf (DatabaseHandles.Recordset2.Fields(8).Value = 1) Then
                    Dsc1Drcr = "/Amt"
                ElseIf (DatabaseHandles.Recordset2.Fields(8).Value = 2) Then
                    Dsc1Drcr = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(8).Value = 3) Then
                    Dsc1Drcr = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(8).Value = 4) Then
                    Dsc1Drcr = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If

            ' Slot 2 repeats the same mapping on field 9, using the same three names in fields 5
            ' to 7.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(9).Value) = False Then
                If (DatabaseHandles.Recordset2.Fields(9).Value = 0) Then
                    Dsc2Drcr = "%"
                ElseIf (DatabaseHandles.Recordset2.Fields(9).Value = 1) Then
                    Dsc2Drcr = "/Amt"
                ElseIf (DatabaseHandles.Recordset2.Fields(9).Value = 2) Then
                    Dsc2Drcr = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(9).Value = 3) Then
                    Dsc2Drcr = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(9).Value = 4) Then
                    Dsc2Drcr = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If


            ' Slot 3 repeats the same mapping on field 10.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(10).Value) = False Then
                If (DatabaseHandles.Recordset2.Fields(10).Value = 0) Then
                    Dsc3Drcr = "%"
                ElseIf (DatabaseHandles.Recordset2.Fields(10).Value = 1) Then
                    Dsc3Drcr = "/Amt"
                ElseIf (DatabaseHandles.Recordset2.Fields(10).Value = 2) Then
                    Dsc3Drcr = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(10).Value = 3) Then
                    Dsc3Drcr = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(10).Value = 4) Then
                    Dsc3Drcr = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If

            ' Slot 4 repeats the same mapping on field 11.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(11).Value) = False Then

                If (DatabaseHandles.Recordset2.Fields(11).Value = 0) Then
                    Dsc4Drcr = "%"
                ElseIf (DatabaseHandles.Recordset2.Fields(11).Value = 1) Then
                    Dsc4Drcr = "/Amt"
                ElseIf (DatabaseHandles.Recordset2.Fields(11).Value = 2) Then
                    Dsc4Drcr = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(11).Value = 3) Then
                    Dsc4Drcr = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(11).Value = 4) Then
                    Dsc4Drcr = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If

            End If


            ' Slot 5 repeats the same mapping on field 12.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(12).Value) = False Then

                If (DatabaseHandles.Recordset2.Fields(12).Value = 0) Then
                    Dsc5Drcr = "%"
                ElseIf (DatabaseHandles.Recordset2.Fields(12).Value = 1) Then
                    Dsc5Drcr = "/Amt"
                ElseIf (DatabaseHandles.Recordset2.Fields(12).Value = 2) Then
                    Dsc5Drcr = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(12).Value = 3) Then
                    Dsc5Drcr = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf (DatabaseHandles.Recordset2.Fields(12).Value = 4) Then
                    Dsc5Drcr = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If

            ' Slot 1 is appended without a leading plus. A null or zero value is skipped entirely,
            ' suffix included, even when its nature code is set.
            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then
                If (DatabaseHandles.Recordset2.Fields(0).Value <> 0) Then
                    Discount = Discount & DatabaseHandles.Recordset2.Fields(0).Value & "" & Dsc1Drcr
                End If
            End If


            ' Later slots always prepend a plus, so when slot 1 is skipped the text begins with
            ' one; that plus is removed at the end.
            If (IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False) Then
                If (DatabaseHandles.Recordset2.Fields(1).Value <> 0) Then
                    Discount = Discount & "+" & DatabaseHandles.Recordset2.Fields(1).Value & "" & Dsc2Drcr
                End If
            End If

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False) Then
                If (DatabaseHandles.Recordset2.Fields(2).Value <> 0) Then
                    Discount = Discount & "+" & DatabaseHandles.Recordset2.Fields(2).Value & "" & Dsc3Drcr
                End If
            End If

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) = False) Then
                If (DatabaseHandles.Recordset2.Fields(3).Value <> 0) Then
                    Discount = Discount & "+" & DatabaseHandles.Recordset2.Fields(3).Value & "" & Dsc4Drcr
                End If
            End If

            ' Worked case: Discount1 0, Discount2 5 with code 0, Discount3 and Discount4 null, and
            ' Discount5 2 with code 1. That gives +5%+2/Amt at this point.
            If (IsDBNull(DatabaseHandles.Recordset2.Fields(4).Value) = False) Then
                If (DatabaseHandles.Recordset2.Fields(4).Value <> 0) Then
                    Discount = Discount & "+" & DatabaseHandles.Recordset2.Fields(4).Value & "" & Dsc5Drcr
                End If
            End If

        End If

        ' Strips the single leading plus left when slot 1 was skipped, so the worked case becomes
        ' 5%+2/Amt. Only one character needs removing, since each later piece adds exactly one
        ' plus.
        If Discount.StartsWith("+") Then Discount = Discount.Substring(1)
        Discount_Percentage_All = Discount
    End Function
    ''' <summary>
    ''' Returns Markup1 of the DiscountMarkup row for the voucher and item serial number, converted
    ''' to Double and passed with 2 to NumberToWords.ConvDecimalDigits_DCCurrencies. It gives an
    ''' empty string when no row matches or the column is null.
    ''' </summary>
    Public Function Markup_Percentage1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage1 = ""

        Dim qrystring As String
        Dim Discount As String


        ' Matches on itemsrno and VCHCODE only; when several rows match, the one the recordset is
        ' positioned on is used.
        qrystring = "SELECT Markup1 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' Reuses the shared recordset, so calling this while another function's rows are still
        ' being read discards those rows.
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            ' The null check must come before CDbl, because converting DBNull to Double throws an
            ' exception.
            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                Markup_Percentage1 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Same steps as Markup_Percentage1, reading Markup2 instead.
    ''' </summary>
    Public Function Markup_Percentage2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage2 = ""

        Dim qrystring As String
        Dim Discount As String


        qrystring = "SELECT Markup2 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                ' Same null guard and conversion as in Markup_Percentage1; only the queried column
                ' differs.
                Markup_Percentage2 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Same steps as Markup_Percentage1, reading Markup3.
    ''' </summary>
    Public Function Markup_Percentage3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage3 = ""

        Dim qrystring As String
        Dim Discount As String


        qrystring = "SELECT Markup3 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                Markup_Percentage3 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Same steps as Markup_Percentage1, reading Markup4.
    ''' </summary>
    Public Function Markup_Percentage4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage4 = ""

        Dim qrystring As String
        Dim Discount As String


        qrystring = "SELECT Markup4 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                Markup_Percentage4 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Same steps as Markup_Percentage1, reading Markup5.
    ''' </summary>
    Public Function Markup_Percentage5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage5 = ""

        Dim qrystring As String
        Dim Discount As String


        qrystring = "SELECT Markup5 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                Markup_Percentage5 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Same steps as Markup_Percentage1, reading Markup6.
    ''' </summary>
    Public Function Markup_Percentage6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage6 = ""

        Dim qrystring As String
        Dim Discount As String


        qrystring = "SELECT Markup6 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                Markup_Percentage6 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Same steps as Markup_Percentage1, reading Markup7.
    ''' </summary>
    Public Function Markup_Percentage7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage7 = ""

        Dim qrystring As String
        Dim Discount As String


        qrystring = "SELECT Markup7 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                Markup_Percentage7 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Same steps as Markup_Percentage1, reading Markup8.
    ''' </summary>
    Public Function Markup_Percentage8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage8 = ""

        Dim qrystring As String
        Dim Discount As String


        qrystring = "SELECT Markup8 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                Markup_Percentage8 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Same steps as Markup_Percentage1, reading Markup9.
    ''' </summary>
    Public Function Markup_Percentage9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage9 = ""

        Dim qrystring As String
        Dim Discount As String


        qrystring = "SELECT Markup9 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                Markup_Percentage9 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function
    ''' <summary>
    ''' Reads Markup10, the last markup column. The column name is the only difference among the ten
    ''' markup functions, so a change to key matching, null handling or formatting has to be made in
    ''' all ten.
    ''' </summary>
    Public Function Markup_Percentage10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Percentage10 = ""

        Dim qrystring As String
        Dim Discount As String


        ' Like the other nine, this closes and reopens the shared recordset, so it also leaves its
        ' own row open after returning.
        qrystring = "SELECT Markup10 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If (DatabaseHandles.Recordset2.State = 1) Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qrystring, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Discount = ""

        If (DatabaseHandles.Recordset2.RecordCount > 0) Then

            If (IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False) Then

                ' An empty string from this function means no matching row or a null Markup10, not
                ' a zero markup; zero still goes through the formatter.
                Markup_Percentage10 = NumberToWords.ConvDecimalDigits_DCCurrencies(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If

        End If

    End Function

End Class
