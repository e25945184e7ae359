' Builds VAT summary reports into a ListView, with headers, footers and a progress bar passed in
' by reference. Seven loaders only run a reload guard. If the refresh checkbox is checked and
' ReportReload is already True, they set the shared gv flags, hide the progress bar and return;
' otherwise they set ReportReload to True and return without filling the list. The purchase loader
' runs the same guard, then rebuilds the columns and queries GSTSummary. ReportFilters must hold
' from-date, to-date, local/interstate flag and tax rate at indexes 0 to 3.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports DenTally

Partial Public Class VATReportModule
    ''' <summary>
    ''' Guard shared by every loader here: the first call only arms ReportReload, and a later call
    ''' with Refresh checked takes the exit branch instead.
    ''' </summary>
    Sub LoadVATSummaries_ItemWiseSaleSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            ' gv.reportAbort set to True stops the purchase row loop at its next check, because
            ' that loop tests the flag on every row.
            gv.tmpentercnt = True
            gv.reportAbort = True
            PrgressBar.Visible = False
            ' Pumps pending messages so the hidden progress bar repaints before returning.
            Application.DoEvents()
            Exit Sub
        Else
            ' ReportReload is ByRef, so the caller's flag stays armed for the next call.
            ReportReload = True
        End If
    End Sub
    ''' <summary>
    ''' Runs only the reload guard; MastList, labels and footers are not touched.
    ''' </summary>
    Sub LoadVATSummaries_PartyPurchaseWiseSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            gv.tmpentercnt = True
            gv.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
    End Sub
    ''' <summary>
    ''' Runs only the reload guard; no rows or columns are produced.
    ''' </summary>
    Sub LoadVATSummaries_PartySaleWiseSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            gv.tmpentercnt = True
            gv.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
    End Sub
    ''' <summary>
    ''' Runs only the reload guard; ReportFilters and SelectedMaster are not read.
    ''' </summary>
    Sub LoadVATSummaries_ItemTaxRateWiseSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            gv.tmpentercnt = True
            gv.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
    End Sub
    ''' <summary>
    ''' Runs only the reload guard; the list keeps whatever it already showed.
    ''' </summary>
    Sub LoadVATSummaries_AnnualSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            gv.tmpentercnt = True
            gv.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
    End Sub
    ''' <summary>
    ''' Runs only the reload guard; nothing is queried.
    ''' </summary>
    Sub LoadVATSummaries_DailyPurchaseSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            gv.tmpentercnt = True
            gv.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
    End Sub
    ''' <summary>
    ''' Runs only the reload guard; nothing is queried.
    ''' </summary>
    Sub LoadVATSummaries_DailySaleSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            gv.tmpentercnt = True
            gv.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
    End Sub
    Sub LoadVATSummaries_Purchase(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based row counter used only to compute the progress percentage.
        Dim tmp As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            gv.tmpentercnt = True
            gv.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Purchase"
        ' Items and columns are both cleared so a reload does not append a second set of six
        ' columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetReportLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim I As Double = 0
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("VchNo.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Purchase Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax Amount", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Material Center", 160, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        addlistviewHeading("VATSummaries_Purchase", MastList)

        ' A ListViewItem gets one subitem per array entry, but only the first six show under the
        ' defined columns.
        Dim ITM(50) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The English date setting uses funcDate; every other case prints dd-MM-yyyy, for example
        ' 2024-03-05 becomes 05-03-2024.
        If gv.Comp_CompanyDateType = dbdateEnglish And AppGlobals.DateSettingRomanout <> True Then
            Lbl_Header2.Text = "From : " & funcDate(ReportFilters.Item(0)) & " To : " & funcDate(ReportFilters.Item(1))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If
        Dim Query As String
        Dim RS As Recordset
        Dim ACList As ListViewItem
        'Prepare Query
        Query = " select vchcode , vchno,dated,seriescode,vchtype,"
        ' Correlated lookup of the party name from Master1 for each group.
        Query = Query & " (select name from Master1 as m where Code=gstsummary.PartyCode) as Account_name,"
        ' The material center name comes from Master1 through the v2 value of the voucher's tran1
        ' rows.
        Query = Query & " (select name from master1 where code in(select v2 from tran1 where tran1.vchcode=gstsummary.VchCode)) as material_center,"
        ' The tax column is the sum of CGST, SGST and IGST.
        Query = Query & "    SUM(actualamt) as sale_amt,SUM(cgstamt+sgstamt+igstamt) as taxamt"
        ' ToSqlNumericLiteral writes the filters as invariant decimals, so a rate of 12.5 stays
        ' "12.5" even under a comma-decimal culture.
        Query = Query & "     from GSTSummary where  vchtype in (2,10)  and localinterstate=" & ToSqlNumericLiteral(ReportFilters.Item(2)) & " and taxrate =" & ToSqlNumericLiteral(ReportFilters.Item(3)) & ""
        ' Both date bounds are inclusive.
        Query = Query & " and dated >= " & toSQLNewDateFormat(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & toSQLNewDateFormat(CDate(ReportFilters.Item(1)), 0, False) & ""
        ' itemCode and STPTCode are in the grouping, so one voucher yields a row per item/STPT
        ' pair, each repeating the voucher's date, number, party and material center.
        Query = Query & "  group by VchCode,VchNo,Dated,SeriesCode,vchtype,PartyCode,STPTCode,itemCode order by dated,vchno,vchcode "
        RS = New Recordset
        RS = AppGlobals.QueryExecutor.RunSqlQueryReturn(Query, 1)
        tmp = 1
        ' With no matching rows the loop is skipped, so RecordCount is never used as a divisor.
        Do While RS.EOF = False
            ' The abort flag is not cleared on entry, so it must already be False for any row to
            ' load.
            If gv.reportAbort = True Then
                RS.Close()
                Exit Sub
            End If
            ' The percentage is rounded into the bar's integer Value; with 3 rows the first sets
            ' 33 and the last 100.
            PrgressBar.Value = (tmp / (RS.RecordCount) * 100)
            tmp = tmp + 1
            ' Only slots 0 to 10 are blanked per row; slots 0 to 5 are refilled, and a null party,
            ' amount or center stays blank.
            ITM(0) = ""
            ITM(1) = ""
            ITM(2) = ""
            ITM(3) = ""
            ITM(4) = ""
            ITM(5) = ""
            ITM(6) = ""
            ITM(7) = ""
            ITM(8) = ""
            ITM(9) = ""
            ITM(10) = ""

            I = 0
            If gv.Comp_CompanyDateType = dbdateEnglish And AppGlobals.DateSettingRomanout <> True Then
                ITM(I) = funcDate(RS.Fields("dated").Value)
            Else
                ITM(I) = Format(CDate(RS.Fields("dated").Value), "dd-MM-yyyy")
            End If
            I = I + 1
            ITM(I) = Trim(RS.Fields("vchno").Value)
            I = I + 1
            If IsDBNull(RS.Fields("Account_name").Value) = False Then ITM(I) = RS.Fields("Account_name").Value
            I = I + 1
            If IsDBNull(RS.Fields("sale_amt").Value) = False Then
                ITM(I) = FormatDecimal(CDbl(RS.Fields("sale_amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                ' A blank footer slot is seeded with 0 before adding, so the first row starts the
                ' total.
                If len(trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                ' Footer totals are re-rounded to 2 decimals on each row, whatever
                ' CurrencyDecimalPlace is used for the cells; "100.00" plus 25.5 gives "125.50".
                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RS.Fields("sale_amt").Value), 2)
            End If
            I = I + 1
            If IsDBNull(RS.Fields("taxamt").Value) = False Then
                ITM(I) = FormatDecimal(CDbl(RS.Fields("taxamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If len(trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RS.Fields("taxamt").Value), 2)
            End If
            I = I + 1
            If IsDBNull(RS.Fields("material_center").Value) = False Then ITM(I) = RS.Fields("material_center").Value
            I = I + 1
            ACList = New ListViewItem(ITM)
            ' The Tag holds vchcode;seriescode;vchtype; with a trailing separator, identifying the
            ' voucher behind the row.
            ACList.Tag = RS.Fields("Vchcode").Value & ";" & RS.Fields("seriescode").Value & ";" & RS.Fields("vchtype").Value & ";"
            Call MastList.Items.Add(ACList)
            RS.MoveNext()
        Loop
        RS.Close()
        ' Finishing sets the same flags as the guard exit, so after a full load the shared state
        ' matches an aborted one.
        gv.tmpentercnt = True
        gv.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Converts the value to Decimal and back to text with the invariant culture, so the SQL
    ''' literal always uses a dot separator; a value Convert.ToDecimal cannot parse throws instead
    ''' of reaching the query.
    ''' </summary>
    Private Function ToSqlNumericLiteral(ByVal value As Object) As String
        Return Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
