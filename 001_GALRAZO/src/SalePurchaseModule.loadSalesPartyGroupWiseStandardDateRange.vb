' Builds a party-wise sales report for a date range into a ListView, as part of the
' SalePurchaseModule partial class. The one method first honours an abort request and clears the
' list. It then lays out columns from the mode and switches in ReportFilters, and runs one grouped
' SQL query over Master1 and tran2 through ADODB. It walks the recordset to add one row per party
' while adding each numeric column into Throw_Total_Footer, then passes those totals to
' OpusFooterTotal. The column order set up first must match the order values are written into each
' row, because both are driven by the same filters.
Imports ADODB
Partial Public Class SalePurchaseModule

    ''' <summary>
    ''' ReportFilters is read by index: 0 and 1 give an optional group filter flag and name, 2 and 3
    ''' the from and to dates, 4 adds a join to tran1, 5 shows amounts, 7 picks the mode, 8 shows
    ''' voucher counts and 9 shows the tax column; 6 is only copied into each row's Tag.
    ''' ReportReload and Throw_Total_Footer are ByRef because both are changed for the caller.
    ''' </summary>
    Public Sub loadSalesPartyGroupWiseStandardDateRange(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The company date type is compared with this constant twice: once to choose the date
        ' format of the range header and once to choose the tax column caption.
        Const ADCode As String = CompanyDateTypeAD
        Dim ReportRowNo As Long
        ' When the refresh box is ticked and a load has already happened, the method only raises
        ' both global flags, hides the progress bar and returns, leaving the current list
        ' untouched.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks that a load has started, so the next call with RefreshReport ticked takes the
        ' early exit above.
        ReportReload = True
        LableHading.Text = "Party Wise Sales (Date Range)"

        ' Both items and columns are removed, because the column set differs between modes and
        ' switches.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Header and footer labels, and the footer total array, are prepared before any column
        ' exists; the row loop later adds into Throw_Total_Footer by column index.
        Call fillFootHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Account Name", 330, HorizontalAlignment.Left)
        ' Each mode adds the account column, then quantity columns, then amount columns if filter
        ' 5 is "Y", then one tax column if filter 9 is "Y", then voucher counts if filter 8 is
        ' "Y". The row loop writes values in this same order, so a column added or moved here must
        ' be matched there. A mode text matching none of the four branches leaves only the account
        ' column and adds no rows.
        If ReportFilters(7) = "Sales Only" Then
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                ' The tax column caption alone varies: "Vat Amt" for the AD date type, otherwise
                ' "GST Amt" unless the GST type is "VAT", which gives "TRN/TIN Amt". The value
                ' written into the column is the same in every case.
                If AppGlobals.Comp_CompanyDateType = ADCode Then
                    MastList.Columns.Add("Vat Amt", 100, HorizontalAlignment.Right)
                Else
                    If AppGlobals.Comp_GSTType <> "VAT" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Left)
                    End If
                End If
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters(7) = "Sales Return Only" Then
            MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                If AppGlobals.Comp_CompanyDateType = ADCode Then
                    MastList.Columns.Add("Vat Amt", 100, HorizontalAlignment.Right)
                Else
                    If AppGlobals.Comp_GSTType <> "VAT" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Left)
                    End If
                End If
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters(7) = "Net Sale" Then
            MastList.Columns.Add("Nett Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Nett Amt", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                If AppGlobals.Comp_CompanyDateType = ADCode Then
                    MastList.Columns.Add("Vat Amt", 100, HorizontalAlignment.Right)
                Else
                    If AppGlobals.Comp_GSTType <> "VAT" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Left)
                    End If
                End If
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of vch(Sale)", 100, HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters(7) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sales Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sales Amt", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                If AppGlobals.Comp_CompanyDateType = ADCode Then
                    MastList.Columns.Add("Vat Amt", 100, HorizontalAlignment.Right)
                Else
                    If AppGlobals.Comp_GSTType <> "VAT" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Left)
                    End If
                End If
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of vch(Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch(Sale Return)", 100, HorizontalAlignment.Right)
            End If
        End If

        ' Column generation, detail view and grid settings are applied after all columns exist,
        ' and the saved grid layout is loaded under the report's own key.
        Call autoGenerateColumn(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call loadgrid_GridControl("SalesPartyGroupWiseStandardDateRange", MastList)

        Dim lvitmfoot As ListViewItem
        ' Holds one row's cell texts; each row writes from index 0 upward, and the layout above
        ' needs at most ten entries.
        Dim tmpArr(150) As String
        Dim cnt As Integer
        Dim tmpMastName As String
        Dim tmpMastCode As String
        Dim tmpSaleQty As Double
        Dim tmpSaleRtnQty As Double
        Dim tmpSaleAmt As Double
        Dim tmpSaleRtnAmt As Double
        Dim tmpSaleVch As Double
        Dim tmpSaleRtnVch As Double
        Dim tmpSaleGst As Double
        Dim tmpSalerturnGst As Double
        Dim tmpNetSaleQty As Double
        Dim tmpNetSaleAmt As Double
        Dim tmpNetSaleVch As Double
        Dim tmpNetSaleGst As Double
        Dim tmpMastNameOther As String
        Dim tmpMastCodeOther As Integer
        Dim tmpNetT As Double = -9.9999
        Dim tmpSubTotalVch As Double = 0


        ' The header shows the range through FormatCompanyDate for the AD date type and as
        ' dd-MM-yyyy otherwise; both parse filters 2 and 3 with CDate, so unparsable text throws
        ' here before any query runs.
        If (AppGlobals.Comp_CompanyDateType = ADCode) Then
            Lbl_Header3.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(2))) & " To : " & FormatCompanyDate(CDate(ReportFilters(3)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If


        Dim RetrieveQuery1 As String

        ' The query is two levels deep. The inner select groups tran2 rows per voucher type and
        ' party, and the outer select sums those groups back to one row per party ordered by name.
        RetrieveQuery1 = "  select pname ,code"
        RetrieveQuery1 = RetrieveQuery1 + ",sum(saleqty1)as saleqty,sum(sReturnqty1)as sReturnqty"
        RetrieveQuery1 = RetrieveQuery1 + " ,sum(saleAmt1)as saleAmt ,sum(sReturnAmt1)as sReturnAmt"
        RetrieveQuery1 = RetrieveQuery1 + " ,sum(SaleVch1)as SaleVch,sum(SReturnVch1)as SReturnVch"
        RetrieveQuery1 = RetrieveQuery1 + " ,sum(Salegst)as Salegst1 ,sum(SReturngst)as SReturngst1 from("
        RetrieveQuery1 = RetrieveQuery1 + "  select  m1.Name as pname  , m1.code  "
        ' Each iif puts a group's sum into the sale or the return column and 0 into the other. For
        ' example, a party with type 9 rows summing to -10 in v145 and type 3 rows summing to 2
        ' gives inner rows (-10, 0) and (0, 2), which the outer sums make saleqty -10 and
        ' sReturnqty 2.
        RetrieveQuery1 = RetrieveQuery1 + ",iif(t2.VchType = 9,sum(t2.v145),0) as saleqty1 "
        RetrieveQuery1 = RetrieveQuery1 + ",iif(t2.VchType = 3,sum(t2.v145),0) as sReturnqty1"

        RetrieveQuery1 = RetrieveQuery1 + ",iif(t2.VchType = 9,sum(t2.v151),0) as saleAmt1 "
        RetrieveQuery1 = RetrieveQuery1 + " ,iif(t2.VchType = 3,sum(t2.v151),0) as sReturnAmt1 "
        ' Voucher counts are counts of tran2 rows in each group, not of distinct voucher codes.
        RetrieveQuery1 = RetrieveQuery1 + ",iif(t2.VchType = 9,count(t2.vchcode),0) as SaleVch1 "
        RetrieveQuery1 = RetrieveQuery1 + " ,iif(t2.VchType = 3,count(t2.vchcode),0) as SReturnVch1 "
        ' Sale tax is the sum of v15, v16 and v17 negated, while return tax keeps its sign, so the
        ' two can be added later into one net figure.
        RetrieveQuery1 = RetrieveQuery1 + ",iif(t2.VchType = 9,(sum(t2.v15)+sum(t2.v16)+sum(t2.v17))*-1,0) as Salegst "
        RetrieveQuery1 = RetrieveQuery1 + ",iif(t2.VchType = 3,sum(t2.v15)+sum(t2.v16)+sum(t2.v17),0) as SReturngst "

        RetrieveQuery1 = RetrieveQuery1 + "from ( "

        ' With filter 4 on, this extra opening parenthesis pairs with the one closed after the
        ' tran1 join; the Access-style SQL used here (iif) needs each extra join wrapped this way.
        If ReportFilters(4) = "Y" Then
            RetrieveQuery1 = RetrieveQuery1 + "("
        End If

        RetrieveQuery1 = RetrieveQuery1 + "Master1 as m1  left join tran2  as t2 on t2.v80 = m1.code ) "
        If ReportFilters(4) = "Y" Then
            RetrieveQuery1 = RetrieveQuery1 + " left join tran1  as t1 on t1.vchcode = t2.vchcode )"
        End If
        ' Because these conditions test tran2 columns, parties with no matching tran2 row are
        ' dropped even though the join is a left join.
        RetrieveQuery1 = RetrieveQuery1 + " where t2.TranType = 1 And t2.v65 <> 0 and t2.vchtype in (9,3) And m1.mastertype = 2 "
        If ReportFilters(0) = "Y" Then
            ' The group name is turned into a code by MasterName2Code and inlined unquoted into
            ' the SQL text.
            RetrieveQuery1 = RetrieveQuery1 + " and t2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(1), 11, 0)
        End If
        ' Both bounds are inclusive and are inlined as the text ConvertYearMonthDateToString
        ' returns, without quotes.
        RetrieveQuery1 = RetrieveQuery1 + " and t2.dated >=  " & ConvertYearMonthDateToString(CDate(ReportFilters(2)), 0, False) & "   and t2.dated <=   " & ConvertYearMonthDateToString(CDate(ReportFilters(3)), 0, False) & ""
        ' With filter 4 on, t1.vchtype is also a grouping key, so one party and voucher type can
        ' give several inner rows; the outer sums still merge them.
        RetrieveQuery1 = RetrieveQuery1 + " and t2.v65=1 group by t2.VchType, m1.Name , m1.code"
        If ReportFilters(4) = "Y" Then
            RetrieveQuery1 = RetrieveQuery1 + ",t1.vchtype"
        End If
        RetrieveQuery1 = RetrieveQuery1 + ")as v group by pname,code order by v.pname"

        ReportRowNo = 1
        Dim recsetss As ADODB.Recordset
        recsetss = New ADODB.Recordset
        ' The recordset comes from QueryExecutor; its RecordCount drives the progress bar below.
        recsetss = QueryExecutor.RunSqlQueryReturn(RetrieveQuery1, 1)
        ' BeginUpdate is matched by EndUpdate both on the abort path in the loop and after the
        ' loop, so the list is never left suspended.
        MastList.BeginUpdate()

        While (Not recsetss.EOF)
            ' The loop stops at the first row it sees with reportAbort set, keeping the rows added
            ' so far; the flag must be cleared before this loop for any row to be listed.
            If (AppGlobals.reportAbort = True) Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If

            ' With 4 records the bar reads 25, 50, 75 and 100, because ReportRowNo starts at 1 and
            ' is raised after each use.
            PrgressBar.Value = (ReportRowNo / recsetss.RecordCount) * 100
            ReportRowNo = ReportRowNo + 1

            ' Cells and numbers are reset per party so values from the previous row never carry
            ' into a column this row skips.
            tmpArr(0) = ""
            tmpArr(1) = ""
            tmpArr(2) = ""
            tmpArr(3) = ""
            tmpArr(4) = ""
            tmpArr(5) = ""
            tmpArr(6) = ""
            tmpArr(7) = ""
            tmpArr(8) = ""
            tmpArr(9) = ""
            tmpArr(10) = ""
            tmpArr(11) = ""
            tmpArr(12) = ""
            tmpArr(13) = ""
            tmpArr(14) = ""
            tmpArr(15) = ""
            cnt = 0
            tmpSaleQty = 0
            tmpSaleRtnQty = 0
            tmpNetSaleQty = 0
            tmpSaleAmt = 0
            tmpSaleRtnAmt = 0
            tmpNetSaleAmt = 0
            tmpSaleVch = 0
            tmpSaleRtnVch = 0
            tmpNetSaleVch = 0
            tmpSaleGst = 0
            tmpSalerturnGst = 0
            tmpNetSaleGst = 0

            tmpSubTotalVch = 0
            ' ADO looks up field names without regard to case, so "Pname" finds the pname alias.
            tmpMastName = recsetss.Fields("Pname").Value
            ' Each DBNull check leaves the value at 0, so a missing sum counts as zero in the row
            ' and the totals.
            If Not IsDBNull(recsetss.Fields("saleqty").Value) Then
                tmpSaleQty = recsetss.Fields("saleqty").Value
            End If

            ' Amounts and voucher counts are read only when their columns are shown; otherwise
            ' they stay 0 and the net figures built from them stay 0 too.
            If (ReportFilters(5) = "Y") Then
                If Not IsDBNull(recsetss.Fields("saleAmt").Value) Then
                    tmpSaleAmt = recsetss.Fields("saleAmt").Value
                End If
            End If

            If (ReportFilters(8) = "Y") Then
                If Not IsDBNull(recsetss.Fields("SaleVch").Value) Then
                    tmpSaleVch = recsetss.Fields("SaleVch").Value
                End If
            End If

            If Not IsDBNull(recsetss.Fields("sReturnqty").Value) Then
                tmpSaleRtnQty = recsetss.Fields("sReturnqty").Value
            End If

            If (ReportFilters(5) = "Y") Then
                If Not IsDBNull(recsetss.Fields("sReturnAmt").Value) Then
                    tmpSaleRtnAmt = recsetss.Fields("sReturnAmt").Value
                End If
            End If

            If (ReportFilters(8) = "Y") Then
                If Not IsDBNull(recsetss.Fields("SReturnVch").Value) Then
                    tmpSaleRtnVch = recsetss.Fields("SReturnVch").Value
                End If
            End If

            If (ReportFilters(9) = "Y") Then
                If Not IsDBNull(recsetss.Fields("Salegst1").Value) Then
                    tmpSaleGst = recsetss.Fields("Salegst1").Value
                End If
                If Not IsDBNull(recsetss.Fields("SReturngst1").Value) Then
                    tmpSalerturnGst = recsetss.Fields("SReturngst1").Value
                End If
                ' Net tax is a plain sum because the query already negated the sale part.
                tmpNetSaleGst = tmpSaleGst + tmpSalerturnGst
            End If
            ' Quantities are added, not subtracted. With saleqty -10 and sReturnqty 2 the net is
            ' -8, which the net column shows negated as 8.00.
            tmpNetSaleQty = tmpSaleQty + tmpSaleRtnQty
            If (ReportFilters(5) = "Y") Then
                ' Amounts are subtracted: a sale amount of 500 and a return amount of 80 give 420.
                tmpNetSaleAmt = tmpSaleAmt - tmpSaleRtnAmt
            End If
            If (ReportFilters(8) = "Y") Then
                tmpNetSaleVch = tmpSaleVch - tmpSaleRtnVch
            End If

            ' Sales Only and Sales Return Only skip a party whose quantity for that side is zero;
            ' the other two modes list every party the query returns.
            If ReportFilters(7) = "Sales Only" Then
                If tmpSaleQty <> 0 Then
                    tmpArr(cnt) = tmpMastName
                    cnt = cnt + 1
                    tmpArr(cnt) = Format_Number(tmpSaleQty * -1, 2)
                    ' Footer cells start as blank strings, so a blank one is set to 0 before
                    ' adding; for example, a cell holding "12.50" plus 3 becomes 15.50 through
                    ' Format_Number.
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    ' The sale quantity is negated for display and the same negated value goes
                    ' into the total.
                    Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + (tmpSaleQty * -1), 2)
                    cnt = cnt + 1
                    If (ReportFilters(5) = "Y") Then
                        tmpArr(cnt) = Format_Number(tmpSaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpSaleAmt, 2)
                        cnt = cnt + 1
                    End If
                    If (ReportFilters(9) = "Y") Then
                        tmpArr(cnt) = Format_Number(tmpSaleGst * -1, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + (tmpSaleGst * -1), 2)
                        cnt = cnt + 1
                    End If
                    If (ReportFilters(8) = "Y") Then
                        ' Voucher counts are shown but never added to Throw_Total_Footer.
                        tmpArr(cnt) = tmpSaleVch
                        cnt = cnt + 1
                    End If
                    ' AddSpclMastTotal gets the finished row array and the party code before the
                    ' row itself is added to the list.
                    AddSpclMastTotal(MastList, tmpArr, 0, 1, 1, 1, CLng(recsetss.Fields("code").Value))
                    lvitmfoot = New ListViewItem(tmpArr)
                    ' The Tag holds the report key, the ten filters in index order and the party
                    ' code, joined by semicolons with a trailing one; split on ";", the party code
                    ' is element 11.
                    lvitmfoot.Tag = "SalesPartyGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & recsetss.Fields("code").Value & ";"
                    MastList.Items.Add(lvitmfoot)
                End If
            ElseIf ReportFilters(7) = "Sales Return Only" Then
                ' Return quantity, amount and tax are all shown as stored, without negation.
                If tmpSaleRtnQty <> 0 Then
                    tmpArr(cnt) = tmpMastName
                    cnt = cnt + 1
                    tmpArr(cnt) = Format_Number(tmpSaleRtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpSaleRtnQty, 2)
                    cnt = cnt + 1
                    If (ReportFilters(5) = "Y") Then
                        tmpArr(cnt) = Format_Number(tmpSaleRtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpSaleRtnAmt, 2)
                        cnt = cnt + 1
                    End If
                    If (ReportFilters(9) = "Y") Then
                        tmpArr(cnt) = Format_Number(tmpSalerturnGst, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpSalerturnGst, 2)
                        cnt = cnt + 1
                    End If
                    If (ReportFilters(8) = "Y") Then
                        tmpArr(cnt) = tmpSaleRtnVch
                        cnt = cnt + 1
                    End If
                    AddSpclMastTotal(MastList, tmpArr, 0, 1, 1, 1, CLng(recsetss.Fields("code").Value))
                    lvitmfoot = New ListViewItem(tmpArr)
                    lvitmfoot.Tag = "SalesPartyGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & recsetss.Fields("code").Value & ";"
                    MastList.Items.Add(lvitmfoot)
                End If

            ElseIf ReportFilters(7) = "Net Sale" Then
                ' Net Sale builds its row even when every value is zero.
                tmpArr(cnt) = tmpMastName
                cnt = cnt + 1
                tmpArr(cnt) = Format_Number(tmpNetSaleQty * -1, 2)
                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                    Throw_Total_Footer(cnt) = 0
                End If
                Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + (tmpNetSaleQty * -1), 2)
                cnt = cnt + 1
                If (ReportFilters(5) = "Y") Then
                    tmpArr(cnt) = Format_Number(tmpNetSaleAmt, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpNetSaleAmt, 2)
                    cnt = cnt + 1
                End If
                If (ReportFilters(9) = "Y") Then
                    tmpArr(cnt) = Format_Number(tmpNetSaleGst * -1, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + (tmpNetSaleGst * -1), 2)
                    cnt = cnt + 1
                End If
                If (ReportFilters(8) = "Y") Then
                    ' Only the sale voucher count is shown, matching the "No. of vch(Sale)"
                    ' header.
                    tmpArr(cnt) = tmpSaleVch
                    cnt = cnt + 1
                End If
                AddSpclMastTotal(MastList, tmpArr, 0, 1, 1, 1, CLng(recsetss.Fields("code").Value))
                lvitmfoot = New ListViewItem(tmpArr)
                lvitmfoot.Tag = "SalesPartyGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & recsetss.Fields("code").Value & ";"
                MastList.Items.Add(lvitmfoot)
            ElseIf ReportFilters(7) = "Sales And Sales Return" Then
                ' Quantities come first as sale (negated), return, then net (negated); amounts
                ' follow in the same order when shown.
                tmpArr(cnt) = tmpMastName
                cnt = cnt + 1
                tmpArr(cnt) = Format_Number(tmpSaleQty * -1, 2)
                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                    Throw_Total_Footer(cnt) = 0
                End If
                Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + (tmpSaleQty * -1), 2)
                cnt = cnt + 1
                tmpArr(cnt) = Format_Number(tmpSaleRtnQty, 2)
                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                    Throw_Total_Footer(cnt) = 0
                End If
                Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpSaleRtnQty, 2)
                cnt = cnt + 1
                tmpArr(cnt) = Format_Number(tmpNetSaleQty * -1, 2)
                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                    Throw_Total_Footer(cnt) = 0
                End If
                Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + (tmpNetSaleQty * -1), 2)
                cnt = cnt + 1
                If (ReportFilters(5) = "Y") Then
                    tmpArr(cnt) = Format_Number(tmpSaleAmt, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpSaleAmt, 2)
                    cnt = cnt + 1
                    tmpArr(cnt) = Format_Number(tmpSaleRtnAmt, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpSaleRtnAmt, 2)
                    cnt = cnt + 1
                    tmpArr(cnt) = Format_Number(tmpNetSaleAmt, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + tmpNetSaleAmt, 2)
                    cnt = cnt + 1
                End If
                If (ReportFilters(9) = "Y") Then
                    tmpArr(cnt) = Format_Number(tmpNetSaleGst * -1, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = Format_Number(Throw_Total_Footer(cnt) + (tmpNetSaleGst * -1), 2)
                    cnt = cnt + 1
                End If
                If (ReportFilters(8) = "Y") Then
                    ' Two voucher cells follow the tax cell to match the two count headers added
                    ' for this mode.
                    tmpArr(cnt) = tmpSaleVch
                    cnt = cnt + 1
                    tmpArr(cnt) = tmpSaleRtnVch
                    cnt = cnt + 1
                End If
                AddSpclMastTotal(MastList, tmpArr, 0, 1, 1, 1, CLng(recsetss.Fields("code").Value))
                lvitmfoot = New ListViewItem(tmpArr)
                lvitmfoot.Tag = "SalesPartyGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & recsetss.Fields("code").Value & ";"
                MastList.Items.Add(lvitmfoot)
            End If

            ' Without MoveNext the loop would never reach EOF.
            recsetss.MoveNext()
        End While
        ' OpusFooterTotal receives the list and running totals, and its result replaces the
        ' caller's footer array because the parameter is ByRef.
        Throw_Total_Footer = OpusFooterTotal(MastList, Throw_Total_Footer)
        MastList.EndUpdate()

        ' The same flags as the early exit are set after a full load, and DoEvents lets the hidden
        ' progress bar repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
