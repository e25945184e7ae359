' Builds a printable HSN-wise GST summary for one voucher as a string of layout tokens such as
' {TEXT,value,width,align}, {BOLD_ON} and {HLINE2,...}. Tax rows are read from gstsummary, grouped
' by voucher type, local/interstate flag, combined tax rate and HSN code. Only when that query
' returns no rows is the same query run against GSTSummaryOtherVch. Each grouped row becomes one
' output line, and its signed amounts are added to running totals. After the loop, the header and
' the total line are chosen from the voucher type and local/interstate flag of the last row read.
' The work goes through the shared DatabaseHandles.Recordset2 on Connection2, so the function
' closes whatever that recordset held and leaves it open on its own query.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the header, then one line per HSN/rate group, then a bold total line, joined in that
    ''' order. With no rows in either table, only the header and an all-zero total line remain, in
    ''' the CGST/SGST layout, because VCHTYPE and LOCALSTATE stay 0.
    ''' </summary>
    Function Tax_Summary_With_HSN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ss As String = ""
        Dim SQ As String
        ' UTStateType is evaluated once, up front. Its result only switches the caption of the
        ' second state-tax column from SGST to UTGST in the local header; the amounts come from
        ' the same sgstamt sums either way.
        Dim IsUtState As Boolean = UTStateType()
        Dim IGSTTotal As Double = 0
        Dim CGSTTotal As Double = 0
        Dim SGSTTotal As Double = 0
        Dim taxamtTotal As Double = 0
        Dim ActualTotal As Double = 0
        Dim header As String = ""
        Dim BOTTOM As String = ""
        Dim TOTAL As String = ""
        Dim DATA As String
        ' LOCALSTATE and VCHTYPE are overwritten on every row. After the loop they hold the last
        ' row's values, which steer the header, the total-line layout and the sign handling of the
        ' totals for the whole summary.
        Dim LOCALSTATE As Integer = 0
        Dim VCHTYPE As Integer
        ' Grouping by IGSTPer+CGSTPer+SGSTPer splits one HSN code into separate lines when it
        ' carries different rates. TempPer is that combined rate, so CGST 9 plus SGST 9 gives 18,
        ' printed as 18%. TempActualAmt is the summed IGST+CGST+SGST of the group and fills the
        ' Total Tax column.
        SQ = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,"
        SQ = SQ & "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
        SQ = SQ & "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode"
        SQ = SQ & " from gstsummary where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode"
        VCHTYPE = 0
        ' A State of 1 is adStateOpen in ADO. The shared recordset must be closed before Open can
        ' be called on it again with a new query.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        DATA = ""
        ' The fallback to GSTSummaryOtherVch runs only when this query yields no rows, so rows
        ' from the two tables are never mixed in one summary.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                LOCALSTATE = CType(DatabaseHandles.Recordset2.Fields("LocalInterstate").Value, Integer)
                VCHTYPE = CType(DatabaseHandles.Recordset2.Fields("vchtype").Value, Integer)
                ' Rows with LocalInterstate = 1 get the five-column interstate layout: HSN, rate,
                ' taxable, IGST and total tax. Any other value gets six columns, with CGST and
                ' SGST in place of IGST. The interstate widths 12+9+12+12+12 add up to the 57 used
                ' by its rule line.
                If DatabaseHandles.Recordset2.Fields("LocalInterstate").Value = 1 Then
                    BOTTOM = BOTTOM + "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                    BOTTOM = BOTTOM + "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                    ' Sign rule used for every amount cell. Voucher type 9 always negates the
                    ' stored sum, type 2 passes it as stored, and any other type passes its
                    ' absolute value. For a stored taxable sum of -1500, type 9 passes 1500 to
                    ' FormatAmount, type 2 passes -1500, and other types pass 1500; a stored 1500
                    ' under type 9 goes in as -1500.
                    If VCHTYPE = 9 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    ElseIf VCHTYPE = 2 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If

                    End If

                    ' Interstate rows print only the IGST sum. Their CGST and SGST sums still go
                    ' into the running totals below.
                    If VCHTYPE = 9 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf VCHTYPE = 2 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value, 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("tempIgstamt").Value < 0 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        End If
                    End If

                    ' Total Tax cell for the group, using the same three-way sign rule as the
                    ' cells before it.
                    If VCHTYPE = 9 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    ElseIf VCHTYPE = 2 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If
                    End If
                    ' CRLF closes the row so that each HSN/rate group occupies one printed line.
                    BOTTOM = BOTTOM & vbCrLf
                Else
                    ' Local layout starts with the same HSN and rate cells as the interstate
                    ' branch. It then adds taxable, CGST, SGST and total tax, 12+9+12*4 = 69 wide,
                    ' to match the local rule line.
                    BOTTOM = BOTTOM + "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                    BOTTOM = BOTTOM + "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                    If VCHTYPE = 9 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    ElseIf VCHTYPE = 2 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    ' CGST cell. IGST is not printed on a local row.
                    If VCHTYPE = 9 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf VCHTYPE = 2 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value, 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("tempCgstamt").Value < 0 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    ' SGST cell. When IsUtState is set, this value sits under the UTGST caption;
                    ' only the header text differs.
                    If VCHTYPE = 9 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf VCHTYPE = 2 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value, 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("tempSgstamt").Value < 0 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        End If
                    End If
                    ' Total Tax cell for the local layout, built from TempActualAmt in the same
                    ' way as in the interstate branch.
                    If VCHTYPE = 9 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    ElseIf VCHTYPE = 2 Then
                        BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    Else
                        If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If
                    End If

                    BOTTOM = BOTTOM & vbCrLf
                End If

                ' Totals add the raw signed sums before any sign rule is applied. For voucher
                ' types other than 2 and 9, the total is therefore the absolute value of the net
                ' sum, not the sum of the printed absolute values. Taxable rows of -300 and 100
                ' print as 300 and 100, but the total comes out as 200.
                IGSTTotal = IGSTTotal + CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value)
                CGSTTotal = CGSTTotal + CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value)
                SGSTTotal = SGSTTotal + CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value)
                taxamtTotal = taxamtTotal + CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value)
                ActualTotal = ActualTotal + CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value)
                ' MoveNext inside the EOF-guarded loop visits each grouped row exactly once.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        Else
            ' The fallback query has the same columns and grouping as the first one; only the
            ' source table changes. The row-building loop below mirrors the first loop, so a
            ' layout or sign change made in one loop has to be repeated in the other.
            SQ = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt,"
            SQ = SQ & "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty,"
            SQ = SQ & "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode"
            SQ = SQ & " from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            DATA = ""
            ' If this query is empty too, no body lines are produced and every total stays 0.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                Do While Not DatabaseHandles.Recordset2.EOF
                    LOCALSTATE = CType(DatabaseHandles.Recordset2.Fields("LocalInterstate").Value, Integer)
                    VCHTYPE = CType(DatabaseHandles.Recordset2.Fields("vchtype").Value, Integer)
                    ' Same interstate/local split and the same sign rule as in the gstsummary
                    ' loop.
                    If DatabaseHandles.Recordset2.Fields("LocalInterstate").Value = 1 Then
                        BOTTOM = BOTTOM + "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                        BOTTOM = BOTTOM + "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                        If VCHTYPE = 9 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        ElseIf VCHTYPE = 2 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                            Else
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                            End If

                        End If

                        If VCHTYPE = 9 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf VCHTYPE = 2 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("tempIgstamt").Value < 0 Then
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                            Else
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value, 2) & ",12,R}"
                            End If
                        End If

                        If VCHTYPE = 9 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        ElseIf VCHTYPE = 2 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                            Else
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                            End If
                        End If
                        BOTTOM = BOTTOM & vbCrLf
                    Else
                        BOTTOM = BOTTOM + "{TEXT," & DatabaseHandles.Recordset2.Fields("HSNCode").Value & ",12,L}"
                        BOTTOM = BOTTOM + "{TEXT," & DatabaseHandles.Recordset2.Fields("TempPer").Value & "%,9,L}"
                        If VCHTYPE = 9 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        ElseIf VCHTYPE = 2 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("temptaxamt").Value < 0 Then
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                            Else
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("temptaxamt").Value, 2) & ",12,R}"
                            End If
                        End If
                        If VCHTYPE = 9 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf VCHTYPE = 2 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("tempCgstamt").Value < 0 Then
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                            Else
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value, 2) & ",12,R}"
                            End If
                        End If
                        If VCHTYPE = 9 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf VCHTYPE = 2 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("tempSgstamt").Value < 0 Then
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                            Else
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value, 2) & ",12,R}"
                            End If
                        End If
                        If VCHTYPE = 9 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        ElseIf VCHTYPE = 2 Then
                            BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        Else
                            If DatabaseHandles.Recordset2.Fields("TempActualAmt").Value < 0 Then
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                            Else
                                BOTTOM = BOTTOM & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value, 2) & ",12,R}"
                            End If
                        End If

                        BOTTOM = BOTTOM & vbCrLf
                    End If

                    ' Same accumulation of raw signed sums as in the first loop, so the fallback
                    ' table's totals follow the same net-then-sign behaviour.
                    IGSTTotal = IGSTTotal + CDbl(DatabaseHandles.Recordset2.Fields("tempIgstamt").Value)
                    CGSTTotal = CGSTTotal + CDbl(DatabaseHandles.Recordset2.Fields("tempCgstamt").Value)
                    SGSTTotal = SGSTTotal + CDbl(DatabaseHandles.Recordset2.Fields("tempSgstamt").Value)
                    taxamtTotal = taxamtTotal + CDbl(DatabaseHandles.Recordset2.Fields("temptaxamt").Value)
                    ActualTotal = ActualTotal + CDbl(DatabaseHandles.Recordset2.Fields("TempActualAmt").Value)
                    DatabaseHandles.Recordset2.MoveNext()
                Loop
            End If
        End If
        ' The sign rule is applied once to the finished totals, using the voucher type of the last
        ' row read.
        If VCHTYPE = 9 Then
            IGSTTotal = IGSTTotal * -1
            CGSTTotal = CGSTTotal * -1
            SGSTTotal = SGSTTotal * -1
            taxamtTotal = taxamtTotal * -1
            ActualTotal = ActualTotal * -1
        ElseIf VCHTYPE = 2 Then
            ' Type 2 keeps the totals exactly as summed, negative values included.
            IGSTTotal = IGSTTotal
            CGSTTotal = CGSTTotal
            SGSTTotal = SGSTTotal
            taxamtTotal = taxamtTotal
            ActualTotal = ActualTotal
        Else
            ' For other types, each total is made non-negative on its own. A taxable total of -200
            ' becomes 200, while an IGST total of 36 stays 36.
            If IGSTTotal < 0 Then IGSTTotal = IGSTTotal * -1
            If CGSTTotal < 0 Then CGSTTotal = CGSTTotal * -1
            If SGSTTotal < 0 Then SGSTTotal = SGSTTotal * -1
            If taxamtTotal < 0 Then taxamtTotal = taxamtTotal * -1
            If ActualTotal < 0 Then ActualTotal = ActualTotal * -1
        End If
        ' LOCALSTATE from the last row chooses between the five-column IGST header and total and
        ' the six-column CGST/SGST pair.
        If LOCALSTATE = 1 Then
            ' Interstate header: five captions whose widths total 57, matched by the HLINE2 width
            ' so the rule spans the table.
            header = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,12,R}{TEXT,IGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,57} " & vbCrLf
            ' The Total label fills the 12-wide HSN column, and an empty 9-wide cell stands in for
            ' the rate column, so the amounts line up under their captions.
            TOTAL = "{BOLD_ON}{TEXT,Total,12,L}{TEXT,,9,L}"
            TOTAL = TOTAL & "{TEXT," & NumberToWords.FormatAmount(taxamtTotal, 2) & ",12,R}"
            TOTAL = TOTAL & "{TEXT," & NumberToWords.FormatAmount(IGSTTotal, 2) & ",12,R}"
            TOTAL = TOTAL & "{TEXT," & NumberToWords.FormatAmount(ActualTotal, 2) & ",12,R}"
            ' BOLD_OFF ends the bold started by BOLD_ON before the closing rule line is drawn.
            TOTAL = TOTAL & "{BOLD_OFF}{HLINE2,10,57}" & vbCrLf
        Else
            ' IsUtState changes only the fourth caption; the column widths and the 69-wide rule
            ' are the same in both headers.
            If IsUtState Then
                header = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,12,R}{TEXT,CGST,12,R}{TEXT,UTGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,69} " & vbCrLf
            Else
                header = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,12,R}{TEXT,CGST,12,R}{TEXT,SGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,69} " & vbCrLf

            End If
            ' The local total line prints CGST and SGST totals; IGSTTotal is not shown in this
            ' layout.
            TOTAL = "{BOLD_ON}{TEXT,Total,12,L}{TEXT,,9,L}"
            TOTAL = TOTAL & "{TEXT," & NumberToWords.FormatAmount(taxamtTotal, 2) & ",12,R}"
            TOTAL = TOTAL & "{TEXT," & NumberToWords.FormatAmount(CGSTTotal, 2) & ",12,R}"
            TOTAL = TOTAL & "{TEXT," & NumberToWords.FormatAmount(SGSTTotal, 2) & ",12,R}"
            TOTAL = TOTAL & "{TEXT," & NumberToWords.FormatAmount(ActualTotal, 2) & ",12,R}"
            TOTAL = TOTAL & "{BOLD_OFF}{HLINE2,10,69}" & vbCrLf
        End If


        ' The order header, body lines, totals gives the printed table shape. Header and TOTAL
        ' each end with CRLF, and so does every body line.
        ss = header & "" & BOTTOM & "" & TOTAL
        Return ss
    End Function

End Class
