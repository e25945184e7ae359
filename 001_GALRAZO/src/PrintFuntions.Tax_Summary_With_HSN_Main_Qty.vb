' Builds printable markup for a GST tax summary of one voucher, with one row per HSN code and tax
' rate and a closing total row. It reads grouped sums from the gstsummary table and, only when
' that returns no rows, runs the same query against GSTSummaryOtherVch. Each row is written as a
' run of {TEXT,value,width,align} tokens, and running totals are gathered in the same loop. After
' the loop, the header and total layout is picked from the LocalInterstate flag and the
' UTStateType result. The method uses the shared DatabaseHandles.Recordset2 and Connection2, so it
' closes any open recordset on that handle before querying and leaves its own recordset open when
' it returns.
Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns three blocks joined by CRLF: the column header line, the per-row lines, and the bold
    ''' total line. When both tables have no rows for the voucher, the row block is empty and the
    ''' totals all show zero.
    ''' </summary>
    Function Tax_Summary_With_HSN_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SqlStr As String
        Dim TmpLocalInterstate As Integer
        Dim TMPNetAmt As Double
        Dim TMPTmpStr As String
        Dim TMPCGST As Double
        Dim TMPStr As String
        Dim TMPIGST As Double
        Dim TMPReturnStr As String
        Dim TMPSGST As Double, TMPUTGST As Double, TMPTaxable As Double
        Dim TMPQty As Double
        Dim TMPTotalStr As String
        Dim TMPVchType As Integer
        Dim UtState As Boolean

        ' Read once here, it only decides whether the third tax column is labelled UTGST or SGST.
        ' The values in that column come from sgstamt either way.
        UtState = UTStateType()

        ' These totals must start at zero because both loops only add to them.
        TMPIGST = 0 : TMPCGST = 0 : TMPUTGST = 0 : TMPTaxable = 0 : TMPNetAmt = 0
        TMPQty = 0 : TMPReturnStr = "" : TMPStr = "" : TMPTotalStr = ""

        ' Stays 0 when no rows are found, and in that case the CGST/SGST header layout is used.
        TmpLocalInterstate = 0

        ' The query groups by voucher type, local/interstate flag, combined rate and HSN code, so
        ' each printed row is one HSN and rate pair. TempPer adds the three percent columns: for
        ' example IGST 18 with CGST 0 and SGST 0 gives 18, and CGST 9 with SGST 9 gives 18, so
        ' both print as "18%". TempActualAmt is the group's total tax across the three components.
        SqlStr = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,"
        SqlStr += "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
        SqlStr += "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode"
        SqlStr += " from gstsummary where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode"
        TMPVchType = 0
        ' State 1 is adStateOpen, and Open fails on a recordset that is already open, so any
        ' earlier use of the shared handle is closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPTmpStr = ""
        ' The fallback query against GSTSummaryOtherVch runs only when this count is not above
        ' zero.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Overwritten on every row, so after the loop it holds the flag of the last row
                ' read. That value alone decides the header and total layout below.
                TmpLocalInterstate = DatabaseHandles.Recordset2.Fields("LocalInterstate").Value
                TMPVchType = DatabaseHandles.Recordset2.Fields("vchtype").Value
                ' A flag of 1 gives the six-column IGST row. Any other value gives the
                ' seven-column row with separate CGST and SGST amounts.
                If DatabaseHandles.Recordset2.Fields("LocalInterstate").Value = 1 Then
                    TMPStr = TMPStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                    ' The rate column is 9 wide and left-aligned. Every numeric column is 12 wide
                    ' and right-aligned, matching the header tokens built after the loop.
                    TMPStr = TMPStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                    ' Each printed figure is shown as its absolute value, so a negative group sum
                    ' of -5 prints as 5, with no sign or marker.
                    If DatabaseHandles.Recordset2.Fields("TempMainQty").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("TempMainQty").Value * -1) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("TempMainQty").Value) & ",12,R}"
                    End If
                    If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                    End If
                    If DatabaseHandles.Recordset2.Fields("tempIgstamt").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value, 2) & ",12,R}"
                    End If
                    If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    End If
                    ' Each row ends with CRLF, so every group is printed on its own line.
                    TMPStr = TMPStr & vbCrLf
                Else
                    ' For non-IGST rows the layout adds the CGST and SGST columns in place of the
                    ' single IGST column. The first three cells are built the same way as in the
                    ' IGST branch.
                    TMPStr = TMPStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                    TMPStr = TMPStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                    If DatabaseHandles.Recordset2.Fields("TempMainQty").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("TempMainQty").Value * -1) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("TempMainQty").Value) & ",12,R}"
                    End If
                    If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                    End If
                    If DatabaseHandles.Recordset2.Fields("tempCgstamt").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value, 2) & ",12,R}"
                    End If
                    If DatabaseHandles.Recordset2.Fields("tempSgstamt").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value, 2) & ",12,R}"
                    End If
                    If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    End If
                    TMPStr = TMPStr & vbCrLf
                End If

                ' Tax and taxable totals are summed with their signs, and only the final sum is
                ' made positive below. For example, taxable rows of 100 and -40 give a total of
                ' 60.
                TMPIGST = TMPIGST + CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value)
                TMPCGST = TMPCGST + CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value)
                TMPUTGST = TMPUTGST + CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value)
                TMPTaxable = TMPTaxable + CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value)
                TMPNetAmt = TMPNetAmt + CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value)
                ' Quantity differs from the amounts because each row's absolute value is added.
                ' Rows of 5 and -2 total 7, not 3.
                If DatabaseHandles.Recordset2.Fields("TempMainQty").Value < 0 Then
                    TMPQty = TMPQty + CDbl(DatabaseHandles.Recordset2.Fields("TempMainQty").Value) * -1
                Else
                    TMPQty = TMPQty + CDbl(DatabaseHandles.Recordset2.Fields("TempMainQty").Value)
                End If
                ' MoveNext must run on every pass or the EOF loop never ends.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        Else
            ' Runs only when gstsummary had no rows for this voucher. The query is the same except
            ' for the table name, so the rows and totals have the same shape.
            SqlStr = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,"
            SqlStr += "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
            SqlStr += "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode"
            SqlStr += " from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            TMPTmpStr = ""
            ' If this table is also empty, nothing is added, and the function returns a header and
            ' an all-zero total row in the CGST/SGST layout.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                Do While Not DatabaseHandles.Recordset2.EOF
                    ' As in the first loop, the last row's flag decides the layout after the loop.
                    TmpLocalInterstate = DatabaseHandles.Recordset2.Fields("LocalInterstate").Value
                    TMPVchType = DatabaseHandles.Recordset2.Fields("vchtype").Value
                    If DatabaseHandles.Recordset2.Fields("LocalInterstate").Value = 1 Then
                        TMPStr = TMPStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                        TMPStr = TMPStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                        If DatabaseHandles.Recordset2.Fields("TempMainQty").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("TempMainQty").Value * -1) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("TempMainQty").Value) & ",12,R}"
                        End If
                        If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If
                        If DatabaseHandles.Recordset2.Fields("tempIgstamt").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        End If
                        If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If
                        TMPStr = TMPStr & vbCrLf
                    Else
                        TMPStr = TMPStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                        TMPStr = TMPStr & "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                        If DatabaseHandles.Recordset2.Fields("TempMainQty").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("TempMainQty").Value * -1) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("TempMainQty").Value) & ",12,R}"
                        End If
                        If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If
                        If DatabaseHandles.Recordset2.Fields("tempCgstamt").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        End If
                        If DatabaseHandles.Recordset2.Fields("tempSgstamt").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        End If
                        If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPStr = TMPStr & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If
                        TMPStr = TMPStr & vbCrLf
                    End If

                    ' Accumulation matches the first loop: amounts are summed with their signs,
                    ' and quantity adds absolute values.
                    TMPIGST = TMPIGST + CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value)
                    TMPCGST = TMPCGST + CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value)
                    TMPUTGST = TMPUTGST + CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value)
                    TMPTaxable = TMPTaxable + CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value)
                    TMPNetAmt = TMPNetAmt + CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value)
                    If DatabaseHandles.Recordset2.Fields("TempMainQty").Value < 0 Then
                        TMPQty = TMPQty + CDbl(DatabaseHandles.Recordset2.Fields("TempMainQty").Value) * -1
                    Else
                        TMPQty = TMPQty + CDbl(DatabaseHandles.Recordset2.Fields("TempMainQty").Value)
                    End If
                    DatabaseHandles.Recordset2.MoveNext()
                Loop
            End If
        End If
        ' The totals are turned positive only after all rows are summed, so a credit-type voucher
        ' whose groups are all negative prints positive totals, like its rows.
        If TMPIGST < 0 Then
            TMPIGST = TMPIGST * -1
        End If
        If TMPCGST < 0 Then
            TMPCGST = TMPCGST * -1
        End If
        If TMPUTGST < 0 Then
            TMPUTGST = TMPUTGST * -1
        End If
        If TMPTaxable < 0 Then
            TMPTaxable = TMPTaxable * -1
        End If
        If TMPNetAmt < 0 Then
            TMPNetAmt = TMPNetAmt * -1
        End If
        ' TMPQty is built only from absolute values, so this branch is reached only if those
        ' additions produce a negative sum.
        If TMPQty < 0 Then
            TMPQty = TMPQty * -1
        End If


        ' When rows mix flag values, this test uses only the last row's flag. Rows built with the
        ' other layout then have a column count that does not match the header.
        If TmpLocalInterstate = 1 Then
            ' Here the header, the IGST rows and the total all use six columns, with the rule
            ' width set to 69. The seven-column layout uses 81.
            TMPReturnStr = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Qty,12,R}{TEXT,Taxable Amt.,12,R}{TEXT,IGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,69} " & vbCrLf
            ' The empty 9-wide TEXT cell keeps the Tax Rate column blank, so the totals line up
            ' under Qty and the amount columns.
            TMPTotalStr = "{BOLD_ON}{TEXT,Total,12,L}{TEXT,,9,L}"
            TMPTotalStr = TMPTotalStr & "{TEXT," & KPAltQtyFormat(TMPQty) & ",12,R}"
            TMPTotalStr = TMPTotalStr & "{TEXT," & NumberToWords.FormatAmount(TMPTaxable, 2) & ",12,R}"
            TMPTotalStr = TMPTotalStr & "{TEXT," & NumberToWords.FormatAmount(TMPIGST, 2) & ",12,R}"
            TMPTotalStr = TMPTotalStr & "{TEXT," & NumberToWords.FormatAmount(TMPNetAmt, 2) & ",12,R}"
            ' Bold is turned off again before the closing rule, so the bold setting does not carry
            ' past the total row.
            TMPTotalStr = TMPTotalStr & "{BOLD_OFF}{HLINE2,10,69}" & vbCrLf
        Else
            ' Only the label changes between UTGST and SGST. Both header variants have the same
            ' seven columns and widths.
            If UtState = True Then
                TMPReturnStr = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Qty,12,R}{TEXT,Taxable Amt.,12,R}{TEXT,CGST,12,R}{TEXT,UTGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,81} " & vbCrLf
            Else
                TMPReturnStr = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Qty,12,R}{TEXT,Taxable Amt.,12,R}{TEXT,CGST,12,R}{TEXT,SGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,81} " & vbCrLf
            End If
            TMPTotalStr = "{BOLD_ON}{TEXT,Total,12,L}{TEXT,,9,L}"
            TMPTotalStr = TMPTotalStr & "{TEXT," & KPAltQtyFormat(TMPQty) & ",12,R}"
            TMPTotalStr = TMPTotalStr & "{TEXT," & NumberToWords.FormatAmount(TMPTaxable, 2) & ",12,R}"
            TMPTotalStr = TMPTotalStr & "{TEXT," & NumberToWords.FormatAmount(TMPCGST, 2) & ",12,R}"
            ' TMPUTGST is summed from sgstamt, so this column shows the same figures whether it is
            ' labelled UTGST or SGST.
            TMPTotalStr = TMPTotalStr & "{TEXT," & NumberToWords.FormatAmount(TMPUTGST, 2) & ",12,R}"
            TMPTotalStr = TMPTotalStr & "{TEXT," & NumberToWords.FormatAmount(TMPNetAmt, 2) & ",12,R}"
            TMPTotalStr = TMPTotalStr & "{BOLD_OFF}{HLINE2,10,81}" & vbCrLf
        End If

        ' The header already ends with CRLF, so the extra vbCrLf here adds a blank line before the
        ' rows. The trailing vbCrLf on the last row plus the next one adds a blank line before the
        ' total.
        Tax_Summary_With_HSN_Main_Qty = TMPReturnStr & vbCrLf & TMPStr & vbCrLf & TMPTotalStr
    End Function
End Class
