' Builds the "Invalid Tax Rate In Sale" report in a ListView from GSTSummary rows, listing each
' sale line whose rates disagree. It also adds the sale and tax amount columns into the caller's
' footer array. The exempt-confirmation, confirmation and item-tax-category loaders run only the
' shared refresh guard. Every loader relies on the ByRef ReportReload flag: a call with
' RefreshReport checked and ReportReload already True returns early. Otherwise the flag is set
' True, so the next checked call returns early. AppGlobals.reportAbort is shared state that the
' row loop checks and that both exit paths set.
Imports System.Management
Imports GALRAZO.CLS
Imports System.Drawing.Printing
Imports ADODB

Partial Public Class VATReportModule

#Region "VAT Reports Delcaration..."
    ''' <summary>
    ''' Takes ReportFilters(0) and ReportFilters(1) as the inclusive from and to dates.
    ''' Throw_Total_Footer is indexed by the same column positions as the list, so totals land in
    ''' entries 6 and 7.
    ''' </summary>
    Public Sub LoadVATReports_InvalidTaxRateSalecombined(ByRef LableHading As Label,
                                ByRef PrgressBar As ProgressBar,
                                ByRef MastList As ListView,
                                ByRef ReportFilters As ArrayList,
                                ByRef Throw_Total_Footer() As String,
                                ByRef Lbl_Header2 As Label,
                                ByRef Lbl_Header3 As Label,
                                ByRef Lbl_Header4 As Label,
                                ByRef Lbl_Header5 As Label,
                                ByRef Lbl_Footer1 As Label,
                                ByRef Lbl_Footer2 As Label,
                                ByRef Lbl_Footer3 As Label,
                                ByRef Lbl_Footer4 As Label,
                                ByRef SelectedMaster() As String,
                                ByRef RefreshReport As CheckBox,
                               ByRef ReportReload As Boolean)
        Dim tmprowindex As Long

        ' Refresh guard: with the box checked and a load already flagged, it raises tmpentercnt
        ' and reportAbort, hides the progress bar and returns without touching the list. Any other
        ' call marks ReportReload True and rebuilds.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else : ReportReload = True
        End If

        LableHading.Text = "Invalid Tax Rate In Sale"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        ClearLblArray2(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim rptcols, rptrows As Double : rptcols = 0 : rptrows = 0
        ' The column order fixes the SubItem positions filled per row: 0 date, 1 type, 2 voucher
        ' number, 3 item, 4 item rate, 5 voucher rate, 6 sale amount, 7 tax amount. Reordering
        ' these means changing the rptcols sequence and the footer indexes too.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Tax Rate", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Tax Rate", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Sale Amount", 160, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Tax Amount", 160, HorizontalAlignment.Right)
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True


        SaveColumnHeaderCardview("VATReports_InvalidTaxRateSalecombined", MastList)
        ' Only indexes 0 to 7 get values for display. The whole array is handed to each
        ' ListViewItem.
        Dim SubItem(50) As String : MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        Dim List1 As ListViewItem
        Dim Cgstper As Double = 0 : Dim Actualrate As Double = 0
        Dim Comparevatpercent As Double = 0
        Dim LocalRate As Double = 0

        ' Uses M_Date when the company date type equals calenderformate and Roman output is off.
        ' Otherwise it uses plain dd-MM-yyyy, and the row dates follow the same rule.
        If AppGlobals.Comp_CompanyDateType = calenderformate And AppGlobals.DateSettingRomanout = False Then Lbl_Header2.Text = "From : " & M_Date(CDate(ReportFilters(0))) & " To : " & M_Date(CDate(ReportFilters(1))) Else Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        ' Reads item and voucher-type names through master1 lookups. Localrate is v3 of the
        ' master1 row whose code is the item's v40 value.
        Dim SqlQuery As String = " select * from (select dated,vchno,vchcode,vchtype,seriescode,(select name from master1 as m where m.code=GSTSummary.vchtype) as nametype,"
        SqlQuery += " ActualAmt, CGSTAmt,(select name from master1 as m where m.code=GSTSummary.itemcode ) as item_name,taxrate , cgstper,"
        SqlQuery += " (select v2 from master1 where code in(select v40 from master1 where code=GSTSummary.itemcode)) as Exportrate,"
        SqlQuery += " (select v3 from master1 where code in(select v40 from master1 where code=GSTSummary.itemcode)) as Localrate "

        ' Only voucher types 9 and 3 are read, and both range ends are inclusive. The outer select
        ' orders rows by date.
        SqlQuery += " from GSTSummary  where vchtype in(9,3) "
        SqlQuery += " and dated >= " & FDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FDateString(CDate(ReportFilters(1)), 0, False)
        SqlQuery += " )  as v  order  by dated "

        ' The reader from RunSqlQueryReturn replaces the freshly created Recordset. tmprowindex
        ' starts at 1 for the progress calculation.
        Dim CitReader As Recordset = New ADODB.Recordset : CitReader = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1) : tmprowindex = 1
        While Not CitReader.EOF
            ' Checked once per row so another handler can stop the load. Rows already added stay
            ' in the list and the progress bar stays visible.
            If AppGlobals.reportAbort = True Then Exit Sub
            ' The percentage uses the 1-based row index. With 200 rows, the first row gives 0.5,
            ' which rounds to 0 when stored, and the last gives 100.
            PrgressBar.Value = (tmprowindex / CitReader.RecordCount) * 100
            rptrows = 0 : rptcols = 0 : tmprowindex = tmprowindex + 1
            SubItem(0) = "" : SubItem(1) = "" : SubItem(2) = "" : SubItem(3) = "" : SubItem(4) = "" : SubItem(5) = "" : SubItem(6) = "" : SubItem(7) = "" : SubItem(8) = ""
            SubItem(9) = "" : SubItem(10) = "" : SubItem(11) = "" : SubItem(12) = "" : SubItem(13) = "" : SubItem(14) = "" : SubItem(15) = "" : SubItem(16) = ""

            rptcols = 0 : Actualrate = 0 : Cgstper = 0 : Comparevatpercent = 0 : LocalRate = 0
            ' A null rate is treated as 0, so a null field counts as a mismatch against any
            ' non-zero voucher rate.
            If IsDBNull(CitReader.Fields("Cgstper").Value) = False Then Cgstper = CitReader.Fields("Cgstper").Value
            If IsDBNull(CitReader.Fields("taxrate").Value) = False Then Comparevatpercent = CitReader.Fields("taxrate").Value
            If IsDBNull(CitReader.Fields("Localrate").Value) = False Then LocalRate = CitReader.Fields("Localrate").Value
            ' A row is listed when either cgstper or the item's local rate differs from the
            ' voucher taxrate. For example, taxrate 5, cgstper 5 and local rate 12 is listed,
            ' while 5, 5 and 5 is skipped. Cgstper takes part only in this test and is never
            ' displayed.
            If Cgstper <> Comparevatpercent Or LocalRate <> Comparevatpercent Then
                If AppGlobals.Comp_CompanyDateType = calenderformate And AppGlobals.DateSettingRomanout = False Then SubItem(rptcols) = M_Date(CDate(CitReader.Fields("dated").Value)) Else SubItem(rptcols) = Format(CDate(CitReader.Fields("dated").Value), "dd-MM-yyyy")
                rptcols = rptcols + 1

                SubItem(rptcols) = MasterData.Vchtype2LongName(CitReader.Fields("vchtype").Value)
                rptcols = rptcols + 1
                SubItem(rptcols) = Trim(CitReader.Fields("vchno").Value)
                rptcols = rptcols + 1
                SubItem(rptcols) = CitReader.Fields("item_name").Value
                rptcols = rptcols + 1

                ' The "Item Tax Rate" column shows the master local rate and "Vch. Tax Rate" shows
                ' the summary taxrate, both rounded to 2 places.
                SubItem(rptcols) = Val2(LocalRate, 2)
                rptcols = rptcols + 1
                SubItem(rptcols) = Val2(Comparevatpercent, 2)
                rptcols = rptcols + 1

                ' Amounts are negated for display, so a stored ActualAmt of -1000 shows as 1000
                ' and adds 1000 to the footer.
                SubItem(rptcols) = Val2((CitReader.Fields("ActualAmt").Value * (-1)), 2)
                ' A blank footer entry is seeded with 0 so that CDbl can read it. Each addition is
                ' then rounded to 2 places, so the total is the sum of rounded steps.
                If Len(Trim(Throw_Total_Footer(rptcols))) = 0 Then Throw_Total_Footer(rptcols) = 0
                Throw_Total_Footer(rptcols) = Val2(CDbl(Throw_Total_Footer(rptcols)) + CDbl(CitReader.Fields("ActualAmt").Value * (-1)), 2)

                ' Same handling for the tax amount, accumulating into footer entry 7.
                rptcols = rptcols + 1 : SubItem(rptcols) = Val2((CitReader.Fields("CGSTAmt").Value * (-1)), 2)
                If Len(Trim(Throw_Total_Footer(rptcols))) = 0 Then Throw_Total_Footer(rptcols) = 0
                Throw_Total_Footer(rptcols) = Val2(CDbl(Throw_Total_Footer(rptcols)) + CDbl(CitReader.Fields("CGSTAmt").Value * (-1)), 2)
                rptcols = rptcols + 1
                ' The tag holds vchcode, vchtype and seriescode, each followed by a semicolon, so
                ' the string ends with a separator.
                List1 = New ListViewItem(SubItem) : List1.Tag = CitReader.Fields("Vchcode").Value & ";" & CitReader.Fields("Vchtype").Value & ";" & CitReader.Fields("seriescode").Value & ";"
                MastList.Items.Add(List1)
            End If
            CitReader.MoveNext()
        End While
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' On normal completion the shared abort flag is set just as the early-exit path sets it.
        ' It hides the progress bar and lets pending UI messages run.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Runs only the refresh guard. After a call the list, labels and totals are left as they were,
    ''' and ReportReload is True when the guard did not exit.
    ''' </summary>
    Public Sub LoadVATReports_ConfirmationVATExempt(ByRef LableHading As Label,
                                ByRef PrgressBar As ProgressBar,
                                ByRef MastList As ListView,
                                ByRef ReportFilters As ArrayList,
                                ByRef Throw_Total_Footer() As String,
                                ByRef Lbl_Header2 As Label,
                                ByRef Lbl_Header3 As Label,
                                ByRef Lbl_Header4 As Label,
                                ByRef Lbl_Header5 As Label,
                                ByRef Lbl_Footer1 As Label,
                                ByRef Lbl_Footer2 As Label,
                                ByRef Lbl_Footer3 As Label,
                                ByRef Lbl_Footer4 As Label,
                                ByRef SelectedMaster() As String,
                                ByRef RefreshReport As CheckBox,
                               ByRef ReportReload As Boolean)

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else : ReportReload = True
        End If

    End Sub
    ''' <summary>
    ''' Same guard-only body as the exempt confirmation loader, with no query or list filling.
    ''' </summary>
    Public Sub LoadVATReports_ConfirmationVAT(ByRef LableHading As Label,
                                ByRef PrgressBar As ProgressBar,
                                ByRef MastList As ListView,
                                ByRef ReportFilters As ArrayList,
                                ByRef Throw_Total_Footer() As String,
                                ByRef Lbl_Header2 As Label,
                                ByRef Lbl_Header3 As Label,
                                ByRef Lbl_Header4 As Label,
                                ByRef Lbl_Header5 As Label,
                                ByRef Lbl_Footer1 As Label,
                                ByRef Lbl_Footer2 As Label,
                                ByRef Lbl_Footer3 As Label,
                                ByRef Lbl_Footer4 As Label,
                                ByRef SelectedMaster() As String,
                                ByRef RefreshReport As CheckBox,
                               ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else : ReportReload = True
        End If
    End Sub
    ''' <summary>
    ''' Also guard-only. A checked refresh with ReportReload True sets the abort flags and hides the
    ''' progress bar; any other call just sets ReportReload.
    ''' </summary>
    Public Sub LoadVATReports_InvalidItemTaxCategory(ByRef LableHading As Label,
                                ByRef PrgressBar As ProgressBar,
                                ByRef MastList As ListView,
                                ByRef ReportFilters As ArrayList,
                                ByRef Throw_Total_Footer() As String,
                                ByRef Lbl_Header2 As Label,
                                ByRef Lbl_Header3 As Label,
                                ByRef Lbl_Header4 As Label,
                                ByRef Lbl_Header5 As Label,
                                ByRef Lbl_Footer1 As Label,
                                ByRef Lbl_Footer2 As Label,
                                ByRef Lbl_Footer3 As Label,
                                ByRef Lbl_Footer4 As Label,
                                ByRef SelectedMaster() As String,
                                ByRef RefreshReport As CheckBox,
                               ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else : ReportReload = True
        End If
    End Sub

#End Region


End Class
