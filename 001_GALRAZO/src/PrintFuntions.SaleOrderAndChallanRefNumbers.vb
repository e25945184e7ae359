' Builds display strings of linked voucher reference numbers and due dates for a given voucher
' code by querying the vchitemref table, plus tran1 or tran2 in two cases. Every function runs its
' SQL through the shared DatabaseHandles.Recordset2 on Connection2. Each one closes that recordset
' first if it is open and leaves it open on return, so a caller must not rely on the position of
' Recordset2 across a call to any of them. List results skip nulls and are joined with " , " in
' recordset order, and dates are rendered with the "dd-MM-yyyy" pattern. Several functions try a
' sequence of queries and move to the next one only when the previous one returns no rows.
Imports System.Data.SqlClient
Imports ADODB
Imports System.Drawing.Printing

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the joined reference numbers found by up to three queries tried in turn. A later
    ''' query runs only when the earlier one yields no rows, and an empty string comes back when all
    ''' three are empty. The result holds refno values or vchno values depending on which query
    ''' produced it.
    ''' </summary>
    Function Sale_Order_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SaleOrderNo As String = ""
        ' For each row q of this voucher, the inner subquery finds a row of another voucher that
        ' shares q.refcode. It then takes a refno from that other voucher's method 2 rows whose
        ' refcode differs. DISTINCT removes repeats and the outer filter drops rows where no such
        ' chain exists, so a voucher with no links gives zero rows and the next query runs.
        Dim TmpStr31 As String = " select  * from ( select  distinct (select top 1   (select  top 1 refno  from  vchitemref as w  where  w.vchcode = vchitemref.vchcode "
        TmpStr31 = TmpStr31 & " and  w.refcode <>  vchitemref.refcode and method  = 2 )    from  vchitemref where refcode = q.refcode  and vchcode <> q.vchcode )  as   ref  "
        TmpStr31 = TmpStr31 & "  from  vchitemref as q  where vchcode = " & TMPVCHCODE & " ) as v    where  ref is not null "

        ' State 1 is the open state in ADODB, and Open raises an error on a recordset that is
        ' already open, so each query closes the shared recordset before reusing it.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim SR_ As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' A single row is assigned directly. With several rows, each non-null trimmed
                ' value is appended after " , ", and the first one seeds the string. For rows A1,
                ' null and B2 the result is "A1 , B2".
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                    End If
                Else
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        If Len(Trim(SaleOrderNo)) > 0 Then
                            SaleOrderNo = SaleOrderNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                        ' This check runs after the append check, so it fires only while the
                        ' string is still empty. A value that trims to nothing leaves the string
                        ' empty, and the next value takes its place.
                        If Len(Trim(SaleOrderNo)) = 0 Then
                            SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        Else
            'Get Sale Challan Item No
            TmpStr31 = "select distinct vchno from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=3  "
            ' Second attempt, using the query built just above: vchno of method 1 rows with
            ' RecType 3 that share a refcode with this voucher's method 2 rows. DISTINCT keeps one
            ' entry per voucher number.
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            SR_ = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                Do While Not DatabaseHandles.Recordset2.EOF
                    If DatabaseHandles.Recordset2.RecordCount = 1 Then
                        If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                            SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    Else
                        If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                            If Len(Trim(SaleOrderNo)) > 0 Then
                                SaleOrderNo = SaleOrderNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                            End If
                            If Len(Trim(SaleOrderNo)) = 0 Then
                                SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                            End If
                        End If
                    End If
                    DatabaseHandles.Recordset2.MoveNext()
                Loop
            Else

                ' Third attempt: for each row of this voucher whose rectype equals its adjrectype,
                ' a scalar subquery picks one refno. AND binds tighter than OR, so a row matches
                ' when its vchcode equals a.refcode, or when it equals a.vchcode and also has
                ' method 2.
                TmpStr31 = " select  distinct  (select Top 1 refno  from vchitemref as q  where  q.vchcode = a.refcode or q.vchcode =  a.vchcode  and q.method=2) as ref"
                TmpStr31 = TmpStr31 & " from  vchitemref as a  where vchcode= " & TMPVCHCODE & " and rectype = adjrectype"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' DISTINCT can still leave a single null row when some rows have no subquery
                ' match, and the IsDBNull checks below keep that row out of the result.
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    Do While Not DatabaseHandles.Recordset2.EOF
                        If DatabaseHandles.Recordset2.RecordCount = 1 Then
                            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                                SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                            End If
                        Else
                            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                                If Len(Trim(SaleOrderNo)) > 0 Then
                                    SaleOrderNo = SaleOrderNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                                End If
                                If Len(Trim(SaleOrderNo)) = 0 Then
                                    SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                                End If
                            End If
                        End If
                        DatabaseHandles.Recordset2.MoveNext()
                    Loop
                End If
            End If
        End If
        ' Empty string when no attempt returned a non-null value.
        Return SaleOrderNo
    End Function
    ''' <summary>
    ''' Runs the same three-step fallback as Sale_Order_No. The second and third steps append " /"
    ''' and the formatted due date to each number, giving entries shaped like "A1 /dd-MM-yyyy". The
    ''' first step still returns bare refno values with no date.
    ''' </summary>
    Function Sale_Order_No_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SaleOrderNo As String = ""
        Dim TmpStr31 As String = " select  * from ( select  distinct (select top 1  (select  top 1 refno  from  vchitemref as w  where  w.vchcode = vchitemref.vchcode "
        TmpStr31 = TmpStr31 & " and  w.refcode <>  vchitemref.refcode and method  = 2 )    from  vchitemref where refcode = q.refcode  and vchcode <> q.vchcode )  as   ref  "
        TmpStr31 = TmpStr31 & "  from  vchitemref as q  where vchcode = " & TMPVCHCODE & " ) as v    where  ref is not null "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim SR_ As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                    End If
                Else
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        If Len(Trim(SaleOrderNo)) > 0 Then
                            SaleOrderNo = SaleOrderNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                        If Len(Trim(SaleOrderNo)) = 0 Then
                            SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        Else
            'Get Sale Challan Item No
            TmpStr31 = "select distinct vchno , dueDate from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=3  "
            ' The query selects vchno and dueDate together, so DISTINCT works on the pair. One
            ' number with two different due dates therefore appears twice, once per date.
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            SR_ = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                Do While Not DatabaseHandles.Recordset2.EOF
                    If DatabaseHandles.Recordset2.RecordCount = 1 Then
                        If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                            ' Fields(1) is the dueDate column. Format with "dd-MM-yyyy" renders
                            ' day, month and four-digit year separated by dashes, and the date
                            ' follows the number after " /".
                            SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value) & " /" & Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy")
                        End If
                    Else
                        If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                            If Len(Trim(SaleOrderNo)) > 0 Then
                                SaleOrderNo = SaleOrderNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value) & " /" & Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy")
                            End If
                            If Len(Trim(SaleOrderNo)) = 0 Then
                                SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value) & " /" & Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy")
                            End If
                        End If
                    End If
                    DatabaseHandles.Recordset2.MoveNext()
                Loop
            Else

                ' Both subqueries use Top 1 with the same condition and the same ordering, so the
                ' refno and the date come from the same row.
                TmpStr31 = " select  distinct  (select Top 1 refno  from vchitemref as q  where  q.vchcode = a.refcode or q.vchcode =  a.vchcode  and q.method=2 order by q.refno, q.dueDate) as ref" _
                  & " , (select Top 1 dueDate  from vchitemref as q  where  q.vchcode = a.refcode or q.vchcode =  a.vchcode  and q.method=2 order by q.refno, q.dueDate) as refda "
                ' Only rows of this voucher whose rectype equals adjrectype feed the subqueries,
                ' the same filter used by the third query of Sale_Order_No.
                TmpStr31 = TmpStr31 & " from  vchitemref as a  where vchcode= " & TMPVCHCODE & " and rectype = adjrectype"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    Do While Not DatabaseHandles.Recordset2.EOF
                        If DatabaseHandles.Recordset2.RecordCount = 1 Then
                            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                                SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value) & " /" & Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy")
                            End If
                        Else
                            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                                If Len(Trim(SaleOrderNo)) > 0 Then
                                    SaleOrderNo = SaleOrderNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value) & " /" & Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy")
                                End If
                                If Len(Trim(SaleOrderNo)) = 0 Then
                                    SaleOrderNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value) & " /" & Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy")
                                End If
                            End If
                        End If
                        DatabaseHandles.Recordset2.MoveNext()
                    Loop
                End If
            End If
        End If
        Return SaleOrderNo
    End Function
    ''' <summary>
    ''' Returns one formatted date rather than a list: the latest dueDate among the linked method 1,
    ''' RecType 3 rows, or else the result of a fallback lookup. It returns an empty string when
    ''' neither query gives a non-null date.
    ''' </summary>
    Function Sale_Order_DueDate(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim DueDate As String = ""

        Dim TmpStr31 As String

        ' Top 1 with Duedate descending picks the latest date. SQL Server sorts nulls last in
        ' descending order, so a null is read only when every candidate is null.
        TmpStr31 = "select Top 1 dueDate  from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=3  order by Duedate Desc  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim SR_ As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                DueDate = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
            End If

        Else

            ' This fallback mirrors the third query of Sale_Order_No but returns dueDate. Only the
            ' first returned row is read, so other rows are ignored, and a null first row gives an
            ' empty result even when later rows hold dates.
            TmpStr31 = " select (select Top 1 dueDate  from vchitemref as q  where  q.vchcode = a.refcode or q.vchcode =  a.vchcode  and q.method=2) as ref"
            TmpStr31 = TmpStr31 & " from  vchitemref as a  where vchcode= " & TMPVCHCODE & " and rectype = adjrectype"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    DueDate = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
                End If


            End If
        End If
        Return DueDate

    End Function

    ''' <summary>
    ''' Joins the distinct vchno values of method 1 rows with RecType 25 that share a refcode with
    ''' this voucher's method 2 rows. There is no fallback query, so no match gives an empty string.
    ''' </summary>
    Function Purchase_Challan_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim PurChalNo As String = ""

        Dim TmpStr31 As String
        TmpStr31 = "select distinct vchno from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=25 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim SR_ As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        PurChalNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                    End If
                Else
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        If Len(Trim(PurChalNo)) > 0 Then
                            PurChalNo = PurChalNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                        If Len(Trim(PurChalNo)) = 0 Then
                            PurChalNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return PurChalNo
    End Function
    ''' <summary>
    ''' Performs the same lookup and joining as Purchase_Challan_No, with RecType 8 in place of 25.
    ''' </summary>
    Function Sale_Challan_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SaleChalNo As String = ""

        Dim TmpStr31 As String
        'Stock Out Type Voucher
        'Get Sale Challan Item No
        TmpStr31 = "select distinct vchno from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=8 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim SR_ As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        SaleChalNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                    End If
                Else
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        If Len(Trim(SaleChalNo)) > 0 Then
                            SaleChalNo = SaleChalNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                        If Len(Trim(SaleChalNo)) = 0 Then
                            SaleChalNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return SaleChalNo
    End Function
    ''' <summary>
    ''' Returns the latest due date of the RecType 8 rows linked through refcode, formatted
    ''' "dd-MM-yyyy". SaleChalNo here holds that date string.
    ''' </summary>
    Function Sale_Challan_DueDate(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SaleChalNo As String = ""

        Dim TmpStr31 As String
        'Stock Out Type Voucher
        'Get Sale Challan Item No
        TmpStr31 = "select Top 1 Duedate from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=8  order by duedate desc "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim SR_ As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                SaleChalNo = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
            End If
        Else
            ' The fallback reads due dates from the referenced vouchers themselves. It takes rows
            ' whose vchcode equals a refcode of this voucher's method 2 rows, keeps only method 2
            ' among them, and again takes the latest date.
            TmpStr31 = "select Top 1 Duedate from vchitemref where vchcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=2  order by duedate desc "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    SaleChalNo = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
                End If
            End If
        End If
        Return SaleChalNo
    End Function

    ''' <summary>
    ''' For each vchitemref row of this voucher, finds the method 1 row sharing its refcode and
    ''' returns the PurcBillNo stored in tran1 for that row's voucher. The query has no DISTINCT, so
    ''' a bill number reached through several rows is appended once per row.
    ''' </summary>
    Function Order_No_Continues(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Sale_Order_No As String = ""

        Dim TmpStr31 As String

        ' Get Sale OrderNo
        TmpStr31 = " select (select (select PurcBillNo from tran1  where vchcode = r.vchcode ) vchcode  from VchItemRef as r "
        ' Both inner selects are scalar subqueries, so each must yield at most one value per outer
        ' row. Rows with no linked method 1 row come back null and are skipped below.
        TmpStr31 = TmpStr31 & " where r.refcode = vr.refcode  and  r.method = 1 ) as vno from VchItemRef as vr  where  vchcode = " & TMPVCHCODE
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim SR_ As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        Sale_Order_No = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                    End If
                Else
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        If Len(Trim(Sale_Order_No)) > 0 Then
                            Sale_Order_No = Sale_Order_No & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                        If Len(Trim(Sale_Order_No)) = 0 Then
                            Sale_Order_No = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If

                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return Sale_Order_No

    End Function
    ''' <summary>
    ''' Returns the distinct refno values of this voucher's vchitemref rows whose itemcode matches
    ''' the mastercode1 of the tran2 line with this serial number and trantype 1. The result
    ''' therefore follows one item line rather than the whole voucher.
    ''' </summary>
    Function Purchase_Order_Item_RefNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SaleChalNo As String = ""

        Dim TmpStr31 As String
        ' TMPSRNO narrows the tran2 lookup to one line. If that line has no trantype 1 row, the IN
        ' list is empty and the function returns an empty string.
        TmpStr31 = "select distinct refno from vchitemref where vchcode=" & TMPVCHCODE & " and itemcode in (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " and trantype=1) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr31, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim SR_ As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If DatabaseHandles.Recordset2.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        SaleChalNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                    End If
                Else
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        If Len(Trim(SaleChalNo)) > 0 Then
                            SaleChalNo = SaleChalNo & " , " & Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                        If Len(Trim(SaleChalNo)) = 0 Then
                            SaleChalNo = Trim(DatabaseHandles.Recordset2.Fields(0).Value)
                        End If
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return SaleChalNo
    End Function

End Class
