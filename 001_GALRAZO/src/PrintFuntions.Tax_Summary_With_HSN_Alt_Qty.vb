' Builds a printable GST tax summary for one voucher as a string of layout tokens, with one line
' per HSN code and combined tax rate. It reads grouped sums from the gstsummary table. When that
' query reports no rows, it reads the same shape from GSTSummaryOtherVch, both through the shared
' CacheRecordset on CacheConnection. Each row becomes a run of {TEXT,value,width,align} tokens
' ending in a line break, and the same sums add into running totals. Signs depend on voucher type:
' type 9 is negated, type 2 is printed as stored and any other type is printed as an absolute
' value. A heading and a bold total line, chosen from the LocalInterstate value of the last row
' read, wrap the rows into the returned string.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports ADODB


Partial Public Class PrintFuntions
 ''' <summary>
 ''' Returns heading, rows and total line joined together, and TMPVCHCODE selects the voucher's rows
 ''' in both queries. If neither table has rows, the result is only the CGST/SGST heading and a
 ''' total line of zeros, because TMPLOCALSTATE and every total stay at 0.
 ''' </summary>
 Public Function Tax_Summary_With_HSN_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPREPSTR As String = ""
        Dim TMPLOCALSTATE As Integer
        Dim TMPSQL As String
        Dim TMPTAXSTR As String
        Dim TMPTOTTAXAMT As Double
        Dim TMPTOTCGSTAMT As Double
        Dim TMPTOTUTGSTAMT As Double, TMPTOTIGSTAMT As Double
        Dim TMPTOTALT As Double
        Dim TMPTOTSUB As Double
        Dim TMPTAXHEADING As String
        Dim TMPTOTALSTR As String
        Dim TMPVCHTYPE As Integer
        Dim FLAG_INDIAN_UT As Boolean

        ' Read once up front. It only decides whether the intrastate heading labels the sixth
        ' column UTGST or SGST, and the values printed there come from sgstamt either way.
        FLAG_INDIAN_UT = UTStateType()

        ' Totals start at zero so that an empty result still prints a total line of zeros.
        TMPTOTIGSTAMT = 0
        TMPTOTCGSTAMT = 0
        TMPTOTUTGSTAMT = 0
        TMPTOTTAXAMT = 0
        TMPTOTSUB = 0
        TMPTOTALT = 0
        TMPTAXHEADING = ""
        TMPTAXSTR = ""
        TMPTOTALSTR = ""
        TMPLOCALSTATE = 0

        ' Grouping by Vchtype, LocalInterstate, combined rate and HSNCode gives one row per HSN
        ' code and rate. TempPer adds the three rate columns, so 0+9+9 gives 18 for an intrastate
        ' line and 18+0+0 gives 18 for an interstate one. TempActualAmt is the row's total tax,
        ' IGST plus CGST plus SGST.
        TMPSQL = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt," &
            "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty," &
            "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode" &
            " from gstsummary where vchcode=" & TMPVCHCODE & "  " &
            "group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode"
        ' TMPVCHTYPE ends up holding the last row's type. It starts at 0 so an empty result falls
        ' to the absolute-value branch, which leaves zero totals unchanged.
        TMPVCHTYPE = 0


        ' State 1 is adStateOpen. ADO raises an error when Open is called on a recordset that is
        ' already open, so the shared recordset is closed first.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        ' CacheRecordset and CacheConnection belong to the class, so this call discards whatever
        ' the recordset held before.
        CacheRecordset.Open(TMPSQL, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TMPARRAY As String

        TMPARRAY = ""
        ' Rows are printed from this first query only when it reports some; otherwise the same
        ' query shape runs against GSTSummaryOtherVch.
        If CacheRecordset.RecordCount > 0 Then
            Do While Not CacheRecordset.EOF
                ' Overwritten on every row, so after the loop both variables hold the last row's
                ' values, and those alone choose the heading and the sign of the totals.
                TMPLOCALSTATE = CacheRecordset.Fields("LocalInterstate").Value
                TMPVCHTYPE = CacheRecordset.Fields("vchtype").Value
                ' LocalInterstate 1 takes the six-column IGST layout; any other value takes the
                ' seven-column CGST/SGST layout.
                If CacheRecordset.Fields("LocalInterstate").Value = 1 Then
                    ' Each token is {TEXT,value,width,align}: the HSN code sits left-aligned in 12
                    ' characters and the rate, with a percent sign, in 9.
                    TMPTAXSTR = TMPTAXSTR + "{TEXT," & CacheRecordset.Fields("HSNCode").Value & ",12,L}"
                    TMPTAXSTR = TMPTAXSTR + "{TEXT," & CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                    ' Sign rule used for every amount column: type 9 is negated, so a stored -5 is
                    ' passed as 5 and a stored 5 as -5. Type 2 is passed as stored. Any other type
                    ' passes its absolute value by negating only negatives.
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("TempAltQty").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value, 2) & ",12,R}"
                    End If
                    ' Taxable amount column, signed by the same voucher-type rule as the quantity.
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("temptaxamt").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    End If

                    ' Interstate lines print only IGST. Their CGST and SGST sums are left out of
                    ' this row but still enter the running totals below.
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("tempIgstamt").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                    End If
                    ' Total tax for the line is the IGST+CGST+SGST sum from the query, so a row
                    ' with IGST 180 and the other two at 0 shows 180 here.
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    End If
                    ' The line break ends one printed row, and every row in both layouts ends this
                    ' way.
                    TMPTAXSTR = TMPTAXSTR & vbCrLf
                Else
                    ' Same HSN and rate cells as the interstate layout, so the first four columns
                    ' line up under either heading.
                    TMPTAXSTR = TMPTAXSTR + "{TEXT," & CacheRecordset.Fields("HSNCode").Value & ",12,L}"
                    TMPTAXSTR = TMPTAXSTR + "{TEXT," & CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("TempAltQty").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value, 2) & ",12,R}"
                    End If
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("temptaxamt").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                    End If
                    ' Intrastate lines split the tax into two right-aligned 12-character columns,
                    ' CGST then SGST, each signed by the voucher-type rule.
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("tempCgstamt").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                    End If
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("tempSgstamt").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                    End If
                    If TMPVCHTYPE = 9 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    ElseIf TMPVCHTYPE = 2 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    ElseIf CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                    Else
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                    End If
                    TMPTAXSTR = TMPTAXSTR & vbCrLf
                End If
                ' Totals add the raw signed sums, not the printed values, and the sign rule is
                ' applied once after the loop. For type 9 rows of -100 and -50, the total is -150
                ' before negation and is passed on as 150.
                TMPTOTIGSTAMT = TMPTOTIGSTAMT + CacheRecordset.Fields("tempIgstamt").Value
                TMPTOTCGSTAMT = TMPTOTCGSTAMT + CacheRecordset.Fields("tempCgstamt").Value
                TMPTOTUTGSTAMT = TMPTOTUTGSTAMT + CacheRecordset.Fields("tempSgstamt").Value
                TMPTOTTAXAMT = TMPTOTTAXAMT + CacheRecordset.Fields("temptaxamt").Value
                ' TMPTOTSUB collects the total-tax column, TempActualAmt, not a sum of taxable
                ' amounts.
                TMPTOTSUB = TMPTOTSUB + CacheRecordset.Fields("TempActualAmt").Value
                ' Alternate quantity is the quantity that is totalled and printed in the Qty
                ' column.
                TMPTOTALT = TMPTOTALT + CacheRecordset.Fields("TempAltQty").Value
                ' Without MoveNext the EOF test never turns true and the loop does not end.
                CacheRecordset.MoveNext()
            Loop
        Else
            ' Fallback query with the same column list and grouping, so the row-building code
            ' below reads the same field names.
            TMPSQL = "SELECT Vchtype,sum(taxamt) as temptaxamt,sum(igstamt) as tempIgstamt,sum(cgstamt) as tempCgstamt,sum(sgstamt) as tempSgstamt," &
                "LocalInterstate,(IGSTPer+CGSTPer+SGSTPer) as TempPer,sum(ItmMainQty) as TempMainQty,sum(ItmAltQty) as TempAltQty," &
                "sum(ItmSubQty) as TempSubQty,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as TempActualAmt,HSNCode" &
                " from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  " &
                "group by Vchtype,LocalInterstate,(IGSTPer+CGSTPer+SGSTPer),HSNCode"

            ' The recordset from the first query is still open at this point, so it is closed
            ' before reuse.
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(TMPSQL, CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            TMPARRAY = ""

            ' When this second query also reports no rows, nothing is appended and the totals stay
            ' at zero.
            If CacheRecordset.RecordCount > 0 Then
                Do While Not CacheRecordset.EOF
                    ' As in the first branch, the last row read decides the heading and the sign
                    ' of the totals.
                    TMPLOCALSTATE = CacheRecordset.Fields("LocalInterstate").Value
                    TMPVCHTYPE = CacheRecordset.Fields("vchtype").Value
                    ' Same two layouts as the first branch, cell for cell. A change to one layout
                    ' has to be made in both branches so the two tables keep printing alike.
                    If CacheRecordset.Fields("LocalInterstate").Value = 1 Then
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & CacheRecordset.Fields("HSNCode").Value & ",12,L}"
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("TempAltQty").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value, 2) & ",12,R}"
                        End If
                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("temptaxamt").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If

                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("tempIgstamt").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempIgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempIgstamt").Value, 2) & ",12,R}"
                        End If

                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If
                        TMPTAXSTR = TMPTAXSTR & vbCrLf
                    Else
                        ' Intrastate layout for the fallback table: HSN, rate, quantity, taxable
                        ' amount, CGST, SGST and total tax.
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & CacheRecordset.Fields("HSNCode").Value & ",12,L}"
                        TMPTAXSTR = TMPTAXSTR + "{TEXT," & CacheRecordset.Fields("TempPer").Value & "%,9,L}"
                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("TempAltQty").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempAltQty").Value, 2) & ",12,R}"
                        End If
                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("temptaxamt").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("temptaxamt").Value, 2) & ",12,R}"
                        End If
                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("tempCgstamt").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempCgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempCgstamt").Value, 2) & ",12,R}"
                        End If
                        ' The sgstamt sum fills this column whether the heading calls it SGST or
                        ' UTGST.
                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("tempSgstamt").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempSgstamt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("tempSgstamt").Value, 2) & ",12,R}"
                        End If
                        If TMPVCHTYPE = 9 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        ElseIf TMPVCHTYPE = 2 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        ElseIf CacheRecordset.Fields("TempActualAmt").Value < 0 Then
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value * -1, 2) & ",12,R}"
                        Else
                            TMPTAXSTR = TMPTAXSTR + "{TEXT," & ConRupee(CacheRecordset.Fields("TempActualAmt").Value, 2) & ",12,R}"
                        End If
                        TMPTAXSTR = TMPTAXSTR & vbCrLf
                    End If
                    ' Accumulated exactly as in the first branch, as raw signed sums.
                    TMPTOTIGSTAMT = TMPTOTIGSTAMT + CacheRecordset.Fields("tempIgstamt").Value
                    TMPTOTCGSTAMT = TMPTOTCGSTAMT + CacheRecordset.Fields("tempCgstamt").Value
                    TMPTOTUTGSTAMT = TMPTOTUTGSTAMT + CacheRecordset.Fields("tempSgstamt").Value
                    TMPTOTTAXAMT = TMPTOTTAXAMT + CacheRecordset.Fields("temptaxamt").Value
                    TMPTOTSUB = TMPTOTSUB + CacheRecordset.Fields("TempActualAmt").Value
                    TMPTOTALT = TMPTOTALT + CacheRecordset.Fields("TempAltQty").Value
                    CacheRecordset.MoveNext()
                Loop
            End If
        End If

        ' The last row's voucher type signs all totals at once. If a voucher's rows carry
        ' different types, the total line follows only the last one.
        If TMPVCHTYPE = 9 Then
            TMPTOTIGSTAMT = TMPTOTIGSTAMT * -1
            TMPTOTCGSTAMT = TMPTOTCGSTAMT * -1
            TMPTOTUTGSTAMT = TMPTOTUTGSTAMT * -1
            TMPTOTTAXAMT = TMPTOTTAXAMT * -1
            TMPTOTSUB = TMPTOTSUB * -1
            TMPTOTALT = TMPTOTALT * -1
        ElseIf TMPVCHTYPE = 2 Then
            ' Type 2 totals keep the sign they were summed with, matching how type 2 rows are
            ' printed.
            TMPTOTIGSTAMT = TMPTOTIGSTAMT
            TMPTOTCGSTAMT = TMPTOTCGSTAMT
            TMPTOTUTGSTAMT = TMPTOTUTGSTAMT
            TMPTOTTAXAMT = TMPTOTTAXAMT
            TMPTOTSUB = TMPTOTSUB
            TMPTOTALT = TMPTOTALT
        Else
            ' Other types take the absolute value of each total. Rows of -100 and 50 are passed as
            ' 100 and 50, while their sum of -50 becomes 50, so the total need not equal the sum
            ' of the printed rows.
            If TMPTOTIGSTAMT < 0 Then TMPTOTIGSTAMT = TMPTOTIGSTAMT * -1
            If TMPTOTCGSTAMT < 0 Then TMPTOTCGSTAMT = TMPTOTCGSTAMT * -1
            If TMPTOTUTGSTAMT < 0 Then TMPTOTUTGSTAMT = TMPTOTUTGSTAMT * -1
            If TMPTOTTAXAMT < 0 Then TMPTOTTAXAMT = TMPTOTTAXAMT * -1
            If TMPTOTSUB < 0 Then TMPTOTSUB = TMPTOTSUB * -1
            If TMPTOTALT < 0 Then TMPTOTALT = TMPTOTALT * -1
        End If

        ' The heading and total line follow the last row's LocalInterstate, so the IGST layout
        ' appears only when that row is interstate. An empty result leaves 0 and gets the
        ' CGST/SGST layout.
        If TMPLOCALSTATE = 1 Then
            ' Column widths 12+9+12+12+12+12 add up to 69, the length given to the HLINE2 rule
            ' under the heading.
            TMPTAXHEADING = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Qty,12,R}{TEXT,Taxable Amt.,12,R}{TEXT,IGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,69} " & vbCrLf
            ' The total line opens with its label and an empty 9-wide cell, so its figures fall
            ' under Qty, Taxable Amt., IGST and Total Tax.
            TMPTOTALSTR = "{BOLD_ON}{TEXT,Total,12,L}{TEXT,,9,L}"
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTALT, 2) & ",12,R}"
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTTAXAMT, 2) & ",12,R}"
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTIGSTAMT, 2) & ",12,R}"
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTSUB, 2) & ",12,R}"
            ' BOLD_OFF ends the bold run opened at the start of the total line, before the closing
            ' rule.
            TMPTOTALSTR = TMPTOTALSTR + "{BOLD_OFF}{HLINE2,10,69}" & vbCrLf
        Else
            If FLAG_INDIAN_UT Then
                ' Seven columns, 12+9+12*5, give the 81-character rule. The two intrastate
                ' headings differ only in the label of the sixth column.
                TMPTAXHEADING = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Qty,12,R}{TEXT,Taxable Amt.,12,R}{TEXT,CGST,12,R}{TEXT,UTGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,81} " & vbCrLf
            Else
                TMPTAXHEADING = "{BOLD_OFF}{TEXT,HSN Code,12,L}{TEXT,Tax Rate,9,L}{TEXT,Qty,12,R}{TEXT,Taxable Amt.,12,R}{TEXT,CGST,12,R}{TEXT,SGST,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,81} " & vbCrLf
            End If

            ' Same opening cells as the interstate total line, so the figures line up with the
            ' seven-column heading.
            TMPTOTALSTR = "{BOLD_ON}{TEXT,Total,12,L}{TEXT,,9,L}"
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTALT, 2) & ",12,R}"
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTTAXAMT, 2) & ",12,R}"
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTCGSTAMT, 2) & ",12,R}"
            ' TMPTOTUTGSTAMT sums sgstamt, so it fills the SGST or UTGST column under either
            ' heading.
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTUTGSTAMT, 2) & ",12,R}"
            TMPTOTALSTR = TMPTOTALSTR + "{TEXT," & ConRupee(TMPTOTSUB, 2) & ",12,R}"
            TMPTOTALSTR = TMPTOTALSTR + "{BOLD_OFF}{HLINE2,10,81}" & vbCrLf
        End If

        ' Heading first, then the row lines, then the total line. The heading, each row and the
        ' total line carry their own line break.
        TMPREPSTR = TMPTAXHEADING & "" & TMPTAXSTR & "" & TMPTOTALSTR
        ' Assigning to the function name sets the value returned to the caller.
        Tax_Summary_With_HSN_Alt_Qty = TMPREPSTR

    End Function

End Class
