' Turns the batch rows stored in BatchDetails for one voucher item line into text for the print
' layout, using the mini-markup seen here ({TEXT,…}, {SET_LEFT,*}, <NewRow>). Every method that
' queries reuses the shared Recordset2 on Connection2, closing it first when it is open, so these
' calls must run one after another and no caller may rely on Recordset2 keeping its rows after
' calling one of them. The MultiRow methods emit one segment per batch row, Batch_No_Continuous
' emits one printed line per batch, and the single-value methods read only the batch row with Srno
' = 1. Negative numbers are printed as their absolute value throughout.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Builds one column cell listing the unit of each batch row of the item line; ParaSrno is
    ''' accepted but plays no part in the result.
    ''' </summary>
    Function Batch_Unit_MultiRow(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Batch_Unit_MultiRow = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        ' The unit name comes from MASTER1, matched on the V4 value of the tran2 row that has the
        ' same voucher, item code (mastercode2) and line number as the batch row.
        TMPQUERY = " select  (SELECT  NAME FROM  MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode = BatchDetails.vchcode and mastercode1 = BatchDetails.mastercode2 and srno = BatchDetails.itemsrno)) as unit , batchno from BatchDetails where  Vchcode = " & TMPVCHCODE & " and  ItemSrno = " & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        ' The loop runs only when RecordCount reports a positive count, so the result stays empty
        ' when the item line has no batch rows.
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' A row with a null unit still adds a bare <NewRow>, so each batch row keeps its
                ' own slot. For example, units PCS, null and BOX give
                ' PCS<NewRow><NewRow>BOX<NewRow>.
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    PrintLn = PrintLn & Recordset2.Fields(0).Value & "<NewRow>"
                End If
                If IsDBNull(Recordset2.Fields(0).Value) = True Then
                    PrintLn = PrintLn & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        ' Because every row adds at least <NewRow>, the text is wrapped in a TEXT tag with the
        ' shared CharSize and CharAlign whenever there is at least one batch row, even if all
        ' values were null.
        If VB.Len(VB.Trim(PrintLn)) > 0 Then
            Batch_Unit_MultiRow = "{TEXT," & PrintLn & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function

    ''' <summary>
    ''' Same row-per-batch layout as the unit cell, but each value is the line rate formatted to two
    ''' decimals by NumberToWords.FormatAmount.
    ''' </summary>
    Function Batch_Rate_MultiRow(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Batch_Rate_MultiRow = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        ' Unlike the unit query, this subquery also requires trantype = 1 in tran2, and takes V43
        ' from it.
        TMPQUERY = " select  (select V43 from tran2 where trantype = 1 and  vchcode = BatchDetails.vchcode and mastercode1 = BatchDetails.mastercode2 and srno = BatchDetails.itemsrno ) as rate , batchno from BatchDetails where  Vchcode = " & TMPVCHCODE & " and  ItemSrno = " & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    ' The value is converted with CDbl before formatting, so any numeric column
                    ' type is accepted. Its sign is kept here, unlike in the quantity methods
                    ' below.
                    PrintLn = PrintLn & NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value), 2) & "<NewRow>"
                End If
                If IsDBNull(Recordset2.Fields(0).Value) = True Then
                    PrintLn = PrintLn & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If VB.Len(VB.Trim(PrintLn)) > 0 Then
            Batch_Rate_MultiRow = "{TEXT," & PrintLn & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function

    ''' <summary>
    ''' Same layout as the rate cell, filled from tran2 column V11 of the matching trantype = 1 row
    ''' and formatted to two decimals.
    ''' </summary>
    Function Batch_Amt_MultiRow(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Batch_Amt_MultiRow = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        ' The correlated subquery runs once per batch row, and every batch row of the same item
        ' line points to the same tran2 row.
        TMPQUERY = " select  (select V11 from tran2 where trantype = 1 and  vchcode = BatchDetails.vchcode and mastercode1 = BatchDetails.mastercode2 and srno = BatchDetails.itemsrno ) as amt , batchno from BatchDetails where  Vchcode = " & TMPVCHCODE & " and  ItemSrno = " & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    PrintLn = PrintLn & NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value), 2) & "<NewRow>"
                End If
                If IsDBNull(Recordset2.Fields(0).Value) = True Then
                    PrintLn = PrintLn & "<NewRow>"
                End If
                Recordset2.MoveNext()
            Loop
        End If
        If VB.Len(VB.Trim(PrintLn)) > 0 Then
            Batch_Amt_MultiRow = "{TEXT," & PrintLn & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function


    ''' <summary>
    ''' Produces one full-width line of markup per batch row: {SET_LEFT,*} followed by
    ''' {TEXT,&lt;details&gt;,80,L} and a newline. The details are the batch number and whichever
    ''' optional fields the configuration switches on, joined with " , ".
    ''' </summary>
    Function Batch_No_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_No_Continuous = ""
        Dim tmpBatchno As String
        Dim mpq As Boolean
        Dim mMe As Boolean
        Dim meD As Boolean
        Dim mpr As Boolean
        Dim mlp As Boolean
        Dim mAltQty As Boolean
        Dim QtyPosNeg As Boolean
        ' Each flag below is read from one Configuration2 column: B82 controls the manufacture
        ' date, B83 the expiry date, B85 the MRP, B84 the list price and B79 column V3. If the row
        ' is missing, the flags keep their Boolean default of False.
        Dim TMPQUERY As String = "Select B79,B82,B83,B84,B85 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        Dim rsConfig As New ADODB.Recordset
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' Fields are read by name rather than position, so the assignments do not depend on the
        ' order of the columns in the SELECT.
        If Recordset2.RecordCount > 0 Then
            mMe = Recordset2.Fields("B85").Value
            mpq = Recordset2.Fields("B79").Value
            mlp = Recordset2.Fields("B84").Value
            meD = Recordset2.Fields("B82").Value
            mpr = Recordset2.Fields("B83").Value
        End If
        ' A second configuration row (MasterType = 6) supplies b57, which controls both AltQty and
        ' SubQty, and b58.
        TMPQUERY = "Select b57,b58 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            mAltQty = Recordset2.Fields("b57").Value
            QtyPosNeg = Recordset2.Fields("b58").Value
        End If
        ' The same Recordset2 is reopened for the batch rows, so the configuration values must
        ' already have been copied into the local flags.
        TMPQUERY = "select BatchNo,MfgDated,ExpDated,MRP,ListPrice,MainQty,AltQty,SubQty,V3 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        tmpBatchno = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' The line for the previous row is flushed at the start of each pass, and the last
                ' one after the loop ends. A row whose text trims to nothing produces no line.
                If VB.Len(VB.Trim(tmpBatchno)) > 0 Then
                    Batch_No_Continuous = Batch_No_Continuous & "{SET_LEFT,*}" & "{TEXT," & tmpBatchno & ",80,L}" & vbNewLine
                End If
                tmpBatchno = ""
                If IsDBNull(Recordset2.Fields("BatchNo").Value) = False Then
                    tmpBatchno = Recordset2.Fields("BatchNo").Value
                End If
                ' Dates are formatted as dd-MM-yyyy, and each is appended only when it is non-null
                ' and its flag is on.
                If IsDBNull(Recordset2.Fields("MfgDated").Value) = False And meD = True Then
                    tmpBatchno = tmpBatchno & " , " & VB.Format(Recordset2.Fields("MfgDated").Value, "dd-MM-yyyy")
                End If
                If IsDBNull(Recordset2.Fields("ExpDated").Value) = False And mpr = True Then
                    tmpBatchno = tmpBatchno & " , " & VB.Format(Recordset2.Fields("ExpDated").Value, "dd-MM-yyyy")
                End If
                If IsDBNull(Recordset2.Fields("MRP").Value) = False And mMe = True Then
                    tmpBatchno = tmpBatchno & " , " & Recordset2.Fields("MRP").Value
                End If
                If IsDBNull(Recordset2.Fields("ListPrice").Value) = False And mlp = True Then
                    tmpBatchno = tmpBatchno & " , " & Recordset2.Fields("ListPrice").Value
                End If
                ' MainQty is always shown when non-null, with its sign dropped. A zero quantity
                ' adds nothing. For example, BatchNo B1 with MRP 120 (when B85 is on) and MainQty
                ' -10 gives "B1 , 120 , " followed by FormatAmount(10, 2).
                If IsDBNull(Recordset2.Fields("MainQty").Value) = False Then
                    If Recordset2.Fields("MainQty").Value > 0 Then
                        tmpBatchno = tmpBatchno & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("MainQty").Value), 2)
                    ElseIf Recordset2.Fields("MainQty").Value < 0 Then
                        tmpBatchno = tmpBatchno & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("MainQty").Value * -1), 2)
                    End If
                End If
                ' AltQty and SubQty both depend on the single mAltQty flag, so they appear or
                ' disappear together.
                If IsDBNull(Recordset2.Fields("AltQty").Value) = False And mAltQty = True Then
                    If Recordset2.Fields("AltQty").Value > 0 Then
                        tmpBatchno = tmpBatchno & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("AltQty").Value), 2)
                    ElseIf Recordset2.Fields("AltQty").Value < 0 Then
                        tmpBatchno = tmpBatchno & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("AltQty").Value * -1), 2)
                    End If
                End If
                ' As with MainQty, a negative value is multiplied by -1 before formatting, and
                ' zero is skipped.
                If IsDBNull(Recordset2.Fields("SubQty").Value) = False And mAltQty = True Then
                    If Recordset2.Fields("SubQty").Value > 0 Then
                        tmpBatchno = tmpBatchno & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SubQty").Value), 2)
                    ElseIf Recordset2.Fields("SubQty").Value < 0 Then
                        tmpBatchno = tmpBatchno & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("SubQty").Value * -1), 2)
                    End If
                End If
                ' V3 is gated by mpq, which comes from B79, and follows the same sign and zero
                ' handling.
                If IsDBNull(Recordset2.Fields("V3").Value) = False And mpq = True Then
                    If Recordset2.Fields("V3").Value > 0 Then
                        tmpBatchno = tmpBatchno & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("V3").Value), 2)
                    ElseIf Recordset2.Fields("V3").Value < 0 Then
                        tmpBatchno = tmpBatchno & " , " & NumberToWords.FormatAmount(CDbl(Recordset2.Fields("V3").Value * -1), 2)
                    End If
                End If
                Recordset2.MoveNext()
            Loop
        End If
        ' This flush emits the final row, which the loop itself never writes out.
        If VB.Len(VB.Trim(tmpBatchno)) > 0 Then
            Batch_No_Continuous = Batch_No_Continuous & "{SET_LEFT,*}" & "{TEXT," & tmpBatchno & ",80,L}" & vbNewLine
        End If
    End Function

    ''' <summary>
    ''' Returns an empty string for every input.
    ''' </summary>
    Function Batch_No_Continuous_ExpDt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_No_Continuous_ExpDt = ""
    End Function
    ''' <summary>
    ''' Reads MainQty from the first batch row only (Srno = 1) and formats it with KPMainQtyFormat.
    ''' The result is empty when that row is missing or the value is null.
    ''' </summary>
    Function Batch_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_Main_Qty = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        ' Only the first record is read, so any further rows matching the filter are ignored.
        TMPQUERY = "select MainQty from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Batch_Main_Qty = KPMainQtyFormat(CDbl(Recordset2.Fields(0).Value))
                ' A negative value replaces the first result with the formatted absolute value.
                ' For example, -4 is printed as KPMainQtyFormat(4).
                If Recordset2.Fields(0).Value < 0 Then
                    Batch_Main_Qty = KPMainQtyFormat(CDbl(Recordset2.Fields(0).Value * -1))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' The same pattern as Batch_Main_Qty, applied to AltQty and KPAltQtyFormat.
    ''' </summary>
    Function Batch_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_Alt_Qty = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        TMPQUERY = "select AltQty from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Batch_Alt_Qty = KPAltQtyFormat(CDbl(Recordset2.Fields(0).Value))
                ' A negative AltQty is re-formatted as its positive value.
                If Recordset2.Fields(0).Value < 0 Then
                    Batch_Alt_Qty = KPAltQtyFormat(CDbl(Recordset2.Fields(0).Value * -1))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' The same pattern applied to SubQty and KPSubQtyFormat, again taken from the Srno = 1 batch
    ''' row.
    ''' </summary>
    Function Batch_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_Sub_Qty = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        TMPQUERY = "select SubQty from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Batch_Sub_Qty = KPSubQtyFormat(CDbl(Recordset2.Fields(0).Value))
                ' A negative SubQty is re-formatted as its positive value.
                If Recordset2.Fields(0).Value < 0 Then
                    Batch_Sub_Qty = KPSubQtyFormat(CDbl(Recordset2.Fields(0).Value * -1))
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns SalePrice1 of the first batch row as an absolute value with two decimals via
    ''' FormatAmount. The result is empty when there is no row or the value is null.
    ''' </summary>
    Function Batch_SalesPrice1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_SalesPrice1 = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        TMPQUERY = "select SalePrice1 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Batch_SalesPrice1 = NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value), 2)
                ' The first assignment is overwritten for negatives, so -12.5 yields
                ' FormatAmount(12.5, 2).
                If Recordset2.Fields(0).Value < 0 Then
                    Batch_SalesPrice1 = NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' The same as Batch_SalesPrice1, but for the SalePrice2 column.
    ''' </summary>
    Function Batch_SalesPrice2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_SalesPrice2 = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        TMPQUERY = "select SalePrice2 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Batch_SalesPrice2 = NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value), 2)
                If Recordset2.Fields(0).Value < 0 Then
                    Batch_SalesPrice2 = NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' The same as Batch_SalesPrice1, but for the SalePrice3 column.
    ''' </summary>
    Function Batch_SalesPrice3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_SalesPrice3 = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        TMPQUERY = "select SalePrice3 from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Batch_SalesPrice3 = NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value), 2)
                If Recordset2.Fields(0).Value < 0 Then
                    Batch_SalesPrice3 = NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' The same pattern for MRP: the Srno = 1 row only, two decimals, sign dropped.
    ''' </summary>
    Function Batch_MRP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_MRP = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        TMPQUERY = "select MRP from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Batch_MRP = NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value), 2)
                If Recordset2.Fields(0).Value < 0 Then
                    Batch_MRP = NumberToWords.FormatAmount(CDbl(Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the expiry date of the first batch row as dd-MM-yyyy, or an empty string when there
    ''' is no row or the date is null.
    ''' </summary>
    Function Batch_Expiry_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Batch_Expiry_Date = ""
        Dim PrintLn As String
        Dim TMPQUERY As String = ""
        ' The filter uses the voucher code, the item line TMPSRNO and Srno = 1.
        TMPQUERY = "select ExpDated from BatchDetails where  Vchcode=" & TMPVCHCODE & " and  ItemSrno=" & TMPSRNO & " and Srno = 1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPQUERY, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        PrintLn = ""
        If Recordset2.RecordCount > 0 Then
            ' Unlike the other single-value methods, this one loops. If several rows match, the
            ' last non-null ExpDated wins, and a null date leaves any earlier value in place.
            Do While Not Recordset2.EOF
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    Batch_Expiry_Date = VB.Format(Recordset2.Fields(0).Value, "dd-MM-yyyy")
                End If
                Recordset2.MoveNext()
            Loop
        End If
    End Function

End Class
