' Looks up single values for printing a voucher and returns them as strings, running every query
' through the shared ADO recordset DatabaseHandles.Recordset2 on DatabaseHandles.Connection2. Item
' lookups follow the tran2 row with trantype 1 for a voucher code and line number to its master1
' record and read one column of it. That value is either passed to MasterOptFldCode2Name or
' returned as stored. Voucher totals sum gstsummary columns, read GSTSummaryOtherVch when that sum
' is NULL, drop the sign and format the result through NumberToWords.FormatAmount2. Each method
' closes and reopens the shared recordset, so each call discards whatever the previous one left
' there.
Imports ADODB

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns master1 column t63 for the item on line TMPSRNO of voucher TMPVCHCODE, converted by
    ''' MasterOptFldCode2Name. It gives an empty string when no master1 row matches or the column is
    ''' NULL. Field14 to Field20 repeat this shape with columns t64 to t70, so a change to the query
    ''' or the NULL handling here must be copied into all eight.
    ''' </summary>
    Public Function Item_Opt_Field13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        ' The subquery picks tran2 rows with trantype 1 for this voucher and line, and master1
        ' rows whose code is any of their mastercode1 values. IN accepts several matches, but only
        ' the first row returned is read below, so with duplicates the value used depends on a row
        ' order the query does not fix.
        tmpQry = "select t63 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        ' State 1 is the open state, and Open fails on a recordset that is already open. Every
        ' method here shares Recordset2, so the previous query's result has to be closed first.
        ' Callers must read anything they need from Recordset2 before calling another of these
        ' methods.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        ' With no matching row retStr stays "" and the printed field is blank; Fields(0) is read
        ' only after RecordCount shows a row is there.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Only non-NULL codes reach MasterOptFldCode2Name; a NULL t63 returns "" without
                ' calling it.
                retStr = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Same lookup as Item_Opt_Field13, reading column t64.
    ''' </summary>
    Public Function Item_Opt_Field14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t64 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Same lookup as Item_Opt_Field13, reading column t65.
    ''' </summary>
    Public Function Item_Opt_Field15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t65 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Same lookup as Item_Opt_Field13, reading column t66.
    ''' </summary>
    Public Function Item_Opt_Field16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t66 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Same lookup as Item_Opt_Field13, reading column t67.
    ''' </summary>
    Public Function Item_Opt_Field17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t67 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Same lookup as Item_Opt_Field13, reading column t68.
    ''' </summary>
    Public Function Item_Opt_Field18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t68 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Same lookup as Item_Opt_Field13, reading column t69.
    ''' </summary>
    Public Function Item_Opt_Field19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t69 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Same lookup as Item_Opt_Field13, reading column t70, the last of the eight columns passed
    ''' through MasterOptFldCode2Name.
    ''' </summary>
    Public Function Item_Opt_Field20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t70 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Reads master1 column t77 for the item by the same tran2 route as the option fields. It
    ''' returns the stored value directly instead of passing it through MasterOptFldCode2Name.
    ''' </summary>
    Public Function Item_Notes1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t77 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Assigning the field value to a String converts it implicitly. The IsDBNull test
                ' above keeps DBNull away from that conversion, which would not accept it.
                retStr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return retStr
    End Function

    ''' <summary>
    ''' Same as Item_Notes1 but reads column t78; the empty-string result for a missing row or NULL
    ''' value is the same.
    ''' </summary>
    Public Function Notes2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "select t78 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return retStr
    End Function

    ''' <summary>
    ''' Returns the sum of TaxAmt over every row of the voucher as a formatted amount with no sign.
    ''' For rows with TaxAmt 1000 and 250.50 the sum is 1250.50, and FormatAmount2(1250.5, 2) is
    ''' returned. An empty string comes back when neither table gives a non-NULL total.
    ''' </summary>
    Public Function Taxable_Value_Invoice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        ' SUM over no matching rows still gives one row, holding NULL, and a NULL sends the
        ' lookup on to GSTSummaryOtherVch.
        tmpQry = "SELECT sum(TaxAmt) as tamt FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""
        ' Both conditions must hold for the gstsummary total to be used. AndAlso stops Fields(0)
        ' from being read when the result has no row at all.
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' A negative total is multiplied by -1 before formatting, so the sign never shows:
                ' a sum of -1250.5 prints the same as 1250.5. CDbl turns the field value into the
                ' Double passed to FormatAmount2.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        Else
            ' GSTSummaryOtherVch is read only when the gstsummary query gives no total. Keep both
            ' queries alike, since the printed figure may come from either table.
            tmpQry = "SELECT sum(TaxAmt) as tamt FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ' A NULL here as well leaves retStr empty, because there is no third source to try.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                End If
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Like Taxable_Value_Invoice, but it sums only rows whose taxrate is not 0. With rows (taxrate
    ''' 0, TaxAmt 100) and (taxrate 18, TaxAmt 500), this returns 500 formatted.
    ''' Taxable_Value_With_ZeroTax then returns 100 and Taxable_Value_Invoice returns 600.
    ''' </summary>
    Public Function Taxable_Value_WO_ZeroTax(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        ' In SQL a NULL taxrate satisfies neither taxrate<>0 nor taxrate=0. Such rows count toward
        ' Taxable_Value_Invoice but toward neither of the two split totals.
        tmpQry = "SELECT sum(TaxAmt) as tamt FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " and taxrate<>0 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""
        ' The fallback is chosen per filter. If gstsummary has rows for the voucher but none with
        ' a nonzero rate, this sum is NULL, and GSTSummaryOtherVch is read with the same filter
        ' even though the voucher is present in gstsummary.
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        Else
            ' The filter matches the gstsummary query, so both sources split zero-rated and taxed
            ' rows in the same way.
            tmpQry = "SELECT sum(TaxAmt) as tamt FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " and taxrate<>0 "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                End If
            End If
        End If
        Return retStr
    End Function

    ''' <summary>
    ''' Sums TaxAmt only over rows with taxrate 0, giving the zero-rated part of the taxable value.
    ''' It uses the same fallback and sign handling as the other totals.
    ''' </summary>
    Public Function Taxable_Value_With_ZeroTax(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "SELECT sum(TaxAmt) as tamt FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " and taxrate=0"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""
        ' A voucher in gstsummary whose rows all carry a nonzero rate gives NULL here, so this
        ' method then reads GSTSummaryOtherVch. If that table has no zero-rate rows either, the
        ' result is "".
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        Else
            tmpQry = "SELECT sum(TaxAmt) as tamt FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " and taxrate=0 "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                End If
            End If
        End If
        Return retStr
    End Function

    ''' <summary>
    ''' Returns the total tax for the voucher as the sum of cgstamt, sgstamt and igstamt. For rows
    ''' with cgstamt 90, sgstamt 90 and igstamt 0, the query gives 180, which is formatted by
    ''' FormatAmount2(180, 2).
    ''' </summary>
    Public Function GST_Value_Invoice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        ' In SQL, adding a NULL gives NULL. If one of the three columns is NULL on every matching
        ' row, the whole total is NULL and GSTSummaryOtherVch is read instead, even when the other
        ' two sums have values.
        tmpQry = "SELECT SUM(cgstamt)+sum(sgstamt)+sum(igstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' As in the taxable totals, the sign is dropped, so a negative tax total prints as
                ' its magnitude.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        Else
            ' The fallback adds the same three sums, so the NULL rule described above the first
            ' query holds for this table too.
            tmpQry = "SELECT SUM(cgstamt)+sum(sgstamt)+sum(igstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                End If
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Returns only the cgstamt total of the voucher, trying gstsummary and then GSTSummaryOtherVch
    ''' and removing the sign. A single SUM is NULL only when no matching row has a value, so this
    ''' method falls back less often than GST_Value_Invoice.
    ''' </summary>
    Public Function CGST_Value_Invoice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "SELECT SUM(cgstamt)  FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        Else
            tmpQry = "SELECT SUM(cgstamt)  FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                End If
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Same as CGST_Value_Invoice for sgstamt. Each method picks its source on its own, so for one
    ''' voucher the CGST and SGST figures can come from different tables.
    ''' </summary>
    Public Function SGST_Value_Invoice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        tmpQry = "SELECT SUM(sgstamt)  FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        Else
            tmpQry = "SELECT SUM(sgstamt)  FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2) Else retStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                End If
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Returns the name of the master1 record whose code appears in the V3 column of the tran1 rows
    ''' for this voucher. It returns "" when none matches or the name is NULL. Unlike the item
    ''' lookups, it uses only the voucher code.
    ''' </summary>
    Public Function Sale_Purchase_Type(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retStr As String = ""
        Dim tmpSTR As String, tmpQry As String
        ' If tran1 holds several rows for the voucher with different V3 values, several names can
        ' match, and only the first one read is returned.
        tmpQry = "select NAME FROM MASTER1 WHERE CODE IN (SELECT V3 from tran1 where vchcode=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpQry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpSTR = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retStr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return retStr
    End Function

End Class
