' Looks up reference text for a printed voucher from the vchjobdetails, Tran1 and vchitemref
' tables. Each Public Function takes a voucher code and an item serial number and returns one
' string. Every function builds its SQL by concatenating the numeric arguments, closes
' DatabaseHandles.CacheRecordset if it is open, and reopens it on DatabaseHandles.CacheConnection,
' so all functions share one recordset and each call replaces whatever another call left in it.
' The Tran1 lookups read one column of the first row, while the job and vchitemref lookups walk
' every row and join non-null values with " , ". Purchase_Order_No chains three queries and moves
' to the next one only when the previous one reports no rows.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the para4 values recorded in vchjobdetails for one item line of a voucher, each
    ''' passed through AppGlobals.MasterData.MasterParameterCode2Name before it is returned or
    ''' joined with " , ".
    ''' </summary>
    Public Function Job_Id_Para4_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim tmppara As String
        Dim TMPSTR1 As String
        ' DISTINCT applies to the para4 and jobid pair, so one para4 code linked to two job ids
        ' yields two rows and its name is added for each of them; only Fields(0) is read.
        TMPSTR1 = "select distinct para4 , jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "  "

        ' State 1 is adStateOpen. CacheRecordset is shared by every function here, and Open on an
        ' already open ADO recordset raises an error, so the recordset is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmppara = ""
        ' A count of zero skips the loop and leaves tmpStr at its initial empty string.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do While (DatabaseHandles.CacheRecordset.EOF = False)
                ' RecordCount does not change between passes, so this branch is effectively chosen
                ' once per query: a single row is assigned directly, and several rows go through
                ' the joining branch.
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                    ' A null para4 in the single-row case leaves the result empty instead of
                    ' passing DBNull to the name lookup.
                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = AppGlobals.MasterData.MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
                Else

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                        If Len(Trim(tmpStr)) = 0 Then tmpStr = AppGlobals.MasterData.MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        ' Null rows add nothing, not even a separator, so non-null codes on either
                        ' side of a null one still form a single comma-separated list.
                        If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & AppGlobals.MasterData.MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    End If
                End If

                ' MoveNext is what eventually sets EOF and ends the loop.
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        Job_Id_Para4_Adjust = tmpStr


    End Function

    ''' <summary>
    ''' Uses the same lookup, single-row and joining logic as Job_Id_Para4_Adjust, but reads para5
    ''' from the same vchjobdetails rows.
    ''' </summary>
    Public Function Job_Id_Para5_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim tmppara As String
        Dim TMPSTR1 As String
        ' As with para4, DISTINCT covers the para5 and jobid pair, not para5 alone.
        TMPSTR1 = "select distinct para5 , jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "  "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmppara = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do While (DatabaseHandles.CacheRecordset.EOF = False)
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = AppGlobals.MasterData.MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
                Else

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                        If Len(Trim(tmpStr)) = 0 Then tmpStr = AppGlobals.MasterData.MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & AppGlobals.MasterData.MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    End If
                End If

                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        Job_Id_Para5_Adjust = tmpStr
    End Function

    ''' <summary>
    ''' Returns PurcBillNo from the voucher's Tran1 row, or an empty string when no row is found or
    ''' the value is null.
    ''' </summary>
    Public Function Original_Purchase_BillNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""

        Dim TMPSTR1 As String
        tmpStr = ""

        ' Only the first row of the result is read. If Tran1 holds several rows for the voucher,
        ' the rest are ignored.
        TMPSTR1 = "select PurcBillNo from Tran1 where vchcode=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Original_Purchase_BillNo = ""

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            ' A non-null field value is converted to String by the assignment to tmpStr.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = (DatabaseHandles.CacheRecordset.Fields(0).Value)

        End If

        Original_Purchase_BillNo = tmpStr

    End Function

    ''' <summary>
    ''' Returns PurcBillDate from the voucher's Tran1 row as day-month-year text.
    ''' </summary>
    Public Function Original_Purchase_BillDate(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""

        Dim TMPSTR1 As String
        tmpStr = ""


        TMPSTR1 = "select PurcBillDate from Tran1 where vchcode=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Original_Purchase_BillDate = ""

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            ' The dd-MM-yyyy pattern gives a two-digit day and month and a four-digit year,
            ' separated by hyphens, for ten characters in all. A null date returns an empty
            ' string.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
        End If
        Original_Purchase_BillDate = tmpStr

    End Function

    ''' <summary>
    ''' Reads the same PurcBillDate column as Original_Purchase_BillDate but returns a compact
    ''' month-and-year code.
    ''' </summary>
    Public Function Original_Purchase_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""

        Dim TMPSTR1 As String
        tmpStr = ""
        TMPSTR1 = "select PurcBillDate from Tran1 where vchcode=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Original_Purchase_Month_Year = ""

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            ' The MMyy pattern gives a two-digit month followed by a two-digit year with no
            ' separator, so a present date yields four characters.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "MMyy")
        End If


        Original_Purchase_Month_Year = tmpStr

    End Function

    ''' <summary>
    ''' Returns PurcDesofGoods from the first Tran1 row of the voucher, or an empty string when no
    ''' row or a null value is found.
    ''' </summary>
    Public Function Original_Purchase_GoodsDesc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim TMPSTR1 As String
        TMPSTR1 = "select PurcDesofGoods from Tran1 where vchcode=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Original_Purchase_GoodsDesc = ""

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = (DatabaseHandles.CacheRecordset.Fields(0).Value)
        End If
        Original_Purchase_GoodsDesc = tmpStr


    End Function

    ''' <summary>
    ''' Lists the voucher numbers of RecType 16 entries in vchitemref that share a refcode with this
    ''' voucher's method 2 entries, trimmed and joined with " , ".
    ''' </summary>
    Public Function Purchase_Quotation_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim tmppara As String
        Dim TMPSTR1 As String
        tmppara = ""

        ' The subquery collects every refcode this voucher holds on method=2 rows. The outer query
        ' keeps method=1 rows with those refcodes and RecType=16, and DISTINCT stops a voucher
        ' number from appearing once per shared refcode.
        TMPSTR1 = "select distinct vchno from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=16 "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Purchase_Quotation_No = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do While (DatabaseHandles.CacheRecordset.EOF = False)
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                    ' Trim removes leading and trailing spaces from vchno, so padded values do not
                    ' carry blanks into the joined list.
                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                Else

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                        If Len(Trim(tmpStr)) = 0 Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    End If
                End If

                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        Purchase_Quotation_No = tmpStr

    End Function

    ''' <summary>
    ''' Works the same way as Purchase_Quotation_No, except that the matching method=1 rows must
    ''' have RecType=1.
    ''' </summary>
    Public Function Sale_Quotation_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim tmppara As String
        Dim TMPSTR1 As String
        tmppara = ""

        TMPSTR1 = "select distinct vchno from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=1  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Sale_Quotation_No = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do While (DatabaseHandles.CacheRecordset.EOF = False)
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                Else

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                        If Len(Trim(tmpStr)) = 0 Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    End If
                End If

                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        Sale_Quotation_No = tmpStr

    End Function

    ''' <summary>
    ''' Item-level form of Purchase_Quotation_No: only refcodes on the given item serial number of
    ''' this voucher are followed.
    ''' </summary>
    Public Function Purchase_Quotation_No_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim tmppara As String
        Dim TMPSTR1 As String
        tmppara = ""

        ' ItemSrNo filters only the subquery, so the matched method=1 rows may sit on any item
        ' line of the other voucher.
        TMPSTR1 = "select distinct vchno from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " and method=2) and method=1 and RecType=16 "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Purchase_Quotation_No_Item = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do While (DatabaseHandles.CacheRecordset.EOF = False)
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                Else

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                        If Len(Trim(tmpStr)) = 0 Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    End If
                End If

                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        Purchase_Quotation_No_Item = tmpStr


    End Function

    ''' <summary>
    ''' Item-level form of Sale_Quotation_No, restricted in its subquery to the given ItemSrNo.
    ''' </summary>
    Public Function Sale_Quotation_No_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpStr As String = ""
        Dim tmppara As String
        Dim TMPSTR1 As String
        tmppara = ""

        ' Apart from the ItemSrNo filter, this is the Sale_Quotation_No query with RecType=1.
        TMPSTR1 = "select distinct vchno from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "  and method=2) and method=1 and RecType=1  "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Sale_Quotation_No_Item = ""

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While (DatabaseHandles.CacheRecordset.EOF = False)

                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                Else

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                        If Len(Trim(tmpStr)) = 0 Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    End If
                End If

                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        Sale_Quotation_No_Item = tmpStr

    End Function


    ''' <summary>
    ''' Follows each vchitemref row of this voucher to other vouchers that share its refcode, and
    ''' reports a refno taken from those vouchers' own method=2 rows, joined with " , ".
    ''' </summary>
    Public Function Order_Challan_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim tmpStr As String = ""
        Dim tmppara As String
        Dim TMPSTR1 As String
        tmppara = ""

        ' For each row q of this voucher, the middle subquery finds rows with the same refcode on
        ' a different voucher. For each such row, the inner subquery picks a refno from a method=2
        ' row on that voucher whose refcode differs from the shared one. The outer select makes
        ' the resulting ref column distinct.
        TMPSTR1 = "select  distinct (select  (select  top 1 refno  from  vchitemref as w  where  w.vchcode = vchitemref.vchcode "
        TMPSTR1 = TMPSTR1 & " and  w.refcode <>  vchitemref.refcode and method  = 2 )    from  vchitemref where refcode = q.refcode  and vchcode <> q.vchcode )  as   ref  "
        ' Rows with no match produce a null ref that still counts in RecordCount. A lone null row
        ' takes the single-row branch and returns an empty string; alongside real refs, the null
        ' is skipped in the joining branch.
        TMPSTR1 = TMPSTR1 & "  from  vchitemref as q  where vchcode = " & TMPVCHCODE

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Order_Challan_No = ""

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While (DatabaseHandles.CacheRecordset.EOF = False)
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                Else

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                        If Len(Trim(tmpStr)) = 0 Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    End If
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        Order_Challan_No = tmpStr

    End Function
    ''' <summary>
    ''' Tries three lookups in order and returns the first one that yields rows: the reference chain
    ''' used by Order_Challan_No, then RecType 18 voucher numbers, then refno values reached through
    ''' rows whose rectype equals adjrectype.
    ''' </summary>
    Public Function Purchase_Order_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim tmpStr As String = ""
        Dim tmppara As String
        Dim TMPSTR1 As String
        tmppara = ""

        ' This is the same ref query as Order_Challan_No, wrapped in derived table v so that null
        ' refs are removed before RecordCount is checked. Without the filter, a voucher whose refs
        ' all resolve to null would still report rows and would never reach the fallbacks.
        TMPSTR1 = " select  * from ( select  distinct (select  (select  top 1 refno  from  vchitemref as w  where  w.vchcode = vchitemref.vchcode "
        TMPSTR1 = TMPSTR1 & " and  w.refcode <>  vchitemref.refcode and method  = 2 )    from  vchitemref where refcode = q.refcode  and vchcode <> q.vchcode )  as   ref  "
        TMPSTR1 = TMPSTR1 & "  from  vchitemref as q  where vchcode = " & TMPVCHCODE & " ) as v    where  ref is not null "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Purchase_Order_No = ""

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do While (DatabaseHandles.CacheRecordset.EOF = False)
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                Else

                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(tmpStr)) = 0 Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    End If
                End If

                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        Else
            ' The second attempt runs only when the first found no non-null ref. It repeats the
            ' Purchase_Quotation_No pattern with RecType=18.
            TMPSTR1 = "select distinct vchno from vchitemref where refcode in( select refcode from vchitemref where vchcode=" & TMPVCHCODE & " and method=2) and method=1 and RecType=18 "
            ' Reopening the shared recordset discards the empty first result; tmpStr is still an
            ' empty string at this point.
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

                Do While (DatabaseHandles.CacheRecordset.EOF = False)
                    If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                        If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                    Else

                        If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                            If Len(Trim(tmpStr)) = 0 Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                            If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        End If
                    End If

                    DatabaseHandles.CacheRecordset.MoveNext()
                Loop
            Else
                ' The third attempt takes, for each of this voucher's rows where rectype equals
                ' adjrectype, the first refno of vchitemref rows whose vchcode equals a.refcode or
                ' that are method=2 rows of this voucher. SQL evaluates AND before OR, so the
                ' method=2 test applies only to the q.vchcode = a.vchcode side.
                TMPSTR1 = " select  distinct  (select Top 1 refno  from vchitemref as q  where  q.vchcode = a.refcode or q.vchcode =  a.vchcode  and q.method=2) as ref"
                ' The rectype = adjrectype test compares two columns of the same row, so only rows
                ' where both columns hold the same value are followed.
                TMPSTR1 = TMPSTR1 & " from  vchitemref as a  where vchcode= " & TMPVCHCODE & " and rectype = adjrectype"

                If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
                DatabaseHandles.CacheRecordset.Open(TMPSTR1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

                    Do While (DatabaseHandles.CacheRecordset.EOF = False)

                        If DatabaseHandles.CacheRecordset.RecordCount = 1 Then

                            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                        Else

                            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then

                                If Len(Trim(tmpStr)) = 0 Then tmpStr = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                                If Len(Trim(tmpStr)) > 0 Then tmpStr = tmpStr & " , " & Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                            End If
                        End If

                        DatabaseHandles.CacheRecordset.MoveNext()

                    Loop
                End If
            End If
        End If

        ' If all three queries return no rows, or only null refs, the result is an empty string.
        Purchase_Order_No = tmpStr
    End Function

End Class
