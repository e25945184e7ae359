' Looks up one column of a single master1 row by its numeric code and returns it as a display
' string for printing. Each function takes the same path. It builds a SELECT for one column with
' the code appended as a number, closes the shared DatabaseHandles.CacheRecordset if it is open,
' and reopens it on DatabaseHandles.CacheConnection. It then reads the first field of the first
' row, returning an empty string for a missing row or a NULL value. Price columns go through
' KPPriceFormat, and opening-balance and stock-value columns through CDbl and
' NumberToWords.FormatAmount. The three applied-on columns use a fixed 0 to 3 label map, and the
' two unit columns look up another master1 row's name.
Imports System.Drawing.Printing
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Partial Public Class PrintFuntions
#Region "COMMON FUNTIONS"
    ''' <summary>
    ''' Returns column T77 of the row whose code equals TMPMASTCODE, as raw text. For code 42 the
    ''' query sent is select T77 from master1 where code= 42. The empty string appended at the end
    ''' of the query adds nothing to it.
    ''' </summary>
    Function Item_Note1_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select T77 from master1 where code= " & TMPMASTCODE & ""
        ' State 1 is the ADO open state. The shared recordset may still hold the previous lookup,
        ' and opening an already open recordset raises an error, so it is closed first. Whatever
        ' that earlier query returned is discarded here, so a caller must finish reading one
        ' lookup's result before starting the next.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset stays open when the function returns. The next lookup in this class closes
        ' it at its own start.
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        ' Only the first field of the first row is read. If more than one row shared the code, the
        ' others would be ignored.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A NULL column leaves TMPVALUE at its empty-string default. A caller therefore cannot
            ' tell a NULL apart from a missing row or stored empty text.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Assigning the field's Object value to a String relies on implicit late-bound
                ' conversion, so a numeric column would come back in its default string form.
                TMPVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        ' The returned String does not depend on the recordset, so it keeps its value after a
        ' later lookup reuses CacheRecordset.
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Same pattern as Item_Note1_Master but reads column T78. The result is returned unformatted.
    ''' </summary>
    Function Item_Note2_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select T78 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Reads T8 for the code and returns it as stored text. No numeric formatting is applied,
    ''' unlike the price readers further down.
    ''' </summary>
    Function Item_Sale_Compound_Markup_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select T8 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Purchase counterpart of the previous function, reading T9. It gives the same empty-string
    ''' result for a missing row or NULL.
    ''' </summary>
    Function Item_Purchase_Compound_Markup_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select T9 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Resolves a unit name in two steps inside one query. The inner SELECT takes V1 of the item
    ''' row, and the outer SELECT returns the name of the master1 row whose code equals that V1.
    ''' Example: item 42 has V1 = 7 and row 7 has name Pcs, so Pcs is returned.
    ''' </summary>
    Function Item_Main_Unit_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        ' If the item row is missing or its V1 is NULL, the inner query yields NULL. The
        ' comparison m.code = NULL then matches no row, so the function returns an empty string
        ' instead of raising an error.
        TMPSTR = "select m.name from master1 as m where m.code=(" & "select v1 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Reads V10 as raw text. No mapping or formatting is applied, so the value appears exactly as
    ''' its default string conversion gives it.
    ''' </summary>
    Function Item_Sub_Conversion_Type_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select v10 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Reads V11 and, unlike the raw-text readers, converts it to Double before formatting it.
    ''' </summary>
    Function Item_Sub_Opnening_Balance_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V11 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' CDbl throws an InvalidCastException for a value that cannot be read as a number,
                ' and nothing here catches it, so the exception reaches the caller. The second
                ' argument 2 is the same in all three FormatAmount readers of this class.
                TMPVALUE = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Packing unit name, resolved the same way as Item_Main_Unit_Master but through V12 instead of
    ''' V1.
    ''' </summary>
    Function Item_Packing_Unit_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        ' An item whose V12 is NULL, or whose V12 points at no existing row, gives an empty string
        ' rather than an error.
        TMPSTR = "select m.name from master1 as m where m.code=(" & "select V12 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The name of the referenced row is returned as stored, without trimming or
                ' mapping.
                TMPVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Reads V13 as raw text. It goes through neither KPPriceFormat nor FormatAmount, so the factor
    ''' keeps its default string form.
    ''' </summary>
    Function Item_Packing_Conversion_Factor_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V13 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Reads V14 and hands it to KPPriceFormat. That formatting runs only when the value is not
    ''' NULL; otherwise the empty default is returned.
    ''' </summary>
    Function Item_Packing_Sale_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V14 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' KPPriceFormat receives the field's Object value directly, not a CDbl result as
                ' the FormatAmount readers pass.
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Purchase side of the packing price pair. It reads V15 and formats it the same way as V14.
    ''' </summary>
    Function Item_Packing_Purchase_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V15 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Maps the small integer in V16 to a label: 0 gives Main Unit, 1 Alt. Unit, 2 Sub. Unit and 3
    ''' All Unit. Example: a stored 2 returns Sub. Unit.
    ''' </summary>
    Function Item_Sale_Price_Applied_On_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V16 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' A value outside 0 to 3, such as 4 or -1, matches no branch and leaves the empty
                ' string. Each branch re-reads Fields(0).Value and compares it, late-bound, with
                ' an integer.
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 0 Then
                    TMPVALUE = "Main Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    TMPVALUE = "Alt. Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    TMPVALUE = "Sub. Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 3 Then
                    TMPVALUE = "All Unit"
                End If
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Same label map as the sale version, applied to V17. The map is written out separately in
    ''' each of the three applied-on readers, so a new code has to be added to all three to show up
    ''' everywhere.
    ''' </summary>
    Function Item_Purchase_Price_Applied_On_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V17 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 0 Then
                    TMPVALUE = "Main Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    TMPVALUE = "Alt. Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    TMPVALUE = "Sub. Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 3 Then
                    TMPVALUE = "All Unit"
                End If
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Third copy of the label map, reading V18. A NULL or unknown code again yields an empty
    ''' string.
    ''' </summary>
    Function Item_Sub_Price_Applied_On_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V18 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 0 Then
                    TMPVALUE = "Main Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    TMPVALUE = "Alt. Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    TMPVALUE = "Sub. Unit"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 3 Then
                    TMPVALUE = "All Unit"
                End If
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Reads V19 through KPPriceFormat. The sale prices for the main, alt and sub units sit in V19,
    ''' V20 and V21 in that order.
    ''' </summary>
    Function Item_Main_Sale_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V19 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Reads V2 through the same CDbl and FormatAmount path used for V11 and V3. A non-numeric V2
    ''' therefore throws rather than returning text.
    ''' </summary>
    Function Item_Main_Opning_Stock_Value_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V2 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Alt-unit sale price from V20, formatted like V19.
    ''' </summary>
    Function Item_Alt_Sale_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V20 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Sub-unit sale price from V21, the last column of the V19 to V21 sale group.
    ''' </summary>
    Function Item_Sub_Sale_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V21 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Purchase prices follow in V22, V23 and V24, in the same main, alt, sub order as the sale
    ''' prices.
    ''' </summary>
    Function Item_Main_Purchase_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V22 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Alt-unit purchase price from V23. It returns an empty string for NULL, like every price
    ''' reader here.
    ''' </summary>
    Function Item_Alt_Purchase_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V23 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Sub-unit purchase price from V24, closing the purchase group.
    ''' </summary>
    Function Item_Sub_Purchase_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V24 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' MRP prices occupy V25 to V27, again ordered main, alt, sub. Each is passed through
    ''' KPPriceFormat.
    ''' </summary>
    Function Item_Main_MRP_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V25 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Alt-unit MRP from V26.
    ''' </summary>
    Function Item_Alt_MRP_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V26 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Sub-unit MRP from V27.
    ''' </summary>
    Function Item_Sub_MRP_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V27 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Minimum prices occupy V28 to V30 in the same main, alt, sub order.
    ''' </summary>
    Function Item_Main_Min_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V28 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Alt-unit minimum price from V29.
    ''' </summary>
    Function Item_Alt_Min_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V29 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Sub-unit minimum price from V30.
    ''' </summary>
    Function Item_Sub_Min_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V30 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Reads V3 and formats it through FormatAmount. A non-numeric V3 makes CDbl throw before any
    ''' formatting happens.
    ''' </summary>
    Function Item_Main_Opening_Bal_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V3 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' V31 to V33 hold the self prices for the main, alt and sub units, the last column group read
    ''' in this class.
    ''' </summary>
    Function Item_Main_Self_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V31 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Alt-unit self price from V32, formatted with KPPriceFormat.
    ''' </summary>
    Function Item_Alt_Self_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V32 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
    ''' <summary>
    ''' Last reader of the group. Like every reader here, it leaves CacheRecordset open on its own
    ''' query when it returns, and the next call closes it.
    ''' </summary>
    Function Item_Sub_Self_Price_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPVALUE As String = ""
        Dim TMPSTR, CHKSTR As String
        TMPSTR = "select V33 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        CHKSTR = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPVALUE = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return TMPVALUE
    End Function
#End Region
End Class
