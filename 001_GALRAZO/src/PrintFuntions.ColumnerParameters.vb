' Builds a block of print-layout text that shows one voucher line's parameter breakdown as a
' table: a header row of column captions, then one row per distinct combination of parameter
' values with its summed quantity. It first resolves which item group's parameter layout applies,
' then loads that group's attribute captions from ParameterConfig and its column list from
' ParamColumnConfig into the shared Recordset2. A grouped query over ItemParameterDetails supplies
' the data rows. Recordset2 is walked once for the header and again, from the first row, for every
' data row, so both passes emit the same columns in the same SrNo order.
Imports ADODB
Imports System.Data.OleDb
Partial Public Class PrintFuntions
    ''' <summary>
    ''' TMPVCHCODE and TMPSRNO identify the voucher and the item line within it. The result is a
    ''' markup string of {VERTICAL_LINE_FULL}, {TEXT,caption,width,C} and line tokens, with rows
    ''' ending in vbCrLf. It is the empty string when the column query gives no rows.
    ''' </summary>
    Function ColumnerParameters(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Grows token by token through both loops and is returned at the end.
        Dim ParametersPerRow As String = ""
        ' Holds the slot number (1 to 12) of the attribute that is spread across columns, or 0
        ' when none is. The slot tests in both loops compare against it, and it is also passed to
        ' SumItemParamQty.
        Dim NumberOfParameter As String = ""
        Dim strSql As String
        ' Reused twice. It first holds the single resolved group Code, then the ParameterConfig
        ' row with the P1..P12 captions, NumberOfParameter and ItemGrpCode that the rest of the
        ' method reads.
        Dim rsParameterConfig As New ADODB.Recordset
        ' Holds the grouped parameter combinations. Each of its rows becomes one printed data row.
        Dim rsParameterValues As New ADODB.Recordset
        Dim CnfgParamCode As String

        ' Looks for a column-layout header row (GridNo=-1, SrNo=-1) whose Code is -1 or the
        ' ParentGrp of a master referenced by this voucher line in Tran2. Because of Order By Code
        ' Desc with Top 1, the highest matching Code wins. So -1 is used only when no larger group
        ' code matches.
        strSql = "  Select  Top 1   Code From  ParamColumnConfig as Tb2   Where    GridNo=-1 and SrNo=-1 and    (Tb2.Code=-1  or      Tb2.Code In (      Select ParentGrp From Master1   Where   Code In (  Select Mastercode1  From Tran2 Where  TranType=" & 1 & " and  vchcode=" & TMPVCHCODE & "  and SrNo=" & TMPSRNO & "  ) ) )  Order By Tb2.Code Desc"

        rsParameterConfig.Open(strSql, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' The Code value is read into the next SQL text before the recordset is closed and
        ' reopened, because closing it makes its fields unreadable.
        strSql = "Select * From  ParameterConfig  Where ItemGrpCode=" & rsParameterConfig.Fields("Code").Value
        If rsParameterConfig.State = ObjectStateEnum.adStateOpen Then rsParameterConfig.Close()
        rsParameterConfig.Open(strSql, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' Loads the columns of grid 2 for the resolved group, SrNo 4 to 196, skipping blank names.
        ' Order By SrNo sets the left-to-right print order. The CnfgParam subquery adds the
        ' group's header Name to every row, so any row can be used for the columnar test that
        ' follows.
        strSql = "Select    *,(Select  Tb1.Name From   ParamColumnConfig   as Tb1  Where  Tb1.Code=ParamColumnConfig.Code and  Tb1.GridNo=-1 and  Tb1.SrNo=-1) as CnfgParam   From  ParamColumnConfig    Where  GridNo=2  and SrNo>=4 and SrNo<=196 and Code=" & rsParameterConfig.Fields("ItemGrpCode").Value & " and len(LTrim(Name))>0  Order By GridNo,SrNo "

        ' Recordset2 is shared with other code, so it may still be open from an earlier use and
        ' must be closed before reopening. It is left open when the method returns.
        If Recordset2.State = ObjectStateEnum.adStateOpen Then Recordset2.Close()
        Recordset2.Open(strSql, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        CnfgParamCode = ""
        ' When RecordCount is not positive, nothing is built and the empty string is returned.
        If Recordset2.RecordCount > 0 Then
            ' Finds which of P1 to P12 is the columnar attribute, the one whose name equals the
            ' header Name in CnfgParam. That attribute is spread across columns, so it is dropped
            ' from the grouping and from the slot columns. Each test runs, so a later match
            ' overrides an earlier one. When no name matches, NumberOfParameter stays 0 and every
            ' attribute is grouped and shown.
            NumberOfParameter = 0
            ' This is the default grouping, used when no attribute is columnar: one row per
            ' distinct Para1..Para12 combination, with MainQty summed as MQ. Each matching test
            ' below swaps in a query that leaves out only that slot's ParaN. Values that differ
            ' only in the columnar attribute therefore fall into one row.
            strSql = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            ' Only the current (first) Recordset2 row is read here. This is enough because
            ' CnfgParam depends only on Code, which is the same on every row.
            If rsParameterConfig.Fields("P1").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 1
                strSql = "Select    Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12  Order By Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P2").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 2
                strSql = "Select    Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12  Order By Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P3").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 3
                strSql = "Select    Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12  Order By Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P4").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 4
                strSql = "Select    Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12  Order By Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P5").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 5
                strSql = "Select    Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12  Order By Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P6").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 6
                strSql = "Select    Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12  Order By Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P7").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 7
                strSql = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P8").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 8
                strSql = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P9").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 9
                strSql = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P10").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 10
                strSql = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12 "
            End If
            If rsParameterConfig.Fields("P11").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 11
                strSql = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12 "
            End If
            If rsParameterConfig.Fields("P12").Value = Recordset2.Fields("CnfgParam").Value Then
                NumberOfParameter = 12
                strSql = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11 "
            End If

            ' The query that is opened lacks the ParaN column of the columnar slot. The loops
            ' below must never read that field. They are kept from doing so by the
            ' NumberOfParameter <> N guard on every slot.
            rsParameterValues.Open(strSql, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            ' The header row starts with a 4-unit indent and the opening horizontal rule.
            ParametersPerRow = "{BLANK_SPACE,4}{START_H_LINE}{BOLD_OFF}"
            ' Header pass. SrNo 4, 20, 36 … 180 are the fixed slots for P1..P12, spaced 16 apart,
            ' so slot N sits at SrNo 4 + 16·(N−1). For example, SrNo 52 gives (52−4)/16+1 = 4,
            ' which is P4. SrNo 196 is the quantity column. Every other SrNo is a column of the
            ' spread attribute and prints its own Name.
            While Not Recordset2.EOF
                If Recordset2.Fields("SrNo").Value = 4 Then
                    ' A slot prints only when the group defines at least N attributes
                    ' (ParameterConfig.NumberOfParameter ≥ N) and it is not the columnar slot. The
                    ' data pass repeats exactly this test so that cells line up under their
                    ' captions. Column width is the stored Width divided by 16; for example, Width
                    ' 320 gives 20.
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 1 And NumberOfParameter <> 1 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P1").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 20 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 2 And NumberOfParameter <> 2 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P2").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 36 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 3 And NumberOfParameter <> 3 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P3").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 52 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 4 And NumberOfParameter <> 4 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P4").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If

                ElseIf Recordset2.Fields("SrNo").Value = 68 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 5 And NumberOfParameter <> 5 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P5").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 84 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 6 And NumberOfParameter <> 6 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P6").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 100 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 7 And NumberOfParameter <> 7 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P7").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 116 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 8 And NumberOfParameter <> 8 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P8").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 132 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 9 And NumberOfParameter <> 9 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P9").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 148 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 10 And NumberOfParameter <> 10 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P10").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 164 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 11 And NumberOfParameter <> 11 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P11").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 180 Then
                    If rsParameterConfig.Fields("NumberOfParameter").Value >= 12 And NumberOfParameter <> 12 Then
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & rsParameterConfig.Fields("P12").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                ElseIf Recordset2.Fields("SrNo").Value = 196 Then
                    ' The quantity caption is fixed as "Qty". Its width is passed through
                    ' FormatNumber with 0 decimals, so it is printed as a whole number, while the
                    ' other columns pass the raw quotient, which can be fractional.
                    ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & "Qty" & "," & FormatNumber(Recordset2.Fields("Width").Value / 16, 0) & ",C}"
                Else
                    ' These are the spread-attribute columns, which sit at SrNo values outside the
                    ' fixed slots. Their caption is the column Name.
                    ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & Recordset2.Fields("Name").Value & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                End If
                Recordset2.MoveNext()
            End While
            ' Closes the header: bold off, end of the horizontal rule, a final vertical line, then
            ' a line break.
            ParametersPerRow = ParametersPerRow & "{BOLD_OFF}{END_H_LINE}{VERTICAL_LINE_FULL}" & vbCrLf
            ' Data pass. Each grouped combination produces one printed row, indented like the
            ' header.
            While Not rsParameterValues.EOF
                ParametersPerRow = ParametersPerRow & "{BLANK_SPACE,4}"
                ' The column list is rewound for every data row. This is why Recordset2 is walked
                ' fully once per grouped row and must support MoveFirst.
                Recordset2.MoveFirst()
                While Not Recordset2.EOF
                    If Recordset2.Fields("SrNo").Value = 4 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 1 And NumberOfParameter <> 1 Then
                            ' The stored ParaN value is passed through MasterParameterCode2Name
                            ' before printing. This read is safe only because the guard above
                            ' keeps the columnar slot's ParaN, which is absent from the grouped
                            ' query, from being read.
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para1").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 20 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 2 And NumberOfParameter <> 2 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para2").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 36 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 3 And NumberOfParameter <> 3 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para3").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 52 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 4 And NumberOfParameter <> 4 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para4").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 68 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 5 And NumberOfParameter <> 5 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para5").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 84 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 6 And NumberOfParameter <> 6 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para6").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 100 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 7 And NumberOfParameter <> 7 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para7").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 116 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 8 And NumberOfParameter <> 8 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para8").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 132 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 9 And NumberOfParameter <> 9 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para9").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 148 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 10 And NumberOfParameter <> 10 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para10").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 164 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 11 And NumberOfParameter <> 11 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para11").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 180 Then
                        If rsParameterConfig.Fields("NumberOfParameter").Value >= 12 And NumberOfParameter <> 12 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(rsParameterValues.Fields("Para12").Value) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                        End If
                    ElseIf Recordset2.Fields("SrNo").Value = 196 Then
                        ' A negative summed MQ is multiplied by −1, so the magnitude is printed:
                        ' an MQ of −12.5 appears as 12.5. Both branches format through Chk4Dec
                        ' with the inventory quantity-decimal setting and use the same
                        ' whole-number width as the Qty caption.
                        If rsParameterValues.Fields("MQ").Value < 0 Then
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & Chk4Dec((rsParameterValues.Fields("MQ").Value * -1), AppGlobals.InventorySettings.QtyDecimal) & "," & FormatNumber(Recordset2.Fields("Width").Value / 16, 0) & ",C}"
                        Else
                            ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & Chk4Dec(rsParameterValues.Fields("MQ").Value, AppGlobals.InventorySettings.QtyDecimal) & "," & FormatNumber(Recordset2.Fields("Width").Value / 16, 0) & ",C}"
                        End If
                    Else
                        ' Each spread-attribute cell gets its text from SumItemParamQty. It passes
                        ' the voucher and line, the columnar slot number, the group code, this
                        ' column's Name and the grouped recordset positioned on the current row.
                        ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}{TEXT," & SumItemParamQty(TMPVCHCODE, TMPSRNO, NumberOfParameter, rsParameterConfig.Fields("ItemGrpCode").Value, Recordset2.Fields("Name").Value, rsParameterValues) & "," & Recordset2.Fields("Width").Value / 16 & ",C}"
                    End If
                    Recordset2.MoveNext()
                End While
                ' Closes the data row with a trailing vertical line and a line break, then moves
                ' to the next combination.
                ParametersPerRow = ParametersPerRow & "{VERTICAL_LINE_FULL}" & vbCrLf
                rsParameterValues.MoveNext()
            End While
        End If
        ' Only the two local recordsets are closed here. The shared Recordset2 stays open for its
        ' other users.
        If rsParameterValues.State = ObjectStateEnum.adStateOpen Then rsParameterValues.Close()
        If rsParameterConfig.State = ObjectStateEnum.adStateOpen Then rsParameterConfig.Close()
        ' The result is the header and all data rows joined in one string, or "" when the column
        ' query returned nothing.
        ColumnerParameters = ParametersPerRow
    End Function

End Class
