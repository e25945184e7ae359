' These functions look up one value for a single voucher line and return it as text for printing.
' The voucher line is named by the voucher code and the item serial number. Batch functions read
' the BatchDetails row with Srno = 1, while serial-number functions first find the item code
' through a subquery on tran2 (trantype 1) and then read vchitemserialnumer. Every lookup reuses
' the shared DatabaseHandles.Recordset2 on Connection2, closing it first when open, so a caller
' must finish with one result before calling the next function. Any function returns an empty
' string when no row matches or the first field is null.
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Printing
Imports GALRAZO.RunReportCode
Imports System.Management

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Reads ExpDated of the first batch entry of the voucher line and formats it as two-digit day,
    ''' two-digit month and four-digit year joined by hyphens.
    ''' </summary>
    Function Batch_Expiry_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        ' Assigning "" to the function name first makes every path that finds no row or a null
        ' value return an empty string instead of Nothing.
        Batch_Expiry_Continuous = ""
        ' Both Long arguments are joined straight into the SQL text. Srno = 1 limits the lookup to
        ' the first batch entry, so other batches on the same item line never reach the printout.
        Str = "select ExpDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        ' State 1 is adStateOpen. Recordset2 is shared by every function here, and Open on an
        ' already-open ADO recordset fails, so it must be closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        ' A row count above zero is required before reading. The null check keeps DBNull away from
        ' Format, which leaves the empty default in place.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Batch_Expiry_Continuous = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If
    End Function

    ''' <summary>
    ''' Same lookup as the expiry date but on MfgDated, with the same day-month-year format.
    ''' </summary>
    Function Mafg_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        Mafg_Date = ""
        Str = "select MfgDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Mafg_Date = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If
    End Function
    ''' <summary>
    ''' The query reads MfgDated, so for the same arguments this returns exactly what Mafg_Date and
    ''' Batch_Mfg_Date_Continuous return.
    ''' </summary>
    Function Batch_Expiry_Mfg_Date_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        Batch_Expiry_Mfg_Date_Continuous = ""
        Str = "select MfgDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Batch_Expiry_Mfg_Date_Continuous = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If
    End Function
    ''' <summary>
    ''' Reads MfgDated of the first batch entry and formats it as day-month-year, identical in
    ''' result to Mafg_Date.
    ''' </summary>
    Function Batch_Mfg_Date_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        Batch_Mfg_Date_Continuous = ""
        Str = "select MfgDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Batch_Mfg_Date_Continuous = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If
    End Function
    ''' <summary>
    ''' Reads AltQty of the first batch entry and formats it through KPAltQtyFormat, always printing
    ''' the size of the value without its sign.
    ''' </summary>
    Function Batch_Alt_Quantity(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        Batch_Alt_Quantity = ""
        Str = "select AltQty from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The value is formatted once here. The block below replaces that text only when the
            ' stored value is negative.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Batch_Alt_Quantity = KPAltQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
                ' Multiplying by -1 and formatting again means a stored -3 prints the same as 3.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    Batch_Alt_Quantity = KPAltQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads SubQty of the first batch entry through KPSubQtyFormat. As with the alternate
    ''' quantity, a negative value is formatted again after flipping its sign, so only the magnitude
    ''' is printed.
    ''' </summary>
    Function Batch_Sub_Quantity(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        Batch_Sub_Quantity = ""
        Str = "select SubQty from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Batch_Sub_Quantity = KPSubQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    Batch_Sub_Quantity = KPSubQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads SalePrice1 of the first batch entry through KPPriceFormat. A negative price such as
    ''' -250 is re-formatted as 250, so the printed price never carries a minus sign.
    ''' </summary>
    Function Batch_Sale_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        Batch_Sale_Price = ""
        Str = "select SalePrice1 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Batch_Sale_Price = KPPriceFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    Batch_Sale_Price = KPPriceFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1))
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads ExpDated but formats it as "MM-yyyy", which drops the day and keeps a two-digit month
    ''' and four-digit year.
    ''' </summary>
    Function Expiry_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        Expiry_Month_Year = ""
        Str = "select ExpDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Expiry_Month_Year = Format(DatabaseHandles.Recordset2.Fields(0).Value, "MM-yyyy")
        End If
    End Function
    ''' <summary>
    ''' Reads MfgDated formatted as "MM-yyyy", the month-year counterpart of Mafg_Date.
    ''' </summary>
    Function Mfg_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim Str, TmpStr As String
        Mfg_Month_Year = ""
        Str = "select MfgDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Mfg_Month_Year = Format(DatabaseHandles.Recordset2.Fields(0).Value, "MM-yyyy")
        End If
    End Function
    Function Item_Batch_Image(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Item_Batch_Image = "PENDING *********"
    End Function
    ''' <summary>
    ''' Returns the serial number stored at grid position 1 for the item on this voucher line, as
    ''' text.
    ''' </summary>
    Function Single_Serial_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, TmpStr As String
        Single_Serial_Number = ""
        ' The subquery maps the line number to its item code through tran2 rows of trantype 1 in
        ' the same voucher. Because it is compared with =, it must yield at most one row. gridsn =
        ' 1 picks the first serial entered for that item.
        STR = "select SerialNo from vchitemserialnumer where vchcode=" & TMPVCHCODE & " and gridsn=1 and itemcode = (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and trantype= 1 and srno=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        ' Only the first returned row is read even if several serials share grid position 1.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Single_Serial_Number = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function

    ''' <summary>
    ''' Builds "serial-MRP-sale price" for the serial at grid position 1. Each amount passes through
    ''' NumberToWords.FormatAmount with 2 as its second argument. For serial S1 the result is "S1-"
    ''' followed by the formatted MRP, a hyphen and the formatted sale price.
    ''' </summary>
    Function Single_Serial_Number_MRP_SP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, TmpStr As String
        Single_Serial_Number_MRP_SP = ""
        STR = "select SerialNo,mrp,saleprice1 from vchitemserialnumer where vchcode=" & TMPVCHCODE & " and gridsn=1 and itemcode = (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and trantype= 1 and srno=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only SerialNo is tested for null before the three parts are joined with hyphens.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Single_Serial_Number_MRP_SP = CStr(DatabaseHandles.Recordset2.Fields(0).Value & "-" & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & "-" & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2))
        End If
    End Function
    ''' <summary>
    ''' Builds "serial-MRP" for the serial at grid position 1. The MRP is formatted with
    ''' NumberToWords.FormatAmount using 2 as its second argument.
    ''' </summary>
    Function Single_Serial_Number_MRP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, TmpStr As String
        Single_Serial_Number_MRP = ""
        STR = "select SerialNo,mrp from vchitemserialnumer where vchcode=" & TMPVCHCODE & " and gridsn=1 and itemcode = (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and trantype= 1 and srno=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Single_Serial_Number_MRP = CStr(DatabaseHandles.Recordset2.Fields(0).Value & "-" & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2))
        End If
    End Function
    ''' <summary>
    ''' Collects every serial number for the voucher line in gridsn order into one string. Each
    ''' serial gets a leading space and a trailing comma, so serials A1 and B2 give " A1, B2,". Any
    ''' code that trims or splits the result has to allow for that edge space and comma.
    ''' </summary>
    Function Serial_Number_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, TmpStr, Str1 As String
        Serial_Number_Continuous = ""
        Str1 = ""
        ' Unlike the single-serial functions there is no gridsn filter, so all serials of the item
        ' come back. Ordering by gridsn keeps them in entry order.
        STR = "select SerialNo from vchitemserialnumer where vchcode=" & TMPVCHCODE & " and itemcode = (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and trantype= 1 and srno=" & TMPSRNO & ")  order by gridsn"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The loop runs from the first row to EOF. MoveNext sits outside the null test, so a
            ' row with a null serial is skipped without stopping the walk.
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Str1 = CStr(Str1 & " " & DatabaseHandles.Recordset2.Fields(0).Value & ",")
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' When no rows match, Str1 is still "", so the result is an empty string.
        Serial_Number_Continuous = Str1
    End Function

    ''' <summary>
    ''' Like Serial_Number_Continuous but each entry is "serial-MRP" followed by a comma. Two
    ''' serials give " A1-m1, B2-m2,", where m1 and m2 are the MRPs formatted by
    ''' NumberToWords.FormatAmount with 2 as its second argument.
    ''' </summary>
    Function Serial_Number_Continuous_MRP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, TmpStr, Str1 As String
        Serial_Number_Continuous_MRP = ""
        Str1 = ""
        STR = "select SerialNo,mrp from vchitemserialnumer where vchcode=" & TMPVCHCODE & "  and itemcode = (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and trantype= 1 and srno=" & TMPSRNO & ")  order by gridsn"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' The null test covers only SerialNo. The MRP column goes through CDbl and
                ' FormatAmount as it is.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Str1 = CStr(Str1 & " " & DatabaseHandles.Recordset2.Fields(0).Value & "-" & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",")
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        Serial_Number_Continuous_MRP = Str1
    End Function

    ''' <summary>
    ''' Like the MRP variant but each entry also carries the sale price, giving "
    ''' serial-MRP-saleprice," per serial in gridsn order. Both amounts are formatted with
    ''' FormatAmount using 2 as its second argument.
    ''' </summary>
    Function Serial_Number_Continuous_MRP_SP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, TmpStr, Str1 As String
        Serial_Number_Continuous_MRP_SP = ""
        Str1 = ""
        STR = "select SerialNo,mrp,saleprice1 from vchitemserialnumer where vchcode=" & TMPVCHCODE & "  and itemcode = (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and trantype= 1 and srno=" & TMPSRNO & ")  order by gridsn "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(STR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TmpStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' Each pass appends one complete entry. The comma after the last entry stays on
                ' the returned string.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Str1 = CStr(Str1 & " " & DatabaseHandles.Recordset2.Fields(0).Value & "-" & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & "-" & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",")
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' When no serial rows exist for the line, this returns the empty string.
        Serial_Number_Continuous_MRP_SP = Str1
    End Function
    Function Serial_Number_Description(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Serial_Number_Description = "PENDING *********"
    End Function
    Function Serial_Number_Description_If_Any(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Serial_Number_Description_If_Any = "PENDING *********"
    End Function
    Function Serial_Number_Warranty_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Serial_Number_Warranty_Month_Year = "PENDING *********"
    End Function
    Function Serial_Number_Warranty_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Serial_Number_Warranty_Date = "PENDING *********"
    End Function

End Class
