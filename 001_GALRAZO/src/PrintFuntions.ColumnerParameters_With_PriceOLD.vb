' Builds a printable table of one voucher line's item parameters, with quantity, price and amount,
' written in the printer's brace-tag markup. It looks up the column layout for the item's group
' and finds which parameter is spread across columns. It then groups the stored parameter rows by
' the other parameters, so each group becomes one table row. The header comes from the layout, and
' each group row walks that same layout again to fill its cells. The shared
' DatabaseHandles.CacheRecordset holds the layout throughout and is still open when the function
' returns.
Partial Public Class PrintFuntions
    Function ColumnerParameters_With_PriceOLD(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ToTalAmount As Double
        Dim ToTalQty As Double
        Dim P1 As String
        ' The function returns an empty string when the item's group has no named columns between
        ' SrNo 4 and 84.
        ColumnerParameters_With_PriceOLD = ""
        P1 = ""
        Dim Itm As String
        Dim RsTemp As ADODB.Recordset = New ADODB.Recordset
        Dim Rs1 As ADODB.Recordset = New ADODB.Recordset
        Dim StrSql As String
        ' This holds the quantity column's print width (Width / 10), which is reused for the Price
        ' and Amount columns; it stays 0 if no column has SrNo 84.
        Dim TMPNAME As Double

        TMPNAME = 0
        ToTalQty = 0
        ToTalAmount = 0

        ' Ordering by Code descending means a config row for one of the item's parent groups wins
        ' over the default row with Code -1, as long as the group code is above -1. The query
        ' expects at least one row, and the -1 default row supplies it when no group-specific one
        ' exists.
        StrSql = "  Select  Top 1   Code From  ParamColumnConfig as Tb2   Where    GridNo=-1 and SrNo=-1 and    (Tb2.Code=-1  or" & _
                 "      Tb2.Code In (      Select ParentGrp From Master1   Where   Code In (  Select Mastercode1  From Tran2 Where  TranType=1 and  vchcode=" & TMPVCHCODE & "  and SrNo=" & TMPSRNO & "  ) ) )  Order By Tb2.Code Desc"
        Try
        RsTemp.Open(StrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Code is read into the next query before RsTemp is closed and reopened, because closing
        ' it drops the current row.
        StrSql = "Select * From  ParameterConfig  Where ItemGrpCode=" & RsTemp.Fields("Code").Value
        If RsTemp.State = 1 Then RsTemp.Close()
        RsTemp.Open(StrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


        ' CnfgParam is the Name of the group's GridNo -1, SrNo -1 row, repeated on every column
        ' row. It names the parameter whose values become columns.
        StrSql = "Select    *,(Select  Tb1.Name From   ParamColumnConfig   as Tb1  Where  Tb1.Code=ParamColumnConfig.Code and  Tb1.GridNo=-1 and  Tb1.SrNo=-1) as CnfgParam " & _
                 "  From  ParamColumnConfig    Where  GridNo=2  and SrNo>=4 and SrNo<=84 and Code=" & RsTemp.Fields("ItemGrpCode").Value & " and len(LTrim(Name))>0  Order By GridNo,SrNo "
        ' State 1 means the shared recordset is open. It is closed before reuse because Open fails
        ' on an already-open recordset.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(StrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Itm = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The parameter whose name matches CnfgParam is the one spread across columns. It is
            ' left out of the GROUP BY, so each Rs1 row is one combination of the other four
            ' parameters. P1 records which one it is, and if several match, the last one wins.
            ' When none matches, P1 stays 0 and all five parameters are grouped and shown.
            P1 = 0
            StrSql = "Select    Para1,Para2,Para3,Para4,Para5,Sum(MainQty) as MQ , sum(v4) as price , sum(v3) as amt   " & _
                     " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " " & _
                     "Group By Para1,Para2,Para3,Para4,Para5  Order By Para1,Para2,Para3,Para4,Para5 "
            ' The five checks run in order, so if two of P1 to P5 match CnfgParam, the later one
            ' sets both P1 and the query.
            If RsTemp.Fields("P1").Value = DatabaseHandles.CacheRecordset.Fields("CnfgParam").Value Then
                P1 = 1
                StrSql = "Select    Para2,Para3,Para4,Para5,Sum(MainQty) as MQ , sum(v4) as price , sum(v3) as amt   " & _
                         "From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " " & _
                         "Group By Para2,Para3,Para4,Para5  Order By Para2,Para3,Para4,Para5 "
            End If
            If RsTemp.Fields("P2").Value = DatabaseHandles.CacheRecordset.Fields("CnfgParam").Value Then
                P1 = 2
                StrSql = "Select    Para1,Para3,Para4,Para5,Sum(MainQty) as MQ , sum(v4) as price , sum(v3) as amt   " & _
                         " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " " & _
                         "Group By Para1,Para3,Para4,Para5  Order By Para1,Para3,Para4,Para5 "
            End If
            If RsTemp.Fields("P3").Value = DatabaseHandles.CacheRecordset.Fields("CnfgParam").Value Then
                P1 = 3
                StrSql = "Select    Para1,Para2,Para4,Para5,Sum(MainQty) as MQ , sum(v4) as price , sum(v3) as amt   " & _
                         " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " " & _
                         "Group By Para1,Para2,Para4,Para5  Order By Para1,Para2,Para4,Para5 "
            End If
            If RsTemp.Fields("P4").Value = DatabaseHandles.CacheRecordset.Fields("CnfgParam").Value Then
                P1 = 4
                StrSql = "Select    Para1,Para2,Para3,Para5,Sum(MainQty) as MQ , sum(v4) as price , sum(v3) as amt   " & _
                         " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " " & _
                         "Group By Para1,Para2,Para3,Para5  Order By Para1,Para2,Para3,Para5 "
            End If
            If RsTemp.Fields("P5").Value = DatabaseHandles.CacheRecordset.Fields("CnfgParam").Value Then
                P1 = 5
                StrSql = "Select    Para1,Para2,Para3,Para4,Sum(MainQty) as MQ , sum(v4) as price , sum(v3) as amt   " & _
                         " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " " & _
                         "Group By Para1,Para2,Para3,Para4  Order By Para1,Para2,Para3,Para4 "
            End If
            ' Each Rs1 row holds the summed MainQty (MQ), v4 (price) and v3 (amt) for one
            ' parameter combination, sorted by the grouped parameters.
            Rs1.Open(StrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


            Itm = "{BLANK_SPACE,4}{START_H_LINE}{BOLD_OFF}"
            While Not DatabaseHandles.CacheRecordset.EOF
                ' SrNo 4, 20, 36, 52 and 68 are the slots for parameters 1 to 5. A slot is printed
                ' only if the group defines at least that many parameters and the slot is not the
                ' spread parameter.
                If DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 4 Then
                    If RsTemp.Fields("NumberOfParameter").Value >= 1 And Not (P1 = 1) Then
                        ' Width is stored in tenths. For example, a stored Width of 150 prints as
                        ' a column 15 wide.
                        Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & RsTemp.Fields("P1").Value & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                    End If
                ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 20 Then
                    If RsTemp.Fields("NumberOfParameter").Value >= 2 And Not (P1 = 2) Then
                        Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & RsTemp.Fields("P2").Value & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                    End If
                ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 36 Then
                    If RsTemp.Fields("NumberOfParameter").Value >= 3 And Not (P1 = 3) Then
                        Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & RsTemp.Fields("P3").Value & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                    End If
                ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 52 Then
                    If RsTemp.Fields("NumberOfParameter").Value >= 4 And Not (P1 = 4) Then
                        Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & RsTemp.Fields("P4").Value & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                    End If
                ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 68 Then
                    If RsTemp.Fields("NumberOfParameter").Value >= 5 And Not (P1 = 5) Then
                        Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & RsTemp.Fields("P5").Value & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                    End If
                ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 84 Then
                    ' SrNo 84 is the quantity column, and its width is kept in TMPNAME for the two
                    ' trailing columns.
                    Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & DatabaseHandles.CacheRecordset.Fields("Name").Value & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                    TMPNAME = DatabaseHandles.CacheRecordset.Fields("Width").Value / 10
                Else
                    ' Any other SrNo in range is a spread-parameter column, and its header is the
                    ' column's Name.
                    Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & DatabaseHandles.CacheRecordset.Fields("Name").Value & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            End While
            ' Price and Amount are not layout rows, so they are appended after the loop, using the
            ' quantity column's width.
            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT,Price," & TMPNAME & ",C}"
            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT,Amount," & TMPNAME & ",C}"
            ' The header line ends with the markup closing the bold and horizontal-line run, then
            ' a CRLF; each data line below ends with its own CRLF.
            Itm = Itm & "{BOLD_OFF}{END_H_LINE}{VERTICAL_LINE_FULL}" & vbCrLf
            While Not Rs1.EOF
                Itm = Itm & "{BLANK_SPACE,4}"
                ' The layout recordset is rewound for every Rs1 row, so each data line has the
                ' same columns, in the same order, as the header.
                DatabaseHandles.CacheRecordset.MoveFirst()
                While Not DatabaseHandles.CacheRecordset.EOF
                    If DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 4 Then
                        If RsTemp.Fields("NumberOfParameter").Value >= 1 And Not (P1 = 1) Then
                            ' Stored parameter codes are turned into display names before
                            ' printing.
                            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(Rs1.Fields("Para1").Value) & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                        End If
                    ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 20 Then
                        If RsTemp.Fields("NumberOfParameter").Value >= 2 And Not (P1 = 2) Then
                            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(Rs1.Fields("Para2").Value) & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                        End If
                    ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 36 Then
                        If RsTemp.Fields("NumberOfParameter").Value >= 3 And Not (P1 = 3) Then
                            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(Rs1.Fields("Para3").Value) & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                        End If
                    ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 52 Then
                        If RsTemp.Fields("NumberOfParameter").Value >= 4 And Not (P1 = 4) Then
                            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(Rs1.Fields("Para4").Value) & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                        End If
                    ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 68 Then
                        If RsTemp.Fields("NumberOfParameter").Value >= 5 And Not (P1 = 5) Then
                            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(Rs1.Fields("Para5").Value) & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                        End If
                    ElseIf DatabaseHandles.CacheRecordset.Fields("SrNo").Value = 84 Then
                        ' Negative quantities print as positive. For example, an MQ of -12 prints
                        ' as 12, and the same is done for price and amt below.
                        If Rs1.Fields("MQ").Value < 0 Then
                            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & Rs1.Fields("MQ").Value * -1 & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                        Else
                            Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & Rs1.Fields("MQ").Value & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"
                        End If

                        If Rs1.Fields("price").Value < 0 Then
                            ' Despite its name, ToTalQty holds the absolute price sum for the
                            ' current group. These two values are only refreshed when the SrNo 84
                            ' column is reached.
                            ToTalQty = Rs1.Fields("price").Value * -1
                        Else
                            ToTalQty = Rs1.Fields("price").Value
                        End If
                        If Rs1.Fields("amt").Value < 0 Then
                            ToTalAmount = Rs1.Fields("amt").Value * -1
                        Else
                            ToTalAmount = Rs1.Fields("amt").Value
                        End If
                    Else
                        ' Each spread-parameter cell gets its value from SumItemParamQty. It is
                        ' passed the voucher, the line, which parameter is spread, the group code,
                        ' the column's Name and the current Rs1 row.
                        Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & SumItemParamQty(TMPVCHCODE, TMPSRNO, P1, RsTemp.Fields("ItemGrpCode").Value, DatabaseHandles.CacheRecordset.Fields("Name").Value, Rs1) & "," & DatabaseHandles.CacheRecordset.Fields("Width").Value / 10 & ",C}"

                    End If
                    DatabaseHandles.CacheRecordset.MoveNext()
                End While
                ' The price and amount captured in the SrNo 84 branch go into the last two cells,
                ' at the same width as the quantity column.
                Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & ToTalQty & "," & TMPNAME & ",C}"
                Itm = Itm & "{VERTICAL_LINE_FULL}{TEXT," & ToTalAmount & "," & TMPNAME & ",C}"
                Itm = Itm & "{VERTICAL_LINE_FULL}" & vbCrLf
                Rs1.MoveNext()
            End While
        End If
        ' The result is assigned only on success. If any query or field read throws, the exception
        ' propagates after Finally runs.
        ColumnerParameters_With_PriceOLD = Itm
        Finally
            ' Only the two local recordsets are closed here; the shared CacheRecordset stays open
            ' with the layout rows.
            If Rs1.State = 1 Then Rs1.Close()
            If RsTemp.State = 1 Then RsTemp.Close()
        End Try
    End Function

End Class
