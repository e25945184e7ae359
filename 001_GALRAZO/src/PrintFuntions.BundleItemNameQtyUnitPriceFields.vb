' Reads single fields of one bundle row for printing. Every function selects from masterbundle by
' voucher code, voucher item serial, grid serial and serial number, then returns the first column
' of the first row as text. Names, aliases, print names, column T5 and unit names come from
' master1 through a subquery on the row's item or unit code. Quantities and money values are read
' from masterbundle itself and passed through a quantity formatter or NumberToWords.FormatAmount,
' with negatives shown by their absolute value. All functions share DatabaseHandles.Recordset2 on
' Connection2, closing it if open and reopening it with their own query, and a missing row or null
' value yields an empty string.
Imports VB = Microsoft.VisualBasic '<--For VB6 Function
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Partial Public Class PrintFuntions
    ''' <summary>
    ''' GridSN and SrNo default to 1, so a call with only the voucher code and item serial reads the
    ''' row with grid serial 1 and serial 1. The four keys are Long values joined into the SQL text
    ''' as plain digits. When several rows match, only the first row's value is returned.
    ''' </summary>
    Public Function Bundle_ItemName(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        ' The function name is assigned before anything else as the return value, so every path
        ' that finds nothing returns an empty string rather than Nothing.
        Bundle_ItemName = "" : Dim stMain As String : Dim sql As String
        ' The inner select maps the bundle row's gridItemCode to master1.name. If no master1 row
        ' has that code, the column comes back null and the function keeps its empty default.
        sql = "select (select name from master1 where code=masterbundle.gridItemCode) as ItemName from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        ' State 1 means the shared recordset is open. It has to be closed first because ADO does
        ' not allow Open on a recordset that is already open.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The recordset is opened with a dynamic cursor and optimistic locking on the second
        ' connection. It is not closed before returning, so it stays open until the next function
        ' that uses Recordset2 closes it.
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        ' A zero count means no masterbundle row matched the four keys, and the empty string set
        ' at the top is returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The field value becomes a String on assignment. The null check must come first,
            ' because converting DBNull to String throws.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Bundle_ItemName = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Bundle_ItemName, but it returns master1.alias for the row's gridItemCode. The
    ''' defaults are the same, and a missing row, a missing master1 code or a null alias all give an
    ''' empty string.
    ''' </summary>
    Public Function Bundle_ItemAlias(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_ItemAlias = "" : Dim stMain As String : Dim sql As String
        sql = "select (select alias from master1 where code=masterbundle.gridItemCode) as ItemAlias from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Bundle_ItemAlias = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns master1.printname for the bundle row's item. Like the other lookups it reopens
    ''' Recordset2 and leaves it open, so calling it while another routine is reading rows from that
    ''' recordset replaces those rows with this query's result.
    ''' </summary>
    Public Function Bundle_ItemPrintName(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_ItemPrintName = "" : Dim stMain As String : Dim sql As String
        sql = "select (select printname from master1 where code=masterbundle.gridItemCode) as ItemPrintName from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Bundle_ItemPrintName = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns column T5 of the item's master1 row. The value is passed through without any
    ''' formatting, so it prints exactly as its string conversion gives it.
    ''' </summary>
    Public Function Bundle_ItemHSN(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_ItemHSN = "" : Dim stMain As String : Dim sql As String
        sql = "select (select T5 from master1 where code=masterbundle.gridItemCode) as ItemHSN from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Bundle_ItemHSN = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Reads mainqty straight from masterbundle and formats it with KPMainQtyFormat. The empty
    ''' string is kept only when there is no row or the value is null, so a stored zero still goes
    ''' through the formatter.
    ''' </summary>
    Public Function Bundle_MainQty(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_MainQty = "" : Dim stMain As String : Dim sql As String
        sql = "select mainqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The value is formatted once as stored. For a negative quantity the next line
                ' replaces that text, so the printed figure carries no minus sign.
                Bundle_MainQty = KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
                ' A negative quantity is multiplied by -1 and formatted again, so a stored -12.5
                ' is formatted from 12.5. Zero and positive values keep the result of the line
                ' above.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_MainQty = KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1))
            End If
        End If
    End Function
    ''' <summary>
    ''' Follows the same steps as Bundle_MainQty for the altqty column, formatting with
    ''' KPAltQtyFormat and dropping the sign of a negative value.
    ''' </summary>
    Public Function Bundle_AltQty(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_AltQty = "" : Dim stMain As String : Dim sql As String
        sql = "select altqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bundle_AltQty = KPAltQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
                ' The test is on the raw field value, and only a value below zero causes the
                ' second format call, so a stored -4 ends up formatted from 4.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_AltQty = KPAltQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1))
            End If
        End If
    End Function
    ''' <summary>
    ''' Follows the same steps as Bundle_MainQty for the subqty column, formatting with
    ''' KPSubQtyFormat.
    ''' </summary>
    Public Function Bundle_SubQty(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_SubQty = "" : Dim stMain As String : Dim sql As String
        sql = "select subqty from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bundle_SubQty = KPSubQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
                ' As in the other quantity functions, -3 is formatted from 3 and the earlier
                ' result for the signed value is overwritten.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_SubQty = KPSubQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1))
            End If
        End If
    End Function
    ''' <summary>
    ''' Resolves masterbundle.mainunit to master1.name, so a name prints only when the unit code
    ''' exists in master1; otherwise an empty string comes back.
    ''' </summary>
    Public Function Bundle_MainUnit(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_MainUnit = "" : Dim stMain As String : Dim sql As String
        sql = "select (select name from master1 where code=masterbundle.mainunit) as mainunit from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The unit name is returned as stored in master1, with no trimming or case change.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Bundle_MainUnit = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Resolves masterbundle.altunit to master1.name, with the same empty result for a missing row,
    ''' an unknown code or a null name.
    ''' </summary>
    Public Function Bundle_AltUnit(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_AltUnit = "" : Dim stMain As String : Dim sql As String
        sql = "select (select name from master1 where code=masterbundle.altunit) as altunit from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Bundle_AltUnit = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Resolves masterbundle.subunit to master1.name in the same way as the main and alternate unit
    ''' lookups.
    ''' </summary>
    Public Function Bundle_SubUnit(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_SubUnit = "" : Dim stMain As String : Dim sql As String
        sql = "select (select name from master1 where code=masterbundle.subunit) as subunit from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Bundle_SubUnit = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Reads GrdTag_GrdPrice and formats it through NumberToWords.FormatAmount with 2 as the second
    ''' argument. A negative price prints from its absolute value, so -250.5 is formatted from
    ''' 250.5.
    ''' </summary>
    Public Function Bundle_Price(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_Price = "" : Dim stMain As String : Dim sql As String
        sql = "select GrdTag_GrdPrice from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The first call formats the signed value. It stands as the result only when the
                ' stored price is zero or positive.
                Bundle_Price = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_Price = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Works like Bundle_Price on GrdTag_GrdAmount. A negative amount loses its sign here, so any
    ''' sign that has to appear on the print must come from the caller.
    ''' </summary>
    Public Function Bundle_Amount(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_Amount = "" : Dim stMain As String : Dim sql As String
        sql = "select GrdTag_GrdAmount from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' A null amount never reaches the formatter and yields an empty string, which is
                ' different from a stored zero, which is formatted.
                Bundle_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads listpricemu. The Main, Alt and Sub list-price functions differ only in the column they
    ''' read (listpricemu, listpriceau, listpricesu). All three format with 2 as the second argument
    ''' to FormatAmount and drop a negative sign.
    ''' </summary>
    Public Function Bundle_ListPrice_Main(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_ListPrice_Main = "" : Dim stMain As String : Dim sql As String
        sql = "select listpricemu from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bundle_ListPrice_Main = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_ListPrice_Main = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads listpriceau with the same formatting, sign handling and empty-string cases as
    ''' Bundle_ListPrice_Main.
    ''' </summary>
    Public Function Bundle_ListPrice_Alt(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_ListPrice_Alt = "" : Dim stMain As String : Dim sql As String
        sql = "select listpriceau from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bundle_ListPrice_Alt = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_ListPrice_Alt = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads listpricesu with the same formatting, sign handling and empty-string cases as
    ''' Bundle_ListPrice_Main.
    ''' </summary>
    Public Function Bundle_ListPrice_Sub(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_ListPrice_Sub = "" : Dim stMain As String : Dim sql As String
        sql = "select listpricesu from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bundle_ListPrice_Sub = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_ListPrice_Sub = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads the discount column and passes it to FormatAmount with 2 as the second argument, the
    ''' same as the money fields. A negative discount is formatted from its absolute value, so -15
    ''' prints from 15.
    ''' </summary>
    Public Function Bundle_Discount(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_Discount = "" : Dim stMain As String : Dim sql As String
        sql = "select discount from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The discount is treated only as a number here. Nothing in this function adds a
                ' percent sign or checks which kind of discount the row holds.
                Bundle_Discount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_Discount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads the markup column with the same steps as Bundle_Discount, including the absolute-value
    ''' handling of negatives.
    ''' </summary>
    Public Function Bundle_Markup(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1, Optional ByVal SrNo As Long = 1) As String
        Bundle_Markup = "" : Dim stMain As String : Dim sql As String
        sql = "select markup from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=" & SrNo & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        stMain = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Like every other function in this class, the result is only the formatted text.
                ' Recordset2 is left open holding this markup query until the next lookup closes
                ' it.
                Bundle_Markup = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Bundle_Markup = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function
End Class
