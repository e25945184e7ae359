' Fetches per-slot bundle details for one voucher item as printable text: unit names, plus
' formatted prices, amounts and list prices. Each function queries masterbundle by voucher code,
' item serial, grid number and a slot number of 1, 2 or 3 that is fixed inside the function, then
' reads the first column of the result. The unit functions turn a stored unit code into its name
' through master1. The numeric functions pass the value to NumberToWords.FormatAmount with two
' decimals and drop any minus sign. All of them reuse the one shared
' DatabaseHandles.CacheRecordset, closing and reopening it, so calls must run one at a time and
' each call replaces the previous result.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the main unit name held in slot 2 of the item. GridSN is 1 when the caller leaves it
    ''' out.
    ''' </summary>
    Function Bundle_MainUnit2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String
        Dim st As String
        ' The inner select maps the mainunit code to its name. When no master1 row has that code,
        ' the subquery yields NULL and the function ends with an empty string.
        st = "select (select name from master1 where code=masterbundle.mainunit) as mainunit " & _
        " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & gridsn & " and srno=2"
        ' CacheRecordset is shared by every function here and may still be open from the previous
        ' call, so it is closed before being opened again with a new query.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The 2 and 3 are passed as the cursor type and lock type. The recordset stays open after
        ' the function returns and keeps this result until the next call closes it.
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        ' If no row matches, RecordCount is zero and the empty default stands. If several rows
        ' match, only the current row's value is used. A NULL name also leaves the result empty.
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return RetStr
    End Function
    ''' <summary>
    ''' Same lookup as Bundle_MainUnit2 but for slot 3. For example, item serial 4 in grid 1 reads
    ''' the masterbundle row with srno=3 for that voucher.
    ''' </summary>
    Function Bundle_MainUnit3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String
        Dim st As String
        ' Only the srno literal at the end differs from the slot 2 query. Any change to the name
        ' lookup has to be repeated in each copy, or the slots will print differently.
        st = "select (select name from master1 where code=masterbundle.mainunit) as mainunit " & _
        " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & gridsn & " and srno=3"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the alternate unit name stored in slot 1. It is resolved through master1 the same
    ''' way as the main unit.
    ''' </summary>
    Function Bundle_AltUnit1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String
        Dim st As String
        ' altunit holds a code, not a name. The subquery maps it, and a code with no master1 match
        ' gives an empty string rather than an error.
        st = "select (select name from master1 where code=masterbundle.altunit) as altunit " & _
        " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & gridsn & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return RetStr
    End Function

    ''' <summary>
    ''' Alternate unit name for slot 2. It returns an empty string when that slot has no row or no
    ''' resolvable unit.
    ''' </summary>
    Function Bundle_AltUnit2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String
        Dim st As String
        st = "select (select name from master1 where code=masterbundle.altunit) as altunit " & _
        " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & gridsn & " and srno=2"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return RetStr
    End Function
    ''' <summary>
    ''' Alternate unit name for slot 3. It uses the same shared recordset, so it overwrites whatever
    ''' an earlier call left there.
    ''' </summary>
    Function Bundle_AltUnit3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String
        Dim st As String
        st = "select (select name from master1 where code=masterbundle.altunit) as altunit " & _
        " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & gridsn & " and srno=3"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the sub unit name for slot 1 of the given voucher item and grid row.
    ''' </summary>
    Function Bundle_SubUnit1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String
        Dim st As String
        ' subunit is resolved through master1 in the same way as the main and alternate unit
        ' codes, with the name column returned as text.
        st = "select (select name from master1 where code=masterbundle.subunit) as subunit " & _
        " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return RetStr
    End Function

    ''' <summary>
    ''' Sub unit name for slot 2. The result is empty rather than Nothing when nothing is found, so
    ''' callers can print it directly.
    ''' </summary>
    Function Bundle_SubUnit2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String
        Dim st As String
        st = "select (select name from master1 where code=masterbundle.subunit) as subunit " & _
        " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return RetStr
    End Function
    ''' <summary>
    ''' Sub unit name for slot 3. Like every lookup here, it reads only the first field of the first
    ''' returned row.
    ''' </summary>
    Function Bundle_SubUnit3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String
        Dim st As String
        st = "select (select name from master1 where code=masterbundle.subunit) as subunit " & _
        " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the slot 1 grid price formatted to two decimals. It returns an empty string when no
    ''' row matches or the stored price is NULL.
    ''' </summary>
    Function Bundle_Price1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        ' GrdTag_GrdPrice is formatted as stored, with no unit conversion or name lookup.
        st = "select GrdTag_GrdPrice from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        ' In a single-line If, the colon-joined second If belongs to the Then branch of the NULL
        ' check, so the sign test runs only for a non-NULL value. A negative price is formatted
        ' again from its negation, replacing the first result. For example, -12.5 becomes
        ' FormatAmount(12.5, 2), so the text never shows a minus sign.
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function

    ''' <summary>
    ''' Grid price for slot 2, with the same two-decimal formatting and sign removal as slot 1.
    ''' </summary>
    Function Bundle_Price2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        st = "select GrdTag_GrdPrice from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function
    ''' <summary>
    ''' Grid price for slot 3. An absent slot returns an empty string rather than a formatted zero.
    ''' </summary>
    Function Bundle_Price3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        st = "select GrdTag_GrdPrice from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the slot 1 grid amount as two-decimal text, or an empty string when there is no row
    ''' or the amount is NULL.
    ''' </summary>
    Function Bundle_Amount1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        ' GrdTag_GrdAmount is read directly. These functions do not derive it from price and
        ' quantity.
        st = "select GrdTag_GrdAmount from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        ' The sign handling matches the price functions. An amount of -250 is formatted as
        ' FormatAmount(250, 2), so a negative amount and a positive one of the same size print the
        ' same text.
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function

    ''' <summary>
    ''' Grid amount for slot 2. A NULL amount gives empty text, not zero.
    ''' </summary>
    Function Bundle_Amount2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        st = "select GrdTag_GrdAmount from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function
    ''' <summary>
    ''' Grid amount for slot 3. It closes and reopens the shared recordset just as the other
    ''' functions do.
    ''' </summary>
    Function Bundle_Amount3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        st = "select GrdTag_GrdAmount from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function

    ''' <summary>
    ''' Returns listpricemu for slot 1 as two-decimal text, or an empty string when the slot has no
    ''' row or the value is NULL.
    ''' </summary>
    Function Bundle_ListPrice_Main1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        ' listpricemu is a separate stored column. It is not computed from the grid price read by
        ' Bundle_Price1.
        st = "select listpricemu from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        ' The negative branch replaces the first formatting with the formatted absolute value. For
        ' example, -80 prints as FormatAmount(80, 2).
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function

    ''' <summary>
    ''' listpricemu for slot 2. It uses the same key columns, so the voucher code, item serial and
    ''' GridSN must match those used for the other slot 2 values.
    ''' </summary>
    Function Bundle_ListPrice_Main2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        st = "select listpricemu from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function
    ''' <summary>
    ''' listpricemu for slot 3. A missing slot gives an empty string, so a layout can leave the
    ''' field blank.
    ''' </summary>
    Function Bundle_ListPrice_Main3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        st = "select listpricemu from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function

    ''' <summary>
    ''' Returns listpriceau for slot 1 as two-decimal text, or an empty string when there is no row
    ''' or the value is NULL.
    ''' </summary>
    Function Bundle_ListPrice_Alt1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = "", tstr As String, st As String
        ' listpriceau is read from the same masterbundle row as listpricemu for this slot. Only
        ' the selected column differs.
        st = "select listpriceau from masterbundle" & _
        " where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(st, DatabaseHandles.CacheConnection, 2, 3)
        ' The value is formatted to two decimals, and a negative one is reformatted from its
        ' negation, so -5 prints the same as 5.
        tstr = "" : If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) : If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then RetStr = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * -1, 2)
        Return RetStr
    End Function

End Class
