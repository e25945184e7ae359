' Builds printable text that lists the parameter details for one voucher line item, with one
' print-layout line for each matching row of itemparameterdetails. It first reads two
' configuration rows and the item's parent group. From these it decides how many parameter columns
' to show and whether the LotNo, AltQty and SubQty values are included. It then walks the detail
' rows and joins the LotNo, the parameter names from MasterParameterCode2Name and the formatted
' quantities with " , ". Every query reuses the shared DatabaseHandles.Recordset2 on Connection2,
' so each open is preceded by a close, and the recordset is left open on the last query.
Option Strict Off
Option Explicit On

#Region "Imports"

Imports System.Drawing.Printing
Imports System.Drawing.Font
Imports ADODB
Imports System.Data.SqlClient

#End Region
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns one "{SET_LEFT,*}{TEXT,...,80,L}" line plus a newline for each detail row whose
    ''' built text is not blank. It returns an empty string when the voucher and item serial number
    ''' match no rows.
    ''' </summary>
    Public Function Param_Continuous_With_LotNo(TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim MainItemSrno As Long, printAuxPara As Boolean, printChemicalPara As Boolean, LotWisePara As Boolean
        Dim ParaDetails As String, Param1str As String, QryStr As String
        Dim RsTmp As ADODB.Recordset
        Dim NoOfPara As Integer, BExists As Boolean, pQty As Double

        ParaDetails = ""
        ' This configuration row supplies the default parameter count from V25 and two flags: b57
        ' gates AltQty and b58 gates SubQty. If the row is absent, NoOfPara stays 0 and both flags
        ' stay False.
        Dim QryStr1 As String = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        RsTmp = New ADODB.Recordset
        ' Recordset2 is shared, and opening an ADODB recordset that is already open raises an
        ' error, so it is closed first whenever it is still open.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QryStr1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first returned row is read.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            NoOfPara = DatabaseHandles.Recordset2("V25").Value
            printAuxPara = DatabaseHandles.Recordset2("b57").Value
            printChemicalPara = DatabaseHandles.Recordset2("b58").Value
        End If
        ' Of the columns selected here, only B72 is used. It decides whether each line starts with
        ' the LotNo value.
        QryStr1 = "Select B61,B62,B63,b69,B72 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QryStr1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            LotWisePara = DatabaseHandles.Recordset2("B72").Value
        End If

        ' Finds the parent groups of the items recorded for this voucher line. For each group, pno
        ' is NumberOfParameter taken from the first ParameterConfig row of that group. The two IDs
        ' are concatenated straight into the SQL text.
        QryStr1 = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QryStr1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' When the first returned group has V11 equal to 1, its pno replaces the count taken
            ' from the configuration row.
            If DatabaseHandles.Recordset2("V11").Value = 1 Then
                NoOfPara = DatabaseHandles.Recordset2("pno").Value
            End If
        End If

        ' Of the columns selected here, only LotNo, Para1 to Para5, MainQty, AltQty, SubQty and
        ' vchtype are read below.
        QryStr = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        QryStr = QryStr & "AltQty,SubQty,V4,V3,TrackingID,vchtype from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " "
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QryStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Param1str = ""
        ParaDetails = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False
                ' The text built for the previous row is written out at the start of the next
                ' iteration, so the final row's text must be written after the loop.
                If Len(Trim(Param1str)) > 0 Then
                    ParaDetails = ParaDetails & ("{SET_LEFT,*}{TEXT," & Param1str & ",80,L}" & vbNewLine)
                End If
                Param1str = ""
                ' The LotNo value is added only when B72 allows it, and it carries its own
                ' trailing separator.
                If IsDBNull(DatabaseHandles.Recordset2("LotNo").Value) = False And LotWisePara Then
                    Param1str = Param1str & DatabaseHandles.Recordset2("LotNo").Value & " , "
                End If
                ' NoOfPara picks how many Para columns are printed, and any value outside 1 to 5
                ' prints none. Every column except the last one in the chosen range appends " , "
                ' after its name. For example, with NoOfPara = 3, Para1 = A, Para2 NULL and Para3
                ' = C, the text becomes "A , C".
                If NoOfPara = 1 Then
                    If IsDBNull(DatabaseHandles.Recordset2("Para1").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para1").Value))
                    End If
                ElseIf NoOfPara = 2 Then
                    If IsDBNull(DatabaseHandles.Recordset2("Para1").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para1").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para2").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para2").Value))
                    End If
                ElseIf NoOfPara = 3 Then
                    If IsDBNull(DatabaseHandles.Recordset2("Para1").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para1").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para2").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para2").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para3").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para3").Value))
                    End If
                ElseIf NoOfPara = 4 Then
                    If IsDBNull(DatabaseHandles.Recordset2("Para1").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para1").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para2").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para2").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para3").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para3").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para4").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para4").Value))
                    End If
                ElseIf NoOfPara = 5 Then
                    If IsDBNull(DatabaseHandles.Recordset2("Para1").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para1").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para2").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para2").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para3").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para3").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para4").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para4").Value) & " , ")
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2("Para5").Value) = False Then
                        Param1str = Param1str & (MasterParameterCode2Name(DatabaseHandles.Recordset2("Para5").Value))
                    End If
                End If
                ' A NULL or zero MainQty is left out. For vchtype 9, 11, 12 or 26 the sign is
                ' flipped before formatting with 2 as the second argument, so a stored -5 reaches
                ' the formatter as 5.
                If IsDBNull(DatabaseHandles.Recordset2("MainQty").Value) = False Then
                    If DatabaseHandles.Recordset2("MainQty").Value <> 0 Then
                        If (DatabaseHandles.Recordset2("vchtype").Value = 9 Or DatabaseHandles.Recordset2("vchtype").Value = 12 Or DatabaseHandles.Recordset2("vchtype").Value = 26 Or DatabaseHandles.Recordset2("vchtype").Value = 11) Then
                            Param1str = Param1str & " , " & NumberToWords.FormatNumber((DatabaseHandles.Recordset2("MainQty").Value * -1), 2)
                        Else
                            Param1str = Param1str & " , " & NumberToWords.FormatNumber((DatabaseHandles.Recordset2("MainQty").Value), 2)
                        End If

                    End If
                End If
                ' AltQty follows the same NULL, zero and sign rules, but it is printed only when
                ' the b57 flag is set.
                If IsDBNull(DatabaseHandles.Recordset2("AltQty").Value) = False And printAuxPara Then
                    If DatabaseHandles.Recordset2("AltQty").Value <> 0 Then
                        If (DatabaseHandles.Recordset2("vchtype").Value = 9 Or DatabaseHandles.Recordset2("vchtype").Value = 12 Or DatabaseHandles.Recordset2("vchtype").Value = 26 Or DatabaseHandles.Recordset2("vchtype").Value = 11) Then
                            Param1str = Param1str & " , " & NumberToWords.FormatNumber((DatabaseHandles.Recordset2("AltQty").Value * -1), 2)
                        Else
                            Param1str = Param1str & " , " & NumberToWords.FormatNumber((DatabaseHandles.Recordset2("AltQty").Value), 2)
                        End If
                    End If
                End If
                ' SubQty follows the same NULL, zero and sign rules, but it is printed only when
                ' the b58 flag is set.
                If IsDBNull(DatabaseHandles.Recordset2("SubQty").Value) = False And printChemicalPara Then
                    If DatabaseHandles.Recordset2("SubQty").Value <> 0 Then
                        If (DatabaseHandles.Recordset2("vchtype").Value = 9 Or DatabaseHandles.Recordset2("vchtype").Value = 12 Or DatabaseHandles.Recordset2("vchtype").Value = 26 Or DatabaseHandles.Recordset2("vchtype").Value = 11) Then
                            Param1str = Param1str & " , " & NumberToWords.FormatNumber((DatabaseHandles.Recordset2("SubQty").Value * -1), 2)
                        Else
                            Param1str = Param1str & " , " & NumberToWords.FormatNumber((DatabaseHandles.Recordset2("SubQty").Value), 2)
                        End If
                    End If
                End If
                ' Moving forward here is what ends the loop at EOF, because every step above reads
                ' the current row.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Writes out the text of the last row, which the check at the top of the loop never
        ' reaches.
        If Len(Trim(Param1str)) > 0 Then
            ParaDetails = ParaDetails & ("{SET_LEFT,*}{TEXT," & Param1str & ",80,L}" & vbNewLine)
        End If
        ' The accumulated lines are returned, with each line ending in a newline.
        Param_Continuous_With_LotNo = ParaDetails
    End Function

End Class
