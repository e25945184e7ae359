' Supplies text for printed voucher fields by running one SQL query per call against tran2 and
' MASTER1 through the shared ADODB recordset DatabaseHandles.Recordset2 on
' DatabaseHandles.Connection2. Per-line functions read one column of the tran2 row chosen by
' voucher code, serial number and trantype 1. Weighment functions choose the row by voucher code,
' trantype 1 and vchtype 43. Total functions SUM a column over all trantype 1 rows of the voucher,
' and the packed-item functions read trantype 8 rows. Unit columns hold codes that are turned into
' names through MASTER1. Every function closes the shared recordset if it is open, reopens it on
' its own query and leaves it open, so a caller must finish with one result before calling the
' next function.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Management
Imports System.Math
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Turns the code stored in v36 of one voucher line into its MASTER1 name, so the caller gets a
    ''' name rather than a code; a missing line, a missing master row or a NULL name all give an
    ''' empty string.
    ''' </summary>
    Function PC_PackAltUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$
        qry = "SELECT NAME FROM MASTER1 WHERE CODE IN (select v36 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        ' Recordset2 is shared by every function in this class. Opening an ADODB recordset that is
        ' already open raises an error, so it is closed first; this also discards whatever result
        ' the previous call left in it.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Assigning to the function name only sets a default return value; the Return below
        ' overrides it, so the result is always str.
        PC_PackAltUnit = ""
        ' Only the first field of the first row is read; if the IN subquery matched several
        ' MASTER1 rows, the others are ignored.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        Return str
    End Function

    ''' <summary>
    ''' Reads the raw v37 value of one voucher line and passes it through KPSubQtyFormat;
    ''' PC_Total_PackSubQty sums the same column over the whole voucher.
    ''' </summary>
    Function PC_PackSubQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$
        qry = "select v37 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_PackSubQty = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        Return str
    End Function

    ''' <summary>
    ''' Same lookup as PC_PackAltUnit, but for the code in v38; it supplies the unit name that goes
    ''' with PC_PackSubQty's quantity.
    ''' </summary>
    Function PC_PackSubUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$
        qry = "SELECT NAME FROM MASTER1 WHERE CODE IN (select v38 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_PackSubUnit = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        Return str
    End Function

    ''' <summary>
    ''' Reads v39 of one line, converts it to Double with CDbl, and formats it with
    ''' NumberToWords.FormatAmount, passing 2 as the second argument.
    ''' </summary>
    Function PC_GrossWeight(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$
        qry = "select v39 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_GrossWeight = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return str
    End Function

    ''' <summary>
    ''' Unlike the per-line PC_ functions, the row is chosen by voucher code, trantype 1 and vchtype
    ''' 43, and SrNo takes no part in the query, so column v162 comes from the first matching row of
    ''' the voucher.
    ''' </summary>
    Function Gross_Weight(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim Str As String = ""
        ' vchtype is appended as the literal 43, so a voucher of any other type returns no rows
        ' and the result is an empty string.
        Dim qry = "select v162 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 and vchtype = " & 43
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Gross_Weight = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Str = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return Str
    End Function

    ''' <summary>
    ''' Same row selection as Gross_Weight; reads column v163 and formats it the same way.
    ''' </summary>
    Function Tare_Weight(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry = "select v163 from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1 and vchtype = " & 43
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Tare_Weight = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return str
    End Function

    ''' <summary>
    ''' Reads v1 of the same row that Gross_Weight and Tare_Weight use. The value is taken as stored
    ''' and is not computed here from v162 and v163.
    ''' </summary>
    Function Net_Weight(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry = "select v1 from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1 and vchtype = " & 43
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Net_Weight = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return str
    End Function

    ''' <summary>
    ''' Builds a date-and-time string from the vchtype 43 row: ClrDated supplies the date and t34
    ''' supplies the text written after a space.
    ''' </summary>
    Function Gross_DateTime(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim Str As String = ""
        Dim qry = "select t34 , ClrDated from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1 and vchtype = " & 43
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Gross_DateTime = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Fields(1) is ClrDated and Fields(0) is t34, so the date is written first even though
            ' it is selected second. For example, a t34 of 10:30 gives the ClrDated value
            ' formatted as dd-MM-yyyy, one space, then 10:30.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Str = Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy") & " " & DatabaseHandles.Recordset2.Fields(0).Value
            ' When ClrDated equals the fixed date parsed from this literal, the string built above
            ' is replaced by an empty string, even if t34 held text. This check runs after the
            ' string is built so that it can override it.
            If CDate(DatabaseHandles.Recordset2.Fields(1).Value) = CDate("#1/4/1900#") Then Str = ""
        End If
        Return Str
    End Function

    ''' <summary>
    ''' Mirror of Gross_DateTime: t35 supplies the time text and StkUpdateDated the date, with the
    ''' same blanking rule.
    ''' </summary>
    Function Tare_DateTime(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry = "select t35 , StkUpdateDated from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1 and vchtype = " & 43
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Tare_DateTime = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy") & " " & DatabaseHandles.Recordset2.Fields(0).Value
            ' Same comparison as in Gross_DateTime; the two functions must be changed together if
            ' the comparison date changes.
            If CDate(DatabaseHandles.Recordset2.Fields(1).Value) = CDate("#1/4/1900#") Then str = ""
        End If
        Return str
    End Function

    ''' <summary>
    ''' Reads the v40 value of one voucher line and formats it the same way as PC_GrossWeight;
    ''' PC_Total_Amount sums this column across the voucher.
    ''' </summary>
    Function PC_Amount(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$
        qry = "select v40 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Amount = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return str
    End Function

    ''' <summary>
    ''' Returns the t32 text of one voucher line as stored, with no formatting applied.
    ''' </summary>
    Function PC_Remark(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$
        qry = "select t32 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Remark = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        Return str
    End Function

    ''' <summary>
    ''' Sums v1 over every trantype 1 row of the voucher. SrNo does not appear in the query, so
    ''' every line number contributes to the total.
    ''' </summary>
    Function PC_Total_MainQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "select sum(v1) from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_MainQty = ""
        ' An aggregate with no GROUP BY returns exactly one row, so RecordCount is 1 even for a
        ' voucher with no lines. SUM then yields NULL, and the IsDBNull check turns that into an
        ' empty string.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        Return str
    End Function

    ''' <summary>
    ''' Collects the distinct v4 unit codes of the voucher's trantype 1 rows and names them through
    ''' MASTER1, so a total can be labelled with its unit.
    ''' </summary>
    Function PC_Total_MainUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "SELECT NAME FROM MASTER1 WHERE CODE IN (select v4 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by v4)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_MainUnit = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' More than one matching MASTER1 row means the lines use different units, so the word
            ' Unit is returned instead of a name. For example, lines with unit codes A, A and B
            ' give two distinct codes, two rows and the result Unit; lines that all use A give one
            ' row and A's name.
            If DatabaseHandles.Recordset2.RecordCount > 1 Then str = "Unit" : Return str
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return str
    End Function

    ''' <summary>
    ''' Sums v5 over all trantype 1 rows and passes the total to KPAltQtyFormat; a NULL sum gives an
    ''' empty string, as in PC_Total_MainQty.
    ''' </summary>
    Function PC_Total_AltQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "select sum(v5) from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_AltQty = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        Return str
    End Function

    ''' <summary>
    ''' Same one-name-or-Unit rule as PC_Total_MainUnit, applied to the codes in V7.
    ''' </summary>
    Function PC_Total_AltUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by V7)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_AltUnit = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The count is of MASTER1 rows found. A code that has no MASTER1 row adds nothing, so
            ' it does not help reach the two rows needed to return Unit.
            If DatabaseHandles.Recordset2.RecordCount > 1 Then str = "Unit" : Return str
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return str
    End Function

    ''' <summary>
    ''' Sums v8 across the voucher and formats the total with KPSubQtyFormat, the same formatter
    ''' PC_PackSubQty uses for a single line.
    ''' </summary>
    Function PC_Total_SubQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "select sum(v8) from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_SubQty = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        Return str
    End Function
    ''' <summary>
    ''' Distinct V10 codes are named through MASTER1: one match gives its name, several give Unit,
    ''' and none gives an empty string.
    ''' </summary>
    Function PC_Total_SubUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by V10)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_SubUnit = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.RecordCount > 1 Then str = "Unit" : Return str
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return str
    End Function

    ''' <summary>
    ''' Sums v33 across the voucher and formats the total with KPMainQtyFormat, the formatter also
    ''' used by PC_Total_MainQty.
    ''' </summary>
    Function PC_Total_PackMainQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "select sum(v33) from tran2 where vchcode=" & TMPVCHCODE & " and  trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_PackMainQty = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        Return str
    End Function
    ''' <summary>
    ''' Distinct-unit lookup on V34, with the same one-name-or-Unit result.
    ''' </summary>
    Function PC_Total_PackMainUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V34 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by V34)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_PackMainUnit = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.RecordCount > 1 Then str = "Unit" : Return str
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return str
    End Function
    ''' <summary>
    ''' Sums v35 over the voucher's trantype 1 rows and formats the total with KPAltQtyFormat.
    ''' </summary>
    Function PC_Total_PackAltQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "select sum(v35) from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_PackAltQty = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        Return str
    End Function
    ''' <summary>
    ''' Distinct-unit lookup on V36, the column PC_PackAltUnit reads for a single line. A voucher
    ''' whose lines all share one code therefore prints the same name on each line and on the total.
    ''' </summary>
    Function PC_Total_PackAltUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V36 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by V36)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_PackAltUnit = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.RecordCount > 1 Then str = "Unit" : Return str
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return str
    End Function

    ''' <summary>
    ''' Sums v37, the per-line value returned by PC_PackSubQty, and formats the total with the same
    ''' KPSubQtyFormat.
    ''' </summary>
    Function PC_Total_PackSubQty(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "select sum(v37) from tran2 where vchcode=" & TMPVCHCODE & "  and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_PackSubQty = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        Return str
    End Function

    ''' <summary>
    ''' Distinct-unit lookup on V38; this is the total-level counterpart of PC_PackSubUnit.
    ''' </summary>
    Function PC_Total_PackSubUnit(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V38 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by V38)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_PackSubUnit = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.RecordCount > 1 Then str = "Unit" : Return str
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return str
    End Function

    ''' <summary>
    ''' Sums v39 over the voucher. Each line's PC_GrossWeight value is one term of this sum, but
    ''' formatting is applied once to the total rather than to each term.
    ''' </summary>
    Function PC_Total_GrossWeight(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "select sum(v39) from tran2 where vchcode=" & TMPVCHCODE & "   and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_GrossWeight = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return str
    End Function

    ''' <summary>
    ''' Sums v40, the per-line value shown by PC_Amount, and formats the total with
    ''' NumberToWords.FormatAmount.
    ''' </summary>
    Function PC_Total_Amount(ByVal TMPVCHCODE As Long, ByVal SrNo As Long) As String
        Dim str$ = "", qry$ = "select sum(v40) from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        PC_Total_Amount = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return str
    End Function

    ''' <summary>
    ''' Names the item on a trantype 8 row chosen by voucher code, serial number, and v153 equal to
    ''' ItemSrno. SrNo defaults to 0, so a caller that leaves it out matches only rows whose srno is
    ''' 0. The item code comes from mastercode1, and its name comes from MASTER1.
    ''' </summary>
    Function Packed_ItemName(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim str$ = "", qry$ = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemName = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        Return str
    End Function

    Function Packed_ItemAlias(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        ' Same row selection as Packed_ItemName, but returns the Alias column of the MASTER1 row.
        ' Name and alias refer to the same item only while the two WHERE clauses stay identical.
        Dim str$ = "", qry$ = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8)" 'Optional SrNo 
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemAlias = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then str = DatabaseHandles.Recordset2.Fields(0).Value
        Return str
    End Function
End Class
