' Builds a tagged text table for one voucher item line: a header row of column titles, then one
' row per distinct combination of item parameter values, with quantity, list price, discount,
' price and amount columns. Three lookups run in a fixed order. The item's parent group picks a
' column configuration code, that code loads the parameter settings into CN, and the settings'
' ItemGrpCode loads the visible column layout into the shared DatabaseHandles.Recordset2. Detail
' rows come from ItemParameterDetails through CN1, grouped so that one configured parameter can be
' folded away. The header pass and the detail pass walk the same layout rows under the same
' conditions, so their columns line up, and both read CN while it stays on its first row.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' TMPVCHCODE and TMPSRNO are joined as plain numbers into every SQL text, so they must be the
    ''' voucher code and item serial number of an existing Tran2 line. The result is either an empty
    ''' string or a header line plus one line per grouped detail row, each ending in vbNewLine.
    ''' </summary>
    Function ColumnerParameters_With_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Starting empty means that when the layout query returns no columns, the function returns
        ' "" with nothing else built.
        Dim RepString As String = ""
        ' ProgramNo is a String, but it only ever holds "0" to "12"; tests such as ProgramNo <> 1
        ' convert it back to a number before comparing, and it is passed on to SumItemParamQty in
        ' the same form.
        Dim ProgramNo As String = ""
        Dim rtest As String
        Dim CN As ADODB.Recordset
        Dim CN1 As ADODB.Recordset

        CN = New ADODB.Recordset
        CN1 = New ADODB.Recordset
        ' Top 1 with Order By Code Desc takes the largest candidate, either -1 or a ParentGrp of
        ' the line's master item that has its own GridNo -1 / SrNo -1 header row. So a group code
        ' above -1 with such a row is preferred, and -1 is used when none has one.
        rtest = "  Select  Top 1   Code From  ParamColumnConfig as Tb2   Where    GridNo=-1 and SrNo=-1 and    (Tb2.Code=-1  or      Tb2.Code In (      Select ParentGrp From Master1   Where   Code In (  Select Mastercode1  From Tran2 Where  TranType=1 and  vchcode=" & TMPVCHCODE & "  and SrNo=" & TMPSRNO & "  ) ) )  Order By Tb2.Code Desc"
        CN.Open(rtest, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' The Code value is read into the SQL text while CN is still open on the first query,
        ' before it is closed and reopened below; reversing these two steps would read a field
        ' from a closed recordset.
        rtest = "Select * From  ParameterConfig  Where ItemGrpCode=" & CN.Fields("Code").Value
        If CN.State = 1 Then CN.Close()
        CN.Open(rtest, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Selects the layout rows for the settings' ItemGrpCode: GridNo 2, SrNo 4 to 207,
        ' non-blank Name, ordered by SrNo, which gives the left-to-right column order. The
        ' subquery copies the Name of that code's GridNo -1 / SrNo -1 row onto every row as
        ' CnfgParam, so each row carries the same name of the parameter to fold.
        rtest = "Select    *,(Select  Tb1.Name From   ParamColumnConfig   as Tb1  Where  Tb1.Code=ParamColumnConfig.Code and  Tb1.GridNo=-1 and  Tb1.SrNo=-1) as CnfgParam   From  ParamColumnConfig    Where  GridNo=2  and SrNo>=4 and SrNo<=207 and Code=" & CN.Fields("ItemGrpCode").Value & " and len(LTrim(Name))>0  Order By GridNo,SrNo "
        ' Recordset2 belongs to DatabaseHandles and other callers may share it, so it is closed
        ' first if another caller left it open; Open on an open recordset would fail.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(rtest, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Holds the current layout row's SrNo for the Contains test on the columns that are always
        ' skipped.
        Dim TMPSRNO1 = 0
        Dim TmpParaHead As String = ""
        ' All output, including CN1, is built only inside this block; with no layout rows,
        ' RepString stays "".
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The parameter whose name equals CnfgParam is collapsed. Its ParaN is left out of the
            ' select and the grouping, so quantities are summed across its values. Its column is
            ' also skipped in the header and in the rows. The twelve checks run in order, and each
            ' one overwrites ProgramNo and rtest, so when several names match, the
            ' highest-numbered one wins. When no name matches, ProgramNo stays 0 and every
            ' parameter is grouped and shown.
            ProgramNo = 0
            ' Default query when no parameter is folded. MQ sums MainQty per group and Amt sums
            ' MainQty*V4, so detail rows with MainQty 3 and 2 at V4 10 give MQ 5 and Amt 50.
            ' Amount is in the Group By but not selected, so rows that differ only in Amount
            ' remain separate output lines.
            rtest = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            ' Recordset2 has not moved yet, so CnfgParam is read from its first row; the value is
            ' the same on every layout row because the subquery depends only on Code.
            If CN.Fields("P1").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 1
                rtest = "Select    Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If CN.Fields("P2").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 2
                rtest = "Select    Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If CN.Fields("P3").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 3
                rtest = "Select    Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If CN.Fields("P4").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 4
                rtest = "Select    Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If CN.Fields("P5").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 5
                rtest = "Select    Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If CN.Fields("P6").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 6
                rtest = "Select    Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If CN.Fields("P7").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 7
                rtest = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12 "
            End If
            If CN.Fields("P8").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 8
                rtest = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12 "
            End If
            If CN.Fields("P9").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 9
                rtest = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12 "
            End If
            If CN.Fields("P10").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 10
                rtest = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12 "
            End If
            If CN.Fields("P11").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 11
                rtest = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12 "
            End If
            If CN.Fields("P12").Value = DatabaseHandles.Recordset2.Fields("CnfgParam").Value Then
                ProgramNo = 12
                rtest = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11 "
            End If
            ' CN1 gets only the eleven or twelve ParaN columns of the chosen query, which is why
            ' every later read of ParaN is guarded by ProgramNo <> n.
            CN1.Open(rtest, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Opens the header line: four blank spaces, the start of a horizontal rule and bold
            ' turned off, before the column titles are appended.
            RepString = "{BLANK_SPACE,4}{START_H_LINE}{BOLD_OFF}"
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Copies the SrNo so the else branch below can test it against the fixed skip
                ' list.
                TMPSRNO1 = DatabaseHandles.Recordset2.Fields("SrNo").Value
                ' Parameter slots sit at SrNo 4 + 16*(n-1), so 4 is P1, 20 is P2 and so on up to
                ' 180 for P12. A slot shows only when NumberOfParameter is at least n and n is not
                ' the folded parameter. For example, NumberOfParameter 3 with ProgramNo "2" gives
                ' titles for P1 and P3 only, and the slots from 52 upward print nothing.
                If DatabaseHandles.Recordset2.Fields("SrNo").Value = 4 Then
                    If CN.Fields("NumberOfParameter").Value >= 1 And ProgramNo <> 1 Then
                        ' Parameter widths divide Width by 13 without rounding, so Width 390 gives
                        ' 30 but Width 400 puts the full quotient 30.769... into the tag.
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P1").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 20 Then
                    If CN.Fields("NumberOfParameter").Value >= 2 And ProgramNo <> 2 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P2").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 36 Then
                    If CN.Fields("NumberOfParameter").Value >= 3 And ProgramNo <> 3 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P3").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 52 Then
                    If CN.Fields("NumberOfParameter").Value >= 4 And ProgramNo <> 4 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P4").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 68 Then
                    If CN.Fields("NumberOfParameter").Value >= 5 And ProgramNo <> 5 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P5").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 84 Then
                    If CN.Fields("NumberOfParameter").Value >= 6 And ProgramNo <> 6 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P6").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 100 Then
                    If CN.Fields("NumberOfParameter").Value >= 7 And ProgramNo <> 7 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P7").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 116 Then
                    If CN.Fields("NumberOfParameter").Value >= 8 And ProgramNo <> 8 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P8").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 132 Then
                    If CN.Fields("NumberOfParameter").Value >= 9 And ProgramNo <> 9 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P9").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 148 Then
                    If CN.Fields("NumberOfParameter").Value >= 10 And ProgramNo <> 10 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P10").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 164 Then
                    If CN.Fields("NumberOfParameter").Value >= 11 And ProgramNo <> 11 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P11").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 180 Then
                    If CN.Fields("NumberOfParameter").Value >= 12 And ProgramNo <> 12 Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & CN.Fields("P12").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                    End If
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 196 Then
                    ' Fixed columns use Width/15 rounded to whole numbers by FormatNumber, so
                    ' Width 200 gives 13.33, written as "13". The titles are literal text, not the
                    ' layout Name.
                    RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & "Qty" & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 203 Then
                    RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & "L.Price" & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 204 Then
                    RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & "Discount" & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 206 Then
                    RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & "Price" & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 207 Then
                    RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & "Amt" & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                Else
                    ' SrNo 197 to 202 and 205 never produce a column, even with a Name. Every
                    ' other unmatched SrNo, such as one between two parameter slots, becomes a
                    ' column titled by its Name at an unrounded Width/15.
                    Dim arrayFields() As Integer = {197, 198, 199, 200, 201, 202, 205}
                    If Not arrayFields.Contains(TMPSRNO1) Then
                        RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & DatabaseHandles.Recordset2.Fields("Name").Value & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 15 & ",C}"
                    End If
                End If
                ' Moving to EOF here is why the detail pass has to rewind Recordset2 before each
                ' row.
                DatabaseHandles.Recordset2.MoveNext()

            Loop
            ' Closes the header with bold off, the end of the horizontal rule and a final vertical
            ' line, then starts a new line.
            RepString = RepString & "{BOLD_OFF}{END_H_LINE}{VERTICAL_LINE_FULL}" & vbNewLine
            ' Produces one printed line per grouped CN1 row, in the Order By of the chosen query.
            Do While Not CN1.EOF
                RepString = RepString & "{BLANK_SPACE,4}"
                ' Rewinds the layout because the header pass, or the previous detail row, left
                ' Recordset2 at EOF.
                DatabaseHandles.Recordset2.MoveFirst()
                Do While Not DatabaseHandles.Recordset2.EOF
                    TMPSRNO1 = DatabaseHandles.Recordset2.Fields("SrNo").Value
                    ' This branch chain must keep the same SrNo values and the same
                    ' NumberOfParameter and ProgramNo conditions as the header pass. A column
                    ' added or dropped in only one pass shifts every later cell under the wrong
                    ' title, and dropping the ProgramNo guard would read a ParaN field that CN1
                    ' does not have.
                    If DatabaseHandles.Recordset2.Fields("SrNo").Value = 4 Then
                        If CN.Fields("NumberOfParameter").Value >= 1 And ProgramNo <> 1 Then
                            ' The stored ParaN value is passed to MasterParameterCode2Name, and
                            ' the text it returns is what appears in the cell.
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para1").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 20 Then
                        If CN.Fields("NumberOfParameter").Value >= 2 And ProgramNo <> 2 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para2").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 36 Then
                        If CN.Fields("NumberOfParameter").Value >= 3 And ProgramNo <> 3 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para3").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 52 Then
                        If CN.Fields("NumberOfParameter").Value >= 4 And ProgramNo <> 4 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para4").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 68 Then
                        If CN.Fields("NumberOfParameter").Value >= 5 And ProgramNo <> 5 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para5").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 84 Then
                        If CN.Fields("NumberOfParameter").Value >= 6 And ProgramNo <> 6 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para6").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 100 Then
                        If CN.Fields("NumberOfParameter").Value >= 7 And ProgramNo <> 7 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para7").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 116 Then
                        If CN.Fields("NumberOfParameter").Value >= 8 And ProgramNo <> 8 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para8").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 132 Then
                        If CN.Fields("NumberOfParameter").Value >= 9 And ProgramNo <> 9 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para9").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 148 Then
                        If CN.Fields("NumberOfParameter").Value >= 10 And ProgramNo <> 10 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para10").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 164 Then
                        If CN.Fields("NumberOfParameter").Value >= 11 And ProgramNo <> 11 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para11").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 180 Then
                        If CN.Fields("NumberOfParameter").Value >= 12 And ProgramNo <> 12 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(CN1.Fields("Para12").Value) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 13 & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 196 Then
                        ' Quantities are printed as absolute values: MQ -5 is turned into 5 before
                        ' DblToStr formats it with QtyDecimal places, so the sign never reaches
                        ' the output.
                        If CN1.Fields("MQ").Value < 0 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & StockValuationReport.DblToStr(CN1.Fields("MQ").Value * (-1), AppGlobals.InventorySettings.QtyDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & StockValuationReport.DblToStr(CN1.Fields("MQ").Value, AppGlobals.InventorySettings.QtyDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 203 Then
                        ' List price, discount, price and amount follow the same rule, with the
                        ' sign dropped and the value formatted by FormatAmount using
                        ' ItemPriceDecimal places.
                        If CN1.Fields("ListPrice").Value < 0 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.FormatAmount(CN1.Fields("ListPrice").Value * (-1), AppGlobals.InventorySettings.ItemPriceDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.FormatAmount(CN1.Fields("ListPrice").Value, AppGlobals.InventorySettings.ItemPriceDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 204 Then
                        If CN1.Fields("Discount").Value < 0 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.FormatAmount(CN1.Fields("Discount").Value * (-1), AppGlobals.InventorySettings.ItemPriceDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.FormatAmount(CN1.Fields("Discount").Value, AppGlobals.InventorySettings.ItemPriceDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 206 Then
                        ' V4 is the per-unit price from the grouped row. It is in the Group By, so
                        ' each printed line has a single V4 value.
                        If CN1.Fields("V4").Value < 0 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.FormatAmount(CN1.Fields("V4").Value * (-1), AppGlobals.InventorySettings.ItemPriceDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.FormatAmount(CN1.Fields("V4").Value, AppGlobals.InventorySettings.ItemPriceDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf DatabaseHandles.Recordset2.Fields("SrNo").Value = 207 Then
                        ' Amt is the summed MainQty*V4 for the group; a group totalling -50 is
                        ' printed as 50.
                        If CN1.Fields("Amt").Value < 0 Then
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.FormatAmount(CN1.Fields("Amt").Value * (-1), AppGlobals.InventorySettings.ItemPriceDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.FormatAmount(CN1.Fields("Amt").Value, AppGlobals.InventorySettings.ItemPriceDecimal) & "," & FormatNumber(DatabaseHandles.Recordset2.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    Else
                        ' Same skip list as the header pass, so the extra Name columns stay
                        ' aligned with their titles.
                        Dim arrayFields() As Integer = {197, 198, 199, 200, 201, 202, 205}
                        If Not arrayFields.Contains(TMPSRNO1) Then
                            ' For extra Name columns, the cell value comes from SumItemParamQty,
                            ' given the voucher, the item serial number, the folded parameter
                            ' number, the group code, the column's Name and the current CN1 row.
                            RepString = RepString & "{VERTICAL_LINE_FULL}{TEXT," & SumItemParamQty(TMPVCHCODE, TMPSRNO, ProgramNo, CN.Fields("ItemGrpCode").Value, DatabaseHandles.Recordset2.Fields("Name").Value, CN1) & "," & DatabaseHandles.Recordset2.Fields("Width").Value / 15 & ",C}"
                        End If
                    End If
                    DatabaseHandles.Recordset2.MoveNext()
                Loop
                ' Ends the data line with a closing vertical line and a newline; unlike the
                ' header, no horizontal rule is added.
                RepString = RepString & "{VERTICAL_LINE_FULL}" & vbNewLine
                ' CN1 is advanced only after every layout column is written for the current group,
                ' so each group yields exactly one line.
                CN1.MoveNext()
            Loop
        End If


        ' CN1 was opened only when the layout had rows, so the State test avoids closing a
        ' recordset that was never opened. Recordset2 is not closed here and stays open on the
        ' shared handle.
        If CN1.State = 1 Then CN1.Close()
        If CN.State = 1 Then CN.Close()
        Return RepString

    End Function

End Class
