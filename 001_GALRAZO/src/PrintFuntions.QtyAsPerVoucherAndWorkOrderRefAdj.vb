' Each method turns one voucher detail into printable text for a voucher code and an item serial.
' It runs a SQL query built by string concatenation through the shared DatabaseHandles.Recordset2
' on Connection2, closing that recordset first whenever it is open (State = 1). It then reads the
' first row or walks every row. Because every method reopens the same recordset, a call discards
' whatever the previous call left in it, so one of these functions can't be called from inside
' another's row loop. Missing rows or nulls give an empty string, " " or "Unit" depending on the
' method, and most sums and quantities are printed as absolute values.
Partial Public Class PrintFuntions

    Public Function FG_Param5_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Param5Name As String = ""
        Dim Compno As Integer = 0
        ' Looks up V11 on the parent group of the item stored on FGParameterDetails row srno=1 for
        ' this voucher and item serial. Compno stays 0 when nothing is found or the value is null.
        Dim tmpcmd = " select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first row is read. The value is assigned into an Integer, so non-integral
            ' values are converted by VB's implicit conversion.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Compno = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        ' A zero Compno falls back to the parameterconfig row keyed by itemgrpcode=-1. Otherwise
        ' p5 is taken from the config of the item's own parent group, so a group with V11=5 prints
        ' its own p5 label.
        If Compno = 0 Then
            tmpcmd = "select p5 from parameterconfig where itemgrpcode=-1 "
        Else
            tmpcmd = "select p5 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        End If
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' When neither query yields a non-null p5, the function returns an empty string.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Param5Name = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return Param5Name
    End Function

    Public Function Item_Work_Order_Remark1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim RemarkText As String = ""
        ' Takes T22 from the trantype 1 row that matches both the voucher and the item serial. The
        ' function returns "" when there is no such row or T22 is null.
        Dim tmpcmd = "SELECT T22 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RemarkText = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RemarkText

    End Function

    Public Function Item_Work_Order_Remark2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim RemarkText As String = ""
        ' Same lookup as Item_Work_Order_Remark1, but it reads column T23 instead of T22.
        Dim tmpcmd = "SELECT T23 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RemarkText = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        Return RemarkText

    End Function

    Public Function MRP_Total_Item_MU(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TotalText As String = ""
        ' Covers every trantype 1 row of the voucher, not a single srno, so the result is a
        ' voucher-wide total.
        Dim tmpcmd = "SELECT V56,V1 FROM TRAN2 WHERE TRANTYPE=1  AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        Dim TMPPUR_amt As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' Rows with a null V56 are skipped. Each other row adds V56 multiplied by V1.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPPUR_amt += CDbl(DatabaseHandles.Recordset2.Fields(0).Value) * CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If

        ' The sign is removed from the total, not from each row, so rows with opposite signs
        ' cancel first. For example, rows (10, 3) and (10, -5) give 30 - 50 = -20, which prints as
        ' 20.00 through FormatAmount with 2 decimals.
        If TMPPUR_amt < 0 Then TMPPUR_amt = TMPPUR_amt * -1

        TotalText = NumberToWords.FormatAmount(TMPPUR_amt, 2)
        Return TotalText
    End Function

    Public Function MRP_Total_Parameter_MU(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TotalText As String = ""
        ' Same voucher-wide product sum as MRP_Total_Item_MU, but it sums mrp × MainQty over
        ' ItemParameterDetails rows, skipping rows with a null mrp.
        Dim tmpcmd = "select mrp,MainQty  from ItemParameterDetails  where VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        Dim TMPPUR_amt As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPPUR_amt += CDbl(DatabaseHandles.Recordset2.Fields(0).Value) * CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If

        If TMPPUR_amt < 0 Then TMPPUR_amt = TMPPUR_amt * -1

        TotalText = NumberToWords.FormatAmount(TMPPUR_amt, 2)
        Return TotalText
    End Function

    Public Function Total_Saving_Parameter(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SavingText As String = ""
        ' First half: the MRP total is computed the same way as MRP_Total_Parameter_MU, as the sum
        ' of mrp × MainQty for the voucher, made positive.
        Dim tmpcmd = "select mrp,MainQty  from ItemParameterDetails  where VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        Dim TMPMRPamt As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TMPMRPamt += CDbl(DatabaseHandles.Recordset2.Fields(0).Value) * CDbl(DatabaseHandles.Recordset2.Fields(1).Value)
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If

        If TMPMRPamt < 0 Then TMPMRPamt = TMPMRPamt * -1

        ' Second half: reads the Amount of the voucher's non-cancelled TRAN1 row. Only the first
        ' returned row is used.
        tmpcmd = "SELECT Amount FROM TRAN1 WHERE  VCHCODE= " & TMPVCHCODE & " and Cancelled = 0 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim TMPPUR_amt As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TMPPUR_amt = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        ' Both figures are made positive before subtracting, so the result can print as negative
        ' when the amount exceeds the MRP total. Example: an MRP total of 1200 and an Amount of
        ' -1000 become 1200 - 1000 = 200.00.
        If TMPPUR_amt < 0 Then TMPPUR_amt = TMPPUR_amt * -1
        SavingText = NumberToWords.FormatAmount(TMPMRPamt - TMPPUR_amt, 2)
        Return SavingText
    End Function

    Public Function Unit_As_Per_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim UnitName As String = ""
        ' Resolves the unit code in v141 of this item's trantype 1 row to the name of the matching
        ' master1 record. The function returns "" if there is no match or the name is null.
        Dim tmpcmd = "select name from master1 where code in ( SELECT v141 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                UnitName = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        Return UnitName

    End Function

    Public Function Unit_As_Per_Vch_PrintName(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim UnitPrintName As String = ""
        ' Same v141 lookup as Unit_As_Per_Vch, but it returns the master1 Printname.
        Dim tmpcmd = "select Printname from master1 where code in ( SELECT v141 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                UnitPrintName = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        Return UnitPrintName

    End Function

    Public Function Unit_As_Per_Vch_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim UnitAlias As String = ""
        ' Same v141 lookup as Unit_As_Per_Vch, but it returns the master1 alias.
        Dim tmpcmd = "select alias from master1 where code in ( SELECT v141 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                UnitAlias = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        Return UnitAlias

    End Function

    Public Function Qty_As_Per_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim QtyText As String = ""
        ' Fetches the three quantity columns (V1, v5, v8) together with the three unit columns
        ' (v4, v7, v10) and the voucher unit v141, so the quantity can be shown in the unit the
        ' voucher used.
        Dim tmpcmd = " SELECT V1,v5,v8,v4,v7,v10,v141 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & "   "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null v141 leaves the text empty, because no unit can be matched.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v141").Value) Then

                If DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v4").Value Then
                    QtyText = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("V1").Value)
                    ' A negative quantity is formatted again after negation, so the printed value
                    ' is always unsigned. Example: v141 equal to v7 with v5 = -4 prints
                    ' KPAltQtyFormat(4).
                    If DatabaseHandles.Recordset2.Fields("V1").Value < 0 Then QtyText = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("V1").Value * -1)
                ElseIf DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v7").Value Then
                    QtyText = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("v5").Value)
                    If DatabaseHandles.Recordset2.Fields("v5").Value < 0 Then QtyText = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("v5").Value * -1)
                ElseIf DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v10").Value Then
                    QtyText = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("v8").Value)
                    If DatabaseHandles.Recordset2.Fields("v8").Value < 0 Then QtyText = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("v8").Value * -1)
                End If
            End If
        End If

        Return QtyText
    End Function

    Public Function FreeQty_As_Per_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim FreeQtyText As String = ""
        ' Mirrors Qty_As_Per_Vch with the free-quantity columns V66, v69 and v72 in place of V1,
        ' v5 and v8, using the same unit matching.
        Dim tmpcmd = " SELECT V66,v69,v72,v4,v7,v10,v141 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & "   "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v141").Value) Then

                ' The order of comparison is v4, then v7, then v10. When several unit columns
                ' equal v141, the first match decides which free quantity and formatter are used.
                If DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v4").Value Then
                    FreeQtyText = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("V66").Value)
                    If DatabaseHandles.Recordset2.Fields("V66").Value < 0 Then FreeQtyText = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("V66").Value * -1)
                ElseIf DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v7").Value Then
                    FreeQtyText = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("v69").Value)
                    If DatabaseHandles.Recordset2.Fields("v69").Value < 0 Then FreeQtyText = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("v69").Value * -1)
                ElseIf DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v10").Value Then
                    FreeQtyText = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("v72").Value)
                    If DatabaseHandles.Recordset2.Fields("v72").Value < 0 Then FreeQtyText = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("v72").Value * -1)
                End If
            End If
        End If

        Return FreeQtyText

    End Function

    Public Function Unit_Total_As_Per_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim oSl As String = " "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Groups the voucher's trantype 1 rows by v141, so each row of the result is one distinct
        ' unit along with its master1 name.
        Dim Q1 As String = "select (select name from master1 where code = tran2.v141),v141 from tran2 where vchcode=" & TMPVCHCODE & " and trantype=1 group by v141"
        DatabaseHandles.Recordset2.Open(Q1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        ' Exactly one distinct unit prints that unit's name, or " " if the name is null. Zero
        ' units or several units print the generic "Unit". For example, rows in units A, A and B
        ' form two groups and give "Unit".
        If DatabaseHandles.Recordset2.RecordCount = 1 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then oSl = DatabaseHandles.Recordset2.Fields(0).Value
        Else
            oSl = "Unit"
        End If

        Return oSl

    End Function

    Public Function Price_As_Per_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim PriceText As String = " "
        ' Reads V43 for the single item row. The sign is kept here, unlike the quantity and total
        ' functions, and the function returns " " when there is no row or the value is null.
        Dim tmpcmd = "select  V43 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " and trantype=1"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' CDbl converts the field before FormatAmount rounds the value to 2 decimals.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then PriceText = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        End If

        Return PriceText
    End Function

    Public Function Quantity_Total_As_Per_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim QuantityText As String = ""
        ' Walks every trantype 1 row of the voucher and adds each row's quantity in the unit the
        ' row was entered in.
        Dim tmpcmd = " SELECT V1,v5,v8,v4,v7,v10,v141 FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & "   "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(tmpcmd, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CUSTCODE As String = ""
        Dim TMPMainQty As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v141").Value) Then

                    ' Uses the same v4/v7/v10 matching as Qty_As_Per_Vch. Rows whose v141 is null
                    ' or matches none of the three columns add nothing.
                    If DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v4").Value Then
                        TMPMainQty = TMPMainQty + DatabaseHandles.Recordset2.Fields("V1").Value
                    ElseIf DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v7").Value Then
                        TMPMainQty = TMPMainQty + DatabaseHandles.Recordset2.Fields("v5").Value
                    ElseIf DatabaseHandles.Recordset2.Fields("v141").Value = DatabaseHandles.Recordset2.Fields("v10").Value Then
                        TMPMainQty = TMPMainQty + DatabaseHandles.Recordset2.Fields("v8").Value
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If


        ' The sign is removed only from the final sum, and the result is always formatted with
        ' KPMainQtyFormat, whichever column each row contributed. Example: V1 = 2 (matched on v4)
        ' plus v5 = 3 (matched on v7) gives KPMainQtyFormat(5).
        If TMPMainQty < 0 Then TMPMainQty = TMPMainQty * -1

        QuantityText = KPMainQtyFormat(TMPMainQty)

        Return QuantityText
    End Function

    Public Function RefNo_Adj(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String

        Dim Q1 As String = ""
        Dim RefNo As String = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Collects the method 2 references of the voucher that either carry this item serial or
        ' carry the item code recorded on this serial's method 1 reference. This picks up
        ' references tied to the same item across other serials.
        Q1 = "select refcode,RefNo from VchItemRef where VchCode=" & TMPVCHCODE & " "
        Q1 = Q1 & " and (itemsrno = " & TMPItmSRNO & "  or itemcode =  (select itemcode from VchItemRef as v  where  VchCode= " & TMPVCHCODE & "  and  itemsrno = " & TMPItmSRNO & " and method = 1 )) "
        ' Sorting by RefCode fixes the order in which reference numbers appear in the joined text.
        Q1 = Q1 & "  and Method =2 order by RefCode   "

        DatabaseHandles.Recordset2.Open(Q1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then
                    ' The separator is added only once text already exists, so null RefNo rows
                    ' leave no stray " ; ". For example, A1 and B2 join to "A1 ; B2".
                    If RefNo <> "" Then RefNo = RefNo & " ; "
                    RefNo = RefNo & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If

        Return RefNo

    End Function

    Public Function WorkOrder_RefNo_Adj(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String

        Dim WorkOrder_RefNo As String = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Reads method 3 references for the whole voucher. The item serial argument plays no part
        ' in the filter.
        Dim Q1 As String = "select refcode,RefNo from VchItemRef where VchCode=" & TMPVCHCODE & " "
        Q1 = Q1 & " and Method =3 order by RefCode   "
        DatabaseHandles.Recordset2.Open(Q1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' Each non-null RefNo overwrites the previous one, so the result is the last
                ' reference in RefCode order, not a list.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then WorkOrder_RefNo = DatabaseHandles.Recordset2.Fields("RefNo").Value
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If

        Return WorkOrder_RefNo

    End Function

    Public Function WorkOrder_DueDate_Adj(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String

        Dim WorkOrder_DueDate As String = ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Same method 3 scan as WorkOrder_RefNo_Adj, but it reads Duedate instead.
        Dim Q1 As String = "select refcode,Duedate from VchItemRef where VchCode=" & TMPVCHCODE & " "
        Q1 = Q1 & "  and Method =3 order by RefCode   "
        DatabaseHandles.Recordset2.Open(Q1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' The last non-null Duedate in RefCode order wins. Assigning it to a String
                ' converts the date with VB's implicit conversion, so the printed format follows
                ' that conversion.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Duedate").Value) Then WorkOrder_DueDate = DatabaseHandles.Recordset2.Fields("Duedate").Value
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        Return WorkOrder_DueDate

    End Function

End Class
