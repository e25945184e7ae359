' Computes voucher-level totals of the numbered discount and markup amount columns in the
' DiscountMarkup table and returns each total as a formatted string for printing. Every function
' follows the same path. It builds a SUM query filtered by the voucher code, closes the shared
' DatabaseHandles.Recordset2 if it is open, and reopens it on DatabaseHandles.Connection2. It then
' passes the summed value to NumberToWords.FormatAmount with 2. Because all of them reuse that one
' shared recordset, calling any function here discards whatever Recordset2 held before, so a
' caller must finish reading its own Recordset2 results first. An empty string comes back when the
' voucher yields no row or a null first sum.
Imports ADODB

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the total of DiscountAmount4 over every DiscountMarkup row whose VCHCODE equals
    ''' TMPVCHCODE, so the figure is voucher-wide rather than per line.
    ''' </summary>
    Public Function Discount4_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        ' TMPVCHCODE is a Long, so it lands in the SQL as plain digits; for example, voucher 1045
        ' gives "VCHCODE=1045". Grouping by vchcode under a filter on a single vchcode yields one
        ' row when the voucher has DiscountMarkup rows and no row when it has none.
        SQLString = "select sum(DiscountAmount4) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        ' State 1 is the open state of an ADO recordset, and Open on an already open recordset
        ' raises an error, so the close must come first. It also ends any read another routine
        ' still had in progress on Recordset2.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The result stays in the shared Recordset2 after this function returns; the next function
        ' here that runs closes it before reusing it.
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        ' Zero rows means the voucher has no DiscountMarkup entries, and Retval keeps its initial
        ' empty string.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' SUM over only NULL values yields NULL, and CDbl cannot convert DBNull, so this test
            ' keeps the conversion below from failing and leaves the result as an empty string
            ' instead.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Example: two rows for the voucher with DiscountAmount4 of 10.5 and 4.25 sum to
                ' 14.75, which is converted to Double and handed to FormatAmount with 2.
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        ' The caller gets either the formatted total or an empty string and cannot tell a voucher
        ' with no rows from one whose sum is null. A sum of zero still goes through FormatAmount.
        Return Retval
    End Function

    ''' <summary>
    ''' Runs exactly the same query as Discount4_Grand_Total and therefore returns the same string
    ''' for the same voucher. Changing the query in only one of the pair makes the two disagree.
    ''' </summary>
    Public Function Discount4_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        SQLString = "select sum(DiscountAmount4) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Same close, reopen, null-check and format steps as Discount4_Grand_Total, summing
    ''' DiscountAmount5 instead.
    ''' </summary>
    Public Function Discount5_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        SQLString = "select sum(DiscountAmount5) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Identical in query and result to Discount5_Grand_Total, since both read the voucher sum of
    ''' DiscountAmount5.
    ''' </summary>
    Public Function Discount5_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        SQLString = "select sum(DiscountAmount5) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums DiscountAmount6 for the voucher. Unlike columns 4 and 5, this column has no separate
    ''' _Amt variant in this file.
    ''' </summary>
    Public Function Discount6_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        SQLString = "select sum(DiscountAmount6) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' DiscountAmount7 total for the voucher, with an empty string when the voucher has no rows or
    ''' the sum is null.
    ''' </summary>
    Public Function Discount7_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        SQLString = "select sum(DiscountAmount7) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' DiscountAmount8 total for the voucher, computed the same way. Calling it replaces whatever
    ''' the previous function left in Recordset2.
    ''' </summary>
    Public Function Discount8_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        SQLString = "select sum(DiscountAmount8) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' DiscountAmount9 total for the voucher. The value is read by position through Fields(0), so
    ''' the disc alias in the query does not affect this code.
    ''' </summary>
    Public Function Discount9_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        SQLString = "select sum(DiscountAmount9) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums DiscountAmount10, the highest discount column read in this file.
    ''' Discount_Amt_Grand_Total also includes this column in its combined figure.
    ''' </summary>
    Public Function Discount10_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim SQLString As String
        Dim DiscountPercentStr As String
        SQLString = "select sum(DiscountAmount10) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Markup counterpart of the discount totals, summing MarkupAmount1 for the voucher. As with
    ''' the discount queries, the value is taken positionally from Fields(0), so the marc alias is
    ''' not relied on.
    ''' </summary>
    Public Function Markup1_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        ' Example: markup rows of 50 and 25.5 for the voucher sum to 75.5, which is formatted with
        ' 2. A voucher with no rows gives an empty string through the RecordCount test.
        SQLString = "select sum(MarkupAmount1) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Runs the same MarkupAmount1 query as Markup1_Grand_Total and so returns the same string for
    ''' a given voucher; keep the two in step if either query changes.
    ''' </summary>
    Public Function Markup1_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount1) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount2 for the voucher through the same close, reopen, null-check and format
    ''' sequence.
    ''' </summary>
    Public Function Markup2_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount2) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Same query and result as Markup2_Grand_Total, reading the voucher sum of MarkupAmount2.
    ''' </summary>
    Public Function Markup2_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount2) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount3 for the voucher. A null sum, which arises when every matching
    ''' MarkupAmount3 is NULL, yields an empty string rather than a zero.
    ''' </summary>
    Public Function Markup3_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount3) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Same query and result as Markup3_Grand_Total, based on the voucher sum of MarkupAmount3.
    ''' </summary>
    Public Function Markup3_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount3) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount4 for the voucher, leaving the result open in the shared Recordset2
    ''' afterwards.
    ''' </summary>
    Public Function Markup4_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount4) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Same query and result as Markup4_Grand_Total, based on the voucher sum of MarkupAmount4.
    ''' </summary>
    Public Function Markup4_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount4) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount5 for the voucher. Markup5_Amt_Grand_Total further down runs the identical
    ''' query.
    ''' </summary>
    Public Function Markup5_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount5) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount6 for the voucher. Like the discount columns from 6 upward, it has no _Amt
    ''' variant here.
    ''' </summary>
    Public Function Markup6_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount6) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount7 for the voucher using the same steps as the other single-column totals.
    ''' </summary>
    Public Function Markup7_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount7) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount8 for the voucher. The grouping by vchcode means a voucher with no markup
    ''' rows returns no row and thus an empty string.
    ''' </summary>
    Public Function Markup8_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount8) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount9 for the voucher, converting the sum with CDbl only after the DBNull test
    ''' passes.
    ''' </summary>
    Public Function Markup9_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount9) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Sums MarkupAmount10, the highest markup column read in this file. None of the combined
    ''' markup totals here include it.
    ''' </summary>
    Public Function Markup10_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount10) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Same query and result as Markup5_Grand_Total. Its position after Markup10_Grand_Total has no
    ''' effect on behaviour.
    ''' </summary>
    Public Function Markup5_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        SQLString = "select sum(MarkupAmount5) as marc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Adds the voucher totals of DiscountAmount1 through DiscountAmount5 into one figure, whereas
    ''' Discount_Amt_Grand_Total below covers all ten discount columns.
    ''' </summary>
    Public Function Multiple_Disc_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        ' Without GROUP BY, an aggregate query returns exactly one row even when no rows match,
        ' with every sum NULL in that case. The empty-voucher case is therefore caught by the null
        ' test below rather than by RecordCount.
        SQLString = "SELECT sum(DiscountAmount1),sum(DiscountAmount2),sum(DiscountAmount3),sum(DiscountAmount4),sum(DiscountAmount5)  from DiscountMarkup where   VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first sum is tested. If DiscountAmount1 sums to NULL, the result is an
            ' empty string whatever the other four columns hold.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The first sum goes through CDbl and the other four through
                ' RecalculateBalance.Num before being added. Example: sums of 100, 20, 5, 0 and
                ' 2.5 add to 127.5, which is then formatted with 2.
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(1).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(2).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(3).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(4).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Combined discount total for the voucher across DiscountAmount1 through DiscountAmount10,
    ''' returned as one formatted string.
    ''' </summary>
    Public Function Discount_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Retval As String = ""
        Dim DiscountPercentStr As String
        Dim SQLString As String

        ' As in Multiple_Disc_Amt_Grand_Total, this aggregate has no GROUP BY, so it always yields
        ' a single row, all NULL when the voucher has no DiscountMarkup rows.
        SQLString = "SELECT sum(DiscountAmount1),sum(DiscountAmount2),sum(DiscountAmount3),sum(DiscountAmount4),sum(DiscountAmount5),sum(DiscountAmount6),sum(DiscountAmount7),sum(DiscountAmount8),sum(DiscountAmount9),sum(DiscountAmount10)  from DiscountMarkup where   VCHCODE= " & TMPVCHCODE & " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        ' Because the query always produces one row, this test passes even for an unknown voucher;
        ' the null check on the next line decides the empty result.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The whole total hinges on the DiscountAmount1 sum being non-null. A voucher whose
            ' DiscountAmount1 values are all NULL returns an empty string even if other columns
            ' carry amounts.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Ten sums are added, the first through CDbl and the rest through
                ' RecalculateBalance.Num. Example: 100 plus 20 in column 2 plus 5 in column 10,
                ' with the others 0, gives 125, formatted with 2.
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(1).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(2).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(3).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(4).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(5).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(6).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(7).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(8).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(9).Value), 2)
            End If
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Markup equivalent of Multiple_Disc_Amt_Grand_Total, adding the voucher totals of
    ''' MarkupAmount1 through MarkupAmount5. This file has no ten-column markup total.
    ''' </summary>
    Public Function Multiple_Markup_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DiscountPercentStr As String
        Dim Retval As String = ""
        Dim SQLString As String
        ' The single-row aggregate without GROUP BY means RecordCount is 1 here even when the
        ' voucher has no rows, so the null test carries the empty case.
        SQLString = "SELECT sum(MarkupAmount1),sum(MarkupAmount2),sum(MarkupAmount3),sum(MarkupAmount4),sum(MarkupAmount5)  from DiscountMarkup where   VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLString, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        DiscountPercentStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the MarkupAmount1 sum is checked. When it is NULL, the function returns an
            ' empty string regardless of markup columns 2 to 5.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Example: markup sums of 50, 25.5, 0, 10 and 4.5 add to 90, which is passed to
                ' FormatAmount with 2 to build the returned string.
                Retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(1).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(2).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(3).Value) + RecalculateBalance.Num(DatabaseHandles.Recordset2.Fields(4).Value), 2)
            End If
        End If
        Return Retval
    End Function

End Class
