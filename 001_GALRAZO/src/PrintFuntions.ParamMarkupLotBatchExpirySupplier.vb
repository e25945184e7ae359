' Builds the printable text for one item's parameter values, mostly read from
' itemparameterdetails. Each function takes a voucher code, an item serial number and an optional
' parameter serial number (default 1), and splices them into a SQL string. Each function returns
' an empty string when no row or only a null value comes back. Outside the bulk branches, every
' query runs through the shared DatabaseHandles.Recordset2 on Connection2 and closes it first if
' it is open, so these calls must run one after another and leave Recordset2 pointing at their own
' result. When the voucher code is 0, the grand-total, lot and supplier functions read
' BulkUBCPrint through AppGlobals.QueryExecutor instead, keyed only by the item serial number.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns a formatted money total: with a voucher code it is the sum of MRP times main
    ''' quantity over the voucher's rows, and with voucher code 0 it is the single MRP stored for
    ''' the bulk print row.
    ''' </summary>
    Function Param_MRP_GrandTotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_MRP_GrandTotal = ""
        If TMPVCHCODE <> 0 Then
            ' Only the voucher code filters this query, so TMPSRNO and ParaSrno have no effect
            ' here and every item row of the voucher adds to the total.
            Dim SqlStr As String = "select MRP,mainqty from itemparameterdetails where vchcode=" & TMPVCHCODE & "  "
            ' State 1 is the ADO open state; Open fails on a recordset that is already open, so
            ' whatever an earlier call left open is closed before reuse.
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
            Dim amount As Double = 0
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                While Not DatabaseHandles.Recordset2.EOF
                    Dim mrp As Double = 0
                    Dim qty As Double = 0
                    ' A null MRP or null quantity counts as 0, so such a row adds nothing rather
                    ' than raising a conversion error.
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mrp = CDbl(DatabaseHandles.Recordset2.Fields(0).Value)
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then qty = CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                    ' Example: rows (MRP 10, qty 3) and (MRP 5, qty -2) give 30 + (-10) = 20.
                    amount = amount + (mrp * qty)
                    DatabaseHandles.Recordset2.MoveNext()
                End While
            End If
            Param_MRP_GrandTotal = NumberToWords.FormatAmount2(amount, 2)
            ' A negative total is printed without its sign: a total of -15 is formatted as 15,
            ' replacing the value set just above.
            If amount < 0 Then Param_MRP_GrandTotal = NumberToWords.FormatAmount2(amount * -1, 2)
        Else
            ' The bulk branch formats the stored MRP as it is, without multiplying by a quantity
            ' and without dropping a minus sign.
            Dim SqlStr As String = "select MRP from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim aa As ADODB.Recordset = New ADODB.Recordset
            aa = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(SqlStr, 1)
            If aa.RecordCount > 0 Then
                If Not IsDBNull(aa.Fields("MRP").Value) Then
                    Param_MRP_GrandTotal = NumberToWords.FormatAmount2(CDbl(aa.Fields("MRP").Value), 2)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the markup of one parameter row, formatted to two decimals, with the sign removed.
    ''' </summary>
    Function Param_Markup(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Markup = ""
        Dim SqlStr As String = "select Markup from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_Markup = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Param_Markup = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                ' The sign test uses the raw field value; a markup of -2.5 is formatted as 2.5.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Param_Markup = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup and sign handling as Param_Markup, applied to the Discount column.
    ''' </summary>
    Function Param_Discount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Discount = ""
        Dim SqlStr As String = "select Discount from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_Discount = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Param_Discount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Param_Discount = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds an HSN code through the parameter setup and falls back to the item master's t5 field
    ''' whenever that route is switched off or yields nothing.
    ''' </summary>
    Function Param_HSN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim ParaNo As Integer
        Dim PcodeParam As String
        Param_HSN = ""
        Dim DoitNot As Boolean = False
        Dim lvalue As Boolean
        lvalue = False
        Dim Sqlstr As String
        ' Flag b76 of this Configuration2 row switches the parameter-based lookup on; when it is
        ' not True the code jumps straight to the fallback.
        Sqlstr = "select b76 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sqlstr, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = True Then
                lvalue = True
            End If
        End If
        If lvalue = False Then GoTo Xit

        ParaNo = 0
        ' The ItemGrpCode -1 row of ParameterConfig holds five flags; the first one that is True,
        ' checked from b1 to b5, fixes which para column (1 to 5) is read next.
        Sqlstr = "select b1 , b2,b3,b4,b5 from ParameterConfig  where  ItemGrpCode = -1 "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sqlstr, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = True Then
                ParaNo = 1
            ElseIf DatabaseHandles.Recordset2.Fields(1).Value = True Then
                ParaNo = 2
            ElseIf DatabaseHandles.Recordset2.Fields(2).Value = True Then
                ParaNo = 3
            ElseIf DatabaseHandles.Recordset2.Fields(3).Value = True Then
                ParaNo = 4
            ElseIf DatabaseHandles.Recordset2.Fields(4).Value = True Then
                ParaNo = 5
            End If
        End If

        ' No flag set leaves ParaNo at 0, and with no para column to read the code goes to the
        ' fallback.
        If ParaNo = 0 Then GoTo Xit

        ' The column name is built from ParaNo, so with ParaNo 3 the query reads para3 of the
        ' matching row.
        Sqlstr = " select  para" & ParaNo & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sqlstr, DatabaseHandles.Connection2, 2, 3)
        ' This preset value stays in place when the row is missing or its column is null, and it
        ' still goes into the next query through Val.
        PcodeParam = "-889"
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then PcodeParam = DatabaseHandles.Recordset2.Fields(0).Value
        End If

        Sqlstr = " select hsncode from PreDefineParameter where parametersrno = " & ParaNo
        ' The marker text is stripped before Val turns the rest into a number; for example
        ' "12@#@#@#" becomes "12" and then 12, while text with no leading digits gives 0.
        Sqlstr = Sqlstr & " and mastercode =  " & Val(Replace(PcodeParam, "@#@#@#", ""))

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sqlstr, DatabaseHandles.Connection2, 2, 3)
        ' A missing row or a null hsncode marks the result for the fallback.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Param_HSN = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                DoitNot = True
            End If
        Else
            DoitNot = True
        End If
Xit:
        ' Reached both by falling through and by the GoTo jumps; an empty HSN at this point,
        ' including an empty string stored in hsncode, always triggers the fallback.
        If Len(Param_HSN) = 0 Then DoitNot = True
        If DoitNot = True Then
            ' The fallback reads t5 from the master1 row whose code is this parameter row's
            ' itemcode; if that also finds nothing, the result stays empty.
            Sqlstr = "select (select t5 from  master1 where code = itemparameterdetails.itemcode ) from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(Sqlstr, DatabaseHandles.Connection2, 2, 3)
            Dim Pcc As String
            Pcc = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Param_HSN = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the lot number of one parameter row, or the bulk print row's lot number when the
    ''' voucher code is 0.
    ''' </summary>
    Function Param_LotNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_LotNo = ""
        If TMPVCHCODE <> 0 Then
            Dim SqlStr As String = "select LotNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
            Dim Pcc As String
            Pcc = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Param_LotNo = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            ' Bulk rows are matched on SrNo alone, so ParaSrno is ignored in this branch.
            Dim SqlStr As String = "select LotNo from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim aa As ADODB.Recordset = New ADODB.Recordset
            aa = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(SqlStr, 1)
            If aa.RecordCount > 0 Then
                If Not IsDBNull(aa.Fields("LotNo").Value) Then
                    Param_LotNo = aa.Fields("LotNo").Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the tracking ID text of one parameter row as stored, with no formatting.
    ''' </summary>
    Function Param_TrackingID(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_TrackingID = ""
        Dim SqlStr As String = "select TrackingID from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_TrackingID = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param_TrackingID = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Returns the narration text of one parameter row as stored.
    ''' </summary>
    Function Param_Narration(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Narration = ""
        Dim SqlStr As String = "select Narration from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_Narration = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param_Narration = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Returns the earliest inward date of the stock that shares a bcn with the given row, as
    ''' dd-MM-yyyy.
    ''' </summary>
    Function Param_In_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_In_Date = ""
        ' The inner query collects the bcn of the given row, and the outer query takes the rows
        ' with those bcn values and a positive main quantity. It then sorts them by date and keeps
        ' only the first.
        Dim SqlStr As String = "select top 1  Dated from itemparameterdetails where bcn in ( select bcn from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & " ) and mainqty > 0  order by dated  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_In_Date = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' If the row that sorts first has a null Dated, the result is empty even when later
            ' rows carry a date.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param_In_Date = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If
    End Function

    ''' <summary>
    ''' Returns the batch number of one parameter row as stored.
    ''' </summary>
    Function Param_BatchNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_BatchNo = ""
        Dim SqlStr As String = "select BatchNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_BatchNo = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param_BatchNo = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Returns the expiry date of one parameter row as day-month-year with two-digit day and month
    ''' and four-digit year.
    ''' </summary>
    Function Param_Expiry_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Expiry_Date = ""
        Dim SqlStr As String = "select ExpDated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_Expiry_Date = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param_Expiry_Date = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If
    End Function

    ''' <summary>
    ''' Same expiry column as Param_Expiry_Date, formatted as the abbreviated month name and
    ''' four-digit year; the month name follows the current culture.
    ''' </summary>
    Function Param_Expiry_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Expiry_Month_Year = ""
        Dim SqlStr As String = "select ExpDated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_Expiry_Month_Year = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param_Expiry_Month_Year = Format(DatabaseHandles.Recordset2.Fields(0).Value, "MMM-yyyy")
        End If
    End Function

    ''' <summary>
    ''' Returns the manufacturing date of one parameter row in the dd-MM-yyyy layout used for the
    ''' expiry date.
    ''' </summary>
    Function Param_Mfg_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Mfg_Date = ""
        Dim SqlStr As String = "select MfgDated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_Mfg_Date = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param_Mfg_Date = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        End If
    End Function

    ''' <summary>
    ''' Manufacturing date as abbreviated month name and four-digit year, built the same way as
    ''' Param_Expiry_Month_Year.
    ''' </summary>
    Function Param_Mfg_Month_Year(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Mfg_Month_Year = ""
        Dim SqlStr As String = "select MfgDated from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
        Param_Mfg_Month_Year = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param_Mfg_Month_Year = Format(DatabaseHandles.Recordset2.Fields(0).Value, "MMM-yyyy")
        End If
    End Function

    ''' <summary>
    ''' Returns the supplier's name from master1 for a voucher row, or the Supplier text stored on
    ''' the bulk print row when the voucher code is 0.
    ''' </summary>
    Function Param_Supplier(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Supplier = ""
        If TMPVCHCODE <> 0 Then
            ' The parameter row stores a supplier code, which is resolved to a name through
            ' master1; if several codes match, only the first row returned is used.
            Dim SqlStr As String = "select name from master1 where code in (select Supplier from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ")"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
            Dim Pcc As String
            Pcc = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Param_Supplier = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            ' In the bulk branch the Supplier column is returned as stored, without any master1
            ' lookup.
            Dim SqlStr As String = "select Supplier from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim aa As ADODB.Recordset = New ADODB.Recordset
            aa = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(SqlStr, 1)
            If aa.RecordCount > 0 Then
                If Not IsDBNull(aa.Fields("Supplier").Value) Then
                    Param_Supplier = aa.Fields("Supplier").Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the alias of the supplier's master1 record for a voucher row, built the same way as
    ''' Param_Supplier's name lookup.
    ''' </summary>
    Function Param_Supplier_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Supplier_Alias = ""
        If TMPVCHCODE <> 0 Then
            Dim SqlStr As String = "select Alias from master1 where code in (select Supplier from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ")"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, 2, 3)
            Dim Pcc As String
            Pcc = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Param_Supplier_Alias = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        Else
            ' In the bulk branch this reads the same BulkUBCPrint Supplier column that
            ' Param_Supplier returns, so both functions return the same text there.
            Dim SqlStr As String = "select Supplier from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim aa As ADODB.Recordset = New ADODB.Recordset
            aa = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(SqlStr, 1)
            If aa.RecordCount > 0 Then
                If Not IsDBNull(aa.Fields("Supplier").Value) Then
                    Param_Supplier_Alias = aa.Fields("Supplier").Value
                End If
            End If
        End If
    End Function

End Class
