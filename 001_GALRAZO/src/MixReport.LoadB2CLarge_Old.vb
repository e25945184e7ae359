' Builds the B2C(Large) grid: it decides whether a reload should be skipped, lays out sixteen
' columns, queries the GST summary for voucher types 9 and 3 within the filter date range, and
' adds list rows for qualifying vouchers. Each recordset row must pass, in order, a
' taxation/transaction type check, a bill amount threshold of 250000, a GST nature branch and a
' dealer-type exclusion before its cells are built in MastArr. Column totals build up in the
' caller's Throw_Total_Footer array at the same index as each column. The shared AppGlobals flags
' reportAbort and tmpentercnt are read inside the loop and set on both ways out of the method.
Imports ADODB
Imports GALRAZO.Support
Imports GALRAZO.MixERP

Partial Public Class MixReport

    ''' <summary>
    ''' Everything is passed ByRef, so the caller sees the cleared list, the new header text, the
    ''' running footer totals and the updated ReportReload flag after the call returns.
    ''' </summary>
    Public Sub LoadB2CLarge_Old(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim counter As Long

        ' A second call while RefreshReport is checked finds ReportReload already True. It raises
        ' the abort and enter flags, hides the progress bar and returns without requerying. Any
        ' other call sets ReportReload to True, so the following call with the box checked takes
        ' this early exit.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint the hidden progress bar before control goes back to
            ' the caller.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If


        LableHading.Text = "B2C(Large) Details-7"
        ' Items and columns are cleared before the column set is rebuilt, so repeated loads never
        ' stack columns or keep rows from an earlier report.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearReportHeaderANDFooterCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The sixteen columns fix the cell layout used below: index 0 is the blank invalid-data
        ' cell, 1 to 5 hold the invoice details, 6 and 7 stay empty, 8 is the rate, 9 the taxable
        ' value, 10 to 14 the individual taxes and 15 the total tax. MastArr and
        ' Throw_Total_Footer use these same indexes.
        MastList.Columns.Add("Invalid Data Found", 350, HorizontalAlignment.Left)
        MastList.Columns.Add("Receiver Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Invoice Number", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Invoice Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Invoice Value", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Place of Supply", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Applicable % TAX Rate", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Ecommerce GSTIN", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Value", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Integrated Tax", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Central Tax", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("State / UT Tax", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("CESS Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("ACESS Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Tax Amount", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.ForeColor = Color.MidnightBlue
        ClearReportHeaderANDFooterCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' MastArr(20) has 21 slots, indexes 0 to 20. A fully built row fills indexes 0 to 15, one
        ' per column.
        Dim MastArr(20) As String
        ' Receives the report key "B2CLarge" together with the list that has just been set up.
        getReportGodownandLocationFields("B2CLarge", MastList)


        ' When the company uses the Company_Mix date type, FormatMixDate renders the range.
        ' Otherwise both filter values go through CDate and print as dd-MM-yyyy. ReportFilters(0)
        ' is the start date and ReportFilters(1) the end date, and the query below uses the same
        ' two values.
        If AppGlobals.Comp_CompanyDateType = Company_Mix Then
            Lbl_Header5.Text = "Date From : " & FormatMixDate(ReportFilters(0)) & " To : " & FormatMixDate(ReportFilters(1))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        Dim Mast_tmp As ListViewItem
        Dim debitAmount As Double = 0
        Dim creditAmount As Double = 0
        Dim billTax As Double = 0

        Dim StrUpto As String
        ' The query returns one row per group of date, voucher, voucher type, party, taxation
        ' type, transaction type, tax rate, number, series and party state. A voucher carrying two
        ' tax rates therefore gives two rows.
        StrUpto = "select dated,vchcode,vchno,SeriesCode,vchtype,partycode,taxationtype,transactiontype,taxrate,"
        ' The correlated BillSettlement subqueries supply the bill-level GST nature, dealer type,
        ' GSTIN, party name and state name. The nature-0 branch reads its display name and place
        ' of supply from these values.
        StrUpto += "(select gstreport from BillSettlement where vchcode=gstsummary.vchcode) as billGstNature,"
        StrUpto += "(select DealerType from BillSettlement where vchcode=gstsummary.vchcode) as billDealertype,"
        StrUpto += "(select GSTTIN from BillSettlement where vchcode=gstsummary.vchcode) as BillGstNo,"
        StrUpto += "(select PartyName from BillSettlement where vchcode=gstsummary.vchcode) as BillPartyName,"
        StrUpto += "(select name from master1 where code in (select stateName from BillSettlement where vchcode=gstsummary.vchcode)) as BillPOS,"

        ' These Master1 lookups resolve the voucher's own party code and party state. The nature-1
        ' branch reads its name, dealer type and place of supply from them.
        StrUpto += "(select Name from Master1 where code=gstsummary.partycode) as PartyName,"
        StrUpto += "(select V11 from Master1 where code=gstsummary.partycode) as PartyDealerType,"
        StrUpto += "(select T10 from Master1 where code=gstsummary.partycode) as PartyGStNo,"

        StrUpto += "(select Name from Master1 where code=gstsummary.partystate) as PartyPOS,"

        ' BillAmt is the voucher amount from tran1 and repeats on every grouped row of that
        ' voucher. The tax columns are sums over the group.
        StrUpto += "(select amount from tran1 where vchcode=gstsummary.vchcode) as BillAmt,sum(taxamt) as TaxableAmt,sum(IgstAmt) as IAmt,sum(CgstAmt) as CAmt,sum(SgstAmt) as SAmt,"
        StrUpto += "sum(SurchargeAmt) CessAmt,sum(AcessAmt) as AcessAmt1 from gstsummary "
        ' Only voucher types 9 and 3 are read. In the loop, type 9 bill amounts are shown as
        ' stored and type 3 amounts are negated.
        StrUpto += "where vchtype in (9,3) "

        ' Both ends of the range are inclusive, with dates rendered by GetSqlDate from the same
        ' filter values shown in the header.
        StrUpto += " and dated>= " & GetSqlDate(ReportFilters(0), 0, False) & "  and  dated<= " & GetSqlDate(ReportFilters(1), 0, False) & " "

        StrUpto += " group by dated,vchcode,vchtype,partycode,taxationtype,transactiontype,taxrate,vchno,SeriesCode,partystate "
        ' Sorting by date, number and code keeps all grouped rows of one voucher next to each
        ' other. The prevVchcode comparison in the loop relies on that to tell a voucher's first
        ' row from its continuation rows.
        StrUpto += " order by dated,vchno,vchcode"

        Dim rsMast As New Recordset

        rsMast = QueryExecutor.RunSqlQueryReturn(StrUpto, 1)

        ' counter starts at 1 and grows after each use, so with 4 records the bar reads 25, 50, 75
        ' and then 100.
        counter = 1
        Dim processRecord As Boolean = False
        Dim AmtNi As Double = 0
        Dim IncrCount As Integer = 0
        ' -999 acts as a sentinel that matches no real voucher code, so the first qualifying row
        ' always takes the full-detail path.
        Dim prevVchcode As Long = -999

        While rsMast.EOF = False
            ' reportAbort is checked once per record, so another part of the program can stop a
            ' long load between rows.
            If AppGlobals.reportAbort = True Then Exit While
            PrgressBar.Value = (counter / rsMast.RecordCount) * 100
            counter = counter + 1
            processRecord = False
            ' The allowed pairs are taxation types 0, 1, 2 and 5 with transaction types 0, 1, 3 or
            ' 4, and taxation types 3, 6 and 7 with transaction types 3 or 4 only. Every other
            ' pair, for example taxation 3 with transaction 0, leaves processRecord False and the
            ' row is skipped.
            If Val(rsMast.Fields("taxationtype").Value) = 0 And Val(rsMast.Fields("transactiontype").Value) = 0 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 0 And Val(rsMast.Fields("transactiontype").Value) = 1 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 0 And Val(rsMast.Fields("transactiontype").Value) = 3 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 0 And Val(rsMast.Fields("transactiontype").Value) = 4 Then processRecord = True

            If Val(rsMast.Fields("taxationtype").Value) = 1 And Val(rsMast.Fields("transactiontype").Value) = 0 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 1 And Val(rsMast.Fields("transactiontype").Value) = 1 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 1 And Val(rsMast.Fields("transactiontype").Value) = 3 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 1 And Val(rsMast.Fields("transactiontype").Value) = 4 Then processRecord = True

            If Val(rsMast.Fields("taxationtype").Value) = 2 And Val(rsMast.Fields("transactiontype").Value) = 0 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 2 And Val(rsMast.Fields("transactiontype").Value) = 1 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 2 And Val(rsMast.Fields("transactiontype").Value) = 3 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 2 And Val(rsMast.Fields("transactiontype").Value) = 4 Then processRecord = True

            If Val(rsMast.Fields("taxationtype").Value) = 3 And Val(rsMast.Fields("transactiontype").Value) = 3 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 3 And Val(rsMast.Fields("transactiontype").Value) = 4 Then processRecord = True

            If Val(rsMast.Fields("taxationtype").Value) = 5 And Val(rsMast.Fields("transactiontype").Value) = 0 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 5 And Val(rsMast.Fields("transactiontype").Value) = 1 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 5 And Val(rsMast.Fields("transactiontype").Value) = 3 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 5 And Val(rsMast.Fields("transactiontype").Value) = 4 Then processRecord = True

            If Val(rsMast.Fields("taxationtype").Value) = 6 And Val(rsMast.Fields("transactiontype").Value) = 3 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 6 And Val(rsMast.Fields("transactiontype").Value) = 4 Then processRecord = True

            If Val(rsMast.Fields("taxationtype").Value) = 7 And Val(rsMast.Fields("transactiontype").Value) = 3 Then processRecord = True
            If Val(rsMast.Fields("taxationtype").Value) = 7 And Val(rsMast.Fields("transactiontype").Value) = 4 Then processRecord = True

            ' MastArr is reused across records, so indexes 0 to 18 are blanked before each row is
            ' built. This keeps text from the previous row out of cells the current row does not
            ' write.
            MastArr(0) = ""
            MastArr(1) = ""
            MastArr(2) = ""
            MastArr(3) = ""
            MastArr(4) = ""
            MastArr(5) = ""
            MastArr(6) = ""
            MastArr(7) = ""
            MastArr(8) = ""
            MastArr(9) = ""
            MastArr(10) = ""
            MastArr(11) = ""
            MastArr(12) = ""
            MastArr(13) = ""
            MastArr(14) = ""
            MastArr(15) = ""
            MastArr(16) = ""
            MastArr(17) = ""
            MastArr(18) = ""

            ' AmtNi collects the raw tax amounts for this one row, and IncrCount is the column
            ' index the next cell is written to. Both restart at zero for each record.
            AmtNi = 0
            IncrCount = 0

            Dim partyBillAmt As Double = 0
            ' A null BillAmt leaves partyBillAmt at 0, and the record then fails the threshold.
            ' Because BillAmt is per voucher, every grouped row of a voucher passes or fails this
            ' test together.
            If Not IsDBNull(rsMast.Fields("BillAmt").Value) Then partyBillAmt = rsMast.Fields("BillAmt").Value
            If partyBillAmt >= 250000 Then
                If processRecord = True Then
                    ' GST nature 0 builds the row from BillSettlement values. Nature 1, in the
                    ' ElseIf below, uses the Master1 party values. Any other nature adds no row.
                    If Val(rsMast.Fields("billGstNature").Value) = 0 Then ''RD & SR
                        ' Rows whose bill dealer type is 22 are left out of the report.
                        If Val(rsMast.Fields("billDealertype").Value) <> 22 Then
                            ' A new voucher code means this is the voucher's first grouped row, so
                            ' columns 0 to 7 get the invoice details. A repeated code means a
                            ' continuation row for another tax rate, and the Else part fills those
                            ' eight columns with blanks.
                            If prevVchcode <> rsMast.Fields("vchcode").Value Then
                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                If Not IsDBNull(rsMast.Fields("BillPartyName").Value) Then MastArr(IncrCount) = rsMast.Fields("BillPartyName").Value
                                IncrCount = IncrCount + 1

                                If Not IsDBNull(rsMast.Fields("vchno").Value) Then MastArr(IncrCount) = Trim(rsMast.Fields("vchno").Value)
                                IncrCount = IncrCount + 1

                                If Not IsDBNull(rsMast.Fields("dated").Value) Then
                                    If AppGlobals.Comp_CompanyDateType = Company_Mix Then
                                        MastArr(IncrCount) = FormatMixDate(rsMast.Fields("dated").Value)
                                    Else
                                        MastArr(IncrCount) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    IncrCount = IncrCount + 1
                                End If

                                If Not IsDBNull(rsMast.Fields("BillAmt").Value) Then

                                    ' Type 9 adds the bill amount as stored and type 3 adds it
                                    ' negated, both to the cell and to the footer slot at index 4.
                                    ' The amount is added only on the voucher's first row, so a
                                    ' voucher split over several rates counts once in the Invoice
                                    ' Value total.
                                    If rsMast.Fields("vchtype").Value = 9 Then
                                        MastArr(IncrCount) = FormatAmount(rsMast.Fields("BillAmt").Value, 2)
                                        ' A blank footer slot is seeded with 0 so the addition
                                        ' that follows has a number to start from. The total is
                                        ' saved as formatted text and read back as a number when
                                        ' the next row adds to it.
                                        If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                        Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("BillAmt").Value), 2)
                                    ElseIf rsMast.Fields("vchtype").Value = 3 Then
                                        MastArr(IncrCount) = FormatAmount(rsMast.Fields("BillAmt").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                        Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("BillAmt").Value * (-1)), 2)
                                    End If

                                    IncrCount = IncrCount + 1
                                End If

                                If Not IsDBNull(rsMast.Fields("BillPOS").Value) Then MastArr(IncrCount) = rsMast.Fields("BillPOS").Value
                                IncrCount = IncrCount + 1

                                ' Indexes 6 and 7, the Applicable % TAX Rate and Ecommerce GSTIN
                                ' columns, are written as blanks.
                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1
                            Else
                                ' These eight blanks move IncrCount to 8 exactly as the first-row
                                ' path does, so the rate and amounts of a continuation row land in
                                ' the same columns.
                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1
                            End If
                            ' Recording the code here marks any later row of the same voucher as a
                            ' continuation row.
                            prevVchcode = rsMast.Fields("vchcode").Value

                            ' The grouped tax rate goes to index 8. Each amount column after it is
                            ' negated for display and in its footer slot.
                            If Not IsDBNull(rsMast.Fields("taxrate").Value) Then MastArr(IncrCount) = rsMast.Fields("taxrate").Value
                            IncrCount = IncrCount + 1

                            If Not IsDBNull(rsMast.Fields("TaxableAmt").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("TaxableAmt").Value * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("TaxableAmt").Value * (-1)), 2)

                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("IAmt").Value) Then

                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("IAmt").Value * (-1), 2)
                                ' AmtNi adds up the raw, un-negated tax amounts. For example, if
                                ' CAmt is -45 and SAmt is -45, AmtNi ends at -90 and the Total Tax
                                ' Amount cell shows FormatAmount(90, 2).
                                AmtNi = AmtNi + rsMast.Fields("IAmt").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("IAmt").Value * (-1)), 2)

                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("CAmt").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("CAmt").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("CAmt").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("CAmt").Value * (-1)), 2)
                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("SAmt").Value) Then

                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("SAmt").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("SAmt").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("SAmt").Value * (-1)), 2)

                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("CessAmt").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("CessAmt").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("CessAmt").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("CessAmt").Value * (-1)), 2)

                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("AcessAmt1").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("AcessAmt1").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("AcessAmt1").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("AcessAmt1").Value * (-1)), 2)

                                IncrCount = IncrCount + 1
                            End If

                            ' The total tax cell and its footer slot are always written, even when
                            ' all five tax fields are null. In that case AmtNi stays 0 and the
                            ' cell shows a formatted zero.
                            MastArr(IncrCount) = FormatAmount(AmtNi * (-1), 2)

                            If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                            Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + (AmtNi * (-1)), 2)

                            IncrCount = IncrCount + 1

                            ' The row is built from all of MastArr, including the trailing slots
                            ' past the last column.
                            Mast_tmp = New ListViewItem(MastArr)
                            ' The tag packs voucher code, voucher type and series code, each
                            ' followed by a semicolon. Splitting it on ';' yields those three
                            ' values and then an empty final piece.
                            Mast_tmp.Tag = rsMast.Fields("vchcode").Value & ";" & rsMast.Fields("VchType").Value & ";" & rsMast.Fields("seriescode").Value & ";"
                            MastList.Items.Add(Mast_tmp)
                        End If

                    ElseIf Val(rsMast.Fields("billGstNature").Value) = 1 Then ''GS
                        ' This branch checks the dealer type from the party's Master1 record, not
                        ' from BillSettlement. Type 22 is excluded here too.
                        If Val(rsMast.Fields("PartyDealerType").Value) <> 22 Then
                            ' The first-row versus continuation-row rule matches the nature-0
                            ' branch. The only difference is that the name and place of supply
                            ' come from the Master1 lookups.
                            If prevVchcode <> rsMast.Fields("vchcode").Value Then
                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                If Not IsDBNull(rsMast.Fields("PartyName").Value) Then MastArr(IncrCount) = rsMast.Fields("PartyName").Value
                                IncrCount = IncrCount + 1

                                If Not IsDBNull(rsMast.Fields("vchno").Value) Then MastArr(IncrCount) = Trim(rsMast.Fields("vchno").Value)
                                IncrCount = IncrCount + 1

                                If Not IsDBNull(rsMast.Fields("dated").Value) Then
                                    If AppGlobals.Comp_CompanyDateType = Company_Mix Then
                                        MastArr(IncrCount) = FormatMixDate(rsMast.Fields("dated").Value)
                                    Else
                                        MastArr(IncrCount) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    IncrCount = IncrCount + 1
                                End If

                                If Not IsDBNull(rsMast.Fields("BillAmt").Value) Then
                                    ' The sign rule is the same as above: type 9 is added as
                                    ' stored and type 3 is negated, for both the cell and the
                                    ' footer at index 4.
                                    If rsMast.Fields("vchtype").Value = 9 Then
                                        MastArr(IncrCount) = FormatAmount(rsMast.Fields("BillAmt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                        Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("BillAmt").Value), 2)
                                    ElseIf rsMast.Fields("vchtype").Value = 3 Then
                                        MastArr(IncrCount) = FormatAmount(rsMast.Fields("BillAmt").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                        Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("BillAmt").Value * (-1)), 2)
                                    End If

                                    IncrCount = IncrCount + 1
                                End If

                                ' PartyPOS is the Master1 name of the voucher's party state.
                                If Not IsDBNull(rsMast.Fields("PartyPOS").Value) Then MastArr(IncrCount) = rsMast.Fields("PartyPOS").Value
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1
                            Else
                                ' Eight blanks bring IncrCount to 8 on continuation rows, the same
                                ' count as the first-row path.
                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                                MastArr(IncrCount) = ""
                                IncrCount = IncrCount + 1

                            End If
                            ' The shared prevVchcode means that if a voucher's grouped rows
                            ' appeared under different natures, only its first qualifying row
                            ' would carry the invoice details.
                            prevVchcode = rsMast.Fields("vchcode").Value

                            ' In this branch IncrCount moves past the rate column only when a tax
                            ' rate is present.
                            If Not IsDBNull(rsMast.Fields("taxrate").Value) Then
                                MastArr(IncrCount) = rsMast.Fields("taxrate").Value
                                IncrCount = IncrCount + 1
                            End If


                            If Not IsDBNull(rsMast.Fields("TaxableAmt").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("TaxableAmt").Value * (-1), 2)

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("TaxableAmt").Value * (-1)), 2)

                                IncrCount = IncrCount + 1
                            End If

                            ' The tax cells are negated for display and in the footer, while AmtNi
                            ' takes the raw values, as in the nature-0 branch.
                            If Not IsDBNull(rsMast.Fields("IAmt").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("IAmt").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("IAmt").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("IAmt").Value * (-1)), 2)


                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("CAmt").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("CAmt").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("CAmt").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("CAmt").Value * (-1)), 2)

                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("SAmt").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("SAmt").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("SAmt").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("SAmt").Value * (-1)), 2)


                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("CessAmt").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("CessAmt").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("CessAmt").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("CessAmt").Value * (-1)), 2)


                                IncrCount = IncrCount + 1
                            End If

                            If Not IsDBNull(rsMast.Fields("AcessAmt1").Value) Then
                                MastArr(IncrCount) = FormatAmount(rsMast.Fields("AcessAmt1").Value * (-1), 2)
                                AmtNi = AmtNi + rsMast.Fields("AcessAmt1").Value

                                If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                                Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + CDbl(rsMast.Fields("AcessAmt1").Value * (-1)), 2)


                                IncrCount = IncrCount + 1
                            End If

                            ' The total tax for this row is the negated sum of the tax amounts
                            ' found, added to the footer slot the same way as the other columns.
                            MastArr(IncrCount) = FormatAmount(AmtNi * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(IncrCount))) = 0 Then Throw_Total_Footer(IncrCount) = 0
                            Throw_Total_Footer(IncrCount) = FormatAmount(Throw_Total_Footer(IncrCount) + (AmtNi * (-1)), 2)
                            IncrCount = IncrCount + 1

                            ' Rows from both branches share one list and one set of footer totals,
                            ' so the footer covers nature-0 and nature-1 rows together.
                            Mast_tmp = New ListViewItem(MastArr)
                            Mast_tmp.Tag = rsMast.Fields("vchcode").Value & ";" & rsMast.Fields("VchType").Value & ";" & rsMast.Fields("seriescode").Value & ";"
                            MastList.Items.Add(Mast_tmp)
                        End If

                    End If
                End If
            End If

            ' Every record reaches MoveNext, including ones skipped by the type filter, the
            ' threshold or the dealer exclusion, so the progress bar still advances for them.
            rsMast.MoveNext()
        End While
        ' Closing the recordset ends this query before the shared flags are reset.
        rsMast.Close()

        ' Setting both flags when the load finishes matches the early-exit path, so callers see
        ' the same state whether the report ran or was skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The bar is hidden and DoEvents lets the list and footer changes paint before control
        ' returns.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
