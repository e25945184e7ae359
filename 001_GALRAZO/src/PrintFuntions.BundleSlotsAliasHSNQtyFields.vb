' Reads single fields of a bundle line from the masterbundle table for printing, with one function
' for each field and each slot number srno from 1 to 3. Each function concatenates the voucher
' code, voucher item serial and grid serial into a SQL string, runs it through the shared
' CacheRecordset on CacheConnection, and returns the first column of the first row as a string.
' The text fields (alias, print name, T5 and unit name) come from master1 through a correlated
' subquery on the bundle row's item or unit code. The quantity fields are read directly and passed
' to the KP...QtyFormat helpers after any minus sign is dropped. Every call closes and reopens the
' same CacheRecordset, so a caller must read a result before the next of these functions runs.
Imports ADODB
Imports System.Drawing.Printing


Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns the master1 alias of the item in bundle slot 1 for the given voucher, voucher item
    ''' and grid serial. GridSN is 1 when the caller omits it. For example, (105, 2) selects the
    ''' masterbundle row with vchcode=105, VchItemSrno = 2, GridSN=1 and srno=1.
    ''' </summary>
    Function Bundle_ItemAlias1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        ' The subquery is scalar, so a gridItemCode with no master1 row yields a NULL column
        ' rather than dropping the row, and the IsDBNull check below turns that into an empty
        ' string. The continuation starts with spaces so that the column alias and the from
        ' keyword stay apart after concatenation.
        sg1 = "select (select alias from master1 where code=masterbundle.gridItemCode) as ItemAlias" & _
              "  from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        ' CacheRecordset is shared by every function here. State 1 means open, and an open
        ' recordset cannot be opened again, so the result left by a previous call is closed first.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        ' Opens with a dynamic cursor and optimistic locking on CacheConnection, which has to be
        ' open already for the query to run.
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        ' An empty result leaves rtn as the empty string. When several rows match, only the row
        ' the recordset points to after Open is read. With no ORDER BY, which row that is is not
        ' fixed.
        If CacheRecordset.RecordCount > 0 Then
            ' The Object value is converted implicitly to String on assignment.
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Runs the same lookup as Bundle_ItemAlias1 for bundle slot srno=2. The three alias functions
    ''' differ only in that literal.
    ''' </summary>
    Function Bundle_ItemAlias2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        sg1 = "select (select alias from master1 where code=masterbundle.gridItemCode) as ItemAlias" & _
              "  from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' This is the slot 3 version of the alias lookup. Here the separating space sits at the end of
    ''' the select text instead of at the start of the continuation, and either placement keeps the
    ''' SQL valid.
    ''' </summary>
    Function Bundle_ItemAlias3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        sg1 = "select (select alias from master1 where code=masterbundle.gridItemCode) as ItemAlias " & _
              " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Returns the printname column of master1 for the item in slot 1. A missing row, a NULL value
    ''' or an unknown item code all give an empty string.
    ''' </summary>
    Function Bundle_ItemPrintName1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        sg1 = "select (select printname from master1 where code=masterbundle.gridItemCode) as ItemPrintName" & _
              "  from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 2 print name. It reuses CacheRecordset, so a caller still reading a result from another
    ''' function here loses that result once this one runs.
    ''' </summary>
    Function Bundle_ItemPrintName2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        sg1 = "select (select printname from master1 where code=masterbundle.gridItemCode) as ItemPrintName " & _
              " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 3 print name, with the same close, reopen and first-row read as the slot 1 version.
    ''' </summary>
    Function Bundle_ItemPrintName3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        sg1 = "select (select printname from master1 where code=masterbundle.gridItemCode) as ItemPrintName " & _
              " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Returns the T5 column of master1 for the slot 1 item as text. Whatever type the column holds
    ''' is converted to its string form on assignment.
    ''' </summary>
    Function Bundle_ItemHSN1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        sg1 = "select (select T5 from master1 where code=masterbundle.gridItemCode) as ItemHSN " & _
              " from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 2 variant of the T5 lookup, with only the srno literal changed.
    ''' </summary>
    Function Bundle_ItemHSN2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        sg1 = "select (select T5 from master1 where code=masterbundle.gridItemCode) as ItemHSN" & _
              "  from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 3 variant of the T5 lookup.
    ''' </summary>
    Function Bundle_ItemHSN3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        sg1 = "select (select T5 from master1 where code=masterbundle.gridItemCode) as ItemHSN" & _
              "  from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Returns the slot 1 mainqty, formatted by KPMainQtyFormat, with its sign dropped. No row or a
    ''' NULL gives an empty string, while zero is not negative and is formatted like any other
    ''' value.
    ''' </summary>
    Function Bundle_MainQty1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        ' The Long arguments are concatenated as decimal text. Voucher 105, item 2 and the default
        ' grid give "... where vchcode=105 and VchItemSrno = 2 and GridSN=1 and srno=1".
        Dim sg1 As String = "select mainqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' Formatting runs first on the raw value, and the next line overwrites the result
                ' only when that value is below zero.
                rtn = KPMainQtyFormat(CacheRecordset.Fields(0).Value)
                ' For example, a stored mainqty of -12.5 is negated to 12.5 before formatting, so
                ' it prints the same as a positive 12.5.
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPMainQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 2 main quantity, with the same sign removal before formatting.
    ''' </summary>
    Function Bundle_MainQty2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = "select mainqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                rtn = KPMainQtyFormat(CacheRecordset.Fields(0).Value)
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPMainQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 3 main quantity. Negative values are formatted by magnitude, as in slots 1 and 2.
    ''' </summary>
    Function Bundle_MainQty3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = "select mainqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                rtn = KPMainQtyFormat(CacheRecordset.Fields(0).Value)
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPMainQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Returns the slot 1 altqty through KPAltQtyFormat, again by magnitude, so stored values of -3
    ''' and 3 produce the same text.
    ''' </summary>
    Function Bundle_AltQty1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = "select altqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                rtn = KPAltQtyFormat(CacheRecordset.Fields(0).Value)
                ' The comparison with zero is done on the late-bound field value, so the column
                ' has to hold a numeric value for it to succeed.
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPAltQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 2 alternate quantity, with the same empty result for no row or NULL.
    ''' </summary>
    Function Bundle_AltQty2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = "select altqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                rtn = KPAltQtyFormat(CacheRecordset.Fields(0).Value)
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPAltQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 3 alternate quantity.
    ''' </summary>
    Function Bundle_AltQty3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = "select altqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                rtn = KPAltQtyFormat(CacheRecordset.Fields(0).Value)
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPAltQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Returns the slot 1 subqty through KPSubQtyFormat as an absolute value. It is empty when the
    ''' row or the value is missing.
    ''' </summary>
    Function Bundle_SubQty1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = "select subqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                rtn = KPSubQtyFormat(CacheRecordset.Fields(0).Value)
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPSubQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 2 sub quantity, using the same negation rule before formatting.
    ''' </summary>
    Function Bundle_SubQty2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = "select subqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                rtn = KPSubQtyFormat(CacheRecordset.Fields(0).Value)
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPSubQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Slot 3 sub quantity. It is the last of the per-slot quantity readers.
    ''' </summary>
    Function Bundle_SubQty3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = "select subqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                rtn = KPSubQtyFormat(CacheRecordset.Fields(0).Value)
                If CacheRecordset.Fields(0).Value < 0 Then rtn = KPSubQtyFormat(CacheRecordset.Fields(0).Value * -1)
            End If
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Resolves masterbundle.mainunit, not gridItemCode, against master1 and returns that record's
    ''' name, which is the unit name of the slot 1 row. Only slot 1 has a unit-name reader among
    ''' these functions.
    ''' </summary>
    Public Function Bundle_MainUnit1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim rtn As String = ""
        Dim errLog As String
        Dim sg1 As String = ""
        ' A unit code that has no master1 row makes the subquery NULL, which comes back as an
        ' empty string just like a missing bundle row.
        sg1 = "select (select name from master1 where code=masterbundle.mainunit) as mainunit" & _
              "  from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sg1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        errLog = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then rtn = CacheRecordset.Fields(0).Value
        End If
        Return rtn
    End Function

End Class
