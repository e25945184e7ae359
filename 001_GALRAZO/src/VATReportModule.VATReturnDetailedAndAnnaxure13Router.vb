' Fills a shared ListView with VAT reports for one report frame, using the header and footer
' labels, filter list and totals array passed in by reference. Every public loader starts with the
' same toggle: if the refresh checkbox is ticked and ReportReload is already True, it only raises
' AppGlobals.reportAbort, hides the progress bar and pumps messages; otherwise it sets
' ReportReload to True. The detailed VAT return builds a date-bounded, per-voucher query over
' GSTSummary and streams the rows into the grid while accumulating footer totals. The Annexure 13
' entry resets the grid and hands off to a debtor, creditor or combined loader chosen by
' ReportFilters(2). The monthly, purchase, purchase return, sale, sale return, Nepal VAT and VAT
' account loaders perform only the toggle and fill nothing.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports ADODB
Partial Public Class VATReportModule

    ''' <summary>
    ''' Builds the detailed VAT return. ReportFilters(0) and (1) hold the from and to dates and
    ''' ReportFilters(2) holds the section key, which sets both the heading and the voucher filter.
    ''' Throw_Total_Footer(4) and (5) receive the taxable and tax totals as formatted strings.
    ''' </summary>
    Public Sub LoadVATReports_VAT_Return_Detailed(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the current row, used only to drive the progress bar.
        Dim tmprecordcnt As Long
        ' The operands are joined with And, which does not short-circuit, so both are always
        ' evaluated. With the box unticked every call rebuilds; with it ticked, the first call
        ' (ReportReload False) builds and the next call only stops.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' The fill loop below tests this flag on every row, so raising it halts a load still
            ' in progress.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Recording that a load has happened makes the next call with refresh ticked take the
            ' stop branch above instead of reloading.
            ReportReload = True
            LableHading.Text = "VAT Return Detailed"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Receives the footer totals array before any row is added, because the loop adds to
            ' entries 4 and 5 from whatever they hold.
            SetHeadAndFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The six columns line up with mline(0) through mline(5). Entries 4 and 5 are also the
            ' footer indices that the totals are written to.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Partyname", 230, HorizontalAlignment.Left)

            MastList.Columns.Add("Taxable Amt", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Amt", 130, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim DateByFy As String = ""
            Dim DateClause As String
            Dim dt1 As String
            Dim Dt2 As String
            ' The date clause builder depends on the company date setting. The first branch also
            ' decides that row dates are shown through ConvertEngdisplay rather than as
            ' dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = Str_Text_BillBill And AppGlobals.DateSettingRomanout = False Then
                dt1 = ReportFilters(0)
                Dt2 = ReportFilters(1)
                DateClause = MakeDateClause(dt1, Dt2)
                ' Copies the local date values back into the filter list, which the header text
                ' below reads.
                ReportFilters(1) = Dt2
                ReportFilters(0) = dt1
                DateByFy = DateClause
            Else
                dt1 = ReportFilters(0)
                Dt2 = ReportFilters(1)
                DateClause = MakeEnglishDateClauseInt(dt1, Dt2)
                ReportFilters(1) = Dt2
                ReportFilters(0) = dt1
                DateByFy = DateClause
            End If


            ' The header shows the filter dates as they stand after the clause step, not
            ' reformatted.
            Lbl_Header2.Text = "From : " & ReportFilters(0) & " To : " & " " & ReportFilters(1) & ""

            ' A key that matches none of these branches leaves the generic "VAT Return Detailed"
            ' heading set earlier.
            If ReportFilters(2) = "Taxable_Sales" Then
                LableHading.Text = "1.1 Taxable Sales"

            ElseIf ReportFilters(2) = "Export_Sales" Then
                LableHading.Text = "1.2 Export"

            ElseIf ReportFilters(2) = "Exempted_Sales" Then
                LableHading.Text = "1.3 Exempted Sales"

            ElseIf ReportFilters(2) = "Taxable_Purchase" Then
                LableHading.Text = "2.1 Taxable Purchase"

            ElseIf ReportFilters(2) = "Taxable_Import_Purchase" Then
                LableHading.Text = "2.2 Taxable Import"

            ElseIf ReportFilters(2) = "Exempted_Purchase" Then
                LableHading.Text = "2.3 Exempted Purchase"

            ElseIf ReportFilters(2) = "Exempted_Import_Purchase" Then
                LableHading.Text = "2.4 Exempted Import"

            ElseIf ReportFilters(2) = "SALE_RETURN" Then
                LableHading.Text = "3.1 Other Adjustments/Sale Returns"

            ElseIf ReportFilters(2) = "PURCHASE_RETURN" Then
                LableHading.Text = "3.2 Other Adjustments/Purchase Returns"

            ElseIf ReportFilters(2) = "Purchase_All" Then
                LableHading.Text = "Number of Purchase Invoice"

            ElseIf ReportFilters(2) = "PurchaseReturn_All" Then
                LableHading.Text = "Number of Debit Note"

            ElseIf ReportFilters(2) = "SaleReturn_All" Then
                LableHading.Text = "Number of Credit Note"

            ElseIf ReportFilters(2) = "Sale_All" Then
                LableHading.Text = "Number of Sales Invoice"

            End If


            ' Holds sixteen slots, but only indices 0 to 5 are filled with data and only those map
            ' to the six columns.
            Dim mline(15) As String
            Dim SqlStr As String
            ' Produces one row per voucher group. The party name comes from master1 through a
            ' correlated subquery, taxable value is the sum of TaxAmt, and tax is the sum of
            ' IGSTAmt plus SGSTAmt.
            SqlStr = "select vchcode,dated,SeriesCode,vchno,PartyCode,(select name from master1 where code=GSTSummary.PartyCode) as pname"
            SqlStr &= ",vchtype,sum(TaxAmt) as taxableamt,sum(IGSTAmt+SGSTAmt) as taxamt1 "
            ' DateClause is inserted as raw SQL text, so it must be a complete boolean condition
            ' for the filters appended with "and" to follow.
            SqlStr = SqlStr & " from GSTSummary where " & DateClause & " "

            ' Vchtype 9 and 3 are the sales side and 2 and 10 the purchase side, matching the
            ' per-type keys below. LocalInterstate 0 with a nonzero combined rate counts as
            ' taxable, and a rate sum of 0 counts as exempt.
            If ReportFilters(2) = "Taxable_Sales" Then
                SqlStr &= " and vchtype in (9,3) and LocalInterstate = 0  and (igstper+sgstper+cgstper) <> 0   "
            ElseIf ReportFilters(2) = "Export_Sales" Then
                SqlStr &= " and vchtype in (9,3) and LocalInterstate = 1  "
            ElseIf ReportFilters(2) = "Exempted_Sales" Then
                SqlStr &= " and vchtype in (9,3) and LocalInterstate = 0  and (igstper+sgstper+cgstper) = 0  "
            ElseIf ReportFilters(2) = "Taxable_Purchase" Then
                SqlStr &= " and vchtype in (2,10) and LocalInterstate = 0   and (igstper+sgstper+cgstper) <> 0   "
            ElseIf ReportFilters(2) = "Exempted_Purchase" Then
                SqlStr &= " and vchtype in (2,10)  and LocalInterstate = 0   and (igstper+sgstper+cgstper) = 0  "
            ElseIf ReportFilters(2) = "Taxable_Import_Purchase" Then
                ' Purchases with LocalInterstate 1 split on ZeroTaxType: value 4 goes to taxable
                ' import and every other value to exempted import.
                SqlStr &= " and vchtype in (2,10)  and LocalInterstate = 1  and ZeroTaxType = 4 "
            ElseIf ReportFilters(2) = "Exempted_Import_Purchase" Then
                SqlStr &= " and vchtype in (2,10)  and LocalInterstate = 1  and ZeroTaxType <> 4 "
            ElseIf ReportFilters(2) = "Purchase_All" Then
                SqlStr &= " and vchtype=2 "
            ElseIf ReportFilters(2) = "PurchaseReturn_All" Then
                SqlStr &= " and vchtype=10 "
            ElseIf ReportFilters(2) = "SaleReturn_All" Then
                SqlStr &= " and vchtype=3 "
            ElseIf ReportFilters(2) = "Sale_All" Then
                SqlStr &= " and vchtype=9 "


            End If






            ' The group key covers every non-aggregated selected column except pname, which is
            ' derived from PartyCode. Ordering by date then vchcode keeps rows of the same voucher
            ' next to each other.
            SqlStr &= " group by vchcode,dated,SeriesCode,vchno,PartyCode, vchtype "
            SqlStr &= " order by dated,vchcode,vchno "
            Dim Rs As New Recordset

            Rs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            Dim LibLine As ListViewItem
            tmprecordcnt = 1
            ' This sentinel cannot equal a real voucher code, so the first row always prints its
            ' date, number, type and party.
            Dim lastvchcode As Long = -999999
            While (Rs.EOF = False)
                ' If reportAbort is already True on entry, this exits at the first row. The caller
                ' therefore has to clear the flag before a build.
                If AppGlobals.reportAbort = True Then
                    Rs.Close()
                    Exit Sub
                End If
                ' Shows the percentage done. For example, with 4 records the bar reads 25, 50, 75
                ' and 100 as tmprecordcnt goes from 1 to 4.
                PrgressBar.Value = (tmprecordcnt / Rs.RecordCount) * 100

                tmprecordcnt = tmprecordcnt + 1
                mline(0) = ""
                mline(1) = ""
                mline(2) = ""
                mline(3) = ""
                mline(4) = ""
                mline(5) = ""
                mline(6) = ""
                mline(7) = ""
                mline(8) = ""

                ' Only the first row of a voucher shows its identifying columns. Later rows with
                ' the same vchcode leave columns 0 to 3 blank so the grid reads as one voucher.
                If lastvchcode <> Rs.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = Str_Text_BillBill And AppGlobals.DateSettingRomanout = False Then
                        mline(0) = ConvertEngdisplay(Rs.Fields("dated").Value)

                    Else
                        mline(0) = Format(CDate(Rs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    mline(1) = Trim(Rs.Fields("vchno").Value)
                    ' Converts the numeric voucher type into the short label shown in the Type
                    ' column.
                    mline(2) = MasterData.Vchtype2ShortName(Rs.Fields("vchtype").Value)
                    mline(3) = Convert.ToString(Rs.Fields("pname").Value)

                Else
                    mline(0) = ""
                    mline(1) = ""
                    mline(2) = ""
                    mline(3) = ""

                End If
                lastvchcode = Rs.Fields("vchcode").Value


                ' Sales-side amounts (types 9 and 3) are negated so they show as positive. For
                ' example, a taxableamt of -1000 displays as 1000 and adds 1000 to the footer.
                If Rs.Fields("vchtype").Value = 9 Or Rs.Fields("vchtype").Value = 3 Then
                    mline(4) = FormatAmount(Rs.Fields("taxableamt").Value * -1, 2)
                    ' The footer entry is a string, so a blank is first set to 0 and the entry is
                    ' then re-parsed with CDbl for each row. For example, "" becomes 0, plus 500
                    ' gives 500, and plus 250 gives 750.
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(Rs.Fields("taxableamt").Value * -1), 2)

                    mline(5) = FormatAmount(Rs.Fields("taxamt1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(Rs.Fields("taxamt1").Value * -1), 2)


                Else
                    ' Purchase-side and unfiltered rows keep the stored sign for both the cell and
                    ' the running total.
                    mline(4) = FormatAmount(Rs.Fields("taxableamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(Rs.Fields("taxableamt").Value), 2)

                    mline(5) = FormatAmount(Rs.Fields("taxamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(Rs.Fields("taxamt1").Value), 2)


                End If

                LibLine = New ListViewItem(mline)
                ' The tag packs "vchcode;vchtype;seriescode;" so code handling the selected item
                ' can identify the voucher without rereading the row.
                LibLine.Tag = Rs.Fields("Vchcode").Value & ";" & Rs.Fields("Vchtype").Value & ";" & Rs.Fields("seriescode").Value & ";"

                MastList.Items.Add(LibLine)

                Rs.MoveNext()

            End While
            ' Closes the recordset on normal completion. The abort path closes it before
            ' returning.
            Rs.Close()


            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Applies stored column formatting under this report's key after the rows are in
            ' place.
            FormatGridColumns("VATReports_VAT_Return_Detailed", MastList)
            ' Raising the flag after a full load means a later fill loop stops at once unless the
            ' flag is cleared first.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If

    End Sub
    ''' <summary>
    ''' Runs only the shared reload toggle. ReportReload is set, but the grid, headers and totals
    ''' are left as they are.
    ''' </summary>
    Public Sub LoadVATReports_MonthlyVATRegister(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
        End If




    End Sub
    ''' <summary>
    ''' Same toggle only; the purchase register loads no rows here.
    ''' </summary>
    Public Sub LoadVATReports_PurchaseRegister(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
        End If




    End Sub
    ''' <summary>
    ''' Same toggle only; the purchase return register loads no rows here.
    ''' </summary>
    Public Sub LoadVATReports_PurchaseReturnRegister(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
        End If




    End Sub
    ''' <summary>
    ''' Same toggle only; the sale register loads no rows here.
    ''' </summary>
    Public Sub LoadVATReports_SaleRegister(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
        End If




    End Sub
    ''' <summary>
    ''' Same toggle only; the sale return register loads no rows here.
    ''' </summary>
    Public Sub LoadVATReports_SaleReturnRegister(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

        End If




    End Sub
    ''' <summary>
    ''' Same toggle only; no rows are loaded here.
    ''' </summary>
    Public Sub LoadVATReports_NepalVATReports(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
        End If




    End Sub
    ''' <summary>
    ''' Same toggle only; the VAT account loads no rows here.
    ''' </summary>
    Public Sub LoadVATReports_VATAccount(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

        End If




    End Sub
    ''' <summary>
    ''' Handles the shared Annexure 13 setup, then passes every argument unchanged to the loader
    ''' chosen by ReportFilters(2).
    ''' </summary>
    Public Sub LoadVATReports_VATAnnaxure13(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before dispatching so the chosen loader sees ReportReload as True, just as if it
            ' had been called directly after a first load.
            ReportReload = True


            LableHading.Text = "Annaxure 13"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' The grid and footers are reset once here, so the three sub-loaders start from the
            ' same empty state.
            SetHeadAndFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Only the exact strings "Debitor Annaxure" and "Creditor Annaxure" pick those
            ' loaders. Any other value, including an empty one, runs the combined loader.
            If ReportFilters(2) = "Debitor Annaxure" Then
                LoadVATReports_VATAnnaxure13Debitor(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
            ElseIf ReportFilters(2) = "Creditor Annaxure" Then
                LoadVATReports_VATAnnaxure13creditor(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)

            Else
                LoadVATReports_VATAnnaxure13combined(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)

            End If

        End If

    End Sub


End Class
