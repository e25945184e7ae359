' Formats per-item tax and markup figures as strings for printing, with each function looking up
' one line item by voucher code and serial number. Every function closes and reopens the shared
' CacheRecordset against CacheConnection, so each call discards whatever that recordset held
' before, and the calls must not be interleaved with other code reading it. The GST functions
' query gstsummary first and repeat the same query against GSTSummaryOtherVch only when the first
' returns no rows. A negative stored value is printed as its absolute value, and a missing row or
' DBNull gives an empty string.
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum

Partial Public Class PrintFuntions


    ''' <summary>
    ''' Builds a "+"-joined list of markup values for one item from its DiscountMarkup row. The
    ''' optional third argument is read by neither the query nor the result, and an empty string
    ''' comes back when no row matches.
    ''' </summary>
    Function Markup_Amount_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Markup_Amount_All = ""
        Dim TMPMARKUP As String = ""
        Dim TMPs As String

        ' Both keys are Long, so they are concatenated into the SQL text as plain digits.
        TMPs = "SELECT Markup1,Markup2 ,Markup3 ,Markup4,Markup5,Markup6,Markup7,Markup8,Markup9 ,Markup10 FROM DiscountMarkup WHERE  itemsrno = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        ' State 1 is adStateOpen, and the recordset is shared, so it has to be closed before it
        ' can be reopened with a new query.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)
        Markup_Amount_All = ""
        TMPMARKUP = ""
        ' Only the first returned row is read, and any later rows with the same keys are ignored.
        If CacheRecordset.RecordCount > 0 Then
            ' Each of the five checks below resets TMPMARKUP, so the last non-zero value among
            ' Markup1 to Markup5 decides the result. It sets how many of Markup6 to Markup10 are
            ' joined. For example, Markup1=5 and Markup2=2 with Markup3 to Markup5 at zero gives
            ' Markup6 & "+" & Markup7, such as "10+4" when those hold 10 and 4. If all five are
            ' zero, the result stays empty.
            If CacheRecordset.Fields(0).Value <> 0 Then
                TMPMARKUP = ""
                TMPMARKUP = TMPMARKUP & CacheRecordset.Fields(5).Value
            End If
            If CacheRecordset.Fields(1).Value <> 0 Then
                TMPMARKUP = ""
                TMPMARKUP = TMPMARKUP & CacheRecordset.Fields(5).Value & "+" & CacheRecordset.Fields(6).Value
            End If
            If CacheRecordset.Fields(2).Value <> 0 Then
                TMPMARKUP = ""
                TMPMARKUP = TMPMARKUP & CacheRecordset.Fields(5).Value & "+" & CacheRecordset.Fields(6).Value & "+" & CacheRecordset.Fields(7).Value
            End If
            If CacheRecordset.Fields(3).Value <> 0 Then
                TMPMARKUP = ""
                TMPMARKUP = TMPMARKUP & CacheRecordset.Fields(5).Value & "+" & CacheRecordset.Fields(6).Value & "+" & CacheRecordset.Fields(7).Value & "+" & CacheRecordset.Fields(8).Value
            End If
            If CacheRecordset.Fields(4).Value <> 0 Then
                TMPMARKUP = ""
                TMPMARKUP = TMPMARKUP & CacheRecordset.Fields(5).Value & "+" & CacheRecordset.Fields(6).Value & "+" & CacheRecordset.Fields(7).Value & "+" & CacheRecordset.Fields(8).Value & "+" & CacheRecordset.Fields(9).Value
            End If
        End If
        ' The value is returned as assembled text, not a number, so callers print it as it stands.
        Markup_Amount_All = TMPMARKUP

    End Function
    ''' <summary>
    ''' Returns column v43 of the TRAN2 row with TRANTYPE 1 for this item, formatted by
    ''' KPPriceFormat. An empty string comes back when no row matches or the value is DBNull.
    ''' </summary>
    Function Nett_Price_After_Markup(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Nett_Price_After_Markup = ""

        Dim TMPs As String
        Dim TMPAMT As String = ""

        TMPs = "SELECT v43 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)
        Nett_Price_After_Markup = ""
        If CacheRecordset.RecordCount > 0 Then

            ' The DBNull test has to come before CDbl, which cannot convert a null column value.
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then TMPAMT = KPPriceFormat(CDbl(CacheRecordset.Fields(0).Value))

        End If
        Nett_Price_After_Markup = TMPAMT

    End Function
    Function Multiple_Markup_Item_Total_Opr_On(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Multiple_Markup_Item_Total_Opr_On = "PENDING **********"
    End Function
    ''' <summary>
    ''' Returns the item's IGST rate as text with " %" appended. The rate comes from gstsummary or,
    ''' when that table has no row, from GSTSummaryOtherVch.
    ''' </summary>
    Function IGST_Perc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        IGST_Perc = ""
        Dim TMPs As String
        Dim TMPAMT As String = ""

        TMPs = "SELECT igstper FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

        TMPAMT = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' A stored rate may be negative, and its sign is dropped, so -18 prints as "18 %".
                ' The numeric value is implicitly converted to String on assignment.
                If CacheRecordset.Fields(0).Value < 0 Then
                    IGST_Perc = CacheRecordset.Fields(0).Value * -1
                Else
                    IGST_Perc = CacheRecordset.Fields(0).Value
                End If
                ' The suffix is appended only inside the DBNull test, so a null rate gives ""
                ' rather than a bare " %".
                IGST_Perc += " %"
            End If
        Else
            ' This fallback runs only when gstsummary returned no row at all. A gstsummary row
            ' with a null rate stays empty and does not fall through to GSTSummaryOtherVch.
            TMPs = "SELECT igstper FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    If CacheRecordset.Fields(0).Value < 0 Then
                        IGST_Perc = CacheRecordset.Fields(0).Value * -1
                    Else
                        IGST_Perc = CacheRecordset.Fields(0).Value
                    End If
                    IGST_Perc += " %"
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the item's IGST amount passed through NumberToWords.FormatAmount with 2 as its
    ''' second argument. It uses the same table order and fallback as IGST_Perc.
    ''' </summary>
    Function IGST_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        IGST_Amount = ""
        Dim TMPs As String
        Dim TMPAMT As String = ""

        TMPs = "SELECT igstamt FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

        TMPAMT = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The value is formatted once as stored and, if negative, formatted again from its
                ' negated value, so the printed amount has no minus sign. For example, -45.5 is
                ' passed as 45.5.
                IGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                If (CacheRecordset.Fields(0).Value) < 0 Then IGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
            End If
        Else
            ' Repeats the lookup against the second table and is reached only when gstsummary has
            ' no row for these keys.
            TMPs = "SELECT igstamt FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    IGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                    If (CacheRecordset.Fields(0).Value) < 0 Then IGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Unlike IGST_Perc and GST_Perc, this returns the CGST rate without a " %" suffix, so a
    ''' template that needs the sign must add it itself.
    ''' </summary>
    Function CGST_Perc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        CGST_Perc = ""
        Dim TMPs As String
        Dim TMPAMT As String = ""

        TMPs = "SELECT cgstper FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

        TMPAMT = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The assignment converts the number to text first, and a negative rate is then
                ' overwritten by its positive value, so -9 becomes "9".
                CGST_Perc = CacheRecordset.Fields(0).Value
                If (CacheRecordset.Fields(0).Value) < 0 Then CGST_Perc = CacheRecordset.Fields(0).Value * -1
            End If
        Else
            ' Queries the fallback table, used only when the gstsummary result is empty.
            TMPs = "SELECT cgstper FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    CGST_Perc = CacheRecordset.Fields(0).Value
                    If (CacheRecordset.Fields(0).Value) < 0 Then CGST_Perc = CacheRecordset.Fields(0).Value * -1
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns the CGST amount from gstsummary or, when no row matches, from GSTSummaryOtherVch. It
    ''' is formatted through NumberToWords.FormatAmount with any minus sign removed.
    ''' </summary>
    Function CGST_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        CGST_Amount = ""
        Dim TMPs As String
        Dim TMPAMT As String = ""

        TMPs = "SELECT cgstamt FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

        TMPAMT = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' A negative amount is reformatted from its negated value, so the printed figure
                ' is always positive.
                CGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                If (CacheRecordset.Fields(0).Value) < 0 Then CGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
            End If
        Else
            TMPs = "SELECT cgstamt FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    CGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                    If (CacheRecordset.Fields(0).Value) < 0 Then CGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If
        End If

    End Function


    ''' <summary>
    ''' Returns the rate from the sgstper column. As in CGST_Perc, it has no " %" suffix and any
    ''' minus sign is removed.
    ''' </summary>
    Function SGST_UTGST_Perc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        SGST_UTGST_Perc = ""
        Dim TMPs As String
        Dim TMPAMT As String = ""

        TMPs = "SELECT sgstper FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

        SGST_UTGST_Perc = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' This is a plain conversion to text, so 9 gives "9", and -9 also gives "9" once
                ' the next line runs.
                SGST_UTGST_Perc = CacheRecordset.Fields(0).Value
                If (CacheRecordset.Fields(0).Value) < 0 Then SGST_UTGST_Perc = CacheRecordset.Fields(0).Value * -1
            End If
        Else
            TMPs = "SELECT sgstper FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    SGST_UTGST_Perc = CacheRecordset.Fields(0).Value
                    If (CacheRecordset.Fields(0).Value) < 0 Then SGST_UTGST_Perc = CacheRecordset.Fields(0).Value * -1
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns the sgstamt value for the item, looked up with the same two-table fallback. It is
    ''' formatted through NumberToWords.FormatAmount after any negative sign is removed.
    ''' </summary>
    Function SGST_UTGST_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        SGST_UTGST_Amount = ""
        Dim TMPs As String
        Dim TMPAMT As String = ""

        TMPs = "SELECT sgstamt FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

        SGST_UTGST_Amount = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' Both branches pass 2 as the second argument, the same value the IGST and CGST
                ' amount functions use.
                SGST_UTGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                If (CacheRecordset.Fields(0).Value) < 0 Then
                    SGST_UTGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If
        Else
            TMPs = "SELECT sgstamt FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    SGST_UTGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                    If (CacheRecordset.Fields(0).Value) < 0 Then
                        SGST_UTGST_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                    End If
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns the combined rate, the sum of the IGST, CGST and SGST percentages, with " %"
    ''' appended.
    ''' </summary>
    Function GST_Perc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        GST_Perc = ""
        Dim TMPs As String
        Dim TMPAMT As String = ""

        ' The sum is computed in SQL. In standard SQL, a null in any of the three columns makes
        ' the whole sum null, and the DBNull test below turns that into an empty result. For
        ' example, 0 + 9 + 9 returns 18, which prints as "18 %".
        TMPs = "SELECT igstper+cgstper+sgstper FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)

        TMPAMT = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' A negative total has its sign dropped before the suffix is added, so -18 also
                ' prints as "18 %".
                GST_Perc = CacheRecordset.Fields(0).Value
                If (CacheRecordset.Fields(0).Value) < 0 Then GST_Perc = CacheRecordset.Fields(0).Value * -1
                GST_Perc += " %"
            End If
        Else
            ' Runs the same summed query against GSTSummaryOtherVch, used only when gstsummary
            ' returned no row.
            TMPs = "SELECT igstper+cgstper+sgstper FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "

            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TMPs, CacheConnection, adOpenDynamic, adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    GST_Perc = CacheRecordset.Fields(0).Value
                    If (CacheRecordset.Fields(0).Value) < 0 Then GST_Perc = CacheRecordset.Fields(0).Value * -1
                    GST_Perc += " %"
                End If
            End If
        End If

    End Function
End Class
