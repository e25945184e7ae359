' Builds one printable tax-summary block for a voucher: a header row, one row per HSN code and
' combined tax rate, and a bold totals row, all written as brace-delimited print tokens such as
' {TEXT,value,width,alignment} and {HLINE2,10,width}. The voucher's rows are read from gstsummary
' first, and from GSTSummaryOtherVch only when the first query gives no records. Each record
' becomes a row whose amounts go through a sign rule keyed on voucher type 9 before they are
' printed and added to running totals. The header is built only after the rows, because its layout
' and column widths come from values left by the last record read, but it is placed first in the
' returned string.
Imports ADODB
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns header, body rows and totals joined in that order; TMPSRNO is not read anywhere in
    ''' the method, and the voucher code is concatenated straight into the SQL text, so it must be
    ''' the numeric code of a row set in the summary tables.
    ''' </summary>
    Function Tax_Summary_With_HSN_CessAcess(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPVCH, TMPQRY, TMPVch1, TMPHSN, TMPFOOTER, TMPSTR As String
        Dim TMPSAC, TMPHSNC, TMPHSNCD, TMPTAXRT As String
        ' In the row loop SHSNC holds the taxable amount, THSNC the IGST, THSNQ the CGST and
        ' THSNQ1 the SGST of the current row; the F-prefixed variables accumulate them across
        ' rows.
        Dim SHSNC, THSNC, FHSNC, THSNQ As Double
        Dim LocInt, TMPSR, TMPI, TMPLEN, TMPWIDTH As Integer
        Dim CSBAS, CSRAT, CSSUR, CSAMT, TCSBAS As String
        Dim ACSBAS, ACSRAT, ACSSUR, ACSAMT, TACSBAS As String
        Dim TMPBSCODE, TMPSRCH, TMPSRCH1, TMPA, TMPB As String
        Dim SHSNA, THSNA, FHSNA, THSNQ1 As Double
        ' SCESS and SACESS hold the current row's cess and additional cess after the sign rule,
        ' TCESS and TACESS their running totals; SHSNA is the row's total tax and FHSNA its sum.
        Dim SCESS, TCESS, FCESS, SACESS, TACESS, FACESS As Double
        Dim FIGST, FCGST, FSGST As Double
        ' Only changes the header label of the second intra-state column from SGST to UTGST; the
        ' amounts printed under it still come from the sgst columns.
        Dim UTGSTType As Boolean = UTStateType()
        ' These two settings are read once and control, consistently through the whole method,
        ' which SQL columns are selected and grouped, which row cells are printed, and how wide
        ' the separator line is.
        Dim EnableCess As Boolean = AppGlobals.GstInfoSettings.EnableCess
        Dim EnableAddCess As Boolean = AppGlobals.GstInfoSettings.EnableAddCess
        FIGST = 0
        FCGST = 0
        FSGST = 0
        FHSNC = 0
        FHSNA = 0
        TCESS = 0
        TACESS = 0
        TMPVCH = ""
        TMPFOOTER = ""
        TMPHSNC = ""
        LocInt = 0
        ' The outer query re-sums the inner per-tax-category groups so that each printed row is
        ' one HSN code at one combined rate, and cess columns appear only when the matching
        ' setting is on.
        TMPVch1 = "select Vchtype,LocalInterstate,TempPer,HSNCode"
        TMPVch1 += ",sum(temptaxamt) as temptaxamt1,sum(tempIgstamt) as tempIgstamt1,sum(tempCgstamt) as tempCgstamt1"
        TMPVch1 += ",sum(tempSgstamt) as tempSgstamt1,sum(TempMainQty) as TempMainQty1,sum(TempAltQty) as TempAltQty1"
        TMPVch1 += ",sum(TempSubQty) as TempSubQty1,sum(TempActualAmt) as TempActualAmt1"
        ' CessBasis and Surcharge are added to both the select list and the outer GROUP BY
        ' (below), so rows with different cess rates or bases under the same HSN and tax rate stay
        ' separate.
        If EnableCess = True Then
            TMPVch1 += ",CessBasis,Surcharge,sum(cess) as cess1"
        End If
        If EnableAddCess = True Then
            TMPVch1 += ",ACessBasis,ACessRate,sum(Acess) as Acess1"

        End If
        ' The inner query groups by taxcat as well, because the cess basis is looked up per tax
        ' category from master1 and must be a grouped value before the outer level can group on
        ' it.
        TMPVch1 += " from ( "
        TMPVch1 += "SELECT "
        TMPVch1 += "Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt"
        ' TempPer is the sum of the three GST percentages, so an intra-state 9% CGST plus 9% SGST
        ' item and an inter-state 18% IGST item both show 18 as the rate.
        TMPVch1 += ",sum(sgstamt) as tempSgstamt,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer"
        TMPVch1 += ",sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,sum(ItmSubQty) as TempSubQty"
        TMPVch1 += ",(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt"
        TMPVch1 += ",taxcat,HSNCode"

        ' CessBasis and ACessBasis come from columns v16 and v18 of the master1 row whose code
        ' equals the tax category; their values 0 to 3 select the suffix printed after the cess
        ' rate in the loop.
        TMPVch1 += ",(select v16 from master1 where code=gstsummary.taxcat) as CessBasis,Surcharge,sum(SurchargeAmt) as cess"
        TMPVch1 += ",(select v18 from master1 where code=gstsummary.taxcat) as ACessBasis,ACessRate,sum(ACessAmt) as Acess"


        TMPVch1 += " from gstsummary "
        ' The inner GROUP BY lists Surcharge and ACessRate even when cess is disabled, so disabled
        ' cess settings can still split inner groups, which the outer query then merges again.
        TMPVch1 += " where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode,taxcat,Surcharge,ACessRate"
        TMPVch1 += " ) as v group by Vchtype,LocalInterstate,TempPer,HSNCode"
        If EnableCess = True Then
            TMPVch1 += ",CessBasis,Surcharge"
        End If
        If EnableAddCess = True Then
            TMPVch1 += ",ACessBasis,ACessRate"
        End If
        Dim vch As Integer = 0
        ' Recordset2 is a shared handle; State 1 is adStateOpen, so any recordset left open by
        ' another caller is closed before reopening it with this query, and this method leaves it
        ' open when it returns.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPVch1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSTR = ""
        TMPHSN = ""
        TMPLEN = 0
        SHSNA = 0
        SHSNC = 0
        THSNC = 0
        THSNQ = 0
        THSNQ1 = 0
        SCESS = 0
        SACESS = 0

        ' Only when the primary table reports rows is it used; otherwise the same query shape is
        ' run against GSTSummaryOtherVch in the Else branch.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False
                ' LocInt and TMPLEN are overwritten on each record, so after the loop they hold
                ' the last record's values, which decide the header layout and the rate column
                ' width.
                LocInt = DatabaseHandles.Recordset2.Fields("LocalInterstate").Value
                vch = DatabaseHandles.Recordset2.Fields("vchtype").Value
                TMPHSN = ""
                TMPLEN = 0
                ' Each row starts with the HSN code in a 12-wide left-aligned cell.
                TMPFOOTER = TMPFOOTER & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                TMPHSN = DatabaseHandles.Recordset2.Fields("TempPer").Value & "%"
                ' The rate cell width starts at 9 and grows per enabled cess by 4 for a percentage
                ' basis (0) or 6 for any other basis; with both cesses on, a basis 0 cess and a
                ' basis 1 additional cess give 9 + 4 + 6 = 19.
                TMPLEN = 9

                If EnableCess = True Then
                    If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 0 Then
                        TMPLEN += 4
                    End If

                    If DatabaseHandles.Recordset2.Fields("CessBasis").Value <> 0 Then
                        TMPLEN += 6
                    End If
                    ' The cess rate is appended to the GST rate text, so a row at 18% with a basis
                    ' 0 surcharge of 12 prints "18%+12%"; bases 1, 2 and 3 append " PMU", " PAU"
                    ' and " PSU" instead, and any other basis value appends nothing while still
                    ' widening the cell by 6.
                    If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 0 Then
                        TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("Surcharge").Value & "%"
                    End If

                    If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 1 Then
                        TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("Surcharge").Value & " PMU"
                    End If
                    If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 2 Then
                        TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("Surcharge").Value & " PAU"
                    End If
                    If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 3 Then
                        TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("Surcharge").Value & " PSU"
                    End If
                End If
                ' Additional cess follows the same basis-to-suffix and width rules as cess, using
                ' ACessBasis and ACessRate, and is appended after any cess text.
                If EnableAddCess = True Then
                    If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 0 Then
                        TMPLEN += 4
                    End If

                    If DatabaseHandles.Recordset2.Fields("ACessBasis").Value <> 0 Then
                        TMPLEN += 6
                    End If
                    If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 0 Then
                        TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("ACessRate").Value & "%"
                    End If

                    If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 1 Then
                        TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("ACessRate").Value & " PMU"
                    End If
                    If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 2 Then
                        TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("ACessRate").Value & " PAU"
                    End If
                    If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 3 Then
                        TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("ACessRate").Value & " PSU"
                    End If
                End If
                TMPFOOTER += "{TEXT," & TMPHSN & "," & CStr(TMPLEN) & ",L}"
                ' The summed amounts are converted with CDbl, so a Null sum from the database
                ' would raise an error here rather than print zero.
                SHSNC = CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt1").Value)
                THSNC = CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt1").Value)
                THSNQ = CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt1").Value)
                THSNQ1 = CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt1").Value)

                ' Cess amounts are reset on each record so that, with a setting off, zero is added
                ' to the totals instead of the previous row's value.
                SCESS = 0
                SACESS = 0
                If EnableCess = True Then
                    SCESS = CDbl(DatabaseHandles.Recordset2.Fields("cess1").Value)

                End If
                If EnableAddCess = True Then
                    SACESS = CDbl(DatabaseHandles.Recordset2.Fields("Acess1").Value)

                End If
                ' Sign rule: for voucher type 9 every amount is negated, so a stored -50.00 prints
                ' as 50.00 and a stored 50.00 prints as -50.00; for every other type negative
                ' amounts are made positive, so all such rows print as positive values.
                If vch = 9 Then
                    THSNC = THSNC * -1
                    THSNQ = THSNQ * -1
                    THSNQ1 = THSNQ1 * -1
                    SCESS = SCESS * -1
                    SACESS = SACESS * -1
                Else
                    If THSNC < 0 Then
                        THSNC = THSNC * -1
                    End If
                    If THSNQ < 0 Then
                        THSNQ = THSNQ * -1
                    End If
                    If THSNQ1 < 0 Then
                        THSNQ1 = THSNQ1 * -1
                    End If
                    If SCESS < 0 Then
                        SCESS = SCESS * -1
                    End If
                    If SACESS < 0 Then
                        SACESS = SACESS * -1
                    End If
                End If

                ' Row total tax is IGST + CGST + SGST plus cess and additional cess when enabled;
                ' the raw cess values are added before the sign rule, so 90 CGST + 90 SGST + 20
                ' cess gives 200, then the same type 9 or absolute-value rule is applied to the
                ' sum.
                SHSNA = CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt1").Value)
                If EnableCess = True Then
                    SHSNA += DatabaseHandles.Recordset2.Fields("cess1").Value
                End If
                If EnableAddCess = True Then
                    SHSNA += DatabaseHandles.Recordset2.Fields("Acess1").Value
                End If
                If vch = 9 Then
                    SHSNA = SHSNA * -1
                Else
                    If SHSNA < 0 Then
                        SHSNA = SHSNA * -1
                    End If
                End If
                ' The taxable amount gets the same sign rule as the tax amounts, applied here
                ' after the total.
                If vch = 9 Then
                    SHSNC = SHSNC * -1
                Else
                    If SHSNC < 0 Then
                        SHSNC = SHSNC * -1
                    End If
                End If
                ' Cells are 12 wide and right-aligned, with amounts formatted to two decimals;
                ' inter-state rows (LocalInterstate 1) print only the IGST cell, while others
                ' print CGST and SGST cells, so row width differs by one 12-wide cell between the
                ' two kinds.
                TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(SHSNC, 2) & ",12,R}"
                If DatabaseHandles.Recordset2.Fields("LocalInterstate").Value = 1 Then
                    TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(THSNC, 2) & ",12,R}"
                Else
                    TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(THSNQ, 2) & ",12,R}"
                    TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(THSNQ1, 2) & ",12,R}"
                End If
                ' Cess cells are printed only for enabled settings, matching the header columns
                ' built after the loop.
                If EnableCess = True Then
                    TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(SCESS, 2) & ",12,R}"
                End If
                If EnableAddCess = True Then
                    TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(SACESS, 2) & ",12,R}"
                End If
                TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(SHSNA, 2) & ",12,R}"
                ' vbCrLf ends the printed row; the totals below add every row's already
                ' sign-adjusted value, so totals follow the same sign rule as the rows.
                TMPFOOTER += vbCrLf
                ' IGST, CGST and SGST totals are all accumulated regardless of the row kind, but
                ' the totals row later prints either the IGST total or the CGST and SGST totals
                ' according to the last record's LocalInterstate.
                FIGST += THSNC
                FCGST += THSNQ
                FSGST += THSNQ1
                FHSNC += SHSNC
                TCESS += SCESS
                TACESS += SACESS
                FHSNA += SHSNA
                ' MoveNext advances the shared recordset; the loop stops at EOF.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        Else
            ' Fallback query: identical in shape to the primary one, but reading
            ' GSTSummaryOtherVch, with the master1 lookups correlated on that table's taxcat.
            TMPVch1 = "select Vchtype,LocalInterstate,TempPer,HSNCode"
            TMPVch1 += ",sum(temptaxamt) as temptaxamt1,sum(tempIgstamt) as tempIgstamt1,sum(tempCgstamt) as tempCgstamt1"
            TMPVch1 += ",sum(tempSgstamt) as tempSgstamt1,sum(TempMainQty) as TempMainQty1,sum(TempAltQty) as TempAltQty1"
            TMPVch1 += ",sum(TempSubQty) as TempSubQty1,sum(TempActualAmt) as TempActualAmt1"
            If EnableCess = True Then
                TMPVch1 += ",CessBasis,Surcharge,sum(cess) as cess1"
            End If
            If EnableAddCess = True Then
                TMPVch1 += ",ACessBasis,ACessRate,sum(Acess) as Acess1"

            End If
            TMPVch1 += " from ( "
            TMPVch1 += "SELECT "
            TMPVch1 += "Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt"
            TMPVch1 += ",sum(sgstamt) as tempSgstamt,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer"
            TMPVch1 += ",sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,sum(ItmSubQty) as TempSubQty"
            TMPVch1 += ",(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt"
            TMPVch1 += ",taxcat,HSNCode"

            TMPVch1 += ",(select v16 from master1 where code=GSTSummaryOtherVch.taxcat) as CessBasis,Surcharge,sum(SurchargeAmt) as cess"
            TMPVch1 += ",(select v18 from master1 where code=GSTSummaryOtherVch.taxcat) as ACessBasis,ACessRate,sum(ACessAmt) as Acess"


            TMPVch1 += " from GSTSummaryOtherVch "
            TMPVch1 += " where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode,taxcat,Surcharge,ACessRate"
            TMPVch1 += " ) as v group by Vchtype,LocalInterstate,TempPer,HSNCode"
            If EnableCess = True Then
                TMPVch1 += ",CessBasis,Surcharge"
            End If
            If EnableAddCess = True Then
                TMPVch1 += ",ACessBasis,ACessRate"
            End If
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPVch1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPSTR = ""
            ' When neither table reports rows, nothing is added to the body, LocInt stays 0 and
            ' TMPLEN stays 0, so an intra-state header and a zero totals row are still returned.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                Do While DatabaseHandles.Recordset2.EOF = False
                    LocInt = DatabaseHandles.Recordset2.Fields("LocalInterstate").Value
                    vch = DatabaseHandles.Recordset2.Fields("vchtype").Value
                    TMPHSN = ""
                    TMPLEN = 0
                    TMPFOOTER = TMPFOOTER & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                    TMPHSN = DatabaseHandles.Recordset2.Fields("TempPer").Value & "%"
                    TMPLEN = 9

                    If EnableCess = True Then
                        If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 0 Then
                            TMPLEN += 4
                        End If

                        If DatabaseHandles.Recordset2.Fields("CessBasis").Value <> 0 Then
                            TMPLEN += 6
                        End If
                        If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 0 Then
                            TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("Surcharge").Value & "%"
                        End If

                        If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 1 Then
                            TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("Surcharge").Value & " PMU"
                        End If
                        If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 2 Then
                            TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("Surcharge").Value & " PAU"
                        End If
                        If DatabaseHandles.Recordset2.Fields("CessBasis").Value = 3 Then
                            TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("Surcharge").Value & " PSU"
                        End If
                    End If
                    If EnableAddCess = True Then
                        If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 0 Then
                            TMPLEN += 4
                        End If

                        If DatabaseHandles.Recordset2.Fields("ACessBasis").Value <> 0 Then
                            TMPLEN += 6
                        End If
                        If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 0 Then
                            TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("ACessRate").Value & "%"
                        End If

                        If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 1 Then
                            TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("ACessRate").Value & " PMU"
                        End If
                        If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 2 Then
                            TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("ACessRate").Value & " PAU"
                        End If
                        If DatabaseHandles.Recordset2.Fields("ACessBasis").Value = 3 Then
                            TMPHSN = TMPHSN & "+" & DatabaseHandles.Recordset2.Fields("ACessRate").Value & " PSU"
                        End If
                    End If
                    ' From here each fallback record is processed exactly as in the primary loop:
                    ' same cell widths, rate text, sign rule, total-tax calculation and
                    ' accumulation.
                    TMPFOOTER += "{TEXT," & TMPHSN & "," & CStr(TMPLEN) & ",L}"
                    SHSNC = CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt1").Value)
                    THSNC = CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt1").Value)
                    THSNQ = CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt1").Value)
                    THSNQ1 = CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt1").Value)

                    SCESS = 0
                    SACESS = 0
                    If EnableCess = True Then
                        SCESS = CDbl(DatabaseHandles.Recordset2.Fields("cess1").Value)

                    End If
                    If EnableAddCess = True Then
                        SACESS = CDbl(DatabaseHandles.Recordset2.Fields("Acess1").Value)

                    End If
                    ' Same type 9 negation, and absolute value for other voucher types, as the
                    ' primary loop.
                    If vch = 9 Then
                        THSNC = THSNC * -1
                        THSNQ = THSNQ * -1
                        THSNQ1 = THSNQ1 * -1
                        SCESS = SCESS * -1
                        SACESS = SACESS * -1
                    Else
                        If THSNC < 0 Then
                            THSNC = THSNC * -1
                        End If
                        If THSNQ < 0 Then
                            THSNQ = THSNQ * -1
                        End If
                        If THSNQ1 < 0 Then
                            THSNQ1 = THSNQ1 * -1
                        End If
                        If SCESS < 0 Then
                            SCESS = SCESS * -1
                        End If
                        If SACESS < 0 Then
                            SACESS = SACESS * -1
                        End If
                    End If

                    ' Row total tax again adds the raw cess values before the sign rule is applied
                    ' to the sum.
                    SHSNA = CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt1").Value)
                    If EnableCess = True Then
                        SHSNA += DatabaseHandles.Recordset2.Fields("cess1").Value
                    End If
                    If EnableAddCess = True Then
                        SHSNA += DatabaseHandles.Recordset2.Fields("Acess1").Value
                    End If
                    If vch = 9 Then
                        SHSNA = SHSNA * -1
                    Else
                        If SHSNA < 0 Then
                            SHSNA = SHSNA * -1
                        End If
                    End If
                    If vch = 9 Then
                        SHSNC = SHSNC * -1
                    Else
                        If SHSNC < 0 Then
                            SHSNC = SHSNC * -1
                        End If
                    End If
                    ' Same cell order as the primary loop: taxable, then IGST or CGST and SGST,
                    ' then enabled cess cells, then total tax.
                    TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(SHSNC, 2) & ",12,R}"
                    If DatabaseHandles.Recordset2.Fields("LocalInterstate").Value = 1 Then
                        TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(THSNC, 2) & ",12,R}"
                    Else
                        TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(THSNQ, 2) & ",12,R}"
                        TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(THSNQ1, 2) & ",12,R}"
                    End If
                    If EnableCess = True Then
                        TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(SCESS, 2) & ",12,R}"
                    End If
                    If EnableAddCess = True Then
                        TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(SACESS, 2) & ",12,R}"
                    End If
                    TMPFOOTER += "{TEXT," & NumberToWords.FormatAmount(SHSNA, 2) & ",12,R}"
                    TMPFOOTER += vbCrLf
                    FIGST += THSNC
                    FCGST += THSNQ
                    FSGST += THSNQ1
                    FHSNC += SHSNC
                    TCESS += SCESS
                    TACESS += SACESS
                    FHSNA += SHSNA
                    DatabaseHandles.Recordset2.MoveNext()
                Loop
            End If
        End If
        ' The separator width is 57 for the inter-state layout and 69 for the intra-state one,
        ' each increased by 20 per enabled cess; it is passed as the second argument of the HLINE2
        ' tokens drawn under the header and under the totals.
        TMPWIDTH = 0
        ' The layout is chosen from the last record's LocalInterstate, so one header serves all
        ' rows even when a voucher mixes inter-state and intra-state rows.
        If LocInt = 1 Then
            TMPWIDTH = 57
            If EnableCess = True Then
                TMPWIDTH += 20
            End If
            If EnableAddCess = True Then
                TMPWIDTH += 20
            End If
            ' The Tax Rate header cell uses TMPLEN from the last record, so its width matches that
            ' record's rate cell but may differ from earlier rows with other cess bases.
            TMPVCH = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate," & CStr(TMPLEN) & ",L}{TEXT,Taxable Amt.,12,R}{TEXT,IGST,12,R}"

            If EnableCess = True Then
                TMPVCH += "{TEXT,Cess,12,R}"
            End If
            If EnableAddCess = True Then
                TMPVCH += "{TEXT,Acess,12,R}"
            End If
            ' The header ends with a separator line before the first data row; the body rows
            ' follow it directly in the returned string.
            TMPVCH += "{TEXT,Total Tax,12,R}{HLINE2,10," & CStr(TMPWIDTH) & "} " & vbCrLf

            ' The totals row leaves the rate cell empty but gives it the same width as the header
            ' so the amount columns line up under their headings.
            TMPHSNC = "{BOLD_ON}{TEXT,Total,12,L}{TEXT,," & CStr(TMPLEN) & ",L}"
            TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(FHSNC, 2) & ",12,R}"
            TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(FIGST, 2) & ",12,R}"

            If EnableCess = True Then
                TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(TCESS, 2) & ",12,R}"
            End If

            If EnableAddCess = True Then
                TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(TACESS, 2) & ",12,R}"
            End If
            TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(FHSNA, 2) & ",12,R}"

            TMPHSNC += "{BOLD_OFF}{HLINE2,10," & CStr(TMPWIDTH) & "}" & vbCrLf
        Else
            ' The intra-state layout has one more 12-wide amount column than the inter-state one
            ' and a wider separator.
            TMPWIDTH = 69
            If EnableCess = True Then
                TMPWIDTH += 20
            End If
            If EnableAddCess = True Then
                TMPWIDTH += 20
            End If
            ' Both branches build the same columns and widths; only the second tax heading text
            ' differs.
            If UTGSTType = True Then
                TMPVCH = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate," & CStr(TMPLEN) & ",L}{TEXT,Taxable Amt.,12,R}{TEXT,CGST,12,R}{TEXT,UTGST,12,R}"
                If EnableCess = True Then
                    TMPVCH += "{TEXT,Cess,12,R}"
                End If
                If EnableAddCess = True Then
                    TMPVCH += "{TEXT,Acess,12,R}"
                End If
                TMPVCH += "{TEXT,Total Tax,12,R}{HLINE2,10," & CStr(TMPWIDTH) & "} " & vbCrLf
            Else
                TMPVCH = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate," & CStr(TMPLEN) & ",L}{TEXT,Taxable Amt.,12,R}{TEXT,CGST,12,R}{TEXT,SGST,12,R}"
                If EnableCess = True Then
                    TMPVCH += "{TEXT,Cess,12,R}"
                End If
                If EnableAddCess = True Then
                    TMPVCH += "{TEXT,Acess,12,R}"
                End If
                TMPVCH += "{TEXT,Total Tax,12,R}{HLINE2,10," & CStr(TMPWIDTH) & "} " & vbCrLf
            End If
            ' Totals print CGST and SGST sums, followed by the enabled cess totals and the grand
            ' total tax, then close bold and draw the bottom line.
            TMPHSNC = "{BOLD_ON}{TEXT,Total,12,L}{TEXT,," & CStr(TMPLEN) & ",L}"
            TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(FHSNC, 2) & ",12,R}"
            TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(FCGST, 2) & ",12,R}"
            TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(FSGST, 2) & ",12,R}"

            If EnableCess = True Then
                TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(TCESS, 2) & ",12,R}"
            End If
            If EnableAddCess = True Then
                TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(TACESS, 2) & ",12,R}"
            End If
            TMPHSNC += "{TEXT," & NumberToWords.FormatAmount(FHSNA, 2) & ",12,R}"

            TMPHSNC += "{BOLD_OFF}{HLINE2,10," & CStr(TMPWIDTH) & "}" & vbCrLf
        End If

        ' The result is header, then the accumulated rows, then totals; callers receive
        ' print-token text, not formatted plain text.
        Tax_Summary_With_HSN_CessAcess = TMPVCH & "" & TMPFOOTER & "" & TMPHSNC
    End Function

End Class
