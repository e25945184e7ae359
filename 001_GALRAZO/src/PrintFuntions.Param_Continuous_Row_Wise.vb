' Builds the printable parameter text for one voucher line, identified by voucher code and item
' serial number, with one layout line per row of itemparameterdetails. Three queries run in order
' on the shared DatabaseHandles.Recordset2. The first reads configuration: how many parameter
' names to print and whether alternate and secondary quantities appear. The second lets the item's
' parent group override that count. The third fetches the parameter rows, and each row is rendered
' as "{SET_LEFT,*}{TEXT,...,80,L}" followed by a newline. Each query closes the recordset before
' reopening it, so the earlier values must be read before the next query runs.
Imports ADODB
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing.Printing
Imports GALRAZO.CLS

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Both arguments are concatenated straight into the SQL text of the second and third queries.
    ''' The result is an empty string when no parameter rows exist or when every built line is
    ''' blank.
    ''' </summary>
    Public Function Param_Continuous_Row_Wise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        ' If the configuration row is missing, ShowSize and ShowColor stay False and PoNO stays 0.
        ' With PoNO at 0 no parameter names are printed, because the name branches only handle 1
        ' to 5.
        Dim ShowColor As Boolean, ShowSize As Boolean
        Dim PoNO As Integer
        Dim ParaStr As String = ""
        ' Only V25, b57 and b58 are read from this row. V25 gives the parameter count, b57
        ' switches on the alternate quantity, and b58 switches on the secondary quantity.
        Dim strSql As String = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        Dim sql As String
        Dim templine As String
        Dim rsTmp1 As New ADODB.Recordset

        ' Recordset2 is shared by every query in this method, so it has to be closed before it can
        ' be opened again.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the current (first) row is read. No MoveNext is done here, so if more configuration
        ' rows match, they have no effect.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            PoNO = DatabaseHandles.Recordset2.Fields("V25").Value
            ShowSize = DatabaseHandles.Recordset2.Fields("b57").Value
            ShowColor = DatabaseHandles.Recordset2.Fields("b58").Value
        End If

        ' Selects the parent groups of the items on this voucher line, each with its first
        ' NumberOfParameter from ParameterConfig as pno.
        strSql = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first group row is examined. When its V11 is 1 and pno is not null, pno
            ' replaces the configured count. For example, V25 = 3 with a group having V11 = 1 and
            ' pno = 2 prints only Para1 and Para2.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then PoNO = DatabaseHandles.Recordset2.Fields("pno").Value
            End If
        End If

        ' Fetches every parameter row of the line. The subqueries mu, au and su resolve the item's
        ' v1, v4 and v8 codes to unit names in master1.
        sql = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        sql = sql & "AltQty,SubQty,V4,V5,TrackingID,vchtype,itemcode"
        sql = sql & ", (select m1.name from master1 as m1 where m1.code = (select v1 from master1 where code=itemparameterdetails.itemcode)) AS mu"
        sql = sql & ", (select m1.name from master1 as m1 where m1.code = (select v4 from master1 where code=itemparameterdetails.itemcode)) AS au"
        sql = sql & ", (select m1.name from master1 as m1 where m1.code = (select v8 from master1 where code=itemparameterdetails.itemcode)) AS su"
        sql = sql & " from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Each row is built in templine and only appended to ParaStr at the start of the next
        ' pass. The final append after the loop is therefore what outputs the last row. Lines that
        ' are empty or whitespace only are never appended.
        templine = "" : ParaStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Len(Trim(templine)) > 0 Then
                    ParaStr = ParaStr & "{SET_LEFT,*}{TEXT," & templine & ",80,L}" & vbNewLine
                End If
                templine = ""

                'component name
                If PoNO = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then 'para1
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If
                ElseIf PoNO = 2 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then 'para1
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then 'para2
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If
                ElseIf PoNO = 3 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then 'para1
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then 'para2
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then 'para3
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If
                ElseIf PoNO = 4 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then 'para1
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then 'para2
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then 'para3
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then 'para4
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If
                ElseIf PoNO = 5 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then 'para1
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then 'para2
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then 'para3
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then 'para4
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value) & " , "
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = False Then 'para5
                        templine = templine & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If
                End If
                'main qty
                If IsDBNull(DatabaseHandles.Recordset2.Fields("MainQty").Value) = False Then
                    If DatabaseHandles.Recordset2.Fields("MainQty").Value <> 0 Then
                        ' For voucher types 9, 12, 26 and 11 the stored quantity is negated before
                        ' formatting. A stored -5 on type 9 reaches FormatAmount as 5, and every
                        ' other type passes the value unchanged.
                        If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                            templine = templine & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1), 2) & " " & DatabaseHandles.Recordset2.Fields("mu").Value
                        Else
                            templine = templine & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("MainQty").Value), 2) & " " & DatabaseHandles.Recordset2.Fields("mu").Value
                        End If
                    End If
                End If
                ' With ShowSize on, a null AltQty is printed as a formatted 0 with the alternate
                ' unit, while a stored 0 adds nothing at all. The same sign rule by voucher type
                ' applies.
                If ShowSize = True Then
                    'alternate qty
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("AltQty").Value) = False Then
                        If DatabaseHandles.Recordset2.Fields("AltQty").Value <> 0 Then
                            If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                                templine = templine & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1), 2) & " " & DatabaseHandles.Recordset2.Fields("au").Value
                            Else
                                templine = templine & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("AltQty").Value), 2) & " " & DatabaseHandles.Recordset2.Fields("au").Value
                            End If
                        End If
                    Else
                        templine = templine & " , " & NumberToWords.FormatAmount(0, 2) & " " & DatabaseHandles.Recordset2.Fields("au").Value
                    End If
                End If
                ' With ShowColor on, SubQty follows the same rules as AltQty: null prints a
                ' formatted 0 with the secondary unit, zero is omitted, and the sign is flipped
                ' for types 9, 12, 26 and 11.
                If ShowColor = True Then
                    'secondary qty
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("SubQty").Value) = False Then
                        If DatabaseHandles.Recordset2.Fields("SubQty").Value <> 0 Then
                            If DatabaseHandles.Recordset2.Fields("vchtype").Value = 9 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 12 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 26 Or DatabaseHandles.Recordset2.Fields("vchtype").Value = 11 Then
                                templine = templine & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1), 2) & " " & DatabaseHandles.Recordset2.Fields("su").Value
                            Else
                                templine = templine & " , " & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields("SubQty").Value), 2) & " " & DatabaseHandles.Recordset2.Fields("su").Value
                            End If
                        End If
                    Else
                        templine = templine & " , " & NumberToWords.FormatAmount(0, 2) & " " & DatabaseHandles.Recordset2.Fields("su").Value
                    End If
                End If
                ' Moves to the next row, so the following pass first appends the line just built
                ' and then starts a new one.
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Appends the last row's line, which the loop leaves pending. Without this, the output
        ' would always lack its final row.
        If Len(Trim(templine)) > 0 Then
            ParaStr = ParaStr & "{SET_LEFT,*}{TEXT," & templine & ",80,L}" & vbNewLine
        End If
        ' Each appended line ends with vbNewLine, so the returned text has one trailing newline
        ' per printed row.
        Return ParaStr
    End Function

End Class
