' Builds print-ready text for voucher item lines by following reference links in vchitemref to
' other voucher lines and reading their quantities, parameters, weights or markings, plus
' single-value lookups and quantity formatting driven by Configuration2. Every lookup goes through
' the class's shared Recordset2 and Connection2, closing Recordset2 first if it is open, so each
' call replaces whatever that recordset held before. The multi-row builders join rows with
' "<NewRow>" and wrap the result as "{TEXT,text,CharSize,CharAlign}" using the class-wide size and
' alignment. The single-value functions return a bare string, and the two KP functions use their
' own local recordset.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Math
Imports System.Management


Partial Public Class PrintFuntions

   

    ''' <summary>
    ''' Gathers every method=1 reference line that shares a refcode with the given voucher line,
    ''' then emits one text row per itemparameterdetails record of those lines. Each row is the item
    ''' name, then up to five parameter names, then the quantity with its unit, then the lot and
    ''' barcode when the inventory settings keep them, with ";" between fields. If no row produces
    ''' text, the return value is never assigned and the function returns Nothing.
    ''' </summary>
    Public Function Job_Work_Item_With_ParamQty(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String

        Dim FindStr As String
        ' The inner select collects the refcodes on the given voucher line whatever their method,
        ' and the outer select keeps only method=1 rows carrying any of them, so several reference
        ' lines can match.
        FindStr = "select vchcode,itemsrno from vchitemref as vi where  vi.refcode in " _
            & " (select refcode from vchitemref where  vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPItmSRNO & ") and vi.method=1 "
        ' State 1 is the ADO open state; closing first lets the shared recordset be reopened on a
        ' new query.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' Fixed buffers with indexes 0 to 1000 hold the matched (vchcode, itemsrno) pairs in query
        ' order, and unfilled slots stay Nothing.
        Dim RefVcode As String()
        ReDim RefVcode(1000)
        Dim RefItemSrNo As String()
        ReDim RefItemSrNo(1000)


        Dim PrmCnt As Integer
        PrmCnt = 0
        If Recordset2.RecordCount > 0 Then

            Do While Not Recordset2.EOF
                If IsDBNull(Recordset2.Fields(0).Value) = False Then RefVcode(PrmCnt) = Recordset2.Fields(0).Value
                If IsDBNull(Recordset2.Fields(0).Value) = False Then RefItemSrNo(PrmCnt) = Recordset2.Fields(1).Value
                PrmCnt = PrmCnt + 1
                Recordset2.MoveNext()
            Loop
        End If

        Dim NumberofParameter As Integer
        Dim MaintainLotNumber As Boolean
        Dim MaintainBarcode As Boolean
        Dim MaintainTrackingNo As Boolean
        ' Read once from the shared inventory settings so every row below is formatted the same
        ' way.
        NumberofParameter = InventorySettings.udtInvParameterDet.NumberofParameter
        MaintainLotNumber = InventorySettings.udtInvParameterDet.MaintainLotNumber
        MaintainBarcode = InventorySettings.udtInvParameterDet.MaintainBarcode
        MaintainTrackingNo = InventorySettings.udtInvParameterDet.MaintainTrackingNo

        Dim NewItemStr As String
        NewItemStr = ""

        ' Walks all 1001 slots; the Nothing test skips unfilled ones, and because VB treats an
        ' empty string as equal to Nothing, a slot holding "" is skipped too.
        For PrmCnt = 0 To UBound(RefVcode)
            If RefVcode(PrmCnt) <> Nothing Then

                ' Each pair is looked up in itemparameterdetails, with subselects in master1 that
                ' supply the item name and the name of the unit stored in the item's v1 column.
                FindStr = " select itemcode,(select name from master1 where code=itemparameterdetails.itemcode) as iname"
                FindStr = FindStr + ",para1,para2,para3,para4,para5,lotno,bcn,mainqty, " & _
                    " (select name from master1 where code in (select v1 from master1 where code =  itemparameterdetails.itemcode )) as unit "
                FindStr = FindStr + " from itemparameterdetails where vchcode=" & RefVcode(PrmCnt) & " and itemsrno=" & RefItemSrNo(PrmCnt) & ""
                ' Reopening Recordset2 here drops the pair query, which is why the pairs were
                ' copied into arrays first.
                If Recordset2.State = 1 Then Recordset2.Close()
                Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Recordset2.RecordCount > 0 Then
                    Do While Not Recordset2.EOF
                        If IsDBNull(Recordset2.Fields("iname").Value) = False Then NewItemStr = NewItemStr & Recordset2.Fields("iname").Value
                        ' Only the first NumberofParameter parameter columns are printed, each
                        ' turned from a code into a name; for example, with 3 only Para1 to Para3
                        ' appear, and a value of 0 or above 5 prints no parameters.
                        If NumberofParameter = 1 Then
                            If IsDBNull(Recordset2.Fields("Para1").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para1").Value))
                        ElseIf NumberofParameter = 2 Then
                            If IsDBNull(Recordset2.Fields("Para1").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para1").Value))
                            If IsDBNull(Recordset2.Fields("Para2").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para2").Value))
                        ElseIf NumberofParameter = 3 Then
                            If IsDBNull(Recordset2.Fields("Para1").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para1").Value))
                            If IsDBNull(Recordset2.Fields("Para2").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para2").Value))
                            If IsDBNull(Recordset2.Fields("Para3").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para3").Value))
                        ElseIf NumberofParameter = 4 Then
                            If IsDBNull(Recordset2.Fields("Para1").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para1").Value))
                            If IsDBNull(Recordset2.Fields("Para2").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para2").Value))
                            If IsDBNull(Recordset2.Fields("Para3").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para3").Value))
                            If IsDBNull(Recordset2.Fields("Para4").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para4").Value))
                        ElseIf NumberofParameter = 5 Then
                            If IsDBNull(Recordset2.Fields("Para1").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para1").Value))
                            If IsDBNull(Recordset2.Fields("Para2").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para2").Value))
                            If IsDBNull(Recordset2.Fields("Para3").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para3").Value))
                            If IsDBNull(Recordset2.Fields("Para4").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para4").Value))
                            If IsDBNull(Recordset2.Fields("Para5").Value) = False Then NewItemStr = NewItemStr & ";" & MasterParameterCode2Name((Recordset2.Fields("Para5").Value))
                        End If
                        ' The quantity is printed as a magnitude: -12.5 and 12.5 both go to
                        ' FormatAmount2 as 12.5 with a second argument of 2, followed by a space
                        ' and the unit name.
                        If IsDBNull(Recordset2.Fields("mainqty").Value) = False Then
                            If CDbl(Recordset2.Fields("mainqty").Value) < 0 Then
                                NewItemStr = NewItemStr & ";" & NumberToWords.FormatAmount2(CDbl(Recordset2.Fields("mainqty").Value) * -1, 2) & " " & Recordset2.Fields("unit").Value
                            Else
                                NewItemStr = NewItemStr & ";" & NumberToWords.FormatAmount2(Recordset2.Fields("mainqty").Value, 2) & " " & Recordset2.Fields("unit").Value

                            End If
                        End If
                        ' Lot and barcode are added only when both the setting is on and the
                        ' column is not null, so the number of fields per row can differ between
                        ' rows.
                        If MaintainLotNumber = True Then
                            If IsDBNull(Recordset2.Fields("lotno").Value) = False Then NewItemStr = NewItemStr & ";" & Recordset2.Fields("lotno").Value
                        End If
                        If MaintainBarcode = True Then
                            If IsDBNull(Recordset2.Fields("bcn").Value) = False Then NewItemStr = NewItemStr & ";" & Recordset2.Fields("bcn").Value
                        End If
                        ' Ends the row even when no field was added, so each itemparameterdetails
                        ' record yields exactly one row.
                        NewItemStr = NewItemStr & "<NewRow>"
                        Recordset2.MoveNext()
                    Loop

                End If
            End If
        Next

        ' Trim ignores spaces only, so a string made just of "<NewRow>" markers still counts as
        ' content and is wrapped.
        If Len(Trim(NewItemStr)) > 0 Then Job_Work_Item_With_ParamQty = "{TEXT," & NewItemStr & "," & CharSize & "," & CharAlign & "}"


    End Function
    ''' <summary>
    ''' Returns the v39 value from tran2 for every vchtype 35 voucher line that is linked to the
    ''' given line through a shared refcode, one formatted row per linked line, wrapped as a TEXT
    ''' token.
    ''' </summary>
    Public Function Reference_PC_GrossWeight(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim FindStr As String

        ' The first step takes the refcodes of this line's method=2 references in srno order and
        ' concatenates them, each followed by a comma.
        FindStr = "select Refcode from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPRef As String
        TMPRef = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If IsDBNull(Recordset2.Fields(0).Value) = False Then TMPRef = TMPRef & Recordset2.Fields(0).Value & ","
                Recordset2.MoveNext()
            Loop
        End If
        ' Appending -111 closes the trailing comma and keeps the IN list non-empty; with refcodes
        ' 10 and 12 the list becomes "10,12,-111", and with none it is just "-111".
        TMPRef = TMPRef & "-111"
        ' Group by removes duplicate pairs when one line carries several matching refcodes, and
        ' order by itemsrno fixes the order of the printed rows.
        FindStr = "select vchcode,itemsrno from vchitemref where refcode  in (" & TMPRef & ") and method=1 and vchtype=35 group by vchcode,itemsrno order by itemsrno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim RefVcode As String()
        ReDim RefVcode(1000)
        Dim RefItemSrNo As String()
        ReDim RefItemSrNo(1000)


        Dim PrmCnt As Integer
        Dim NewRefstr As String
        PrmCnt = 0
        NewRefstr = ""
        If Recordset2.RecordCount > 0 Then

            Do While Not Recordset2.EOF
                If IsDBNull(Recordset2.Fields(0).Value) = False Then RefVcode(PrmCnt) = Recordset2.Fields(0).Value
                If IsDBNull(Recordset2.Fields(0).Value) = False Then RefItemSrNo(PrmCnt) = Recordset2.Fields(1).Value
                PrmCnt = PrmCnt + 1
                Recordset2.MoveNext()
            Loop
        End If
        ' As in the parameter builder, blank and unused slots of the 1001-slot buffer are skipped.
        For PrmCnt = 0 To UBound(RefVcode)
            If RefVcode(PrmCnt) <> Nothing Then
                ' tran2 is matched on srno equal to the reference's itemsrno, limited to
                ' trantype=1 rows.
                FindStr = "select v39 from tran2 where vchcode=" & RefVcode(PrmCnt) & " and srno=" & RefItemSrNo(PrmCnt) & " and trantype=1"
                If Recordset2.State = 1 Then Recordset2.Close()
                Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Recordset2.RecordCount > 0 Then
                    ' Only the first returned row is read; a null v39 still writes an empty row so
                    ' row positions match the linked lines, while a pair with no tran2 row writes
                    ' nothing.
                    If IsDBNull(Recordset2.Fields(0).Value) = False Then NewRefstr = NewRefstr & NumberToWords.FormatAmount2(Recordset2.Fields(0).Value, 2) & "<NewRow>"
                    If IsDBNull(Recordset2.Fields(0).Value) = True Then NewRefstr = NewRefstr & "<NewRow>"
                End If
            End If
        Next


        If Len(Trim(NewRefstr)) > 0 Then Reference_PC_GrossWeight = "{TEXT," & NewRefstr & "," & CharSize & "," & CharAlign & "}"

    End Function

    ''' <summary>
    ''' Follows the same two-step refcode and vchtype 35 path as Reference_PC_GrossWeight but prints
    ''' tran2's T25 column as it is stored, without FormatAmount2.
    ''' </summary>
    Public Function Reference_PC_MarkaNo(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim FindStr As String

        FindStr = "select Refcode from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPRef As String
        TMPRef = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If IsDBNull(Recordset2.Fields(0).Value) = False Then TMPRef = TMPRef & Recordset2.Fields(0).Value & ","
                Recordset2.MoveNext()
            Loop
        End If
        TMPRef = TMPRef & "-111"
        FindStr = "select vchcode,itemsrno from vchitemref where refcode  in (" & TMPRef & ") and method=1 and vchtype=35 group by vchcode,itemsrno order by itemsrno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim RefVcode As String()
        ReDim RefVcode(1000)
        Dim RefItemSrNo As String()
        ReDim RefItemSrNo(1000)


        Dim PrmCnt As Integer
        Dim NewRefstr As String
        PrmCnt = 0
        NewRefstr = ""
        If Recordset2.RecordCount > 0 Then

            Do While Not Recordset2.EOF
                If IsDBNull(Recordset2.Fields(0).Value) = False Then RefVcode(PrmCnt) = Recordset2.Fields(0).Value
                If IsDBNull(Recordset2.Fields(0).Value) = False Then RefItemSrNo(PrmCnt) = Recordset2.Fields(1).Value
                PrmCnt = PrmCnt + 1
                Recordset2.MoveNext()
            Loop
        End If
        For PrmCnt = 0 To UBound(RefVcode)
            If RefVcode(PrmCnt) <> Nothing Then
                FindStr = "select T25 from tran2 where vchcode=" & RefVcode(PrmCnt) & " and srno=" & RefItemSrNo(PrmCnt) & " and trantype=1"
                If Recordset2.State = 1 Then Recordset2.Close()
                Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Recordset2.RecordCount > 0 Then
                    ' Non-null values are appended unformatted, and a null still yields an empty
                    ' row to keep positions.
                    If IsDBNull(Recordset2.Fields(0).Value) = False Then NewRefstr = NewRefstr & Recordset2.Fields(0).Value & "<NewRow>"
                    If IsDBNull(Recordset2.Fields(0).Value) = True Then NewRefstr = NewRefstr & "<NewRow>"
                End If
            End If
        Next


        If Len(Trim(NewRefstr)) > 0 Then Reference_PC_MarkaNo = "{TEXT," & NewRefstr & "," & CharSize & "," & CharAlign & "}"

    End Function

    ''' <summary>
    ''' Returns the AltQty of the first method=2, V6=2 reference of the given line in srno order,
    ''' formatted as a magnitude, or "" when there is no such row or the value is null.
    ''' </summary>
    Public Function Reference_AltQty(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim FindStr As String
        Dim Amt As String
        Amt = ""


        FindStr = "select  top 1 AltQty from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim RetVal As String
        RetVal = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Amt = NumberToWords.FormatAmount2(Recordset2.Fields(0).Value, 2)
                ' A negative value is reformatted from its absolute value, so -4 and 4 give the
                ' same text.
                If Recordset2.Fields(0).Value < 0 Then Amt = NumberToWords.FormatAmount2(Recordset2.Fields(0).Value * -1, 2)
            End If

        End If
        Return Amt
    End Function


    ''' <summary>
    ''' Same lookup and sign handling as Reference_AltQty, reading SubQty.
    ''' </summary>
    Public Function Reference_SubQty(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim FindStr As String
        Dim Amt As String
        Amt = ""

        FindStr = "select top 1  SubQty from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim RetVal As String
        RetVal = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Amt = NumberToWords.FormatAmount2(Recordset2.Fields(0).Value, 2)
                If Recordset2.Fields(0).Value < 0 Then Amt = NumberToWords.FormatAmount2(Recordset2.Fields(0).Value * -1, 2)
            End If
        End If
        Return Amt
    End Function

    ''' <summary>
    ''' Same row selection as the quantity lookups, but Amount is returned through VB's implicit
    ''' string conversion, keeping its sign and without FormatAmount2.
    ''' </summary>
    Public Function Reference_Amount(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim FindStr As String
        Dim Amt As String
        Amt = ""

        FindStr = "select top 1 Amount from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim RetVal As String
        RetVal = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then Amt = Recordset2.Fields(0).Value
        End If
        Return Amt
    End Function

    ''' <summary>
    ''' Returns T1 of the first method=2, V6=2 reference of the line in srno order, converted to a
    ''' string, or "" when absent or null.
    ''' </summary>
    Public Function Reference_Tracking_ID(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim FindStr As String
        Dim Amt As String
        Amt = ""
        FindStr = "select top 1 T1 from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "  and method=2 and V6=2 order by srno "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(FindStr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim RetVal As String
        RetVal = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then Amt = Recordset2.Fields(0).Value
        End If
        Return Amt
    End Function

    ''' <summary>
    ''' Formats a main quantity with FormatAmount2, using as its second argument V7 from the
    ''' Configuration2 row(s) with masterCode 6 and MasterType 6.
    ''' </summary>
    Public Function KPMainQtyFormat(ByVal AmtValue As Double) As String

        Dim KP_Rs As New Recordset
        Dim SQ1 As String
        SQ1 = "SELECT * FROM Configuration2 where masterCode = 6 and MasterType = 6 "
        ' A client-side cursor is set before opening so RecordCount holds the real row count; the
        ' recordset is local, so Recordset2 is left untouched.
        KP_Rs.CursorLocation = CursorLocationEnum.adUseClient
        If KP_Rs.State = 1 Then KP_Rs.Close()
        KP_Rs.Open(SQ1, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        Dim v7 As Integer
        v7 = 0
        If KP_Rs.RecordCount > 0 Then
            ' When several rows match, the last one's V7 wins; with none, 0 is passed to
            ' FormatAmount2.
            Do While KP_Rs.EOF = False
                v7 = KP_Rs.Fields("V7").Value
                KP_Rs.MoveNext()
            Loop
        End If
        KP_Rs.Close()
        Return NumberToWords.FormatAmount2(AmtValue, v7)
    End Function
    ''' <summary>
    ''' Mirror of KPMainQtyFormat that reads V10 instead of V7 from the same configuration row(s).
    ''' </summary>
    Public Function KPAltQtyFormat(ByVal AmtValue As Double) As String

        Dim KP_Rs As New Recordset
        Dim SQ1 As String
        SQ1 = "SELECT * FROM Configuration2 where masterCode = 6 and MasterType = 6 "
        KP_Rs.CursorLocation = CursorLocationEnum.adUseClient
        If KP_Rs.State = 1 Then KP_Rs.Close()
        KP_Rs.Open(SQ1, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        Dim v7 As Integer
        v7 = 0
        If KP_Rs.RecordCount > 0 Then
            Do While KP_Rs.EOF = False
                ' The variable keeps the name v7 but holds the V10 column value here.
                v7 = KP_Rs.Fields("V10").Value
                KP_Rs.MoveNext()
            Loop
        End If
        KP_Rs.Close()
        Return NumberToWords.FormatAmount2(AmtValue, v7)
    End Function


End Class
