' Builds the plain-text tax-rate summary block for one voucher as a string of layout tokens
' ({TEXT,value,width,align}, {BOLD_ON}/{BOLD_OFF}, {HLINE2,...}) for a printing routine to render.
' It reads the company's two cess flags, uses them to build SQL expressions for the combined rate
' and the tax total, and groups the voucher's gstsummary rows by rate, LocalInterstate and
' vchtype. If that query returns nothing it runs the same query against GSTSummaryOtherVch. Each
' group becomes one printed row, and the amounts are summed into totals. The vchtype and
' LocalInterstate of the last row read then decide the sign of the totals and which header and
' total layout is used. DatabaseHandles.CacheRecordset is shared and reopened for every query, so
' each step closes it before opening the next query.
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Math
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns header line, one line per rate group and a bold total line, concatenated in that
    ''' order. Only TMPVCHCODE is read, to filter the summary rows. When neither summary table has
    ''' rows for the voucher, the result is just the header and an all-zero total line in the
    ''' CGST/SGST layout.
    ''' </summary>
    Public Function Tax_Summary_Without_HSN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReportSql As String
        ' Holds the LocalInterstate value of the most recent row read. After the loops it picks
        ' the IGST layout (1) or the CGST/SGST layout (anything else, including 0 when no rows
        ' were read).
        Dim Tmp As Integer
        ' SQL expression for the printed rate. It is placed into both the SELECT list and the
        ' GROUP BY, so rows with the same combined rate fall into one group.
        Dim CalcMode As String
        ' SQL expression summing the tax amounts of a group. Its result, TempActualAmt, fills the
        ' "Total Tax" column.
        Dim AdditionMode As String
        ' vchtype of the last row read. It controls how the sign of the totals is adjusted after
        ' the loop.
        Dim VchType As Double
        ' Running totals across all rate groups. They hold signed sums until the sign adjustment
        ' that follows the loops.
        Dim TotalCess As Double
        Dim TotalACess As Double
        Dim TotalIgstAmt As Double
        Dim TotalCgstAmt As Double
        Dim TotalSgstAmt As Double
        Dim TotalVchAmt As Double
        Dim TotalTaxAmt As Double

        ' Bold "Total" line appended after all rate rows.
        Dim TotalTaxGSTDetString As String
        ' Header line, including the column captions and the horizontal rule under them.
        Dim GSTDetBorderString As String
        ' Optional Cess / Add Cess header captions, inserted between the tax columns and "Total
        ' Tax".
        Dim GSTDetContentString As String
        ' Width passed to the HLINE2 rules. Each column adds its own width, so the rule spans
        ' exactly the printed columns.
        Dim HdLineG As Double
        ' When True, the second local-tax column is captioned UTGST instead of SGST. Its amounts
        ' still come from tempSgstamt.
        Dim UTCess As Boolean


        Dim EnableACess As Boolean
        Dim EnableCess As Boolean
        ' Accumulates every rate row. Each row ends with vbCrLf.
        Dim GSTDetStringC As String

        HdLineG = 0

        TotalIgstAmt = 0
        TotalCgstAmt = 0
        TotalSgstAmt = 0
        TotalCess = 0
        TotalACess = 0
        TotalTaxAmt = 0
        TotalVchAmt = 0

        TotalTaxGSTDetString = ""
        GSTDetBorderString = ""
        GSTDetContentString = ""
        GSTDetStringC = ""

        ' Read once up front because it only affects the caption of the header.
        UTCess = UTStateType()


        'GST Calcmode
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' Company-level cess switches come from COMPANYINFO through BackupConnection. The tax
        ' figures later come through CacheConnection.
        DatabaseHandles.CacheRecordset.Open("SELECT EnableACess , EnableCess FROM COMPANYINFO", DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 0)
        ' If COMPANYINFO has no row, both flags keep their Boolean default of False, so neither
        ' cess is added to the SQL expressions.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If DatabaseHandles.CacheRecordset.Fields("EnableACess").Value = True Then EnableACess = True Else EnableACess = False
            If DatabaseHandles.CacheRecordset.Fields("EnableCess").Value = True Then EnableCess = True Else EnableCess = False
        End If

        ' Default rate is the sum of the three percentages. For example, IGSTPer 0, CGSTPer 9 and
        ' SGSTPer 9 print as 18%, and IGSTPer 18 with the others 0 also prints as 18%.
        CalcMode = "IGSTPer+CGSTPer+SGSTPer"
        ' Default tax total per group is the sum of the three tax amounts. For example, IGST 0,
        ' CGST 45 and SGST 45 give 90.
        AdditionMode = "sum(igstamt)+sum(cgstamt)+sum(sgstamt)"
        'Additional Tax

        If EnableCess = True Then
            ' With cess enabled, the surcharge rate joins the printed rate and its amount joins
            ' the tax total. For example, 9+9 plus a surcharge of 1 prints as 19%. Only the
            ' COMPANYINFO flag is checked here. The AppGlobals setting used below for showing the
            ' cess column does not change these expressions.
            CalcMode = CalcMode & "+Surcharge"
            AdditionMode = AdditionMode & "+sum(SurchargeAmt)"
        End If

        If EnableACess = True Then
            ' Additional cess is folded into the rate and the tax total in the same way, again
            ' only when the company flag is set.
            CalcMode = CalcMode & "+ACessRate"
            AdditionMode = AdditionMode & "+sum(ACessAmt)"
        End If

        ' Reset so that, if no rows are read, the CGST/SGST layout is chosen.
        Tmp = 0
        ' The cess and additional-cess sums are always selected, whatever the flags, so the field
        ' reads below never fail for a missing column. The flags only control whether those values
        ' are printed and totalled.
        ReportSql = "SELECT vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt, sum(SurchargeAmt) as tempCessamt , sum(ACessAmt) as tempAcessamt , "

        ReportSql = ReportSql & "LocalInterstate," & _
              "(" & CalcMode & ") as TempPer," & _
              "sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
        ReportSql = ReportSql & "sum(ItmSubQty) as TempSubQty,(" & AdditionMode & ") as TempActualAmt"
        ' The voucher code is concatenated directly into the SQL text. The GROUP BY repeats
        ' CalcMode exactly, because TempPer is not an aggregate and must match a grouped
        ' expression.
        ReportSql = ReportSql & " from gstsummary where vchcode=" & TMPVCHCODE & "" & _
                "  group by LocalInterstate,(" & CalcMode & "),vchtype"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' Reopens the shared recordset. The Close above is needed because ADO cannot open a
        ' recordset that is already open (State 1).
        DatabaseHandles.CacheRecordset.Open(ReportSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TotalTaxGSTDetString = ""
        ' Only a non-zero RecordCount sends control into the gstsummary loop. Otherwise the
        ' fallback table is queried.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then

            Do While DatabaseHandles.CacheRecordset.EOF = False

                ' Overwritten on every row, so after the loop only the last group's value counts
                ' for the header layout.
                Tmp = DatabaseHandles.CacheRecordset.Fields("LocalInterstate").Value

                ' Rows flagged 1 print a single IGST column. All other values print CGST and SGST
                ' columns. This matches the two header layouts chosen later from Tmp.
                If DatabaseHandles.CacheRecordset.Fields("LocalInterstate").Value = 1 Then
                    ' Rate cell is 9 wide and left-aligned, with a percent sign appended to the
                    ' raw database value.
                    GSTDetStringC = GSTDetStringC & "{TEXT," & DatabaseHandles.CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                    ' Kept for the total sign adjustment after the loop, so the last row's vchtype
                    ' decides how the totals are signed.
                    VchType = DatabaseHandles.CacheRecordset.Fields("vchtype").Value

                    ' Sign rule used for every amount cell: vchtype 9 always flips the sign,
                    ' vchtype 2 prints the value as stored, and any other vchtype prints the
                    ' absolute value. For example, -500 prints as 500 for vchtype 9, -500 for
                    ' vchtype 2 and 500 for vchtype 1. A stored +500 prints as -500 for vchtype 9.
                    If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value < 0 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    Else
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    End If


                    ' IGST cell, using the same three-way sign rule, two decimals, 12 wide and
                    ' right-aligned.
                    If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value < 0 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                    End If

                    ' Cess cell is printed when either the company flag or the application setting
                    ' is on, the same condition that adds the Cess header caption. This keeps the
                    ' row and the header column counts equal.
                    If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value, 2) & ",12,R}"
                        End If
                    End If

                    ' Additional-cess cell, under the same condition as the Add Cess header.
                    If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    ' "Total Tax" cell from TempActualAmt. This includes cess only if the company
                    ' flag added it to AdditionMode.
                    If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    Else
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    End If

                    ' Ends this rate row.
                    GSTDetStringC = GSTDetStringC & vbCrLf
                Else
                    ' Local rows: rate, taxable amount, CGST, SGST, optional cess columns and
                    ' total tax, with the same sign rule for each amount.
                    GSTDetStringC = GSTDetStringC & "{TEXT," & DatabaseHandles.CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                    VchType = DatabaseHandles.CacheRecordset.Fields("vchtype").Value

                    If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value < 0 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    Else
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    End If

                    ' CGST cell.
                    If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value < 0 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                    End If

                    ' SGST cell. It appears under the UTGST caption when UTCess is True.
                    If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value < 0 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                    End If


                    ' Optional cess cell, guarded the same way as in the IGST branch.
                    If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value, 2) & ",12,R}"
                        End If
                    End If

                    ' Optional additional-cess cell.
                    If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value, 2) & ",12,R}"
                        End If
                    End If

                    ' Total tax cell for the local row.
                    If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    ElseIf DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    Else
                        GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    End If

                    ' Ends the local row.
                    GSTDetStringC = GSTDetStringC & vbCrLf

                End If


                ' Totals add the raw signed group values. The display sign is applied once after
                ' all rows have been read.
                TotalIgstAmt = TotalIgstAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value)
                TotalCgstAmt = TotalCgstAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value)
                TotalSgstAmt = TotalSgstAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value)
                ' Cess totals only grow when the column is shown, so a hidden column leaves them
                ' at 0.
                If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then TotalCess = TotalCess + CDbl(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value)
                If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then TotalACess = TotalACess + CDbl(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value)
                TotalTaxAmt = TotalTaxAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value)
                TotalVchAmt = TotalVchAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value)

                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        Else
            ' Fallback when gstsummary has no rows for the voucher. It is the same query against
            ' GSTSummaryOtherVch, so the field names read below stay identical.
            ReportSql = "SELECT vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,sum(SurchargeAmt) as tempCessamt , sum(ACessAmt) as tempAcessamt ,"

            ReportSql = ReportSql & "LocalInterstate," & _
                  "(" & CalcMode & ") as TempPer," & _
                  "sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
            ReportSql = ReportSql & "sum(ItmSubQty) as TempSubQty,(" & AdditionMode & ") as TempActualAmt"

            ' The GROUP BY lists the same three keys in a different order, which produces the same
            ' groups.
            ReportSql = ReportSql & " from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "" & _
                                "  group by vchtype,LocalInterstate,(" & CalcMode & ")"

            ' The shared recordset is closed again before the fallback query reuses it.
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(ReportSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TotalTaxGSTDetString = ""
            ' If the fallback is also empty, no rows are added, every total stays 0, and Tmp and
            ' VchType stay 0.
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                Do While DatabaseHandles.CacheRecordset.EOF = False

                    ' As in the first loop, the last row's flag decides the header layout.
                    Tmp = DatabaseHandles.CacheRecordset.Fields("LocalInterstate").Value
                    ' Same IGST/local split and cell order as the gstsummary loop, so both sources
                    ' print identical columns.
                    If DatabaseHandles.CacheRecordset.Fields("LocalInterstate").Value = 1 Then
                        GSTDetStringC = GSTDetStringC & "{TEXT," & DatabaseHandles.CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                        VchType = DatabaseHandles.CacheRecordset.Fields("vchtype").Value

                        ' Taxable amount cell, with the same vchtype 9 / 2 / other sign rule.
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If

                        ' IGST cell.
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        End If

                        ' Optional cess cell.
                        If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                            If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value * -1, 2) & ",12,R}"
                            ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value, 2) & ",12,R}"
                            ElseIf DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value < 0 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value * -1, 2) & ",12,R}"
                            Else
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value, 2) & ",12,R}"
                            End If
                        End If

                        ' Optional additional-cess cell.
                        If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                            If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value * -1, 2) & ",12,R}"
                            ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value, 2) & ",12,R}"
                            ElseIf DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value < 0 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value * -1, 2) & ",12,R}"
                            Else
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value, 2) & ",12,R}"
                            End If
                        End If

                        ' Total tax cell.
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If

                        ' Ends the IGST row.
                        GSTDetStringC = GSTDetStringC & vbCrLf
                    Else
                        ' Local row: CGST and SGST columns in place of IGST.
                        GSTDetStringC = GSTDetStringC & "{TEXT," & DatabaseHandles.CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                        VchType = DatabaseHandles.CacheRecordset.Fields("vchtype").Value

                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If

                        ' CGST cell.
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        End If

                        ' SGST cell.
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        End If


                        ' Optional cess cell.
                        If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                            If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value * -1, 2) & ",12,R}"
                            ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value, 2) & ",12,R}"
                            ElseIf DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value < 0 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value * -1, 2) & ",12,R}"
                            Else
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value, 2) & ",12,R}"
                            End If
                        End If

                        ' Optional additional-cess cell.
                        If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                            If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value * -1, 2) & ",12,R}"
                            ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value, 2) & ",12,R}"
                            ElseIf DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value < 0 Then
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value * -1, 2) & ",12,R}"
                            Else
                                GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value, 2) & ",12,R}"
                            End If
                        End If

                        ' Total tax cell.
                        If DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 2 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        ElseIf DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            GSTDetStringC = GSTDetStringC & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If

                        ' Ends the local row.
                        GSTDetStringC = GSTDetStringC & vbCrLf
                    End If


                    ' Same signed accumulation as in the first loop.
                    TotalIgstAmt = TotalIgstAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("tempIgstamt").Value)
                    TotalCgstAmt = TotalCgstAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("tempCgstamt").Value)
                    TotalSgstAmt = TotalSgstAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("tempSgstamt").Value)
                    ' Cess totals only grow when their column is shown.
                    If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then TotalCess = TotalCess + CDbl(DatabaseHandles.CacheRecordset.Fields("tempCessamt").Value)
                    If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then TotalACess = TotalACess + CDbl(DatabaseHandles.CacheRecordset.Fields("tempAcessamt").Value)
                    TotalTaxAmt = TotalTaxAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("temptaxamt").Value)
                    TotalVchAmt = TotalVchAmt + CDbl(DatabaseHandles.CacheRecordset.Fields("TempActualAmt").Value)

                    ' Advances to the next group. Without it the loop would never reach EOF.
                    DatabaseHandles.CacheRecordset.MoveNext()
                Loop
            End If
        End If

        ' Totals follow the last row's vchtype. For example, a summed tax of -1000 prints as 1000
        ' when VchType is 9.
        If VchType = 9 Then

            TotalIgstAmt = TotalIgstAmt * -1
            TotalCgstAmt = TotalCgstAmt * -1
            TotalSgstAmt = TotalSgstAmt * -1
            TotalCess = TotalCess * -1
            TotalACess = TotalACess * -1
            TotalTaxAmt = TotalTaxAmt * -1
            TotalVchAmt = TotalVchAmt * -1
        ElseIf VchType = 2 Then

            ' vchtype 2 keeps the totals exactly as summed.
            TotalIgstAmt = TotalIgstAmt
            TotalCgstAmt = TotalCgstAmt
            TotalSgstAmt = TotalSgstAmt
            TotalCess = TotalCess
            TotalACess = TotalACess
            TotalTaxAmt = TotalTaxAmt
            TotalVchAmt = TotalVchAmt

        Else
            ' For other vchtypes, the absolute value is taken of each sum, not of each row. For
            ' example, groups of +300 and -100 print as 300 and 100 in their rows, while the total
            ' prints 200.
            If TotalIgstAmt < 0 Then TotalIgstAmt = TotalIgstAmt * -1
            If TotalCgstAmt < 0 Then TotalCgstAmt = TotalCgstAmt * -1
            If TotalSgstAmt < 0 Then TotalSgstAmt = TotalSgstAmt * -1
            If TotalCess < 0 Then TotalCess = TotalCess * -1
            If TotalACess < 0 Then TotalACess = TotalACess * -1
            If TotalTaxAmt < 0 Then TotalTaxAmt = TotalTaxAmt * -1
            If TotalVchAmt < 0 Then TotalVchAmt = TotalVchAmt * -1

        End If

        ' Cess captions and widths are added before the layout branch, so both layouts share them.
        ' Each adds 12, matching the 12-wide cells.
        If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
            GSTDetContentString = "{TEXT,Cess,12,R}"
            HdLineG = HdLineG + 12
        End If

        ' Additional-cess caption. It is appended after Cess, in the same order the row cells are
        ' written.
        If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
            GSTDetContentString = GSTDetContentString & "{TEXT,Add Cess,12,R}"
            HdLineG = HdLineG + 12
        End If


        ' IGST layout when the last row read had LocalInterstate 1.
        If Tmp = 1 Then

            ' 45 = 9 (rate) + 12 (taxable) + 12 (IGST) + 12 (total tax). With both cess columns
            ' the rule becomes 69.
            HdLineG = HdLineG + 45
            ' Header captions in the same order as the row cells, followed by a rule of HdLineG
            ' width.
            GSTDetBorderString = "{BOLD_OFF}" & "{TEXT,Tax Rate,9,L}" & "{TEXT,Taxable Amt.,12,R}" & "{TEXT,IGST,12,R}" & GSTDetContentString & "{TEXT,Total Tax,12,R}" & "{HLINE2,10," & HdLineG & "} " & vbCrLf


            ' Total line is printed bold. Its first cell carries the label in the 9-wide rate
            ' column.
            TotalTaxGSTDetString = "{BOLD_ON}" & "{TEXT,Total,9,L}"
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalTaxAmt, 2) & ",12,R}"

            ' IGST total, already sign-adjusted above.
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalIgstAmt, 2) & ",12,R}"
            ' Optional cess totals, in the same positions as the header captions.
            If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalCess, 2) & ",12,R}"
            If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalACess, 2) & ",12,R}"
            ' Grand total of the tax column.
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalVchAmt, 2) & ",12,R}"

            ' Bold is turned off before the closing rule so that later text is not bold.
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{BOLD_OFF}" & "{HLINE2,10," & HdLineG & "}" & vbCrLf

        Else

            ' 57 = 9 + 12 + 12 + 12 + 12 for rate, taxable, CGST, SGST and total tax. With both
            ' cess columns it becomes 81.
            HdLineG = HdLineG + 57

            ' Only the caption changes. The column still shows the tempSgstamt values.
            If UTCess = True Then
                GSTDetBorderString = "{BOLD_OFF}" & "{TEXT,Tax Rate,9,L}" & "{TEXT,Taxable Amt.,12,R}" & "{TEXT,CGST,12,R}" & "{TEXT,UTGST,12,R}" & GSTDetContentString & "{TEXT,Total Tax,12,R}" & "{HLINE2,10," & HdLineG & "} " & vbCrLf
            Else
                GSTDetBorderString = "{BOLD_OFF}" & "{TEXT,Tax Rate,9,L}" & "{TEXT,Taxable Amt.,12,R}" & "{TEXT,CGST,12,R}" & "{TEXT,SGST,12,R}" & GSTDetContentString & "{TEXT,Total Tax,12,R}" & "{HLINE2,10," & HdLineG & "} " & vbCrLf
            End If

            ' Total line for the CGST/SGST layout.
            TotalTaxGSTDetString = "{BOLD_ON}" & "{TEXT,Total,9,L}"
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalTaxAmt, 2) & ",12,R}"
            ' CGST total followed by SGST total, in header order.
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalCgstAmt, 2) & ",12,R}"
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalSgstAmt, 2) & ",12,R}"
            ' Optional cess totals.
            If EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalCess, 2) & ",12,R}"
            If EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalACess, 2) & ",12,R}"
            ' Grand total of tax.
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{TEXT," & NumberToWords.FormatAmount(TotalVchAmt, 2) & ",12,R}"
            ' Closes the bold total with a rule of the same width as the header rule.
            TotalTaxGSTDetString = TotalTaxGSTDetString & "{BOLD_OFF}" & "{HLINE2,10," & HdLineG & "}" & vbCrLf

        End If


        ' Assigning to the function name sets the return value: header, then rate rows, then the
        ' total line.
        Tax_Summary_Without_HSN = GSTDetBorderString & "" & GSTDetStringC & "" & TotalTaxGSTDetString

    End Function
End Class
