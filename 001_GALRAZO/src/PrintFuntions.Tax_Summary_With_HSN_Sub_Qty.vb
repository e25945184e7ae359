' Builds a printer-markup GST summary for one voucher, with one line per HSN code and combined tax
' rate, by reading grouped sums from the gstsummary table and, only when that yields no rows, from
' GSTSummaryOtherVch. Every detail row and total is sign-normalised by voucher type: type 9 is
' negated, type 2 is kept as stored, and others are made positive. Running totals build up while
' the rows are read. The column header and total row are chosen afterwards from the last row's
' LocalInterstate flag and from UTStateType. The shared CacheRecordset and CacheConnection are
' reused, and the recordset is left open on the last query. The result is the header, then the
' detail lines, then the bold total line.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns header plus detail plus total markup, or just a header and a zero total line when
    ''' neither table has rows for TMPVCHCODE. Each cell is a {TEXT,value,width,align} token, and
    ''' each printed line ends with vbCrLf.
    ''' </summary>
    Public Function Tax_Summary_With_HSN_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim retstr As String = ""
        ' Holds the LocalInterstate flag of the most recently read row. After the loops it decides
        ' whether the IGST layout or the CGST/SGST layout is printed; it stays 0 when no rows
        ' exist.
        Dim LocalInterstate As Integer
        Dim TmpQry As String
        Dim totalPrintString As String, ColHead As String, TotalQty As String
        ' Running totals across all grouped rows are summed with their stored signs. The sign rule
        ' is applied only once, after both loops.
        Dim TmpIGSTAmt As Double, TmpOPAltQty As Double
        Dim TmpCGSTAmt As Double, TmpSGSTAmt As Double, TmpActualAmt As Double
        Dim TmpTotalTaxAmt As Double
        ' Holds the voucher type of the last row read; 0 means no row was read. It drives the
        ' per-cell sign rule and the final sign rule on the totals.
        Dim VchType As Integer
        ' Read once up front and used only to choose the UTGST or SGST label in the intra-state
        ' header. The amounts shown under that column come from the SGST sums either way.
        Dim IsUTStateType As Boolean = UTStateType()
        ' Totals start at zero, so an empty result still prints a total row of zeros.
        TmpIGSTAmt = 0 : TmpCGSTAmt = 0 : TmpSGSTAmt = 0 : TmpTotalTaxAmt = 0
        TmpActualAmt = 0 : TmpOPAltQty = 0
        ' These three strings are concatenated into the return value. Any left empty contributes
        ' nothing.
        ColHead = "" : totalPrintString = "" : TotalQty = ""
        LocalInterstate = 0
        ' Each grouped row carries summed taxable, IGST, CGST and SGST amounts, plus summed main,
        ' alt and sub quantities.
        TmpQry = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,"
        ' TempPer adds the three tax percentages into one rate. For example, CGST 9 plus SGST 9
        ' gives 18, which prints as "18%", and IGST 18 alone also gives 18.
        TmpQry = TmpQry & "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
        ' TempActualAmt is the sum of the three tax amounts, printed under "Total Tax". For
        ' example, CGST 90 plus SGST 90 plus IGST 0 gives 180.
        TmpQry = TmpQry & "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode"
        ' Grouping by voucher type, interstate flag, combined rate and HSN code gives one printed
        ' line per HSN and rate pair. Items with the same HSN but different rates therefore get
        ' separate lines. The Long voucher code is concatenated unquoted as a number.
        TmpQry = TmpQry & " from gstsummary where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode"
        ' Set to 0 before any read so the final sign rule falls into the absolute-value branch
        ' when no rows are found.
        VchType = 0
        ' The shared recordset may still be open from an earlier call (State 1 is adStateOpen),
        ' and ADO raises an error when Open is called on an already open recordset.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        ' Opens against the shared CacheConnection. The recordset stays open after this method
        ' returns.
        CacheRecordset.Open(TmpQry, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' A zero count sends control to the fallback query on GSTSummaryOtherVch, which has the
        ' same column layout.
        If CacheRecordset.RecordCount > 0 Then
            Do While CacheRecordset.EOF = False
                ' Overwritten on every row, so after the loop it reflects only the last group
                ' read.
                LocalInterstate = CacheRecordset.Fields("LocalInterstate").Value
                VchType = CacheRecordset.Fields("vchtype").Value
                ' Value 1 selects the six-column IGST line. Any other value selects the
                ' seven-column CGST/SGST line.
                If CacheRecordset.Fields("LocalInterstate").Value = 1 Then
                    ' The HSN code sits left-aligned in a 12-wide cell. The tax rate follows in a
                    ' 9-wide cell.
                    totalPrintString = totalPrintString & "{TEXT," & CacheRecordset.Fields("HSNCode").Value & ",12,L}"
                    totalPrintString = totalPrintString & "{TEXT," & CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                    If VchType = 9 Then
                        ' Sign rule used for every numeric cell: type 9 is negated, type 2 prints
                        ' as stored, and other types print the absolute value. For example, a
                        ' TempAltQty of -5 prints as 5 for type 9 or type 7, but as -5 for type 2.
                        totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value * -1) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value) & ",12,R}"
                    Else
                        ' For voucher types other than 9 and 2, the quantity and amounts print as
                        ' positive numbers whichever sign they were stored with.
                        If CacheRecordset.Fields("TempAltQty").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value * -1) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value) & ",12,R}"
                        End If
                    End If
                    If VchType = 9 Then
                        ' Taxable amount column, formatted to two decimals by
                        ' NumberToWords.FormatAmount. For example, a summed temptaxamt of -1000 on
                        ' a type 9 voucher prints as 1000.00.
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    Else
                        If CacheRecordset.Fields("temptaxamt").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    If VchType = 9 Then
                        ' The IGST amount fills the single tax column of the interstate layout.
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                    Else
                        If CacheRecordset.Fields("tempIgstamt").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    If VchType = 9 Then
                        ' Total Tax column. For example, IGST 180, CGST 0 and SGST 0 give a
                        ' TempActualAmt of 180, which prints as 180.00.
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    Else
                        If CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If
                    End If
                    ' Ends one interstate detail line. The line has six cells, 12+9+12+12+12+12 =
                    ' 69 characters wide, which matches HLINE2,10,69.
                    totalPrintString = totalPrintString & vbCrLf
                Else
                    ' Intra-state line: the same HSN and rate cells as the interstate line, then
                    ' separate CGST and SGST columns in place of IGST.
                    totalPrintString = totalPrintString & "{TEXT," & CacheRecordset.Fields("HSNCode").Value & ",12,L}"
                    totalPrintString = totalPrintString & "{TEXT," & CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                    If VchType = 9 Then
                        totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value * -1) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value) & ",12,R}"
                    Else
                        If CacheRecordset.Fields("TempAltQty").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value * -1) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value) & ",12,R}"
                        End If
                    End If
                    If VchType = 9 Then
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    Else
                        If CacheRecordset.Fields("temptaxamt").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    If VchType = 9 Then
                        ' CGST column, using the same sign rule by voucher type as the other
                        ' cells.
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                    Else
                        If CacheRecordset.Fields("tempCgstamt").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    If VchType = 9 Then
                        ' SGST amounts fill this column even when the header reads UTGST.
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                    Else
                        If CacheRecordset.Fields("tempSgstamt").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    If VchType = 9 Then
                        ' Total Tax column for the intra-state line.
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    ElseIf VchType = 2 Then
                        totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    Else
                        If CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If
                    End If
                    ' Ends one intra-state line. The line has seven cells, 12+9+12*5 = 81
                    ' characters wide, which matches HLINE2,10,81.
                    totalPrintString = totalPrintString & vbCrLf
                End If
                ' The totals add the raw signed values, not the printed ones. For example, rows of
                ' -100 and 40 on a non-9, non-2 voucher print as 100 and 40, but the total sums to
                ' -60 and later prints as 60.
                TmpIGSTAmt += CDbl(CacheRecordset.Fields("tempIgstamt").Value)
                TmpCGSTAmt += CDbl(CacheRecordset.Fields("tempCgstamt").Value)
                TmpSGSTAmt += CDbl(CacheRecordset.Fields("tempSgstamt").Value)
                ' The taxable-amount total feeds the "Taxable Amt." cell of the total row.
                TmpTotalTaxAmt += CDbl(CacheRecordset.Fields("temptaxamt").Value)
                ' The sum of the per-row tax totals equals IGST + CGST + SGST summed over all
                ' rows.
                TmpActualAmt += CDbl(CacheRecordset.Fields("TempActualAmt").Value)
                ' Only the alternate quantity is totalled and printed. The main and sub quantity
                ' sums are read by the query but never used here.
                TmpOPAltQty += CDbl(CacheRecordset.Fields("TempAltQty").Value)
                ' Advances the shared recordset. Without this call EOF never becomes true and the
                ' loop does not end.
                CacheRecordset.MoveNext()
            Loop
        Else
            ' Fallback query with the same columns and grouping as the first one, run against
            ' GSTSummaryOtherVch. It runs only when gstsummary has no rows for this voucher.
            TmpQry = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,"
            TmpQry = TmpQry & "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
            TmpQry = TmpQry & "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode"
            TmpQry = TmpQry & " from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode"
            ' The first recordset is still open here, so it is closed before it is reopened on the
            ' fallback query.
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TmpQry, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' If the fallback also returns nothing, no detail lines are added, and VchType and
            ' LocalInterstate stay 0.
            If CacheRecordset.RecordCount > 0 Then
                Do While CacheRecordset.EOF = False
                    LocalInterstate = CacheRecordset.Fields("LocalInterstate").Value
                    VchType = CacheRecordset.Fields("vchtype").Value
                    ' Same interstate and intra-state split and the same cell rules as the first
                    ' loop, applied to the fallback rows.
                    If CacheRecordset.Fields("LocalInterstate").Value = 1 Then
                        totalPrintString = totalPrintString & "{TEXT," & CacheRecordset.Fields("HSNCode").Value & ",12,L}"
                        totalPrintString = totalPrintString & "{TEXT," & CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value * -1) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("TempAltQty").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value * -1) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value) & ",12,R}"
                            End If
                        End If
                        ' Taxable amount for fallback rows follows the same sign rule by voucher
                        ' type.
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("temptaxamt").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                            End If
                        End If
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("tempIgstamt").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                            End If
                        End If
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                            End If
                        End If
                        ' Ends an interstate fallback line, six cells wide.
                        totalPrintString = totalPrintString & vbCrLf
                    Else
                        ' Intra-state fallback line with separate CGST and SGST columns.
                        totalPrintString = totalPrintString & "{TEXT," & CacheRecordset.Fields("HSNCode").Value & ",12,L}"
                        totalPrintString = totalPrintString & "{TEXT," & CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value * -1) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("TempAltQty").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value * -1) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & KPAltQtyFormat(CacheRecordset.Fields("TempAltQty").Value) & ",12,R}"
                            End If
                        End If
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("temptaxamt").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                            End If
                        End If

                        ' CGST cell for the fallback intra-state line.
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("tempCgstamt").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                            End If
                        End If
                        ' SGST cell for the fallback line, printed under SGST or UTGST depending
                        ' on UTStateType.
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("tempSgstamt").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                            End If
                        End If
                        ' Total Tax cell for the fallback line.
                        If VchType = 9 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        ElseIf VchType = 2 Then
                            totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        Else
                            If CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                            Else
                                totalPrintString = totalPrintString & "{TEXT," & NumberToWords.FormatAmount(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                            End If
                        End If
                        totalPrintString = totalPrintString & vbCrLf
                    End If
                    ' Fallback totals accumulate into the same variables, with signs as stored,
                    ' just as in the first loop.
                    TmpIGSTAmt += CDbl(CacheRecordset.Fields("tempIgstamt").Value)
                    TmpCGSTAmt += CDbl(CacheRecordset.Fields("tempCgstamt").Value)
                    TmpSGSTAmt += CDbl(CacheRecordset.Fields("tempSgstamt").Value)
                    TmpTotalTaxAmt += CDbl(CacheRecordset.Fields("temptaxamt").Value)
                    TmpActualAmt += CDbl(CacheRecordset.Fields("TempActualAmt").Value)
                    TmpOPAltQty += CDbl(CacheRecordset.Fields("TempAltQty").Value)
                    CacheRecordset.MoveNext()
                Loop
            End If
        End If
        ' The voucher type of the last row read sets the sign of every total. For example, type 9
        ' totals of -150 become 150.
        If VchType = 9 Then
            TmpIGSTAmt = TmpIGSTAmt * -1
            TmpCGSTAmt = TmpCGSTAmt * -1
            TmpSGSTAmt = TmpSGSTAmt * -1
            TmpTotalTaxAmt = TmpTotalTaxAmt * -1
            TmpActualAmt = TmpActualAmt * -1
            TmpOPAltQty = TmpOPAltQty * -1
        ElseIf VchType = 2 Then
            ' Type 2 totals stay as summed, so a negative sum prints negative.
            TmpIGSTAmt = TmpIGSTAmt
            TmpCGSTAmt = TmpCGSTAmt
            TmpSGSTAmt = TmpSGSTAmt
            TmpTotalTaxAmt = TmpTotalTaxAmt
            TmpActualAmt = TmpActualAmt
            TmpOPAltQty = TmpOPAltQty
        Else
            ' Other voucher types, including the no-rows case where VchType is 0, show each total
            ' as its absolute value.
            If TmpIGSTAmt < 0 Then TmpIGSTAmt = TmpIGSTAmt * -1
            If TmpCGSTAmt < 0 Then TmpCGSTAmt = TmpCGSTAmt * -1
            If TmpSGSTAmt < 0 Then TmpSGSTAmt = TmpSGSTAmt * -1
            If TmpTotalTaxAmt < 0 Then TmpTotalTaxAmt = TmpTotalTaxAmt * -1
            If TmpActualAmt < 0 Then TmpActualAmt = TmpActualAmt * -1
            If TmpOPAltQty < 0 Then TmpOPAltQty = TmpOPAltQty * -1
        End If
        ' The layout follows the last row's flag only. The header and total row match the detail
        ' lines when every row shares one LocalInterstate value.
        If LocalInterstate = 1 Then
            ' Interstate header with six columns, followed by a 69-wide rule that matches the
            ' detail width.
            ColHead = "{BOLD_OFF}" & "{TEXT,HSN Code,12,L}" & "{TEXT,Tax Rate,9,L}" & "{TEXT,Qty,12,R}" & "{TEXT,Taxable Amt.,12,R}" & "{TEXT,IGST,12,R}" & "{TEXT,Total Tax,12,R}" & "{HLINE2,10,69} " & vbCrLf
            ' An empty 9-wide cell sits under Tax Rate so the totals line up with the detail
            ' columns.
            TotalQty = "{BOLD_ON}" & "{TEXT,Total,12,L}" & "{TEXT,,9,L}"
            ' Quantity total, formatted by KPAltQtyFormat in the same way as the detail cells.
            TotalQty = TotalQty & "{TEXT," & KPAltQtyFormat(TmpOPAltQty) & ",12,R}"
            TotalQty = TotalQty & "{TEXT," & NumberToWords.FormatAmount(TmpTotalTaxAmt, 2) & ",12,R}"
            TotalQty = TotalQty & "{TEXT," & NumberToWords.FormatAmount(TmpIGSTAmt, 2) & ",12,R}"
            TotalQty = TotalQty & "{TEXT," & NumberToWords.FormatAmount(TmpActualAmt, 2) & ",12,R}"
            ' Bold is switched off after the totals, and a closing rule of the same 69 width ends
            ' the block.
            TotalQty = TotalQty & "{BOLD_OFF}" & "{HLINE2,10,69}" & vbCrLf
        Else
            ' The header label switches between UTGST and SGST, while the column position and its
            ' SGST-sourced values stay the same.
            If IsUTStateType Then
                ' Seven-column header with an 81-wide rule, matching the intra-state detail lines.
                ColHead = "{BOLD_OFF}" & "{TEXT,HSN Code,12,L}" & "{TEXT,Tax Rate,9,L}" & "{TEXT,Qty,12,R}" & "{TEXT,Taxable Amt.,12,R}" & "{TEXT,CGST,12,R}" & "{TEXT,UTGST,12,R}" & "{TEXT,Total Tax,12,R}" & "{HLINE2,10,81} " & vbCrLf
            Else
                ColHead = "{BOLD_OFF}" & "{TEXT,HSN Code,12,L}" & "{TEXT,Tax Rate,9,L}" & "{TEXT,Qty,12,R}" & "{TEXT,Taxable Amt.,12,R}" & "{TEXT,CGST,12,R}" & "{TEXT,SGST,12,R}" & "{TEXT,Total Tax,12,R}" & "{HLINE2,10,81} " & vbCrLf
            End If
            ' The intra-state total row opens with the same label and empty rate cell as the
            ' interstate one.
            TotalQty = "{BOLD_ON}" & "{TEXT,Total,12,L}" & "{TEXT,,9,L}"
            TotalQty = TotalQty & "{TEXT," & KPAltQtyFormat(TmpOPAltQty) & ",12,R}"
            TotalQty = TotalQty & "{TEXT," & NumberToWords.FormatAmount(TmpTotalTaxAmt, 2) & ",12,R}"
            TotalQty = TotalQty & "{TEXT," & NumberToWords.FormatAmount(TmpCGSTAmt, 2) & ",12,R}"
            ' The SGST total sits under the SGST or UTGST heading.
            TotalQty = TotalQty & "{TEXT," & NumberToWords.FormatAmount(TmpSGSTAmt, 2) & ",12,R}"
            TotalQty = TotalQty & "{TEXT," & NumberToWords.FormatAmount(TmpActualAmt, 2) & ",12,R}"
            ' The closing rule of 81 matches the seven-column width.
            TotalQty = TotalQty & "{BOLD_OFF}" & "{HLINE2,10,81}" & vbCrLf
        End If
        ' The header, detail lines and total row are joined in that order.
        retstr = ColHead & "" & totalPrintString & "" & TotalQty
        Return retstr
    End Function

End Class
