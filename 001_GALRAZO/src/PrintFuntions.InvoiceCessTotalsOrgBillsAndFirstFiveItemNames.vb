' Builds the text for invoice print fields from the database, one public function per field, each
' taking a voucher code and a second serial argument. Each database-backed function puts the
' voucher code straight into its SQL text, reads the first column of the first row returned, and
' returns an empty string when no row comes back or the value is DBNull. Nearly all of them share
' the class-level CacheRecordset and CacheConnection: each closes the recordset if it is open and
' then reopens it with its own query. Because of that, calls must run one at a time, and no caller
' can rely on CacheRecordset still holding an earlier result. Place_Of_Supply also uses a local
' recordset for its fallback query. The item name, alias, print name and main-unit quantity
' lookups come in sets, each member fixed to one line serial number starting at 1.
Imports System.Management
Imports ADODB
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the total of column v11 over all tran2 rows of type 1 for the voucher, as
    ''' unformatted text. SUM over zero matching rows still returns one row holding NULL, so a
    ''' voucher with no type-1 lines passes the RecordCount test and ends up empty through the
    ''' DBNull test.
    ''' </summary>
    Public Function Item_Net_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "select sum(v11) from tran2 where trantype=1 and vchcode=" & TMPVCHCODE & ""
        ' ADO raises an error when Open is called on a recordset that is already open, and State 1
        ' is the open state. Every method here repeats this check because they all reuse the same
        ' recordset object.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The sum becomes text through Visual Basic's implicit conversion, so no rounding
                ' is applied and the decimal separator follows the current culture.
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Net_Value = proname
    End Function


    Public Function Cess_Value_Invoice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cess_Value_Invoice = "PENDING******"
    End Function
    Public Function Additional_Cess_Value_Invoice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Additional_Cess_Value_Invoice = "PENDING******"
    End Function

    Public Function Addl_Cess_CGST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Addl_Cess_CGST_Grand_Total = "PENDING******"
    End Function

    Public Function Addl_Cess_IGST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Addl_Cess_IGST_Grand_Total = "PENDING******"
    End Function
    Public Function Addl_Cess_SGST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Addl_Cess_SGST_Grand_Total = "PENDING******"
    End Function

    ''' <summary>
    ''' Runs the same v11 sum as Item_Net_Value but passes it through NumberToWords.FormatAmount
    ''' with 2 as the second argument. The two fields therefore show one total in two forms, and a
    ''' change to the query should be made in both methods.
    ''' </summary>
    Public Function Item_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "select sum(v11) from tran2 where trantype=1 and vchcode=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' CDbl turns the numeric field value into a Double before formatting. An empty sum
                ' never gets here because it arrives as DBNull.
                proname = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Item_Grand_Total = proname
    End Function

    ''' <summary>
    ''' Reads orgvchno from gstsummary for the voucher. If several gstsummary rows share the voucher
    ''' code, only the first row the recordset returns is used.
    ''' </summary>
    Public Function Org_Purchase_BillNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim fld1, proname As String
        proname = ""
        fld1 = "select orgvchno from gstsummary where vchcode=" & TMPVCHCODE & "  "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(fld1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        fld1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Org_Purchase_BillNo = proname
    End Function

    Public Function Org_PurcReturn_BillNo(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim fld1, proname As String
        proname = ""
        fld1 = " select orgvchno from gstsummary where vchtype = 2 and  vchcode   in (   select vchcode from  "
        ' The vchcode <> TMPVCHCODE test keeps the voucher being printed from matching its own
        ' Bcn. TOP 1 has no ORDER BY, so when the line has several Bcn values the one used is
        ' whichever the database returns first.
        fld1 = fld1 & " ItemParameterDetails where  vchtype = 2 and  vchcode <> " & TMPVCHCODE & "    and bcn  in (select top 1 Bcn  from  ItemParameterDetails where   vchcode  = " & TMPVCHCODE & "  and itemsrno = " & ItemSrno & " ))"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(fld1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        fld1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Org_PurcReturn_BillNo = proname
    End Function

    ''' <summary>
    ''' Maps column V12 of the voucher's tran1 row to a payment label. An empty string is returned
    ''' when the row is missing or V12 is null.
    ''' </summary>
    Public Function cash_Credit_Details(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim fld1, proname As String
        proname = ""
        fld1 = "select V12 from tran1  where vchcode= " & TMPVCHCODE
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(fld1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        fld1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The comparison is made late-bound on the field's Object value. Example: V12 = 0
                ' gives "Cash", while V12 = 250 or V12 = -10 gives "Credit".
                If CacheRecordset.Fields(0).Value = 0 Then
                    proname = "Cash"
                Else
                    proname = "Credit"

                End If
            End If
        End If
        cash_Credit_Details = proname
    End Function
    ''' <summary>
    ''' Same gstsummary lookup as Org_Purchase_BillNo, but reads orgvchDate and returns it as
    ''' formatted text.
    ''' </summary>
    Public Function Org_Purchase_BillDate(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim fld1, proname As String
        proname = ""
        fld1 = "select orgvchDate from gstsummary where vchcode=" & TMPVCHCODE & "  "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(fld1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        fld1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The "dd-MM-yyyy" pattern pads day and month to two digits, so the 5th day of the
                ' 3rd month prints as 05-03- followed by the four-digit year. Uppercase MM is the
                ' month; lowercase mm would be minutes.
                proname = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        Org_Purchase_BillDate = proname
    End Function
    ''' <summary>
    ''' Uses the same three-level Bcn match as Org_PurcReturn_BillNo but reads orgvchDate. Any
    ''' change to the matching rule in one method needs the same change in the other, or the printed
    ''' bill number and date can come from different vouchers.
    ''' </summary>
    Public Function Org_PurcReturn_BillDate(ByVal TMPVCHCODE As Long, ByVal itemsrno As Long) As String
        Dim fld1, proname As String
        proname = ""
        fld1 = " select orgvchDate from gstsummary where vchtype = 2 and  vchcode   in (   select vchcode from  "

        ' The inner TOP 1 has no ORDER BY here either. Both queries must keep the same filters so
        ' the two return-bill fields follow the same rule.
        fld1 = fld1 & " ItemParameterDetails where  vchtype = 2 and  vchcode <> " & TMPVCHCODE & "    and bcn  in (select top 1 Bcn  from  ItemParameterDetails where    vchcode  = " & TMPVCHCODE & "  and itemsrno = " & itemsrno & "  ))"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(fld1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        fld1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
        Org_PurcReturn_BillDate = proname
    End Function

    ''' <summary>
    ''' Takes the station from vchtransport for the voucher. Only when that table has no row at all
    ''' does it fall back to column t13 of the master1 record named by the voucher's tran1 v1 code.
    ''' </summary>
    Public Function Place_Of_Supply(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim fld, fld1, proname As String

        proname = ""
        Dim rs As New Recordset
        ' A client-side cursor makes RecordCount report the real number of rows, and the fallback
        ' branch relies on that count.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        fld = "select  station  from vchtransport where vchcode = " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(fld, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        fld1 = ""
        ' The fallback depends on the row count, not the value. A vchtransport row whose station
        ' is null returns an empty string without consulting master1.
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        Else
            ' The subquery takes v1 from the voucher's tran1 row. master1 is then searched for
            ' that code, and its t13 column becomes the result.
            fld1 = "select t13 from master1 where code in (select v1 from tran1 where vchcode=" & TMPVCHCODE & ")"
            If rs.State = 1 Then rs.Close()
            rs.Open(fld1, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields(0).Value) Then
                    proname = rs.Fields(0).Value
                End If
            End If
            ' rs is opened only in this branch, so it is closed here. When vchtransport supplies
            ' the station, the local recordset is never opened.
            rs.Close()
        End If
        Place_Of_Supply = proname
    End Function
    ''' <summary>
    ''' Returns the master1 NAME of the item on the type-1 tran2 line with serial number 1. The
    ''' serial number is a literal in the query. A voucher with no such line returns an empty
    ''' string.
    ''' </summary>
    Public Function Item_Name_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        ' The IN subquery maps the line's MASTERCODE1 to master1's CODE. If more than one line
        ' matched, only the first name read would be returned.
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Name_First = proname
    End Function


    ''' <summary>
    ''' Same lookup as Item_Name_First for the line with serial number 2.
    ''' </summary>
    Public Function Item_Name_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Name_Second = proname
    End Function

    ''' <summary>
    ''' Same lookup as Item_Name_First for the line with serial number 3.
    ''' </summary>
    Public Function Item_Name_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Name_Third = proname
    End Function

    ''' <summary>
    ''' Same lookup as Item_Name_First for the line with serial number 4.
    ''' </summary>
    Public Function Item_Name_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Name_Fourth = proname
    End Function

    ''' <summary>
    ''' Same lookup as Item_Name_First for the line with serial number 5. A voucher with four lines
    ''' prints an empty fifth name.
    ''' </summary>
    Public Function Item_Name_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Name_Fifth = proname
    End Function


    ''' <summary>
    ''' Returns the master1 ALIAS of the item on the type-1 line with serial number 1, found through
    ''' the same MASTERCODE1 to CODE match as the name lookups. A null alias returns an empty
    ''' string.
    ''' </summary>
    Public Function Item_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Alias_First = proname
    End Function


    Public Function Item_Alias_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Alias_Second = proname
    End Function

    Public Function Item_Alias_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Alias_Third = proname
    End Function

    Public Function Item_Alias_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Alias_Fourth = proname
    End Function

    Public Function Item_Alias_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Alias_Fifth = proname
    End Function
    ''' <summary>
    ''' Returns the master1 PRINTNAME of the item on the type-1 line with serial number 1. It is
    ''' read separately from NAME and ALIAS, so any of the three can be printed independently.
    ''' </summary>
    Public Function Item_Print_Name_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Print_Name_First = proname
    End Function


    Public Function Item_Print_Name_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Print_Name_Second = proname
    End Function

    Public Function Item_Print_Name_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Print_Name_Third = proname
    End Function

    Public Function Item_Print_Name_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Print_Name_Fourth = proname
    End Function


    Public Function Item_Print_Name_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE= " & TMPVCHCODE & " )"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = CacheRecordset.Fields(0).Value
            End If
        End If
        Item_Print_Name_Fifth = proname
    End Function
    Public Function Item_Qty_Main_Unit_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        ' The sign is flipped in SQL before the value reaches Visual Basic. Example: a stored v145
        ' of -12 arrives as 12, and a stored 4.5 arrives as -4.5.
        sql = "SELECT v145 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' CDbl makes sure KPMainQtyFormat always receives a Double, whatever numeric type
                ' the provider returns for the negated column.
                proname = KPMainQtyFormat(CDbl(CacheRecordset.Fields(0).Value))
            End If
        End If
        Item_Qty_Main_Unit_First = proname
    End Function


    Public Function Item_Qty_Main_Unit_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT v145 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = KPMainQtyFormat(CDbl(CacheRecordset.Fields(0).Value))
            End If
        End If
        Item_Qty_Main_Unit_Second = proname
    End Function
    Public Function Item_Qty_Main_Unit_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT v145 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = KPMainQtyFormat(CDbl(CacheRecordset.Fields(0).Value))
            End If
        End If
        Item_Qty_Main_Unit_Third = proname
    End Function

    Public Function Item_Qty_Main_Unit_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim proname As String = ""
        Dim sql As String
        Dim ItemArray As String = ""
        sql = "SELECT v145 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(sql, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemArray = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                proname = KPMainQtyFormat(CDbl(CacheRecordset.Fields(0).Value))
            End If
        End If
        Item_Qty_Main_Unit_Fourth = proname
    End Function

End Class
