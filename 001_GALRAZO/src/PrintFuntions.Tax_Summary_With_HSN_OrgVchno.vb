' Builds one voucher's tax summary as a string of layout tokens ({TEXT,...}, {BOLD_ON},
' {HLINE2,...}) for a printing routine to render. GST rows come from gstsummary, or from
' GSTSummaryOtherVch only when the first query finds no rows. The rows are grouped by original
' invoice, HSN code, rate, voucher type and the LocalInterstate flag. Each group becomes one line
' with either an IGST column or CGST and SGST/UTGST columns, and running sums feed a bold total
' line. The shared DatabaseHandles.Recordset2 is closed, reopened and left open, so its prior
' contents do not survive the call.
Partial Public Class PrintFuntions

#Region "Printing Query For Six Area GC"

    ''' <summary>
    ''' TMPVCHCODE is concatenated into both queries as the vchcode filter. The result is the
    ''' heading, a blank line, the detail lines, another blank line and the total line. When neither
    ''' table has rows, it is still a heading plus a total line of zeros in the CGST/SGST or UTGST
    ''' layout.
    ''' </summary>
    Function Tax_Summary_With_HSN_OrgVchno(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Collects every detail line's tokens in row order; each {TEXT,...} token carries the cell
        ' text, a width and L or R alignment.
        Dim TmpPrintStr As String
        ' Sums TempActualAmt, the three tax amounts combined, across all groups; it fills the
        ' Total Tax cell of the total line.
        Dim Gt_Amt As Double
        Dim LnStr As String
        ' Holds the LocalInterstate value of the last row read, not an HSN or SAC code. After the
        ' loop it picks the heading and total layout, so a voucher mixing 1 with other values is
        ' laid out by whichever group came last.
        Dim StrHSN_SAC As Integer
        Dim HeadingStr As String
        Dim TotalStr As String
        ' Voucher type of the last row read; it stays 0 when no rows exist, which sends the totals
        ' down the absolute-value branch.
        Dim TmpVchtype As Integer
        Dim TmpCGSTAmt As Double
        Dim TmpSGSTAmt As Double
        Dim TmpTaxAmt As Double
        Dim TmptotalAmt As Double
        Dim TmpstrQry As String
        ' Read once at the start and used only in the non-interstate layout, where True swaps the
        ' SGST heading for UTGST.
        Dim IsUTType As Boolean = UTStateType()
        TmpCGSTAmt = 0
        TmpSGSTAmt = 0
        TmpTaxAmt = 0
        TmptotalAmt = 0
        Gt_Amt = 0.0
        HeadingStr = ""
        TmpPrintStr = ""
        TotalStr = ""
        StrHSN_SAC = 0
        ' TempPer adds the three rates, so a 9% CGST plus 9% SGST group shows 18, and an 18% IGST
        ' group also shows 18. TempActualAmt is the sum of the three tax sums, for example 90 + 90
        ' = 180 on a taxable amount of 1000.
        TmpstrQry = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,"
        TmpstrQry = TmpstrQry & "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
        TmpstrQry = TmpstrQry & "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode,orgvchno,orgvchDate   "
        ' Grouping by orgvchno and orgvchDate yields one line per original invoice, date, HSN
        ' code, rate and voucher type, so the same HSN code can appear on several lines.
        TmpstrQry = TmpstrQry & " from gstsummary where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode,orgvchno,orgvchDate   "
        TmpVchtype = 0
        ' State 1 means the recordset is open, and an open recordset must be closed before Open
        ' can run a new query on it.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Opened with a dynamic cursor and optimistic locking on Connection2; this method only
        ' reads the rows and never updates them.
        DatabaseHandles.Recordset2.Open(TmpstrQry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        LnStr = ""
        ' When this query returns zero rows, the Else branch runs the same query against
        ' GSTSummaryOtherVch.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False
                ' Overwritten on every row, so only the last group's flag survives to choose the
                ' heading.
                StrHSN_SAC = DatabaseHandles.Recordset2.Fields("LocalInterstate").Value
                ' Also overwritten per row. Each row's own type drives the signs in its cells,
                ' while the final value drives the signs of the totals.
                TmpVchtype = DatabaseHandles.Recordset2.Fields("vchtype").Value
                ' Value 1 marks an IGST-only group printed in seven cells of widths
                ' 14+12+12+9+12+12+12 = 83. That matches the HLINE2 length used in the interstate
                ' heading and total.
                If DatabaseHandles.Recordset2.Fields("LocalInterstate").Value = 1 Then
                    TmpPrintStr = TmpPrintStr & "{TEXT," & Trim(DatabaseHandles.Recordset2.Fields("orgvchno").Value) & ",14,L}"
                    ' Printed as day, month and four-digit year separated by dashes, in a 12-wide
                    ' left-aligned cell.
                    TmpPrintStr = TmpPrintStr & "{TEXT," & Format(DatabaseHandles.Recordset2.Fields("orgvchDate").Value, "dd-MM-yyyy") & ",12,L}"
                    TmpPrintStr = TmpPrintStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                    ' The percent sign is appended inside the cell text, which sits in a 9-wide
                    ' cell.
                    TmpPrintStr = TmpPrintStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                    ' This sign rule repeats for every amount cell. Type 9 always negates the
                    ' stored sum, type 2 prints it as stored, and any other type prints its
                    ' absolute value. A temptaxamt of -1500 becomes 1500 for type 9, -1500 for
                    ' type 2 and 1500 for any other type.
                    If TmpVchtype = 9 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1), 2) & ",12,R}"
                    ElseIf TmpVchtype = 2 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value), 2) & ",12,R}"
                    Else
                        ' Other voucher types print magnitudes only, so a negative stored sum
                        ' loses its sign on paper.
                        If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1), 2) & ",12,R}"
                        Else
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value), 2) & ",12,R}"
                        End If
                    End If
                    If TmpVchtype = 9 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1), 2) & ",12,R}"
                    ElseIf TmpVchtype = 2 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value), 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("tempIgstamt").Value < 0 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1), 2) & ",12,R}"
                        Else
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value), 2) & ",12,R}"
                        End If
                    End If
                    If TmpVchtype = 9 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1), 2) & ",12,R}"
                    ElseIf TmpVchtype = 2 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value), 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1), 2) & ",12,R}"
                        Else
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value), 2) & ",12,R}"
                        End If
                    End If
                    ' Each detail line ends with a line break so the next group starts on its own
                    ' row.
                    TmpPrintStr = TmpPrintStr & vbCrLf
                Else
                    ' Non-interstate groups print eight cells, 14+12+12+9+12*4 = 95 wide, with
                    ' CGST and SGST amounts in place of IGST. The SGST cell sits under the UTGST
                    ' heading when IsUTType is True.
                    TmpPrintStr = TmpPrintStr & "{TEXT," & Trim(DatabaseHandles.Recordset2.Fields("orgvchno").Value) & ",14,L}"
                    TmpPrintStr = TmpPrintStr & "{TEXT," & Format(DatabaseHandles.Recordset2.Fields("orgvchDate").Value, "dd-MM-yyyy") & ",12,L}"
                    TmpPrintStr = TmpPrintStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                    TmpPrintStr = TmpPrintStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                    If TmpVchtype = 9 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1), 2) & ",12,R}"
                    ElseIf TmpVchtype = 2 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value), 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1), 2) & ",12,R}"
                        Else
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value), 2) & ",12,R}"
                        End If
                    End If
                    ' Same three-way sign rule as the taxable amount, here applied to the CGST
                    ' sum.
                    If TmpVchtype = 9 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1), 2) & ",12,R}"
                    ElseIf TmpVchtype = 2 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value), 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("tempCgstamt").Value < 0 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1), 2) & ",12,R}"
                        Else
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value), 2) & ",12,R}"
                        End If
                    End If
                    If TmpVchtype = 9 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1), 2) & ",12,R}"
                    ElseIf TmpVchtype = 2 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value), 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("tempSgstamt").Value < 0 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1), 2) & ",12,R}"
                        Else
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value), 2) & ",12,R}"
                        End If
                    End If
                    ' Total Tax is TempActualAmt, the IGST, CGST and SGST sums added together,
                    ' signed by the same rule.
                    If TmpVchtype = 9 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1), 2) & ",12,R}"
                    ElseIf TmpVchtype = 2 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value), 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1), 2) & ",12,R}"
                        Else
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value), 2) & ",12,R}"
                        End If
                    End If
                    TmpPrintStr = TmpPrintStr & vbCrLf
                End If
                ' The totals accumulate the raw signed sums, not the printed values. TmpCGSTAmt
                ' gathers IGST, TmpSGSTAmt gathers CGST, TmpTaxAmt gathers SGST and TmptotalAmt
                ' gathers the taxable amount.
                TmpCGSTAmt = TmpCGSTAmt + CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value)
                TmpSGSTAmt = TmpSGSTAmt + CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value)
                TmpTaxAmt = TmpTaxAmt + CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value)
                TmptotalAmt = TmptotalAmt + CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value)
                ' Gathers each group's combined tax, so it always equals the IGST, CGST and SGST
                ' totals added together.
                Gt_Amt = Gt_Amt + CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value)
                ' Moving forward is what lets the EOF test eventually turn True and end the loop.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        Else
            ' Same columns and grouping as the first query, read from GSTSummaryOtherVch because
            ' gstsummary had nothing for this vchcode.
            TmpstrQry = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,"
            TmpstrQry = TmpstrQry & "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
            TmpstrQry = TmpstrQry & "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode,orgvchno,orgvchDate"
            TmpstrQry = TmpstrQry & " from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode,orgvchno,orgvchDate"
            ' The recordset is still open from the first query, so it is closed before reuse.
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TmpstrQry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
            LnStr = ""
            ' If this table is also empty, no detail lines are produced and every total stays
            ' zero.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                Do While DatabaseHandles.Recordset2.EOF = False
                    StrHSN_SAC = DatabaseHandles.Recordset2.Fields("LocalInterstate").Value
                    TmpVchtype = DatabaseHandles.Recordset2.Fields("vchtype").Value
                    ' Same line layout as the first table's loop; a column change in one loop must
                    ' be repeated in the other to keep both sources printing alike.
                    If DatabaseHandles.Recordset2.Fields("LocalInterstate").Value = 1 Then
                        TmpPrintStr = TmpPrintStr & "{TEXT," & Trim(DatabaseHandles.Recordset2.Fields("orgvchno").Value) & ",14,L}"
                        TmpPrintStr = TmpPrintStr & "{TEXT," & Format(DatabaseHandles.Recordset2.Fields("orgvchDate").Value, "dd-MM-yyyy") & ",12,L}"
                        TmpPrintStr = TmpPrintStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                        TmpPrintStr = TmpPrintStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                        If TmpVchtype = 9 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1), 2) & ",12,R}"
                        ElseIf TmpVchtype = 2 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value), 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1), 2) & ",12,R}"
                            Else
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value), 2) & ",12,R}"
                            End If
                        End If
                        If TmpVchtype = 9 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1), 2) & ",12,R}"
                        ElseIf TmpVchtype = 2 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value), 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("tempIgstamt").Value < 0 Then
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1), 2) & ",12,R}"
                            Else
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value), 2) & ",12,R}"
                            End If
                        End If
                        If TmpVchtype = 9 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1), 2) & ",12,R}"
                        ElseIf TmpVchtype = 2 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value), 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1), 2) & ",12,R}"
                            Else
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value), 2) & ",12,R}"
                            End If
                        End If
                        TmpPrintStr = TmpPrintStr & vbCrLf
                    Else
                        TmpPrintStr = TmpPrintStr & "{TEXT," & Trim(DatabaseHandles.Recordset2.Fields("orgvchno").Value) & ",14,L}"
                        TmpPrintStr = TmpPrintStr & "{TEXT," & Format(DatabaseHandles.Recordset2.Fields("orgvchDate").Value, "dd-MM-yyyy") & ",12,L}"
                        TmpPrintStr = TmpPrintStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                        TmpPrintStr = TmpPrintStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                        If TmpVchtype = 9 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1), 2) & ",12,R}"
                        ElseIf TmpVchtype = 2 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value), 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1), 2) & ",12,R}"
                            Else
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value), 2) & ",12,R}"
                            End If
                        End If
                        If TmpVchtype = 9 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1), 2) & ",12,R}"
                        ElseIf TmpVchtype = 2 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value), 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("tempCgstamt").Value < 0 Then
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1), 2) & ",12,R}"
                            Else
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value), 2) & ",12,R}"
                            End If
                        End If
                        If TmpVchtype = 9 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1), 2) & ",12,R}"
                        ElseIf TmpVchtype = 2 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value), 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("tempSgstamt").Value < 0 Then
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1), 2) & ",12,R}"
                            Else
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value), 2) & ",12,R}"
                            End If
                        End If
                        If TmpVchtype = 9 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1), 2) & ",12,R}"
                        ElseIf TmpVchtype = 2 Then
                            TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value), 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1), 2) & ",12,R}"
                            Else
                                TmpPrintStr = TmpPrintStr & "{TEXT," & NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value), 2) & ",12,R}"
                            End If
                        End If
                        TmpPrintStr = TmpPrintStr & vbCrLf
                    End If
                    ' Same accumulation as for the first table, with the same pairing of columns
                    ' to variables.
                    TmpCGSTAmt = TmpCGSTAmt + CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value)
                    TmpSGSTAmt = TmpSGSTAmt + CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value)
                    TmpTaxAmt = TmpTaxAmt + CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value)
                    TmptotalAmt = TmptotalAmt + CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value)
                    Gt_Amt = Gt_Amt + CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value)
                    DatabaseHandles.Recordset2.MoveNext()
                Loop
            End If
        End If
        ' The sign rule is applied once more to the totals, using the last row's voucher type.
        If TmpVchtype = 9 Then
            TmpCGSTAmt = TmpCGSTAmt * -1
            TmpSGSTAmt = TmpSGSTAmt * -1
            TmpTaxAmt = TmpTaxAmt * -1
            TmptotalAmt = TmptotalAmt * -1
            Gt_Amt = Gt_Amt * -1
        ElseIf TmpVchtype = 2 Then
            ' Type 2 keeps the totals exactly as summed, matching its detail rows.
            TmpCGSTAmt = TmpCGSTAmt
            TmpSGSTAmt = TmpSGSTAmt
            TmpTaxAmt = TmpTaxAmt
            TmptotalAmt = TmptotalAmt
            Gt_Amt = Gt_Amt
        Else
            ' Only negative sums flip, and each is made positive after adding. Detail rows of 100
            ' and -40 therefore print as 100 and 40, while the total shows 60. This branch also
            ' runs when no rows were found, since TmpVchtype is still 0.
            If TmpCGSTAmt < 0 Then
                TmpCGSTAmt = TmpCGSTAmt * -1
            End If
            If TmpSGSTAmt < 0 Then
                TmpSGSTAmt = TmpSGSTAmt * -1
            End If
            If TmpTaxAmt < 0 Then
                TmpTaxAmt = TmpTaxAmt * -1
            End If
            If TmptotalAmt < 0 Then
                TmptotalAmt = TmptotalAmt * -1
            End If
            If Gt_Amt < 0 Then
                Gt_Amt = Gt_Amt * -1
            End If
        End If
        ' The layout follows the last group's LocalInterstate flag. A value of 1 gives the 83-wide
        ' IGST layout, and anything else gives the 95-wide CGST/SGST layout.
        If StrHSN_SAC = 1 Then
            ' Heading cell widths mirror the detail cells so the columns line up; the trailing
            ' HLINE2 draws the rule under the heading.
            HeadingStr = "{BOLD_ON}" & "{TEXT,Org. Inv No.,14,L}" _
                                    & "{TEXT,Dated,12,L}" _
                                    & "{TEXT,HSN Code,12,L}" _
                                    & "{TEXT,Tax Rate,9,L}" _
                                    & "{TEXT,Taxable Amt.,12,R}" _
                                    & "{TEXT,IGST,12,R}" _
                                    & "{TEXT,Total Tax,12,R}" _
                                    & "{BOLD_OFF}" _
                                    & "{HLINE2,10,83} " _
                                    & vbCrLf
            ' Empty cells pad the Total label across the date, HSN and rate columns so the amounts
            ' land under their headings.
            TotalStr = "{BOLD_ON}" & "{TEXT,Total,14,L}" _
                                    & "{TEXT,,12,L}" _
                                    & "{TEXT,,12,L}" _
                                    & "{TEXT,,9,L}"
            ' The interstate total shows the taxable sum, then the IGST sum held in TmpCGSTAmt,
            ' then the combined tax.
            TotalStr = TotalStr & "{TEXT," & NumberToWords.FormatAmount2(TmptotalAmt, 2) & ",12,R}"
            TotalStr = TotalStr & "{TEXT," & NumberToWords.FormatAmount2(TmpCGSTAmt, 2) & ",12,R}"
            TotalStr = TotalStr & "{TEXT," & NumberToWords.FormatAmount2(Gt_Amt, 2) & ",12,R}"
            TotalStr = TotalStr & "{BOLD_OFF}" _
                                    & "{HLINE2,10,83}" & vbCrLf
        Else
            ' UTStateType changes only the third amount heading; the values in that column are the
            ' SGST sums either way.
            If IsUTType = True Then
                HeadingStr = "{BOLD_ON}" & "{BOLD_OFF}" & "{TEXT,Org. Inv No.,14,L}" _
                            & "{TEXT,Dated,12,L}" _
                            & "{TEXT,HSN Code,12,L}" _
                            & "{TEXT,Tax Rate,9,L}" _
                            & "{TEXT,Taxable Amt.,12,R}" _
                            & "{TEXT,CGST,12,R}" _
                            & "{TEXT,UTGST,12,R}" _
                            & "{TEXT,Total Tax,12,R}" _
                            & "{BOLD_OFF}" _
                            & "{HLINE2,10,95} " _
                            & vbCrLf
            Else
                HeadingStr = "{BOLD_ON}" & "{BOLD_OFF}" & "{TEXT,Org. Inv No.,14,L}" _
                            & "{TEXT,Dated,12,L}" _
                            & "{TEXT,HSN Code,12,L}" _
                            & "{TEXT,Tax Rate,9,L}" _
                            & "{TEXT,Taxable Amt.,12,R}" _
                            & "{TEXT,CGST,12,R}" _
                            & "{TEXT,SGST,12,R}" _
                            & "{TEXT,Total Tax,12,R}" _
                            & "{BOLD_OFF}" _
                            & "{HLINE2,10,95} " _
                            & vbCrLf
            End If
            ' This total line starts with the same four leading cells as the interstate one but
            ' carries four amounts.
            TotalStr = "{BOLD_ON}" & "{TEXT,Total,14,L}" _
                            & "{TEXT,,12,L}" _
                            & "{TEXT,,12,L}" _
                            & "{TEXT,,9,L}"
            ' The order matches the heading: taxable sum, CGST sum (TmpSGSTAmt), SGST or UTGST sum
            ' (TmpTaxAmt), then combined tax.
            TotalStr = TotalStr & "{TEXT," & NumberToWords.FormatAmount2(TmptotalAmt, 2) & ",12,R}"
            TotalStr = TotalStr & "{TEXT," & NumberToWords.FormatAmount2(TmpSGSTAmt, 2) & ",12,R}"
            TotalStr = TotalStr & "{TEXT," & NumberToWords.FormatAmount2(TmpTaxAmt, 2) & ",12,R}"
            TotalStr = TotalStr & "{TEXT," & NumberToWords.FormatAmount2(Gt_Amt, 2) & ",12,R}"
            TotalStr = TotalStr & "{BOLD_OFF}" _
                            & "{HLINE2,10,95}" & vbCrLf
        End If
        ' The heading already ends in a line break, so the extra vbCrLf leaves a blank line before
        ' the details. The detail block also ends in a break, so another blank line comes before
        ' the total.
        Tax_Summary_With_HSN_OrgVchno = HeadingStr & vbCrLf & TmpPrintStr & vbCrLf & TotalStr
    End Function
#End Region

End Class
