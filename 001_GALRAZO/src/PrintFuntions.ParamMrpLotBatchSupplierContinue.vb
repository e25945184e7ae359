' Builds printable text cells for one item line of a voucher from its item-parameter detail rows.
' Each public function queries one column of itemparameterdetails, or data reached through it, for
' the given voucher code and item serial number. It then walks the result rows and joins one value
' per row, each followed by a <NewRow> marker. The joined text is wrapped as
' {TEXT,<rows>,CharSize,CharAlign}, taking size and alignment from class-level members; when
' nothing was collected, the function returns an empty string. All functions share
' DatabaseHandles.CacheRecordset on DatabaseHandles.CacheConnection and close it if it is open
' before reusing it. So they must run one at a time, and any earlier reader of that recordset
' loses its rows.
Imports ADODB
Imports System
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security.Principal
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Reads the MRP column of every detail row for the voucher and item line, and formats each
    ''' value through NumberToWords.FormatAmount with 2 as its second argument. A positive value is
    ''' formatted as it is and a negative one is negated first. A null becomes a formatted 0, while
    ''' a stored 0 matches neither sign test, so it adds no row.
    ''' </summary>
    Public Function Param_MRP_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_MRP_Continue = ""
        Dim Sql1 As String
        Dim V As String
        ' Both keys are Long, so concatenation yields plain digits; for voucher 15 and item 2 the
        ' text ends with where vchcode=15 and itemsrno=2.
        Sql1 = "select MRP from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        ' State 1 is ADO's adStateOpen. Opening a recordset that is already open raises an error,
        ' so whatever the previous caller left open is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        ' When no row matches, V stays empty and the function keeps the empty string set at its
        ' start, so the caller gets no TEXT cell at all.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value > 0 Then
                        V = V & NumberToWords.FormatAmount((DatabaseHandles.CacheRecordset.Fields(0).Value), 2) & "<NewRow>"
                    End If
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        ' Example: a stored -12.5 is multiplied by -1 to 12.5 before formatting,
                        ' so this column is printed without a minus sign.
                        V = V & NumberToWords.FormatAmount((DatabaseHandles.CacheRecordset.Fields(0).Value * (-1)), 2) & "<NewRow>"
                    End If


                End If
                ' Tested separately because a null skips both sign tests above. It still yields a
                ' row, so the row count follows the detail rows read, apart from stored zeros.
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & NumberToWords.FormatAmount((0), 2) & "<NewRow>"
                ' MoveNext has to run for every row, null ones included; otherwise EOF is never
                ' reached and the loop does not end.
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        ' Example: rows 100 and null give the formatted 100, <NewRow>, a formatted 0 and <NewRow>,
        ' wrapped in braces with CharSize and CharAlign. The trailing <NewRow> is kept.
        If Len(Trim(V)) > 0 Then Param_MRP_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Follows the same steps as Param_MRP_Continue for the Markup column: it formats the absolute
    ''' value, prints null as a formatted zero and skips a stored zero.
    ''' </summary>
    Public Function Param_Markup_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Markup_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select Markup from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value > 0 Then
                        V = V & NumberToWords.FormatAmount((DatabaseHandles.CacheRecordset.Fields(0).Value), 2) & "<NewRow>"
                    End If
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        V = V & NumberToWords.FormatAmount((DatabaseHandles.CacheRecordset.Fields(0).Value * (-1)), 2) & "<NewRow>"
                    End If


                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & NumberToWords.FormatAmount((0), 2) & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_Markup_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Follows the same steps as Param_MRP_Continue for the Discount column, so a discount stored
    ''' as a negative number prints as its positive size.
    ''' </summary>
    Public Function Param_Discount_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Discount_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select Discount from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    If DatabaseHandles.CacheRecordset.Fields(0).Value > 0 Then
                        V = V & NumberToWords.FormatAmount((DatabaseHandles.CacheRecordset.Fields(0).Value), 2) & "<NewRow>"
                    End If
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        V = V & NumberToWords.FormatAmount((DatabaseHandles.CacheRecordset.Fields(0).Value * (-1)), 2) & "<NewRow>"
                    End If


                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & NumberToWords.FormatAmount((0), 2) & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_Discount_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Copies each LotNo into the text without formatting. A null still emits a bare
    ''' &lt;NewRow&gt;, so a blank line holds its place. Because every row adds at least
    ''' &lt;NewRow&gt;, the result is empty only when the query returns no rows.
    ''' </summary>
    Public Function Param_LotNo_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_LotNo_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select LotNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & DatabaseHandles.CacheRecordset.Fields(0).Value & "<NewRow>"
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_LotNo_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"
    End Function


    ''' <summary>
    ''' Joins TrackingID row by row in the same way as Param_LotNo_Continue. Example: values T1,
    ''' null and T3 give T1&lt;NewRow&gt;&lt;NewRow&gt;T3&lt;NewRow&gt; inside the TEXT cell.
    ''' </summary>
    Public Function Param_TrackingID_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_TrackingID_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select TrackingID from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & DatabaseHandles.CacheRecordset.Fields(0).Value & "<NewRow>"
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_TrackingID_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Narration text is joined without any change, so any commas or braces it holds reach the TEXT
    ''' cell string as they are.
    ''' </summary>
    Public Function Param_Narration_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Narration_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select Narration from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & DatabaseHandles.CacheRecordset.Fields(0).Value & "<NewRow>"
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_Narration_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Prints the Dated column of each detail row as a two-digit day, a two-digit month and a
    ''' four-digit year, separated by hyphens. A null date still keeps an empty row.
    ''' </summary>
    Public Function Param_In_Date_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_In_Date_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select Dated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                ' The pattern uses uppercase MM for the month, because lowercase mm in a .NET date
                ' format string means minutes.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy") & "<NewRow>"
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_In_Date_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Joins BatchNo in the same way as Param_LotNo_Continue, one line per detail row, in the order
    ''' the recordset returns them.
    ''' </summary>
    Public Function Param_BatchNo_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_BatchNo_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select BatchNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & DatabaseHandles.CacheRecordset.Fields(0).Value & "<NewRow>"
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_BatchNo_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Lists batch number and quantity pairs taken from the vouchers linked to this item line,
    ''' rather than only from this voucher's own rows.
    ''' </summary>
    Public Function Param_BatchNo_Qty_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_BatchNo_Qty_Continue = ""
        Dim Sql1 As String
        Dim V As String
        ' The innermost query takes every refcode that vchitemref holds for this voucher and item
        ' line. The middle query finds the vouchers with any of those refcodes whose method is 1.
        ' The outer query takes distinct BatchNo and mainqty pairs from those vouchers, limited to
        ' the same item serial number TMPSRNO. DISTINCT collapses identical pairs, so two rows
        ' with the same batch and quantity print once.
        Sql1 = "select distinct BatchNo , mainqty from itemparameterdetails where vchcode in (select vchcode from vchitemref as vi where  vi.refcode in  (select refcode from vchitemref where  vchcode= " & TMPVCHCODE & " and itemsrno=" & TMPSRNO & ") and vi.method=1 ) and itemsrno = " & TMPSRNO & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                ' A negative quantity is printed without its sign; for example, batch B7 with
                ' mainqty -10 becomes B7 : 10<NewRow>. A null quantity falls through to the Else
                ' branch.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) AndAlso DatabaseHandles.CacheRecordset.Fields(1).Value < 0 Then
                    ' A row with a null BatchNo adds nothing in either branch, so this function
                    ' can return an empty string even when rows exist.
                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & DatabaseHandles.CacheRecordset.Fields(0).Value & " : " & DatabaseHandles.CacheRecordset.Fields(1).Value * -1 & "<NewRow>"
                Else
                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & DatabaseHandles.CacheRecordset.Fields(0).Value & " : " & DatabaseHandles.CacheRecordset.Fields(1).Value & "<NewRow>"
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        ' Each collected line has the form batch, space, colon, space, quantity, followed by
        ' <NewRow>, and the whole list is wrapped like the other cells.
        If Len(Trim(V)) > 0 Then Param_BatchNo_Qty_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Formats ExpDated with the same day-month-year pattern as Param_In_Date_Continue, and keeps
    ''' an empty row for a null date.
    ''' </summary>
    Public Function Param_Expiry_Date_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Expiry_Date_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select ExpDated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy") & "<NewRow>"
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_Expiry_Date_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Formats MfgDated with the same day-month-year pattern as Param_In_Date_Continue, and keeps
    ''' an empty row for a null date.
    ''' </summary>
    Public Function Param_Mfg_Date_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Mfg_Date_Continue = ""
        Dim Sql1 As String
        Dim V As String
        Sql1 = "select MfgDated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy") & "<NewRow>"
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_Mfg_Date_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function


    ''' <summary>
    ''' Turns supplier codes into names by reading the master1 rows whose code appears among the
    ''' Supplier values of this item line.
    ''' </summary>
    Public Function Param_Supplier_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Supplier_Continue = ""
        Dim Sql1 As String
        Dim V As String
        ' IN matches each master1 row at most once. So several detail rows with the same supplier
        ' give a single name, and a supplier value with no matching master1 code gives none. The
        ' names need not line up row for row with the other columns. With no ORDER BY, the names
        ' come in whatever order the query returns.
        Sql1 = "select name from master1 where code in (select Supplier from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "   )"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sql1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        V = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do Until DatabaseHandles.CacheRecordset.EOF
                ' A master1 row with a null name still adds an empty line, as the other text
                ' columns do.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & DatabaseHandles.CacheRecordset.Fields(0).Value & "<NewRow>"
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then V = V & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        If Len(Trim(V)) > 0 Then Param_Supplier_Continue = "{TEXT," & V & "," & CharSize & "," & CharAlign & "}"

    End Function

End Class
