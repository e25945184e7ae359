' Builds a string of print markup tokens for one item line of a voucher: a header row, then one
' row per distinct combination of item parameters, with quantity and price columns. It first finds
' the item's column-config code and loads that group's ParameterConfig row, which holds the
' parameter captions P1 to P12 and their count. It then reads the group's column layout from
' ParamColumnConfig (GridNo 2, SrNo 4 to 207) into the shared Recordset2. It also opens a grouped
' query over ItemParameterDetails that may leave out one parameter. The header loop and the body
' loop both walk Recordset2 in the same SrNo order, so each cell lines up under its caption.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing.Printing

Partial Public Class PrintFuntions

    ''' <summary>
    ''' TMPVCHCODE and TMPSRNO pick the voucher and the item line within it; they filter Tran2 by
    ''' vchcode and SrNo and ItemParameterDetails by VchCode and ItemSrNo.
    ''' </summary>
    Public Function ColumnerParameters_With_Price_Only(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' DTItemPara is used twice: first for the code lookup, then for the group's
        ' ParameterConfig row, which the loops read for P1 to P12 and NumberOfParameter. A holds
        ' the grouped detail rows that become body lines.
        Dim TMPSTR As String, CnfgPara As String, TMPPara As String = "", DTItemPara As New ADODB.Recordset, A As New ADODB.Recordset
        ' ColSrNo holds the current column's SrNo for the exclusion-list check at the end of each
        ' ElseIf chain.
        Dim ColSrNo As Integer = 0
        Dim tmpSQL As String
        ''''''''
        CnfgPara = ""
        ' Finds the column-config code for this item. It matches either the -1 row or the parent
        ' group of any master item on the voucher's TranType 1 Tran2 line. Because the rows are
        ' ordered by Code descending and only the top one is kept, the highest matching code wins,
        ' so a group code above -1 is taken ahead of the -1 row.
        DTItemPara.Open("  Select  Top 1   Code From  ParamColumnConfig as Tb2   Where    GridNo=-1 and SrNo=-1 and    (Tb2.Code=-1  or      Tb2.Code In (      Select ParentGrp From Master1   Where   Code In (  Select Mastercode1  From Tran2 Where  TranType=1 and  vchcode=" & TMPVCHCODE & "  and SrNo=" & TMPSRNO & "  ) ) )  Order By Tb2.Code Desc", Connection2, 2, 3)

        ' The Code value is read into the SQL text before the recordset is closed on the next
        ' line, because the field is no longer readable once it is closed.
        tmpSQL = "Select * From  ParameterConfig  Where ItemGrpCode=" & DTItemPara("Code").Value
        ' Reopens the same recordset on the group's ParameterConfig row. Every later DTItemPara
        ' read (P1 to P12, NumberOfParameter, ItemGrpCode) comes from this row.
        If DTItemPara.State = 1 Then DTItemPara.Close()
        DTItemPara.Open(tmpSQL, Connection2, 2, 3)

        ' The CnfgParam subquery depends only on Code, so every row returned carries the same
        ' configured parameter name. Rows whose Name is blank or only spaces are dropped, so those
        ' columns never print. Ordering by SrNo sets the left-to-right column order for both the
        ' header and the body.
        tmpSQL = "Select    *,(Select  Tb1.Name From   ParamColumnConfig   as Tb1  Where  Tb1.Code=ParamColumnConfig.Code and  Tb1.GridNo=-1 and  Tb1.SrNo=-1) as CnfgParam   From  ParamColumnConfig    Where  GridNo=2  and SrNo>=4 and SrNo<=207 and Code=" & DTItemPara("ItemGrpCode").Value & " and len(LTrim(Name))>0  Order By GridNo,SrNo "

        ' Recordset2 and Connection2 are not declared in this method, so they hold state that
        ' reaches beyond it. Any result set already open on Recordset2 is closed before it is
        ' reused here.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpSQL, Connection2, 2, 3)
        ColSrNo = 0
        TMPSTR = ""
        ' With no column rows, nothing below runs and the function returns the empty TMPPara.
        If Recordset2.RecordCount > 0 Then
            ' Each block below tests one of P1 to P12 against CnfgParam. If more than one matches,
            ' the last match sets CnfgPara and the query. The chosen query leaves ParaN out of the
            ' select list, the grouping and the ordering, so variants are summed across the
            ' group-defining parameter. When no name matches, CnfgPara stays 0 and every
            ' parameter is grouped and shown.
            CnfgPara = 0
            ' This is the default query, used when no configured name matches. Example: two detail
            ' rows with the same Para values, ListPrice, Discount, V4 of 100 and Amount, and
            ' MainQty 2 and 3, collapse into one row with MQ 5 and Amt 500. Amount appears in the
            ' grouping but not in the select list, so rows that differ only in Amount stay as
            ' separate output lines.
            tmpSQL = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            ' The comparison reads CnfgParam from Recordset2's first row, since the recordset was
            ' just opened. That is enough because the value is the same on every row.
            If DTItemPara("P1").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 1
                tmpSQL = "Select    Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If DTItemPara("P2").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 2
                tmpSQL = "Select    Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If DTItemPara("P3").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 3
                tmpSQL = "Select    Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If DTItemPara("P4").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 4
                tmpSQL = "Select    Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If DTItemPara("P5").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 5
                tmpSQL = "Select    Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If DTItemPara("P6").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 6
                tmpSQL = "Select    Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If DTItemPara("P7").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 7
                tmpSQL = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12 "
            End If
            If DTItemPara("P8").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 8
                tmpSQL = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12 "
            End If
            If DTItemPara("P9").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 9
                tmpSQL = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12 "
            End If
            If DTItemPara("P10").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 10
                tmpSQL = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12 "
            End If
            If DTItemPara("P11").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 11
                tmpSQL = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12 "
            End If
            If DTItemPara("P12").Value = Recordset2("CnfgParam").Value Then
                CnfgPara = 12
                tmpSQL = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt   From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11 "
            End If
            ' A is opened once with whichever query was chosen last. Its columns therefore lack
            ' ParaN when CnfgPara is N, and the body loop is written around that.
            A.Open(tmpSQL, Connection2, 2, 3)
            ' The header starts with a 4-unit blank indent. Each body row repeats the same indent
            ' so that cells sit under their captions.
            TMPPara = "{BLANK_SPACE,4}"
            TMPPara = TMPPara & "{START_H_LINE}{BOLD_OFF}"
            ' Header pass: one caption per column row, in SrNo order.
            Do While Not Recordset2.EOF
                ColSrNo = Recordset2("SrNo").Value
                ' SrNo values 4, 20, 36 and so on up to 180, in steps of 16, are the slots for P1
                ' to P12; for example, SrNo 52 = 4 + 3×16 maps to P4. A slot prints its caption
                ' only when the group defines at least that many parameters and that parameter is
                ' not the one left out. Otherwise the slot prints nothing, because the ElseIf
                ' chain has already matched. The width is Width/13 and is not rounded; for
                ' example, Width 260 gives 20.
                If Recordset2("SrNo").Value = 4 Then
                    If DTItemPara("NumberOfParameter").Value >= 1 And Not CnfgPara = 1 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P1").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 20 Then
                    If DTItemPara("NumberOfParameter").Value >= 2 And Not CnfgPara = 2 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P2").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 36 Then
                    If DTItemPara("NumberOfParameter").Value >= 3 And Not CnfgPara = 3 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P3").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 52 Then
                    If DTItemPara("NumberOfParameter").Value >= 4 And Not CnfgPara = 4 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P4").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 68 Then
                    If DTItemPara("NumberOfParameter").Value >= 5 And Not CnfgPara = 5 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P5").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 84 Then
                    If DTItemPara("NumberOfParameter").Value >= 6 And Not CnfgPara = 6 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P6").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 100 Then
                    If DTItemPara("NumberOfParameter").Value >= 7 And Not CnfgPara = 7 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P7").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 116 Then
                    If DTItemPara("NumberOfParameter").Value >= 8 And Not CnfgPara = 8 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P8").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 132 Then
                    If DTItemPara("NumberOfParameter").Value >= 9 And Not CnfgPara = 9 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P9").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 148 Then
                    If DTItemPara("NumberOfParameter").Value >= 10 And Not CnfgPara = 10 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P10").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 164 Then
                    If DTItemPara("NumberOfParameter").Value >= 11 And Not CnfgPara = 11 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P11").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 180 Then
                    If DTItemPara("NumberOfParameter").Value >= 12 And Not CnfgPara = 12 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & DTItemPara("P12").Value & "," & Recordset2("Width").Value / 13 & ",C}"
                ElseIf Recordset2("SrNo").Value = 196 Then
                    ' The fixed columns 196, 203, 204 and 206 use fixed captions. Their width is
                    ' Width/15 passed through FormatNumber with 0 decimals, so it is rounded to a
                    ' whole number; for example, Width 160 gives 10.67, which becomes 11.
                    TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & "Qty" & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                ElseIf Recordset2("SrNo").Value = 203 Then
                    TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & "L.Price" & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                ElseIf Recordset2("SrNo").Value = 204 Then
                    TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & "Discount" & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                ElseIf Recordset2("SrNo").Value = 206 Then
                    TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & "Price" & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                ElseIf Not ({197, 198, 199, 200, 201, 202, 205, 207}).Contains(ColSrNo) Then
                    TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & Recordset2("Name").Value & "," & Recordset2("Width").Value / 15 & ",C}"
                End If
                Recordset2.MoveNext()
            Loop
            ' Closes the header line and ends it with a trailing vertical line and a line break
            ' before the body rows.
            TMPPara = TMPPara & "{BOLD_OFF}{END_H_LINE}{VERTICAL_LINE_FULL}" & vbCrLf
            ' Body pass: one output line per grouped row in A. When A is empty, the result is the
            ' header alone.
            Do While Not A.EOF
                TMPPara = TMPPara & "{BLANK_SPACE,4}"
                ' Recordset2 is rewound for every row of A, so each body line walks the same
                ' columns in the same order as the header.
                Recordset2.MoveFirst()
                Do While Not Recordset2.EOF
                    ColSrNo = Recordset2("SrNo").Value
                    If Recordset2("SrNo").Value = 4 Then
                        ' The guard Not CnfgPara = N does more than hide a column: it also keeps
                        ' the code from reading A("ParaN"), which the chosen query does not
                        ' select. NumberOfParameter limits which parameter columns print in the
                        ' same way as in the header. Each stored ParaN value is passed through
                        ' MasterParameterCode2Name before printing.
                        If DTItemPara("NumberOfParameter").Value >= 1 And Not CnfgPara = 1 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para1").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 20 Then
                        If DTItemPara("NumberOfParameter").Value >= 2 And Not CnfgPara = 2 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para2").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 36 Then
                        If DTItemPara("NumberOfParameter").Value >= 3 And Not CnfgPara = 3 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para3").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 52 Then
                        If DTItemPara("NumberOfParameter").Value >= 4 And Not CnfgPara = 4 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para4").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 68 Then
                        If DTItemPara("NumberOfParameter").Value >= 5 And Not CnfgPara = 5 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para5").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 84 Then
                        If DTItemPara("NumberOfParameter").Value >= 6 And Not CnfgPara = 6 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para6").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 100 Then
                        If DTItemPara("NumberOfParameter").Value >= 7 And Not CnfgPara = 7 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para7").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 116 Then
                        If DTItemPara("NumberOfParameter").Value >= 8 And Not CnfgPara = 8 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para8").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 132 Then
                        If DTItemPara("NumberOfParameter").Value >= 9 And Not CnfgPara = 9 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para9").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 148 Then
                        If DTItemPara("NumberOfParameter").Value >= 10 And Not CnfgPara = 10 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para10").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 164 Then
                        If DTItemPara("NumberOfParameter").Value >= 11 And Not CnfgPara = 11 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para11").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 180 Then
                        If DTItemPara("NumberOfParameter").Value >= 12 And Not CnfgPara = 12 Then TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(A("Para12").Value) & "," & Recordset2("Width").Value / 13 & ",C}"
                    ElseIf Recordset2("SrNo").Value = 196 Then
                        ' A negative total is printed as its magnitude; for example, MQ of -5 is
                        ' passed to FormatDecimal as 5, with InventorySettings.QtyDecimal as the
                        ' decimal count.
                        If A.Fields("MQ").Value < 0 Then
                            TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & FormatDecimal(A.Fields("MQ").Value * -1, InventorySettings.QtyDecimal) & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                        Else
                            TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & FormatDecimal(A.Fields("MQ").Value, InventorySettings.QtyDecimal) & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf Recordset2("SrNo").Value = 203 Then
                        ' List price follows the same sign rule as quantity but is formatted with
                        ' FormatAmount2 and InventorySettings.ItemPriceDecimal. Discount and V4
                        ' below are treated the same way.
                        If A.Fields("ListPrice").Value < 0 Then
                            TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & FormatAmount2(A.Fields("ListPrice").Value * -1, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                        Else
                            TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & FormatAmount2(A.Fields("ListPrice").Value, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf Recordset2("SrNo").Value = 204 Then
                        If A.Fields("Discount").Value < 0 Then
                            TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & FormatAmount2(A.Fields("Discount").Value * -1, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                        Else
                            TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & FormatAmount2(A.Fields("Discount").Value, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf Recordset2("SrNo").Value = 206 Then
                        If A.Fields("V4").Value < 0 Then
                            TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & FormatAmount2(A.Fields("V4").Value * -1, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                        Else
                            TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & FormatAmount2(A.Fields("V4").Value, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(Recordset2("Width").Value / 15, 0) & ",C}"
                        End If

                    ElseIf Not ({197, 198, 199, 200, 201, 202, 205, 207}).Contains(ColSrNo) Then
                        ' Every other printable column gets its cell text from SumItemParamQty. It
                        ' receives the voucher, the item serial, the left-out parameter number,
                        ' the group code, this column's Name and the current row of A, so the
                        ' value can follow that row's parameter combination.
                        TMPPara = TMPPara & "{VERTICAL_LINE_FULL}{TEXT," & SumItemParamQty(TMPVCHCODE, TMPSRNO, CnfgPara, DTItemPara("ItemGrpCode").Value, Recordset2("Name").Value, A) & "," & Recordset2("Width").Value / 15 & ",C}"
                    End If
                    Recordset2.MoveNext()
                Loop
                ' Each body row ends with a closing vertical line and a line break. Unlike the
                ' header, it has no horizontal-line tokens.
                TMPPara = TMPPara & "{VERTICAL_LINE_FULL}" & vbCrLf
                A.MoveNext()
            Loop
        End If
        ' A is opened only when column rows existed, so its State is checked before closing;
        ' DTItemPara is closed the same way.
        If A.State = 1 Then A.Close()
        If DTItemPara.State = 1 Then DTItemPara.Close()
        ' Returns the markup string: the header plus the body rows, or an empty string when the
        ' group has no printable columns.
        Return TMPPara
    End Function

End Class
