' Builds printer command text that draws one voucher line's item parameters as a bordered table.
' The table has a header row, then one row for each distinct parameter combination, with quantity,
' list price, discount and amount columns. The method first finds which item-group configuration
' applies, then loads that group's parameter definitions into RecParamItem and its column layout
' into the shared CacheRecordset. If a parameter matches the configuration's grid parameter, it is
' dropped from the grouping query, and its columns are filled through SumItemParamQty. Header and
' data rows both walk CacheRecordset in SrNo order, so each cell lines up with its heading.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns an empty string when the group has no column rows in the SrNo range 4 to 207.
    ''' Otherwise every printed row ends with a CRLF. TMPVCHCODE and TMPSRNO are Long, so joining
    ''' them into each query below always gives plain numeric literals in the SQL text.
    ''' </summary>
    Public Function ColumnerParameters_With_Amount_Only(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim CmndParam As String = "", ParamName As String, TMPGridCode As String = ""
        ' RecParamItem is reused: first for the configuration code lookup, then for the
        ' ParameterConfig row of that code. RecParam receives the grouped item parameter rows that
        ' become the data lines.
        Dim RecParamItem As New ADODB.Recordset, RecParam As New ADODB.Recordset, pos As Integer
        ' Picks the configuration code. It is either the default row with Code=-1 or the row whose
        ' Code is the parent group of the item on the Tran2 row with TranType=1 for this voucher
        ' and serial. Ordering by Code descending makes a group row win over the default when its
        ' code is above -1; for example, if codes 12 and -1 both match, 12 is taken.
        Dim qry As String = "  Select  Top 1   Code From  ParamColumnConfig as Tb2   Where    GridNo=-1 and SrNo=-1 and   " _
        & " (Tb2.Code=-1  or   " _
        & "   Tb2.Code In (   " _
        & "   Select ParentGrp From Master1   Where   Code In ( " _
        & " Select Mastercode1  From Tran2 Where  TranType=1 and  vchcode=" & TMPVCHCODE & "  and SrNo=" & TMPSRNO _
        & "  ) ) )  Order By Tb2.Code Desc"
        ' Reading Code on the next line needs this query to return at least one row; when the
        ' item's group has no row of its own, only a Code=-1 row can supply one.
        RecParamItem.Open(qry, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Code is read into the query text before the Close below, because the fields of a closed
        ' recordset cannot be read.
        qry = "Select * From  ParameterConfig  Where ItemGrpCode=" & RecParamItem.Fields("Code").Value
        ' State 1 is adStateOpen; the recordset has to be closed before it can be opened again on
        ' a new query.
        If RecParamItem.State = 1 Then RecParamItem.Close()
        ' From here on RecParamItem holds the ParameterConfig row for the chosen code. Only its
        ' first row is used, for P1 to P12, NumberOfParameter and ItemGrpCode.
        RecParamItem.Open(qry, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Loads the column layout: grid 2 rows with SrNo 4 to 207 for the group, skipping blank
        ' names. Ordering by SrNo makes headers and cells come out in the same order. CnfgParam
        ' copies the Name of the same code's GridNo=-1, SrNo=-1 row onto every column row.
        qry = "Select    *,(Select  Tb1.Name From   ParamColumnConfig   as Tb1  Where  Tb1.Code=ParamColumnConfig.Code and  Tb1.GridNo=-1 and  Tb1.SrNo=-1) as CnfgParam   From  ParamColumnConfig" _
        & "    Where  GridNo=2 " _
        & " and SrNo>=4 and SrNo<=207 and Code=" & RecParamItem.Fields("ItemGrpCode").Value & " and len(LTrim(Name))>0 " _
        & " Order By GridNo,SrNo "
        ' CacheRecordset is shared with code outside this method, so whatever recordset it held is
        ' closed here and replaced by the column layout.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(qry, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        pos = 0
        ParamName = ""
        ' With no column rows nothing is queried or printed, and CmndParam stays empty.
        If CacheRecordset.RecordCount > 0 Then
            ' Only the first column row's CnfgParam is compared. The subquery keys on Code alone,
            ' and the Where fixes Code, so every row carries the same value. The Pn that equals it
            ' becomes the grid parameter, and its values are spread across columns instead of
            ' rows. If two Pn match, the later check overwrites TMPGridCode and qry. If none
            ' match, TMPGridCode stays 0 and every parameter is grouped and shown.
            TMPGridCode = CStr(0)
            ' Default query with all twelve Para columns. MQ sums MainQty, and Amt sums MainQty
            ' times V4 for each group. Amount is grouped on but not selected, so lines that differ
            ' only in Amount print as separate rows. For example, quantities 2 and 3 with V4 of 10
            ' and equal Amount merge into MQ 5 and Amt 50, but with different Amount they stay two
            ' rows.
            qry = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount  Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            ' Each Pn branch rebuilds the query without Paran, so rows that differ only in the
            ' grid parameter merge into one line. The grid parameter's values are then left to the
            ' columns printed through SumItemParamQty.
            If RecParamItem.Fields("P1").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(1)
                ' For example, if P1 equals CnfgParam, Para1 leaves the select, group and order
                ' lists. Two rows that are identical except for Para1 values 7 and 9, with
                ' quantities 2 and 3, then become one row with MQ 5.
                qry = "Select    Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P2").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(2)
                qry = "Select    Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P3").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(3)
                qry = "Select    Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P4").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(4)
                qry = "Select    Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P5").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(5)
                qry = "Select    Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para4,Para6,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P6").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(6)
                qry = "Select    Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para4,Para5,Para7,Para8,Para9,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P7").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(7)
                qry = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para4,Para5,Para6,Para8,Para9,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P8").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(8)
                qry = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para9,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P9").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(9)
                qry = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para10,Para11,Para12 "
            End If
            If RecParamItem.Fields("P10").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(10)
                qry = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para11,Para12 "
            End If
            If RecParamItem.Fields("P11").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(11)
                qry = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para12 "
            End If
            If RecParamItem.Fields("P12").Value = CacheRecordset.Fields("CnfgParam").Value Then
                TMPGridCode = CStr(12)
                qry = "Select    Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,Sum(MainQty) as MQ,ListPrice,Discount,V4,sum((MainQty)*V4) as Amt  " _
                & " From ItemParameterDetails Where  VchCode=" & TMPVCHCODE & "" _
                & " and ItemSrNo=" & TMPSRNO _
                & " Group By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11,ListPrice,Discount,V4,Amount " _
                & " Order By Para1,Para2,Para3,Para4,Para5,Para6,Para7,Para8,Para9,Para10,Para11 "
            End If
            ' RecParam uses whichever query was assigned last, which is the default query when no
            ' Pn matched.
            RecParam.Open(qry, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Header row. Every cell is preceded by a full vertical line, and the row is closed
            ' after the loop by END_H_LINE and a final vertical line.
            CmndParam = "{BLANK_SPACE,4}{START_H_LINE}{BOLD_OFF}"
            Do While Not CacheRecordset.EOF
                ' pos holds the SrNo for the exclusion check in the last branch.
                pos = CInt(CacheRecordset.Fields("SrNo").Value)
                If CacheRecordset.Fields("SrNo").Value = 4 Then
                    ' Parameter slots sit at SrNo 4 + 16 × (n − 1): 4 for P1 up to 180 for P12.
                    ' Slot n prints only when the group defines at least n parameters and n is not
                    ' the grid parameter; with TMPGridCode 0, no slot is suppressed. Width is
                    ' divided by 13 without rounding, so Width 130 writes 10 and Width 100 writes
                    ' a fractional value.
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 1) And CDbl(TMPGridCode) <> 1 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P1").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 20 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 2) And CDbl(TMPGridCode) <> 2 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P2").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 36 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 3) And CDbl(TMPGridCode) <> 3 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P3").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 52 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 4) And CDbl(TMPGridCode) <> 4 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P4").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 68 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 5) And CDbl(TMPGridCode) <> 5 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P5").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 84 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 6) And CDbl(TMPGridCode) <> 6 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P6").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 100 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 7) And CDbl(TMPGridCode) <> 7 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P7").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 116 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 8) And CDbl(TMPGridCode) <> 8 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P8").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 132 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 9) And CDbl(TMPGridCode) <> 9 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P9").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 148 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 10) And CDbl(TMPGridCode) <> 10 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P10").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 164 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 11) And CDbl(TMPGridCode) <> 11 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P11").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 180 Then
                    If (RecParamItem.Fields("NumberOfParameter").Value >= 12) And CDbl(TMPGridCode) <> 12 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & RecParamItem.Fields("P12").Value & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 196 Then
                    ' Fixed columns divide Width by 15 and are rounded with FormatNumber here, as
                    ' in the data rows for the same column. A Width of 200 writes 13.
                    CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & "Qty" & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 203 Then
                    CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & "L.Price" & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 204 Then
                    CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & "Discount" & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                ElseIf CacheRecordset.Fields("SrNo").Value = 207 Then
                    CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & "Amt" & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                ElseIf Not {197, 198, 199, 200, 201, 202, 205, 206}.Contains(pos) Then
                    CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & CacheRecordset.Fields("Name").Value & "," & CacheRecordset.Fields("Width").Value / 15 & ",C}"
                End If
                CacheRecordset.MoveNext()
            Loop
            ' Ends the header row before the data rows begin.
            CmndParam = CmndParam & "{BOLD_OFF}{END_H_LINE}{VERTICAL_LINE_FULL}" & vbCrLf
            ' One printed line per RecParam row, that is, per distinct combination of the
            ' remaining Para values with ListPrice, Discount, V4 and Amount.
            Do While Not RecParam.EOF
                CmndParam = CmndParam & "{BLANK_SPACE,4}"
                ' The column rows are rewound for every data row, so each line walks the same SrNo
                ' sequence as the header and its cells fall under the right headings.
                CacheRecordset.MoveFirst()
                Do While Not CacheRecordset.EOF
                    pos = CInt(CacheRecordset.Fields("SrNo").Value)
                    If CacheRecordset.Fields("SrNo").Value = 4 Then
                        ' The TMPGridCode test also keeps the dropped Para column from being read.
                        ' The grid query has no Para1 when TMPGridCode is 1, and asking ADO for a
                        ' field that is not in the recordset raises an error. The cell shows the
                        ' stored Para code passed through MasterParameterCode2Name.
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 1) And CDbl(TMPGridCode) <> 1 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para1").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 20 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 2) And CDbl(TMPGridCode) <> 2 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para2").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 36 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 3) And CDbl(TMPGridCode) <> 3 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para3").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 52 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 4) And CDbl(TMPGridCode) <> 4 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para4").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 68 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 5) And CDbl(TMPGridCode) <> 5 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para5").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 84 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 6) And CDbl(TMPGridCode) <> 6 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para6").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 100 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 7) And CDbl(TMPGridCode) <> 7 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para7").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 116 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 8) And CDbl(TMPGridCode) <> 8 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para8").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 132 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 9) And CDbl(TMPGridCode) <> 9 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para9").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 148 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 10) And CDbl(TMPGridCode) <> 10 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para10").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 164 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 11) And CDbl(TMPGridCode) <> 11 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para11").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 180 Then
                        If (RecParamItem.Fields("NumberOfParameter").Value >= 12) And CDbl(TMPGridCode) <> 12 Then CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & MasterParameterCode2Name(RecParam.Fields("Para12").Value) & "," & CacheRecordset.Fields("Width").Value / 13 & ",C}"
                    ElseIf CacheRecordset.Fields("SrNo").Value = 196 Then
                        ' Quantity prints as its absolute value with InventorySettings.QtyDecimal
                        ' places. An MQ of -5 and an MQ of 5 print the same, and the sign appears
                        ' nowhere in the row.
                        If RecParam.Fields("MQ").Value < 0 Then
                            CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & AmountDecimal(RecParam.Fields("MQ").Value * (-1), InventorySettings.QtyDecimal) & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & AmountDecimal(RecParam.Fields("MQ").Value, InventorySettings.QtyDecimal) & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf CacheRecordset.Fields("SrNo").Value = 203 Then
                        ' List price, discount and amount likewise drop the sign, and are written
                        ' through NumberToWords.CurrencyDecimal with
                        ' InventorySettings.ItemPriceDecimal places.
                        If RecParam.Fields("ListPrice").Value < 0 Then
                            CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.CurrencyDecimal(RecParam.Fields("ListPrice").Value * (-1), InventorySettings.ItemPriceDecimal) & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.CurrencyDecimal(RecParam.Fields("ListPrice").Value, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf CacheRecordset.Fields("SrNo").Value = 204 Then
                        If RecParam.Fields("Discount").Value < 0 Then
                            CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.CurrencyDecimal(RecParam.Fields("Discount").Value * (-1), InventorySettings.ItemPriceDecimal) & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.CurrencyDecimal(RecParam.Fields("Discount").Value, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf CacheRecordset.Fields("SrNo").Value = 207 Then
                        ' Amt is the query's sum of MainQty times V4 for this group, not the
                        ' stored Amount column.
                        If RecParam.Fields("Amt").Value < 0 Then
                            CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.CurrencyDecimal(RecParam.Fields("Amt").Value * (-1), InventorySettings.ItemPriceDecimal) & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                        Else
                            CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & NumberToWords.CurrencyDecimal(RecParam.Fields("Amt").Value, InventorySettings.ItemPriceDecimal) & "," & FormatNumber(CacheRecordset.Fields("Width").Value / 15, 0) & ",C}"
                        End If
                    ElseIf Not {197, 198, 199, 200, 201, 202, 205, 206}.Contains(pos) Then
                        ' Each remaining column cell is whatever SumItemParamQty returns. It
                        ' receives the voucher, the serial, the grid parameter index, the item
                        ' group code, this column's Name and the current RecParam row. Without a
                        ' grid parameter, the index passed is 0.
                        CmndParam = CmndParam & "{VERTICAL_LINE_FULL}{TEXT," & SumItemParamQty(TMPVCHCODE, TMPSRNO, CInt(TMPGridCode), RecParamItem.Fields("ItemGrpCode").Value, CacheRecordset.Fields("Name").Value, RecParam) & "," & CacheRecordset.Fields("Width").Value / 15 & ",C}"
                    End If
                    CacheRecordset.MoveNext()
                Loop
                ' Closes the data row with a vertical line and a CRLF.
                CmndParam = CmndParam & "{VERTICAL_LINE_FULL}" & vbCrLf
                RecParam.MoveNext()
            Loop
        End If
        ' The State checks keep Close from being called on a recordset that was never opened;
        ' RecParam stays unopened when there were no column rows. CacheRecordset is left open,
        ' positioned at EOF after the loops.
        If RecParam.State = 1 Then RecParam.Close()
        If RecParamItem.State = 1 Then RecParamItem.Close()
        Return CmndParam
    End Function
End Class
