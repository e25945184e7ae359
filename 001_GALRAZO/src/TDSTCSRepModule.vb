Public Class TDSTCSRepModule
#Region "Report helpers"
    ' What the reports call around their rows under their own names: each hands on to the one
    ' helper that does the step (AppGlobals, SqlFormatter, NumberToWords, StockValuationReport).
    Private Const Date_Mode_1 As String = CompanyDateTypeAD
    ''' <summary>
    ''' The getter returns AppGlobals.DefaultInfoSettings on every call and keeps nothing in this
    ''' class. The loaders read CurrencyDecimalPlace from it as the decimals for most displayed
    ''' amounts, so a changed setting shows on the next cell formatted.
    ''' </summary>
    Private ReadOnly Property AppConfig As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    ''' <summary>
    ''' The labels and the Throw_Total_Footer array go to ClearReportLabels as one Object array.
    ''' Every loader calls this right after emptying the grid and before adding any amount to
    ''' Throw_Total_Footer, so whatever that routine does to the footer slots happens before the new
    ''' report's totals start.
    ''' </summary>
    Private Sub changeValueCaption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' The decimals default to 2.0 when the caller gives none. The running footer totals in the
    ''' loaders call it without a count, so their stored text is formatted with 2 decimals even
    ''' where the row cells use AppConfig.CurrencyDecimalPlace.
    ''' </summary>
    Private Function ReplaceNumeric(ByVal amount As Double, Optional ByVal decimals As Double = 2.0R) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The report name is the key handed to LoadColumnWidths, and each loader passes its own
    ''' literal. Most loaders call this right after adding their columns, but loadTDSOnPayment and
    ''' loadTDSOnPayment2 call it only after all rows are in the grid.
    ''' </summary>
    Private Sub FillUserControl24(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Only the header labels use this, and only when the company date type equals Date_Mode_1.
    ''' Dates inside the grid rows never pass through it.
    ''' </summary>
    Private Function convertBackDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' The result is spliced directly before the text "-1" inside a parentgrp IN list. The SQL is
    ''' only valid if the returned string is empty or ends with a comma, for example "12,15," giving
    ''' "in (12,15,-1)".
    ''' </summary>
    Private Function getGroupCode(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' The quarters a filter names ("1", "Q2", "Quarter 3", several separated by "," or ";") as the
    ''' numbers tds.Quater holds, for an IN list; -1, which no quarter has, when it names none.
    ''' </summary>
    Private Function convertreportFilterToCheck(ByVal Quarters As String) As String
        Dim Numbers As New List(Of String)
        ' Concatenating "" turns a Nothing filter into an empty string. Semicolons are replaced
        ' with commas, so both separators are split in one pass.
        For Each Quarter As String In Split(Replace(Quarters & "", ";", ","), ",")
            ' Every non-digit character is dropped, so "Quarter 3", "Q3" and " 3" all give "3".
            ' Digits from different places in one piece are joined, so "Q1-2" gives "12".
            Dim Digits As String = New String(Quarter.Where(Function(C) Char.IsDigit(C)).ToArray())
            ' CInt strips leading zeros, so "03" becomes "3". A piece with no digits adds nothing.
            ' A digit run beyond the Integer range makes CInt throw an OverflowException.
            If Digits <> "" Then Numbers.Add(CStr(CInt(Digits)))
        Next
        If Numbers.Count = 0 Then Return "-1"
        ' Example: "Q1; Quarter 3" becomes "Q1, Quarter 3", splits into two pieces, yields 1 and 3
        ' and returns "1,3". Repeated quarters are kept, so "1,1,2" can be returned, and an IN
        ' list accepts that.
        Return String.Join(",", Numbers)
    End Function
#End Region


    ''' <summary>
    ''' The trimmed name is wrapped in square brackets, and any closing bracket inside it is
    ''' doubled. So "a]b" becomes "[a]]b]" and is still read as one identifier.
    ''' loadTCSCollectionDetails uses this for the column name it takes from ReportFilters(7).
    ''' </summary>
    Private Function QuoteColumnName(ByVal columnName As Object) As String
        Return "[" & Replace(Trim(CStr(columnName)), "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Builds the Form 26Q summary for the quarters named in ReportFilters(0). It shows one row per
    ''' grouped method=2 tds record. The taxdeducted amount is looked up from a method=1 record with
    ''' the same refcode. Each row's Tag is "Form26QAnnexure", the category name and the quarter
    ''' text, which is the same order as the two filters loadForm26QAnnexure reads.
    ''' </summary>
    Sub loadForm26Q(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        ' When the refresh box is checked and ReportReload is already True, the call only resets
        ' the shared flags and hides the progress bar. Otherwise ReportReload is set True through
        ' ByRef, so the next call made with the box checked skips the reload. The same guard opens
        ' every loader in this class.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages, such as the repaint of the hidden progress
            ' bar, run before the method returns to its caller.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Form 26Q"
        ' Both Items and Columns are cleared, because every loader adds its own column set.
        ' Refresh repaints the empty grid before the new columns appear.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The order of these columns fixes the MProp index of each cell. For example, MProp(2)
        ' feeds Total TAX Deducted and MProp(6) feeds Total Amount Desposited. Throw_Total_Footer
        ' uses the same indexes for the totals under those columns.
        MastList.Columns.Add("Sr. No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Tax Category", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Total TAX Deducted", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Interest", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Fee", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Penalty/Others", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Amount Desposited", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Mode of Deposit", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("BSR Code/Receipt Number of Form No. 24G", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Challan Sr. No./DDo Sr. No. of Form No. 24G", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Date on which amount deposited", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Mirror Head of Challan", 150, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Twenty-one slots, indexes 0 to 20, are reused for every record. New ListViewItem makes
        ' one subitem per slot, so rows carry more subitems than the grid has columns, and the
        ' extra ones are not displayed.
        Dim MProp(20) As String
        FillUserControl24("Form26Q", MastList)
        Dim MItem As ListViewItem
        ' Srno is a late-bound Object counter. Srno + 1 yields an Integer, and storing it in the
        ' String array converts it to text, so the first row shows "1".
        Dim Srno As Object = 0

        ' The raw filter text is shown in the header as typed. The same text is turned into
        ' quarter numbers for the SQL by convertreportFilterToCheck.
        Lbl_Header4.Text = "For the Quarter : " & ReportFilters(0)
        ' Both scalar subqueries use top 1 with no order by. A category code matching several
        ' master1 rows, or a refcode with several method=1 rows, therefore yields one of them
        ' rather than a run-time error.
        Dim strsql = "select dateofcr,refcode,(select top 1 name from master1 as m where m.code=tds.mastercode2 and m.mastertype=201) as tdscategory,tdsamt as deposited,(select top 1 tdsamt from tds as t where t.refcode=tds.refcode and method=1) as taxdeducted,"
        ' The refcode condition is built from nested subqueries over tds itself. Inside them the
        ' unqualified name tds refers to the nearest enclosing tds, not to the outer query's row.
        strsql = strsql & "interest,otheramt,chalanno,quater,tdsamt,tdsrate from tds where method=2 and  refcode in(select refcode from tds where tds.vchcode in (select vchcode from tds as t where t.refcode=tds.refcode and method=2)) "
        ' Example: a filter of "Q2" splices "quater in(2)", and a filter with no digits splices
        ' "quater in(-1)". The group by lists every plain selected column, so records identical in
        ' all of them collapse into one row.
        strsql = strsql & " and quater in(" & convertreportFilterToCheck(ReportFilters(0)) & ") group by dateofcr,tdsamt,tdsrate,mastercode2,tdsamt,refcode,interest,otheramt,chalanno,quater order by dateofcr,refcode"
        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        ' This loop does not check AppGlobals.reportAbort, so it runs to the last record.
        While (Rs.EOF = False)
            ' The value is tmpcntr over RecordCount times 100, rounded when stored in the Integer
            ' property. With 3 records the bar reads 33, 67 and 100. RecordCount must be the
            ' positive record count, because ProgressBar.Value throws for values outside Minimum
            ' to Maximum.
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            ' Cells are reset to "" for each record so that a value written for the previous
            ' record cannot carry into a cell this record leaves empty.
            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")
            MProp(4) = ("")
            MProp(5) = ("")
            MProp(6) = ("")
            MProp(7) = ("")
            MProp(8) = ("")
            MProp(9) = ("")
            MProp(10) = ("")
            MProp(11) = ("")
            MProp(12) = ("")
            MProp(13) = ("")
            MProp(14) = ("")
            MProp(15) = ("")
            MProp(16) = ("")
            MProp(17) = ("")
            MProp(18) = ("")
            MProp(19) = ("")

            Srno = Srno + 1
            MProp(0) = Srno
            MProp(1) = Rs.Fields("tdscategory").Value
            ' Negative amounts are shown and totalled as their absolute value, while zero takes
            ' the Else branch and stays 0. Example: a taxdeducted of -150 is shown as 150 and adds
            ' 150 to the footer.
            If Rs.Fields("taxdeducted").Value > 0 Then
                MProp(2) = ReplaceNumeric(Rs.Fields("taxdeducted").Value, AppConfig.CurrencyDecimalPlace)
                ' An empty footer slot is seeded with 0 so that CDbl below has a number to parse.
                ' Because Throw_Total_Footer is a String array, the seed is stored as "0".
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                ' The stored total is parsed with CDbl, the amount is added, and the sum is
                ' formatted again with the default 2 decimals. Example: a stored "100" plus 50.5
                ' is stored as ReplaceNumeric(150.5). ReplaceNumeric's output must therefore be
                ' text that CDbl can read back in the current culture.
                Throw_Total_Footer(2) = ReplaceNumeric(CDbl(Throw_Total_Footer(2)) + CDbl(Rs.Fields("taxdeducted").Value))
            Else
                MProp(2) = ReplaceNumeric((Rs.Fields("taxdeducted").Value * -1), AppConfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = ReplaceNumeric(CDbl(Throw_Total_Footer(2)) + CDbl((Rs.Fields("taxdeducted").Value * -1)))
            End If

            ' Interest is shown and totalled with its sign kept, unlike the deducted and deposited
            ' amounts, which are made positive.
            MProp(3) = ReplaceNumeric(Rs.Fields("interest").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                Throw_Total_Footer(3) = 0
            End If
            Throw_Total_Footer(3) = ReplaceNumeric(CDbl(Throw_Total_Footer(3)) + CDbl(Rs.Fields("interest").Value))

            ' The Fee column gets no value and no footer total, so footer slot 4 keeps whatever
            ' changeValueCaption left in it.
            MProp(4) = ("")

            MProp(5) = ReplaceNumeric(Rs.Fields("otheramt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                Throw_Total_Footer(5) = 0
            End If
            Throw_Total_Footer(5) = ReplaceNumeric(CDbl(Throw_Total_Footer(5)) + CDbl(Rs.Fields("otheramt").Value))

            ' The deposited amount follows the same rule as taxdeducted: a negative value is shown
            ' and added to footer slot 6 as positive.
            If Rs.Fields("deposited").Value > 0 Then
                MProp(6) = ReplaceNumeric(Rs.Fields("deposited").Value, AppConfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                    Throw_Total_Footer(6) = 0
                End If
                Throw_Total_Footer(6) = ReplaceNumeric(CDbl(Throw_Total_Footer(6)) + CDbl(Rs.Fields("deposited").Value))
            Else
                MProp(6) = ReplaceNumeric(Rs.Fields("deposited").Value * -1, AppConfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                    Throw_Total_Footer(6) = 0
                End If
                Throw_Total_Footer(6) = ReplaceNumeric(CDbl(Throw_Total_Footer(6)) + CDbl((Rs.Fields("deposited").Value * -1)))
            End If

            ' Mode of Deposit and, further down, Mirror Head of Challan are written as empty
            ' cells.
            MProp(7) = ("")

            ' One chalanno value fills both the BSR Code/Receipt Number column and the Challan Sr.
            ' No. column.
            MProp(8) = (Rs.Fields("chalanno").Value)
            MProp(9) = (Rs.Fields("chalanno").Value)

            ' The row date is formatted directly as dd-MM-yyyy, whatever the company date type
            ' used for headers in other reports.
            MProp(10) = Format(Rs.Fields("dateofcr").Value, "dd-MM-yyyy")

            MProp(11) = ("")

            ' The first array element becomes the item text under Sr. No, and each later element
            ' becomes a subitem in column order.
            MItem = New ListViewItem(MProp)
            ' The Tag is split on semicolons and ends with one, so no field may contain ";".
            ' Example: category "X" with quarter filter "Q1" gives "Form26QAnnexure;X;Q1;Y;".
            MItem.Tag = "Form26QAnnexure" & ";" & Rs.Fields("tdscategory").Value & ";" & ReportFilters(0) & ";" & "Y" & ";"
            MastList.Items.Add(MItem)
            Rs.MoveNext()

        End While
        ' These four lines close every normal run of the loaders. The shared flags are set, the
        ' bar is hidden, and DoEvents lets the UI repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists deductee rows (method=1) for the TDS categories named in ReportFilters(0), keeping
    ''' only refnos with a method=2 row in one of the quarters named in ReportFilters(1). The
    ''' payment-side values are correlated subqueries on the method=2 row with the same refno. Each
    ''' row's Tag holds the journal and payment voucher keys.
    ''' </summary>
    Sub loadForm26QAnnexure(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Annexure-Deductee-wise-Break-Up of TDS"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Sr. No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Deductee Ref. No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Deductee Code", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("PAN of the Deductee", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Name of the Deductee", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Section Code", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Date of payment or credit(dd/MM/yyyy)", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount Paid or credited", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Tax Deducted", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Tax Deposited", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Date of Deduction(dd/MM/yyyy)", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Rate at which Deducted", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Reason for Non-Deducted/Lower Deduction/Threshold/Transporter", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("No. of the certificate under section 197 issued by the Assessing officer for non - deduction/ lower deduction", 150, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim MProp(20) As String
        FillUserControl24("Form26QAnnexure", MastList)
        ' ReportFilters(0) is shown as the category, and it also selects the category codes
        ' through MasterData.MasterName2Code. ReportFilters(1) is shown as the quarter and parsed
        ' for the SQL.
        Lbl_Header4.Text = "TDS Category: " & ReportFilters(0)
        Lbl_Header5.Text = "For the Quarter : " & ReportFilters(1)
        Dim MItem As ListViewItem
        Dim Srno As Object = 0
        ' The subqueries for paymentvchtype, paymentvchcode, paymentseriescode and deposited have
        ' no top 1. Each refno therefore needs at most one method=2 row, or the database raises an
        ' error when a subquery returns several values.
        Dim strsql = "select dateofcr,refcode, refno,vchtype as journalvchtype,(select vchtype from tds as t where t.refno=tds.refno and method=2) as paymentvchtype,vchcode as journalvchcode,(select vchcode from tds as t where t.refno=tds.refno and method=2) as paymentvchcode,mastercode1,mastercode2,(select seriescode from tran1 as t where t.vchcode=tds.vchcode) as journalseriescode,(select seriescode from tran1 as t where t.vchcode in(select vchcode from tds as t where t.refno=tds.refno and method=2)) as paymentseriescode,(select name from master1 as m where m.code=tds.mastercode1 and m.mastertype=2) as deducteename,(select t12 from master1 as m where m.code=tds.mastercode1 and m.mastertype=2) as panno,"
        ' The string from MasterData.MasterName2Code is placed straight inside the IN list, so it
        ' has to be a comma-separated list of codes for the query to run.
        strsql = strsql & "(select t1 from master1 as m where m.code=tds.mastercode2 and m.mastertype=201) as sectioncode,vchamt,tdsamt as taxdeducted,(select tdsamt from tds as t where t.refno=tds.refno and method=2) as deposited,tdsrate from tds where method=1 and refno in(select refno from tds where tds.vchcode in (select vchcode from tds as t where t.refno=tds.refno and method=2)) and mastercode2 in(select code from master1 as m where m.code in(" & MasterData.MasterName2Code(ReportFilters(0), 201, 0) & "))"
        ' The quarter limit is applied to the method=2 row of each refno, not to the method=1 row
        ' being listed. A deduction therefore falls into the quarter of its matching method=2 row.
        strsql = strsql & " and refno in(select refno from tds as t where  t.refno=tds.refno and t.method=2 and t.quater in (" & convertreportFilterToCheck(ReportFilters(1)) & "))  group by refno, dateofcr,vchtype,vchcode,vchamt,tdsrate,mastercode1,mastercode2,tdsamt,refcode order by dateofcr,refcode"

        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            ' The loop stops as soon as AppGlobals.reportAbort is True. Every loader sets it True on its
            ' way out, so it has to be cleared before a load starts or no rows are added. Leaving
            ' here keeps the rows already added in the grid.
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")
            MProp(4) = ("")
            MProp(5) = ("")
            MProp(6) = ("")
            MProp(7) = ("")
            MProp(8) = ("")
            MProp(9) = ("")
            MProp(10) = ("")
            MProp(11) = ("")
            MProp(12) = ("")
            MProp(13) = ("")
            MProp(14) = ("")
            MProp(15) = ("")
            MProp(16) = ("")
            MProp(17) = ("")
            MProp(18) = ("")
            MProp(19) = ("")

            Srno = Srno + 1
            MProp(0) = Srno
            ' The refno fills Deductee Ref. No., while Deductee Code is left blank.
            MProp(1) = Rs.Fields("refno").Value
            MProp(2) = ("")

            ' Only panno is checked for DBNull. deducteename and sectioncode are stored directly,
            ' and converting DBNull to String raises InvalidCastException, so those lookups need a
            ' matching master1 row.
            If Not IsDBNull(Rs.Fields("panno").Value) Then
                MProp(3) = Rs.Fields("panno").Value
            Else
                MProp(3) = ("")
            End If

            MProp(4) = Rs.Fields("deducteename").Value
            MProp(5) = Rs.Fields("sectioncode").Value

            MProp(6) = Format(Rs.Fields("dateofcr").Value, "dd-MM-yyyy")

            ' The voucher amount fills Amount Paid or credited and is summed into footer slot 7,
            ' the same index as its column.
            MProp(7) = ReplaceNumeric(Rs.Fields("vchamt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                Throw_Total_Footer(7) = 0
            End If
            Throw_Total_Footer(7) = ReplaceNumeric(CDbl(Throw_Total_Footer(7)) + CDbl(Rs.Fields("vchamt").Value))
            If Rs.Fields("taxdeducted").Value > 0 Then
                MProp(8) = ReplaceNumeric(Rs.Fields("taxdeducted").Value, AppConfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                    Throw_Total_Footer(8) = 0
                End If
                Throw_Total_Footer(8) = ReplaceNumeric(CDbl(Throw_Total_Footer(8)) + CDbl(Rs.Fields("taxdeducted").Value))
            Else
                MProp(8) = ReplaceNumeric((Rs.Fields("taxdeducted").Value * -1), AppConfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                    Throw_Total_Footer(8) = 0
                End If
                Throw_Total_Footer(8) = ReplaceNumeric(CDbl(Throw_Total_Footer(8)) + CDbl((Rs.Fields("taxdeducted").Value * -1)))
            End If

            If Rs.Fields("deposited").Value > 0 Then
                MProp(9) = ReplaceNumeric(Rs.Fields("deposited").Value, AppConfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                    Throw_Total_Footer(9) = 0
                End If
                Throw_Total_Footer(9) = ReplaceNumeric(CDbl(Throw_Total_Footer(9)) + CDbl(Rs.Fields("deposited").Value))
            Else
                MProp(9) = ReplaceNumeric((Rs.Fields("deposited").Value * -1), AppConfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                    Throw_Total_Footer(9) = 0
                End If
                Throw_Total_Footer(9) = ReplaceNumeric(CDbl(Throw_Total_Footer(9)) + CDbl((Rs.Fields("deposited").Value * -1)))
            End If

            MProp(10) = Format(Rs.Fields("dateofcr").Value, "dd-MM-yyyy")

            ' The rate is formatted with the currency decimal places, like the amounts around it.
            MProp(11) = ReplaceNumeric(Rs.Fields("tdsrate").Value, AppConfig.CurrencyDecimalPlace)

            MProp(12) = ("")
            MProp(13) = ("")

            MItem = New ListViewItem(MProp)
            ' The Tag has six fields, each followed by ";": journal vchcode, vchtype and
            ' seriescode, then the payment vchcode, vchtype and seriescode from the method=2 row.
            MItem.Tag = Rs.Fields("journalvchcode").Value & ";" & Rs.Fields("journalVchType").Value & ";" & Rs.Fields("journalseriescode").Value & ";" & Rs.Fields("paymentvchcode").Value & ";" & Rs.Fields("paymentVchType").Value & ";" & Rs.Fields("paymentseriescode").Value & ";"
            MastList.Items.Add(MItem)
            Rs.MoveNext()

        End While

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists method=1 tds rows dated between ReportFilters(3) and ReportFilters(4).
    ''' ReportFilters(2) = "All" adds five deposit columns and keeps all refnos; any other value
    ''' drops the refnos returned by the nested method=2 subquery. ReportFilters(0) = "ONE" narrows
    ''' the rows to the categories named in ReportFilters(1). ReportFilters(6) = "Y" adds a PAN line
    ''' under each row, and ReportFilters(5) is only shown as the Status On date.
    ''' </summary>
    Sub loadTDSDeductionNS(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "TDS Details(All References)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("TDS Category", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref. No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Deductee Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Payment Amt.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Payment On", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("TDS %", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("TDS Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Sur. %", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Surcharge Amt.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Deducted", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax Deducted on", 150, HorizontalAlignment.Left)
        ' When these five columns are not added, each row still fills MProp(11) to MProp(15), but
        ' the grid has no columns for them, so they are not shown.
        If ReportFilters(2) = "All" Then
            MastList.Columns.Add("Tax Deposited", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Deposited on", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Challan No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Check No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Bank Name", 150, HorizontalAlignment.Left)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Repainting is suspended while rows are added. Both exits after this point, the abort
        ' inside the loop and the normal end, call EndUpdate to resume it.
        MastList.BeginUpdate()
        ' A VB Dim list with one As clause gives every name that type, so MProp and MProp2 are
        ' both String arrays with indexes 0 to 20.
        Dim MProp(20), MProp2(20) As String
        FillUserControl24("TDSDeductionNS", MastList)
        Dim MItem, MItem2 As ListViewItem
        ' partycode2 holds the mastercode2 of the previous record, so consecutive records of one
        ' category can be told apart.
        Dim partycode2

        ' ReportFilters(3) and ReportFilters(4) must be text that CDate accepts. These same dates
        ' bound dateofcr in the SQL below.
        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header4.Text = "From : " & convertBackDate(CDate(ReportFilters(3))) & " To : " & convertBackDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header5.Text = "Status On : " & convertBackDate(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "Status On : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        Dim strsql = "select dateofcr,refcode, refno,vchtype as journalvchtype,(select vchtype from tds as t where t.refno =tds.refno and method=2) as paymentvchtype,vchcode as journalvchcode,(select vchcode from tds as t where t.refno=tds.refno and method=2) as paymentvchcode,mastercode1,mastercode2,(select seriescode from tran1 as t where t.vchcode=tds.vchcode) as journalseriescode,(select seriescode from tran1 as t where t.vchcode in(select vchcode from tds as t where t.refno=tds.refno and method=2)) as paymentseriescode,(select name from master1 as m where m.code=tds.mastercode1 and m.mastertype=2) as deducteename,"
        strsql = strsql & "(select chalanno from tds as t where t.refno=tds.refno and method=2) as chalanno,(select chequeno from tds as t where t.refno=tds.refno and method=2) as chequeno,(select dateofcr from tds as t where t.refno=tds.refno and method=2) as depositdate,(select name from master1 as m where m.code in(select mastercode1 from tds as t where t.refno=tds.refno and method=2)) as bankname,"
        strsql = strsql & "(select name from master1 as m where m.code=tds.mastercode2 and m.mastertype=201) as tdscategory,vchamt,tdsamt as taxdeducted,(select tdsamt from tds as t where t.refno=tds.refno and method=2) as deposited,tdsrate from tds where method=1 "
        ' The "All" branch appends nothing, so the query keeps every refno. Only the Else branch
        ' adds the not in condition.
        If ReportFilters(2) = "All" Then
            strsql = strsql & ""
        Else
            strsql = strsql & " and refno not in(select refno from tds where tds.vchcode in (select vchcode from tds as t where t.refno=tds.refno and method=2)) "
        End If

        ' Values other than "ALL" and "ONE" add no condition, so they behave like "ALL".
        If ReportFilters(0) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters(0) = "ONE" Then
            strsql = strsql & " and mastercode2 in(select code from master1 as m where m.code in(" & MasterData.MasterName2Code(ReportFilters(1), 201, 0) & "))"
        End If
        ' formatDate's result is spliced with no quotes around it, so it must produce the complete
        ' date literal the database expects. Both bounds are inclusive.
        strsql = strsql & " and dateofcr >= " & formatDate(CDate(ReportFilters(3)), 0, False) & " and dateofcr <= " & formatDate(CDate(ReportFilters(4)), 0, False) & ""
        ' Rows are ordered by date and refcode, not by category. This order matters for the
        ' category blanking done in the loop.
        strsql = strsql & "  group by refno, dateofcr,vchtype,vchcode,vchamt,tdsrate,mastercode1,mastercode2,tdsamt,refcode order by dateofcr,refcode"
        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            ' This abort path also hides the bar, but it leaves the shared flags as they are. Rows
            ' added so far stay in the grid.
            If AppGlobals.reportAbort Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")
            MProp(4) = ("")
            MProp(5) = ("")
            MProp(6) = ("")
            MProp(7) = ("")
            MProp(8) = ("")
            MProp(9) = ("")
            MProp(10) = ("")
            MProp(11) = ("")
            MProp(12) = ("")
            MProp(13) = ("")
            MProp(14) = ("")
            MProp(15) = ("")
            MProp(16) = ("")
            MProp(17) = ("")
            MProp(18) = ("")
            MProp(19) = ("")

            ' The category name is printed only when mastercode2 differs from the previous
            ' record's. Because rows are sorted by date, a category that recurs after another one
            ' is printed again each time. Records with the same code one after another show it
            ' once. The two branches differ only in MProp(0).
            If partycode2 <> Rs.Fields("mastercode2").Value Then

                If Not IsDBNull(Rs.Fields("tdscategory").Value) Then
                    MProp(0) = Rs.Fields("tdscategory").Value
                End If
                If Not IsDBNull(Rs.Fields("refno").Value) Then
                    MProp(1) = Rs.Fields("refno").Value
                End If
                If Not IsDBNull(Rs.Fields("deducteename").Value) Then
                    MProp(2) = Rs.Fields("deducteename").Value
                End If
                ' Unlike the other reports in this class, each field here is checked for DBNull. A
                ' missing value leaves a blank cell and adds nothing to the footers.
                If Not IsDBNull(Rs.Fields("vchamt").Value) Then
                    MProp(3) = ReplaceNumeric(Rs.Fields("vchamt").Value, AppConfig.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                        Throw_Total_Footer(3) = 0
                    End If
                    Throw_Total_Footer(3) = ReplaceNumeric(CDbl(Throw_Total_Footer(3)) + CDbl(Rs.Fields("vchamt").Value))
                End If

                If Not IsDBNull(Rs.Fields("dateofcr").Value) Then
                    MProp(4) = Format(Rs.Fields("dateofcr").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(Rs.Fields("tdsrate").Value) Then
                    MProp(5) = ReplaceNumeric(Rs.Fields("tdsrate").Value, AppConfig.CurrencyDecimalPlace)
                End If
                ' The same taxdeducted fills TDS Amount and, further down, Total Deducted, because
                ' the surcharge cells 7 and 8 stay blank. Footer slots 6 and 9 are added under the
                ' same condition, so they hold equal sums.
                If Not IsDBNull(Rs.Fields("taxdeducted").Value) Then
                    MProp(6) = ReplaceNumeric(Rs.Fields("taxdeducted").Value, AppConfig.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                        Throw_Total_Footer(6) = 0
                    End If
                    Throw_Total_Footer(6) = ReplaceNumeric(CDbl(Throw_Total_Footer(6)) + CDbl(Rs.Fields("taxdeducted").Value))
                End If
                MProp(7) = ""
                MProp(8) = ""

                If Not IsDBNull(Rs.Fields("taxdeducted").Value) Then
                    MProp(9) = ReplaceNumeric(Rs.Fields("taxdeducted").Value, AppConfig.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                        Throw_Total_Footer(9) = 0
                    End If
                    Throw_Total_Footer(9) = ReplaceNumeric(CDbl(Throw_Total_Footer(9)) + CDbl(Rs.Fields("taxdeducted").Value))
                End If


                ' Tax Deducted on repeats dateofcr, the same date already shown in Payment On.
                If Not IsDBNull(Rs.Fields("dateofcr").Value) Then
                    MProp(10) = Format(Rs.Fields("dateofcr").Value, "dd-MM-yyyy")
                End If
                ' A missing deposit leaves Tax Deposited blank and adds nothing. A negative one is
                ' shown and totalled as positive.
                If Not IsDBNull(Rs.Fields("deposited").Value) Then
                    If Rs.Fields("deposited").Value > 0 Then
                        MProp(11) = ReplaceNumeric(Rs.Fields("deposited").Value, AppConfig.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                            Throw_Total_Footer(11) = 0
                        End If
                        Throw_Total_Footer(11) = ReplaceNumeric(CDbl(Throw_Total_Footer(11)) + CDbl(Rs.Fields("deposited").Value))
                    Else
                        MProp(11) = ReplaceNumeric(Rs.Fields("deposited").Value * -1, AppConfig.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                            Throw_Total_Footer(11) = 0
                        End If
                        Throw_Total_Footer(11) = ReplaceNumeric(CDbl(Throw_Total_Footer(11)) + CDbl((Rs.Fields("deposited").Value * -1)))
                    End If
                Else
                    MProp(11) = ""
                End If

                ' The deposit date, challan, cheque and bank come from the method=2 row with the
                ' same refno, so they stay blank for refnos that have none.
                If Not IsDBNull(Rs.Fields("depositdate").Value) Then
                    MProp(12) = Format(Rs.Fields("depositdate").Value, "dd-MM-yyyy")
                Else
                    MProp(12) = ""
                End If
                If Not IsDBNull(Rs.Fields("chalanno").Value) Then
                    MProp(13) = Rs.Fields("chalanno").Value
                Else
                    MProp(13) = ""
                End If
                If Not IsDBNull(Rs.Fields("chequeno").Value) Then
                    MProp(14) = Rs.Fields("chequeno").Value
                Else
                    MProp(14) = ""
                End If
                If Not IsDBNull(Rs.Fields("bankname").Value) Then
                    MProp(15) = Rs.Fields("bankname").Value
                Else
                    MProp(15) = ""
                End If

            Else
                ' This branch repeats the one above for a record in the same category as the
                ' previous one, except that the category cell stays blank.
                MProp(0) = ""
                If Not IsDBNull(Rs.Fields("refno").Value) Then
                    MProp(1) = Rs.Fields("refno").Value
                End If
                If Not IsDBNull(Rs.Fields("deducteename").Value) Then
                    MProp(2) = Rs.Fields("deducteename").Value
                End If
                If Not IsDBNull(Rs.Fields("vchamt").Value) Then
                    MProp(3) = ReplaceNumeric(Rs.Fields("vchamt").Value, AppConfig.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                        Throw_Total_Footer(3) = 0
                    End If
                    Throw_Total_Footer(3) = ReplaceNumeric(CDbl(Throw_Total_Footer(3)) + CDbl(Rs.Fields("vchamt").Value))
                End If

                If Not IsDBNull(Rs.Fields("dateofcr").Value) Then
                    MProp(4) = Format(Rs.Fields("dateofcr").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(Rs.Fields("tdsrate").Value) Then
                    MProp(5) = ReplaceNumeric(Rs.Fields("tdsrate").Value, AppConfig.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(Rs.Fields("taxdeducted").Value) Then
                    MProp(6) = ReplaceNumeric(Rs.Fields("taxdeducted").Value, AppConfig.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                        Throw_Total_Footer(6) = 0
                    End If
                    Throw_Total_Footer(6) = ReplaceNumeric(CDbl(Throw_Total_Footer(6)) + CDbl(Rs.Fields("taxdeducted").Value))
                End If
                MProp(7) = ""
                MProp(8) = ""

                If Not IsDBNull(Rs.Fields("taxdeducted").Value) Then
                    MProp(9) = ReplaceNumeric(Rs.Fields("taxdeducted").Value, AppConfig.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                        Throw_Total_Footer(9) = 0
                    End If
                    Throw_Total_Footer(9) = ReplaceNumeric(CDbl(Throw_Total_Footer(9)) + CDbl(Rs.Fields("taxdeducted").Value))
                End If


                If Not IsDBNull(Rs.Fields("dateofcr").Value) Then
                    MProp(10) = Format(Rs.Fields("dateofcr").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(Rs.Fields("deposited").Value) Then
                    If Rs.Fields("deposited").Value > 0 Then
                        MProp(11) = ReplaceNumeric(Rs.Fields("deposited").Value, AppConfig.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                            Throw_Total_Footer(11) = 0
                        End If
                        Throw_Total_Footer(11) = ReplaceNumeric(CDbl(Throw_Total_Footer(11)) + CDbl(Rs.Fields("deposited").Value))
                    Else
                        MProp(11) = ReplaceNumeric(Rs.Fields("deposited").Value * -1, AppConfig.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                            Throw_Total_Footer(11) = 0
                        End If
                        Throw_Total_Footer(11) = ReplaceNumeric(CDbl(Throw_Total_Footer(11)) + CDbl((Rs.Fields("deposited").Value * -1)))
                    End If
                Else
                    MProp(11) = ""
                End If

                If Not IsDBNull(Rs.Fields("depositdate").Value) Then
                    MProp(12) = Format(Rs.Fields("depositdate").Value, "dd-MM-yyyy")
                Else
                    MProp(12) = ""
                End If
                If Not IsDBNull(Rs.Fields("chalanno").Value) Then
                    MProp(13) = Rs.Fields("chalanno").Value
                Else
                    MProp(13) = ""
                End If
                If Not IsDBNull(Rs.Fields("chequeno").Value) Then
                    MProp(14) = Rs.Fields("chequeno").Value
                Else
                    MProp(14) = ""
                End If
                If Not IsDBNull(Rs.Fields("bankname").Value) Then
                    MProp(15) = Rs.Fields("bankname").Value
                Else
                    MProp(15) = ""
                End If

            End If

            ' The code is stored after both branches, so the comparison for the next record always
            ' uses the record just added.
            partycode2 = Rs.Fields("mastercode2").Value
            MItem = New ListViewItem(MProp)
            ' With "All", the Tag starts with the marker "abc" and has seven fields. Without
            ' "All", it has only the three journal fields. Example without a payment voucher:
            ' "abc;J;T;S;0;0;0;", where "0" fills all three payment fields.
            If ReportFilters(2) = "All" Then
                If Not IsDBNull(Rs.Fields("paymentvchcode").Value) Then
                    MItem.Tag = "abc" & ";" & Rs.Fields("journalvchcode").Value & ";" & Rs.Fields("journalVchType").Value & ";" & Rs.Fields("journalseriescode").Value & ";" & Rs.Fields("paymentvchcode").Value & ";" & Rs.Fields("paymentVchType").Value & ";" & Rs.Fields("paymentseriescode").Value & ";"
                Else
                    MItem.Tag = "abc" & ";" & Rs.Fields("journalvchcode").Value & ";" & Rs.Fields("journalVchType").Value & ";" & Rs.Fields("journalseriescode").Value & ";" & "0" & ";" & "0" & ";" & "0" & ";"
                End If
            Else
                MItem.Tag = Rs.Fields("journalvchcode").Value & ";" & Rs.Fields("journalVchType").Value & ";" & Rs.Fields("journalseriescode").Value & ";"
            End If

            MastList.Items.Add(MItem)
            ' With "Y", a separate query runs for each record, so the number of round trips to the
            ' database grows with the row count.
            If ReportFilters(6) = "Y" Then
                ' top 1 means at most one extra row per record. mastercode1 is spliced as a bare
                ' value, so it must be numeric for the condition to parse.
                Dim strsql2 = "select top 1 mastercode1,(select t12 from master1 as m where m.code=tds.mastercode1 and m.mastertype=2) as panno from tds where tds.mastercode1 = " & Rs.Fields("mastercode1").Value & ""
                Dim Rs2 = New ADODB.Recordset
                Rs2 = QueryExecutor.RunSqlQueryReturn(strsql2, 1)

                While (Rs2.EOF = False)

                    MProp2(0) = ("")
                    MProp2(1) = ("")
                    MProp2(2) = ("")

                    ' A missing or empty PAN still adds the extra row, with all three cells blank.
                    ' Otherwise the text "PAN : " and the number sits in the third column, under
                    ' Deductee Name.
                    If IsDBNull(Rs2.Fields("panno").Value) OrElse Len(Rs2.Fields("panno").Value) = 0 Then
                        MProp2(2) = ("")
                    Else
                        MProp2(2) = "PAN : " & Rs2.Fields("panno").Value
                    End If

                    MItem2 = New ListViewItem(MProp2)

                    ' The PAN row gets the same Tag as the row above it, so selecting either one
                    ' leads to the same vouchers.
                    If ReportFilters(2) = "All" Then
                        If Not IsDBNull(Rs.Fields("paymentvchcode").Value) Then
                            MItem2.Tag = "abc" & ";" & Rs.Fields("journalvchcode").Value & ";" & Rs.Fields("journalVchType").Value & ";" & Rs.Fields("journalseriescode").Value & ";" & Rs.Fields("paymentvchcode").Value & ";" & Rs.Fields("paymentVchType").Value & ";" & Rs.Fields("paymentseriescode").Value & ";"
                        Else
                            MItem2.Tag = "abc" & ";" & Rs.Fields("journalvchcode").Value & ";" & Rs.Fields("journalVchType").Value & ";" & Rs.Fields("journalseriescode").Value & ";" & "0" & ";" & "0" & ";" & "0" & ";"
                        End If
                    Else
                        MItem2.Tag = Rs.Fields("journalvchcode").Value & ";" & Rs.Fields("journalVchType").Value & ";" & Rs.Fields("journalseriescode").Value & ";"
                    End If

                    MastList.Items.Add(MItem2)

                    Rs2.MoveNext()
                End While
            End If
            Rs.MoveNext()

        End While

        ' This EndUpdate matches the BeginUpdate above. Without it the grid would not repaint
        ' after the load.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists every method=1 tds row dated between ReportFilters(0) and ReportFilters(1). Each row
    ''' shows category, section, party, voucher amount, the category's threshold from
    ''' mastertdsconfig, rate, tdsamt and the deposited amount from the method=2 row with the same
    ''' refno. The Tag holds the voucher keys.
    ''' </summary>
    Sub loadAuditReport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "TDS Audit Report"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Category", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Section", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Expense Amt.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Threshold Amt.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Crossed", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Rate(%)", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("TDS Deductable", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("TDS Deducted", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Diff. Amt.", 150, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim MProp(20) As String
        FillUserControl24("AuditReport", MastList)
        Dim MItem As ListViewItem
        ' yy walks the cell index upward from 2 as cells are filled. MProp(yy) and
        ' Throw_Total_Footer(yy) therefore always address the same column, and inserting a column
        ' means adding a matching yy step.
        Dim JJ As Object = 0
        Dim yy As Object = 2

        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header4.Text = "From : " & convertBackDate(CDate(ReportFilters(0))) & " To : " & convertBackDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        Dim strsql = "select dateofcr,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=tds.vchcode) as seriescode,(select name from master1 as m where m.code=tds.mastercode1 and m.mastertype=2) as deducteename,(select t12 from master1 as m where m.code=tds.mastercode1 and m.mastertype=2) as panno,"
        ' thresholdlimit takes top 1 from mastertdsconfig for the category without looking at
        ' payee category. A category with several configurations shows one of them.
        strsql = strsql & " (select t1 from master1 as m where m.code=tds.mastercode2 and m.mastertype=201) as sectioncode,(select vchno from tran1 as t where t.vchcode=tds.vchcode) as vchno,(select top 1 threasholdlimit from mastertdsconfig as c where c.mastercode=tds.mastercode2) as thresholdlimit,"
        ' The deposited subquery has no top 1, so a refno with two method=2 rows makes the query
        ' fail at run time.
        strsql = strsql & " tdsrate,tdsamt,vchamt,(select tdsamt from tds as t where t.refno=tds.refno and method=2) as deposited,(select name from master1 as m where m.code=tds.mastercode2 and m.mastertype=201) as tdscategory from tds where method=1 and dateofcr >= " & formatDate(CDate(ReportFilters(0)), 0, False) & " and dateofcr <= " & formatDate(CDate(ReportFilters(1)), 0, False) & ""
        ' The group by includes refno, interest, chalanno and quater even though they are not all
        ' selected. Rows that differ only in those columns therefore stay separate.
        strsql = strsql & " group by dateofcr,tdsamt,tdsrate,mastercode1,mastercode2,vchtype,vchamt,refno,refcode,interest,otheramt,chalanno,quater,vchcode order by dateofcr,refcode"

        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")
            MProp(4) = ("")
            MProp(5) = ("")
            MProp(6) = ("")
            MProp(7) = ("")
            MProp(8) = ("")
            MProp(9) = ("")
            MProp(10) = ("")
            MProp(11) = ("")
            MProp(12) = ("")
            MProp(13) = ("")
            MProp(14) = ("")
            MProp(15) = ("")
            MProp(16) = ("")
            MProp(17) = ("")
            MProp(18) = ("")
            MProp(19) = ("")

            ' Trace of yy for one record: party 2, expense 3, threshold 4, blank 5, rate 6, blank
            ' 7, tdsamt 8, deposited 9. Footer totals land in slots 3, 8 and 9.
            yy = 2
            JJ = JJ + 1
            If Not IsDBNull(Rs.Fields("tdscategory").Value) Then
                MProp(0) = Rs.Fields("tdscategory").Value
            End If
            If Not IsDBNull(Rs.Fields("sectioncode").Value) Then
                MProp(1) = Rs.Fields("sectioncode").Value
            End If
            MProp(yy) = Rs.Fields("deducteename").Value

            yy = yy + 1
            MProp(yy) = ReplaceNumeric(Rs.Fields("vchamt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(yy))) = 0 Then
                Throw_Total_Footer(yy) = 0
            End If
            Throw_Total_Footer(yy) = ReplaceNumeric(CDbl(Throw_Total_Footer(yy)) + CDbl(Rs.Fields("vchamt").Value))
            yy = yy + 1
            ' A category with no mastertdsconfig row leaves the threshold cell blank instead of
            ' showing zero.
            If Not IsDBNull(Rs.Fields("thresholdlimit").Value) Then
                MProp(yy) = ReplaceNumeric(Rs.Fields("thresholdlimit").Value, AppConfig.CurrencyDecimalPlace)
            End If
            yy = yy + 1
            MProp(yy) = ("")
            yy = yy + 1
            MProp(yy) = ReplaceNumeric(Rs.Fields("tdsrate").Value, AppConfig.CurrencyDecimalPlace)
            yy = yy + 1
            MProp(yy) = ("")
            yy = yy + 1
            MProp(yy) = ReplaceNumeric(Rs.Fields("tdsamt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(yy))) = 0 Then
                Throw_Total_Footer(yy) = 0
            End If
            Throw_Total_Footer(yy) = ReplaceNumeric(CDbl(Throw_Total_Footer(yy)) + CDbl(Rs.Fields("tdsamt").Value))
            yy = yy + 1
            ' A record with no method=2 row leaves cell 9 blank and adds nothing to footer slot 9.
            If Not IsDBNull(Rs.Fields("deposited").Value) Then
                MProp(yy) = ReplaceNumeric(Rs.Fields("deposited").Value, AppConfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(yy))) = 0 Then
                    Throw_Total_Footer(yy) = 0
                End If
                Throw_Total_Footer(yy) = ReplaceNumeric(CDbl(Throw_Total_Footer(yy)) + CDbl(Rs.Fields("deposited").Value))
            End If
            yy = yy + 1

            MItem = New ListViewItem(MProp)
            ' The Tag has three fields, vchcode, vchtype and seriescode, each followed by ";".
            MItem.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("VchType").Value & ";" & Rs.Fields("seriescode").Value & ";"
            MastList.Items.Add(MItem)
            Rs.MoveNext()


        End While

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Prepares the Form 27EQ grid: it sets the heading, twelve columns, the saved widths and the
    ''' quarter header from ReportFilters(0), then resets the shared flags and hides the progress
    ''' bar.
    ''' </summary>
    Sub loadForm27EQ(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Form 27EQ"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Sr. No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Section", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Collection Code", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("TCS Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Surch. Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Interest", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Other Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Tax Deposited", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Cheque/DD No", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("BSR Code", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Tax Deposited On", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Bank Challan No.", 150, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim MProp(20) As String
        FillUserControl24("Form27EQ", MastList)
        Dim JJ As Object = 0

        Lbl_Header4.Text = "For the Quarter : " & ReportFilters(0)
        Dim strsql = ""

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Prepares the Form 27EQ Annexure grid with fifteen columns, the saved widths and the quarter
    ''' header from ReportFilters(0). It then resets the shared flags on its normal exit.
    ''' </summary>
    Sub loadForm27EQAnnexure(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Form 27EQ Annexure"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Sr. No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Code", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("PAN of the Party", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Name of the Party", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Total value of Purchase(s)", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount Paid", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Payment Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Paid by Book Entry", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("TCS Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Surch. Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Tax Collected", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Tax Deposited", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Collected On", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Rate of TCS", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Reason for Lower Rate", 150, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim MProp(20) As String
        FillUserControl24("Form27EQAnnexure", MastList)
        Dim JJ As Object = 0

        Lbl_Header4.Text = "For the Quarter : " & ReportFilters(0)
        Dim strsql = ""

        ' Leaving here skips the flag reset and DoEvents at the end, and leaves the progress bar
        ' as it was.
        If AppGlobals.reportAbort Then Exit Sub

        MProp(0) = ("")
        MProp(1) = ("")
        MProp(2) = ("")
        MProp(3) = ("")
        MProp(4) = ("")
        MProp(5) = ("")
        MProp(6) = ("")
        MProp(7) = ("")
        MProp(8) = ("")
        MProp(9) = ("")
        MProp(10) = ("")
        MProp(11) = ("")
        MProp(12) = ("")
        MProp(13) = ("")
        MProp(14) = ("")
        MProp(15) = ("")
        MProp(16) = ("")
        MProp(17) = ("")
        MProp(18) = ("")
        MProp(19) = ("")

        JJ = JJ + 1
        MProp(0) = JJ

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists tcs rows with dateofcredit between ReportFilters(3) and ReportFilters(4).
    ''' ReportFilters(0) = "ONE" limits them to the categories named in ReportFilters(1).
    ''' ReportFilters(7) chooses which master1 column supplies the party name, and ReportFilters(5)
    ''' is only shown in the Status As On header. Rows come out ordered by refno, each with its
    ''' voucher keys in the Tag.
    ''' </summary>
    Sub loadTCSCollectionDetails(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "TCS Collection Details"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Section", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Collection Code", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Payment Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Payment On", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("TCS %", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("TCS Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Surch. %", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Surch. Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Collected", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax Collected On", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Tax Deposited", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax Deposited On", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Challan No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Cheque No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Bank Name", 150, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim MProp(20) As String
        FillUserControl24("TCSCollectionDetails", MastList)
        Dim MItem As ListViewItem
        Dim JJ As Object = 0

        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header4.Text = "From : " & convertBackDate(CDate(ReportFilters(3))) & " To : " & convertBackDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header5.Text = "Status As On : " & convertBackDate(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "Status As On : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        ' The name column is taken from ReportFilters(7) through QuoteColumnName. For example, a
        ' filter value "name" selects [name] as pname. The lookup matches master1 on code alone,
        ' with no mastertype condition.
        Dim strsql = "select method,refno,categorycode as section1,otheramt as tlclctd,subcategorycode as collectioncode,mastercode1,(select seriescode from tran1 as t where t.vchcode=tcs.vchcode) as seriescode,(select " & QuoteColumnName(ReportFilters(7)) & " from master1 as m where m.code=tcs.mastercode2) as pname"
        strsql = strsql & ", vchtype,vchcode,vchamt as pytamt,dateofcredit as pymtdate,tcsrate,tcsamt from tcs where dateofcredit >= " & formatDate(CDate(ReportFilters(3)), 0, False) & " and  dateofcredit <= " & formatDate(CDate(ReportFilters(4)), 0, False) & ""

        ' Values other than "ALL" and "ONE" add no condition, so every category in the date range
        ' is listed.
        If ReportFilters(0) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters(0) = "ONE" Then
            strsql = strsql & " and mastercode2 in(select code from master1 as m where m.code in(" & MasterData.MasterName2Code(ReportFilters(1), 201, 0) & "))"
        End If

        strsql = strsql & " order by refno"
        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")
            MProp(4) = ("")
            MProp(5) = ("")
            MProp(6) = ("")
            MProp(7) = ("")
            MProp(8) = ("")
            MProp(9) = ("")
            MProp(10) = ("")
            MProp(11) = ("")
            MProp(12) = ("")
            MProp(13) = ("")
            MProp(14) = ("")
            MProp(15) = ("")
            MProp(16) = ("")

            JJ = JJ + 1
            ' section1, collectioncode and refno are stored without a DBNull check. Only pname is
            ' guarded, so the other three need values in every tcs row.
            MProp(0) = Rs.Fields("section1").Value
            MProp(1) = Rs.Fields("collectioncode").Value
            MProp(2) = Rs.Fields("refno").Value
            If IsDBNull(Rs.Fields("pname").Value) Then
                MProp(3) = ("")
            Else
                MProp(3) = Rs.Fields("pname").Value
            End If

            ' Footer slots 4, 7 and 10 collect payment, TCS and total collected, matching the
            ' columns Payment Amt., TCS Amount and Total Collected.
            MProp(4) = ReplaceNumeric(Rs.Fields("pytamt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                Throw_Total_Footer(4) = 0
            End If
            Throw_Total_Footer(4) = ReplaceNumeric(CDbl(Throw_Total_Footer(4)) + CDbl(Rs.Fields("pytamt").Value))

            ' The same dateofcredit fills both Payment On and Tax Collected On.
            MProp(5) = Format(Rs.Fields("pymtdate").Value, "dd-MM-yyyy")
            MProp(6) = ReplaceNumeric(Rs.Fields("tcsrate").Value, AppConfig.CurrencyDecimalPlace)
            MProp(7) = ReplaceNumeric(Rs.Fields("tcsamt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                Throw_Total_Footer(7) = 0
            End If
            Throw_Total_Footer(7) = ReplaceNumeric(CDbl(Throw_Total_Footer(7)) + CDbl(Rs.Fields("tcsamt").Value))

            ' The surcharge cells 8 and 9 and the deposit cells 12 to 16 are written as empty
            ' text.
            MProp(8) = ""

            MProp(9) = ""
            ' Total Collected shows otheramt, read under the alias tlclctd, rather than a sum of
            ' the cells before it.
            MProp(10) = ReplaceNumeric(Rs.Fields("tlclctd").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                Throw_Total_Footer(10) = 0
            End If
            Throw_Total_Footer(10) = ReplaceNumeric(CDbl(Throw_Total_Footer(10)) + CDbl(Rs.Fields("tlclctd").Value))

            MProp(11) = Format(Rs.Fields("pymtdate").Value, "dd-MM-yyyy")
            MProp(12) = ("")
            MProp(13) = ("")
            MProp(14) = ("")
            MProp(15) = ("")
            MProp(16) = ("")

            MItem = New ListViewItem(MProp)
            ' The Tag has three fields, vchcode, vchtype and seriescode, each followed by ";".
            MItem.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("vchtype").Value & ";" & Rs.Fields("seriescode").Value & ";"
            MastList.Items.Add(MItem)
            Rs.MoveNext()

        End While
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' For vchtype=14 tcs rows dated between ReportFilters(0) and ReportFilters(1), this shows one
    ''' row per party and rate: the receipt sum, the part above the fixed limit, the rate and the
    ''' collected total. Each row's Tag names loadRecieptsEligibleForTCS3 and carries the date range
    ''' and party name.
    ''' </summary>
    Sub loadRecieptsEligibleForTCS(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Reciepts Eligible For TCS"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("PAN", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Parties", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Receipt for full F.Y.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Receipt during Period", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Eligible Receipt", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("TCS Rate (%)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("TCS Collectible", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("TCS Collected", 150, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim MProp(20) As String
        FillUserControl24("RecieptsEligibleForTCS", MastList)
        Dim MItem As ListViewItem
        Dim JJ As Object = 0

        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header4.Text = "From : " & convertBackDate(CDate(ReportFilters(0))) & " To : " & convertBackDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' There is one row per TCS rate, mastercode2 and mastercode1, with vchamt and tcsamt
        ' summed inside each group. A party with receipts on three dates therefore gets one
        ' row. The tlclctd subquery sums otheramt over every tcs row of the party, with no date
        ' or vchtype limit, so the same figure repeats on each of that party's rows.
        Dim strsql = "select max(dateofcredit) as pymtdate,sum(vchamt) as pytamt,tcsrate,sum(tcsamt) as tcsamt1,(select sum(otheramt) from tcs as t where t.mastercode2=tcs.mastercode2) as tlclctd,mastercode1,(select t12 from master1 as m where m.code=tcs.mastercode1 and m.mastertype=2) as panno,(select name from master1 as m where m.code=tcs.mastercode2) as pname"
        strsql = strsql & " from tcs where vchtype=14 and dateofcredit >= " & formatDate(CDate(ReportFilters(0)), 0, False) & " and  dateofcredit <= " & formatDate(CDate(ReportFilters(1)), 0, False) & ""
        strsql = strsql & "  group by tcsrate,mastercode2,mastercode1"
        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")
            MProp(4) = ("")
            MProp(5) = ("")
            MProp(6) = ("")
            MProp(7) = ("")
            MProp(8) = ("")
            MProp(9) = ("")
            MProp(10) = ("")
            MProp(11) = ("")
            MProp(12) = ("")
            MProp(13) = ("")
            MProp(14) = ("")
            MProp(15) = ("")
            MProp(16) = ("")

            JJ = JJ + 1
            ' A missing PAN leaves column 0 blank. "Without PAN" is shown only when the party name
            ' lookup is missing, and it appears in the Parties column.
            If IsDBNull(Rs.Fields("panno").Value) Then
                MProp(0) = ("")
            Else
                MProp(0) = Rs.Fields("panno").Value
            End If
            If IsDBNull(Rs.Fields("pname").Value) Then
                MProp(1) = "Without PAN"
            Else
                MProp(1) = Rs.Fields("pname").Value
            End If
            ' The period sum pytamt fills both Receipt for full F.Y. and Receipt during Period, so
            ' footer slots 2 and 3 always end equal.
            MProp(2) = ReplaceNumeric(Rs.Fields("pytamt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                Throw_Total_Footer(2) = 0
            End If
            Throw_Total_Footer(2) = ReplaceNumeric(CDbl(Throw_Total_Footer(2)) + CDbl(Rs.Fields("pytamt").Value))
            MProp(3) = ReplaceNumeric(Rs.Fields("pytamt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                Throw_Total_Footer(3) = 0
            End If
            Throw_Total_Footer(3) = ReplaceNumeric(CDbl(Throw_Total_Footer(3)) + CDbl(Rs.Fields("pytamt").Value))
            ' Eligible receipt is the period amount minus a fixed 5000000, never below zero, with
            ' no decimal-place argument. Example: 6200000 gives 1200000. 3000000 gives 0, and
            ' nothing is added to the footer total below.
            MProp(4) = ReplaceNumeric(Math.Max(CDbl(Rs.Fields("pytamt").Value) - 5000000, 0))
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                Throw_Total_Footer(4) = 0
            End If
            Throw_Total_Footer(4) = ReplaceNumeric(CDbl(Throw_Total_Footer(4)) + Math.Max(CDbl(Rs.Fields("pytamt").Value) - 5000000, 0))
            ' TCS Collectible, cell 6, is written as empty text. The rate is formatted with the
            ' currency decimal places.
            MProp(5) = ReplaceNumeric(Rs.Fields("tcsrate").Value, AppConfig.CurrencyDecimalPlace)
            MProp(6) = ""
            ' Because tlclctd is the same for every row of one party, a party with two rates adds
            ' that figure to footer slot 7 twice.
            MProp(7) = ReplaceNumeric(Rs.Fields("tlclctd").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                Throw_Total_Footer(7) = 0
            End If
            Throw_Total_Footer(7) = ReplaceNumeric(CDbl(Throw_Total_Footer(7)) + CDbl(Rs.Fields("tlclctd").Value))

            MItem = New ListViewItem(MProp)
            ' The fields after the report name match the three filters loadRecieptsEligibleForTCS3
            ' reads: from date, to date and party name. Example:
            ' "RecieptsEligibleForTCS3;<from>;<to>;<party>;". A missing party name is sent as "0".
            If IsDBNull(Rs.Fields("pname").Value) Then
                MItem.Tag = "RecieptsEligibleForTCS3;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "0" & ";"
            Else
                MItem.Tag = "RecieptsEligibleForTCS3;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & Rs.Fields("pname").Value & ";"
            End If
            MastList.Items.Add(MItem)
            Rs.MoveNext()

        End While
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Prepares the employee-wise TDS grid with fourteen columns, under the same heading text as
    ''' loadTDSDeductionNS. Each record read adds a row of blank cells with no Tag.
    ''' </summary>
    Sub loadTDSDeductionS(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "TDS Details(All References)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Ref. No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Employee Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount Paid/Credit", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Date of Payment/Credit", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Surcharge", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Education Cess", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total TDS", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Date of Deduction", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Total TDS Deposited", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Date of Deposit", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Challan No.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Check No.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Bank Name", 150, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim MProp(20) As String
        FillUserControl24("TDSDeductionS", MastList)
        Dim MItem As ListViewItem

        ' The recordset comes from whatever statement is in strsql, and its only use is to count
        ' rows into the grid.
        Dim strsql = ""
        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")
            MProp(4) = ("")
            MProp(5) = ("")
            MProp(6) = ("")
            MProp(7) = ("")
            MProp(8) = ("")
            MProp(9) = ("")
            MProp(10) = ("")
            MProp(11) = ("")
            MProp(12) = ("")
            MProp(13) = ("")
            MProp(14) = ("")
            MProp(15) = ("")
            MProp(16) = ("")
            MProp(17) = ("")
            MProp(18) = ("")
            MProp(19) = ("")

            MItem = New ListViewItem(MProp)
            MastList.Items.Add(MItem)
            Rs.MoveNext()
        End While

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Lists vchtype=14 tcs vouchers for the party named in ReportFilters(2), dated between
    ''' ReportFilters(0) and ReportFilters(1). It shows one row per voucher, date and party, with
    ''' otheramt summed, in date order, and each row's Tag holds the voucher keys.
    ''' </summary>
    Sub loadRecieptsEligibleForTCS3(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Reciepts Eligible For TCS3"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim MProp(20) As String
        FillUserControl24("RecieptsEligibleForTCS3", MastList)
        Dim MItem As ListViewItem
        Dim JJ As Object = 0

        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header4.Text = "From : " & convertBackDate(CDate(ReportFilters(0))) & " To : " & convertBackDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' pname looks up master1 by mastercode2 with no mastertype condition, while the filter
        ' below resolves the party name through MasterName2Code with type 2.
        Dim strsql = "select vchtype,vchcode,(select seriescode from tran1 as t where t.vchcode=tcs.vchcode) as seriescode,(select name from master1 as m where m.code=tcs.mastercode2) as pname"
        ' When the calling row had no party name, the name filter arrives as "0", and the IN list
        ' then holds whatever MasterName2Code returns for that text.
        strsql = strsql & ", (select vchno from tran1 as t where t.vchcode=tcs.vchcode) as tvchno,sum(otheramt) as tlamt,dateofcredit as pymtdate from tcs where vchtype=14 and mastercode2 in(" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
        strsql = strsql & " and dateofcredit >= " & formatDate(CDate(ReportFilters(0)), 0, False) & " and  dateofcredit <= " & formatDate(CDate(ReportFilters(1)), 0, False) & ""
        ' Grouping by vchcode and dateofcredit sums every tcs line of one voucher on one date into
        ' a single row.
        strsql = strsql & "  group by vchtype,vchcode,dateofcredit,mastercode2 order by dateofcredit"
        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")

            JJ = JJ + 1
            ' The date is formatted as dd-MM-yyyy. Only the header follows the company date type.
            MProp(0) = Format(Rs.Fields("pymtdate").Value, "dd-MM-yyyy")
            If IsDBNull(Rs.Fields("tvchno").Value) Then
                MProp(1) = ""
            Else
                ' The voucher number is trimmed, so padded values from tran1 line up in the Vch
                ' No. column.
                MProp(1) = Trim(Rs.Fields("tvchno").Value)
            End If
            If IsDBNull(Rs.Fields("pname").Value) Then
                MProp(2) = ""
            Else
                MProp(2) = Rs.Fields("pname").Value
            End If
            ' The summed otheramt of each row is added to footer slot 3, under the Amount column.
            MProp(3) = ReplaceNumeric(Rs.Fields("tlamt").Value, AppConfig.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                Throw_Total_Footer(3) = 0
            End If
            Throw_Total_Footer(3) = ReplaceNumeric(CDbl(Throw_Total_Footer(3)) + CDbl(Rs.Fields("tlamt").Value))

            MItem = New ListViewItem(MProp)
            ' The Tag has three fields, vchcode, vchtype and seriescode, each followed by ";".
            MItem.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("vchtype").Value & ";" & Rs.Fields("seriescode").Value & ";"
            MastList.Items.Add(MItem)
            Rs.MoveNext()

        End While
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows, for each party, rate and category with method=1 rows entered in the period, the
    ''' full-year and period payment totals, the eligible payment and the TDS sum. ReportFilters(0)
    ''' picks the scope: ALL, GROUP with ReportFilters(1), ONE or CATEGORY with ReportFilters(2), or
    ''' SELECTED from AppGlobals.TempSelectedAccount. Dates come from ReportFilters(3) and
    ''' ReportFilters(4). The view settings and saved widths are applied after the rows, and the
    ''' normal exit sets only reportAbort.
    ''' </summary>
    Sub loadTDSOnPayment(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "TDS Applicable on Payments"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("PAN", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Accounts", 180, HorizontalAlignment.Left)
        MastList.Columns.Add("Payment For Full F.Y.", 160, HorizontalAlignment.Right)
        MastList.Columns.Add("Payment During Period", 160, HorizontalAlignment.Right)
        MastList.Columns.Add("Eligible Payment", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("TDS Rate(%)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("TDS Deductible", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("TDS Deducted", 120, HorizontalAlignment.Right)
        ' SELECTED and any other value set no text here, so Lbl_Header4 keeps what
        ' changeValueCaption left.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If
        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header5.Text = "From : " & convertBackDate(CDate(ReportFilters(3))) & " To : " & convertBackDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        ' The full-year range runs from Comp_BooksFrom to the latest tran2.dated. If tran2 has no
        ' rows, Bookto keeps Date's default of 1 January of year 1, and FYAmt covers no entries.
        Dim booksfrom As Date : booksfrom = AppGlobals.Comp_BooksFrom
        Dim StrSQLQuery As String
        ' top 1 with order by dated desc returns only the latest date, so the loop below runs at
        ' most once.
        StrSQLQuery = " select top 1 dated from tran2 order by dated desc "
        Dim tmprs As New ADODB.Recordset
        tmprs = QueryExecutor.RunSqlQueryReturn(StrSQLQuery, 1)
        Dim Bookto As Date
        While tmprs.EOF = False
            Bookto = tmprs.Fields("dated").Value
            tmprs.MoveNext()
        End While

        Dim MProp(20) As String
        Dim MItem As ListViewItem

        ' The grouped query is wrapped as derived table v, and the outer query orders its rows by
        ' pname.
        Dim strsql = " select * from (  select mastercode1,tdsrate,sum(tdsamt) as tdsamt1,"
        strsql = strsql & " (select name from master1 where code=tds.mastercode1) as pname,"
        strsql = strsql & " (select t12 from master1 where code=tds.mastercode1) as pan,"
        strsql = strsql & " (select v10 from master2 where code=tds.mastercode1) as tdsOnPymnt,"
        ' The threshold and the two PAN rate subqueries match on the category and on the party's
        ' v36 payee category. Each must find at most one MasterTDSConfig row, or the query fails.
        strsql = strsql & " (select threasHoldLimit from MasterTDSConfig where mastercode=tds.mastercode2 and PayeeCategory in (select v36 from master1 as m where m.code=tds.mastercode1)) as thresHoldLimit,"
        strsql = strsql & " (select tdsWithPan from MasterTDSConfig where mastercode=tds.mastercode2 and PayeeCategory in (select v36 from master1 as m where m.code=tds.mastercode1)) as tdsWithPan,"
        strsql = strsql & " (select tdsWithoutPan from MasterTDSConfig where mastercode=tds.mastercode2 and PayeeCategory in (select v36 from master1 as m where m.code=tds.mastercode1)) as tdsWithoutPan,"
        ' periodAmt and FYAmt sum vchamt over every tds row of the party in the range, with no
        ' method or rate condition. A party with rows at two rates therefore shows the same two
        ' figures on both rows, and each is added to the footers once per row.
        strsql = strsql & " (select sum(vchamt) from tds as v where v.mastercode1=tds.mastercode1"
        strsql = strsql & " and entrydate >= " & formatDate(CDate(ReportFilters(3)), 0, False) & "  and entrydate <= " & formatDate(CDate(ReportFilters(4)), 0, False)
        strsql = strsql & " ) as periodAmt,"

        strsql = strsql & " (select sum(vchamt) from tds as v where v.mastercode1=tds.mastercode1"

        ' FYAmt uses the books range found above rather than the report dates, so it can include
        ' entries after ReportFilters(4).
        strsql = strsql & " and entrydate >= " & formatDate(booksfrom, 0, False) & "  and entrydate <= " & formatDate(Bookto, 0, False)
        strsql = strsql & " ) as FYAmt"
        strsql = strsql & " from TDS where method=1 "
        If ReportFilters(0) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The group codes come from getGroupCode, and "-1" closes the list, so an empty result
            ' still gives the valid "in (-1)".
            strsql = strsql & " and mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" & getGroupCode(ReportFilters(1), False) & "-1))   "
        ElseIf ReportFilters(0) = "ONE" Then
            ' Single quotes in the account name are doubled, so a name like "A'B" stays inside the
            ' literal. The name may match either name or alias.
            strsql = strsql & " and mastercode1 in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )   "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' AppGlobals.TempSelectedAccount is spliced as is into the in-list, so it must already be a
            ' comma-separated code list.
            strsql = strsql & " and mastercode1 in (" & AppGlobals.TempSelectedAccount & ")   "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' The category codes from MasterName2Code with type 101 are placed directly in the IN
            ' list over mastercategory.
            strsql = strsql & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))   "
        End If

        ' This outer date filter decides which parties appear at all: a party needs a method=1 row
        ' entered in the period, even though FYAmt covers the whole books range.
        strsql = strsql & " and entrydate >= " & formatDate(CDate(ReportFilters(3)), 0, False) & "  and entrydate <= " & formatDate(CDate(ReportFilters(4)), 0, False)

        ' mastercode2 is grouped but not selected, so one party and rate under two categories
        ' gives two rows that look alike apart from the threshold behind them.
        strsql = strsql & " group by mastercode1,tdsrate,mastercode2 ) as v order by pname"
        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")
            MProp(4) = ("")
            MProp(5) = ("")
            MProp(6) = ("")
            MProp(7) = ("")

            ' OrElse makes the comparison with "" run only when pan is not DBNull. Both a missing
            ' and an empty PAN show "Without PAN".
            If IsDBNull(Rs.Fields("pan").Value) OrElse Rs.Fields("pan").Value = "" Then
                MProp(0) = "Without PAN"
            Else
                MProp(0) = Rs.Fields("pan").Value
            End If
            MProp(1) = Rs.Fields("pname").Value
            ' Amounts in this report are formatted with a fixed 2 decimals instead of
            ' AppConfig.CurrencyDecimalPlace.
            MProp(2) = ReplaceNumeric(Rs.Fields("FYAmt").Value, 2)
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                Throw_Total_Footer(2) = 0
            End If
            Throw_Total_Footer(2) = ReplaceNumeric(CDbl(Throw_Total_Footer(2)) + CDbl(Rs.Fields("FYAmt").Value), 2)
            MProp(3) = ReplaceNumeric(Rs.Fields("periodAmt").Value, 2)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                Throw_Total_Footer(3) = 0
            End If
            Throw_Total_Footer(3) = ReplaceNumeric(CDbl(Throw_Total_Footer(3)) + CDbl(Rs.Fields("periodAmt").Value), 2)
            ' ADODB looks fields up without regard to case, so "ThresholdLimit" finds the
            ' thresHoldLimit alias. When v10 is 2 and the year total exceeds the limit, the
            ' eligible payment is the year total minus the limit; otherwise it is the period
            ' total. Example: FYAmt 80000 with limit 30000 gives 50000, and FYAmt 20000 gives
            ' periodAmt.
            If Rs.Fields("tdsOnPymnt").Value = 2 Then
                If Rs.Fields("FYAmt").Value > Rs.Fields("ThresholdLimit").Value Then
                    MProp(4) = ReplaceNumeric(Rs.Fields("FYAmt").Value - Rs.Fields("ThresholdLimit").Value, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = ReplaceNumeric(CDbl(Throw_Total_Footer(4)) + CDbl(Rs.Fields("FYAmt").Value - Rs.Fields("ThresholdLimit").Value), 2)
                Else
                    MProp(4) = ReplaceNumeric(Rs.Fields("periodAmt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = ReplaceNumeric(CDbl(Throw_Total_Footer(4)) + CDbl(Rs.Fields("periodAmt").Value), 2)
                End If
            Else
                MProp(4) = ReplaceNumeric(Rs.Fields("periodAmt").Value, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = ReplaceNumeric(CDbl(Throw_Total_Footer(4)) + CDbl(Rs.Fields("periodAmt").Value), 2)
            End If
            ' The rate is stored as it comes from the record, without ReplaceNumeric formatting.
            MProp(5) = Rs.Fields("tdsrate").Value
            ' The same tdsamt1 sum fills both TDS Deductible and TDS Deducted, so footer slots 6
            ' and 7 always end equal.
            MProp(6) = ReplaceNumeric(Rs.Fields("tdsamt1").Value, 2)
            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                Throw_Total_Footer(6) = 0
            End If
            Throw_Total_Footer(6) = ReplaceNumeric(CDbl(Throw_Total_Footer(6)) + CDbl(Rs.Fields("tdsamt1").Value), 2)
            MProp(7) = ReplaceNumeric(Rs.Fields("tdsamt1").Value, 2)
            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                Throw_Total_Footer(7) = 0
            End If
            Throw_Total_Footer(7) = ReplaceNumeric(CDbl(Throw_Total_Footer(7)) + CDbl(Rs.Fields("tdsamt1").Value), 2)

            MItem = New ListViewItem(MProp)
            ' The fields after the report name line up with the filters loadTDSOnPayment2 reads.
            ' "ONE" is its scope, the empty field is the unused group name, then the party name
            ' and the two dates. Example: "TDSOnPayment2;ONE;;<party>;<from>;<to>;".
            MItem.Tag = "TDSOnPayment2" & ";" & "ONE" & ";" & ";" & Rs.Fields("pname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"

            MastList.Items.Add(MItem)
            Rs.MoveNext()
        End While
        ' The view, grid lines, full-row select and saved widths are set only after all rows are
        ' added. An abort inside the loop leaves them unset.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        FillUserControl24("TDSOnPayment", MastList)
        ' Unlike most loaders, the normal exit here does not set AppGlobals.tmpentercnt.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clears the grid and labels, sets the view options and applies the saved widths under
    ''' "TDSOnPurchase". It adds no columns or rows, and on its normal exit it sets only reportAbort
    ''' and hides the progress bar.
    ''' </summary>
    Sub loadTDSOnPurchase(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "TDS Applicable on Purchase"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        FillUserControl24("TDSOnPurchase", MastList)

        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists every method=1 tds row for the scope in ReportFilters(0) to ReportFilters(2), entered
    ''' between ReportFilters(3) and ReportFilters(4), ordered by party name. Each row's Tag holds
    ''' its voucher keys. loadTDSOnPayment's rows pass exactly these filters with the scope "ONE".
    ''' </summary>
    Sub loadTDSOnPayment2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Payments During Period"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        changeValueCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Account", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If
        If AppGlobals.Comp_CompanyDateType = Date_Mode_1 Then
            Lbl_Header5.Text = "From : " & convertBackDate(CDate(ReportFilters(3))) & " To : " & convertBackDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        Dim MProp(20) As String
        Dim MItem As ListViewItem
        Dim strsql = " select entrydate,mastercode1,vchamt,tdsrate,tdsamt,vchtype,vchcode,"
        strsql = strsql & " (select seriescode from tran1 where vchcode=tds.vchcode) as seriescode,"
        strsql = strsql & " (select name from master1 where code=tds.mastercode1) as pname "
        strsql = strsql & " from TDS where method=1 "
        ' These scope branches match loadTDSOnPayment's, so a party row opened from that report
        ' resolves here by name or alias.
        If ReportFilters(0) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            strsql = strsql & " and mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" & getGroupCode(ReportFilters(1), False) & "-1))   "
        ElseIf ReportFilters(0) = "ONE" Then
            strsql = strsql & " and mastercode1 in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )   "
        ElseIf ReportFilters(0) = "SELECTED" Then
            strsql = strsql & " and mastercode1 in (" & AppGlobals.TempSelectedAccount & ")   "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            strsql = strsql & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))   "
        End If

        strsql = strsql & " and entrydate >= " & formatDate(CDate(ReportFilters(3)), 0, False) & "  and entrydate <= " & formatDate(CDate(ReportFilters(4)), 0, False)

        strsql = strsql & " order by pname"
        Dim Rs = New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpcntr = 1
        While (Rs.EOF = False)
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = (tmpcntr / Rs.RecordCount) * 100
            tmpcntr = tmpcntr + 1

            MProp(0) = ("")
            MProp(1) = ("")
            MProp(2) = ("")
            MProp(3) = ("")

            ' entrydate is converted to text with the current culture's date format, not as
            ' dd-MM-yyyy like the other reports.
            MProp(0) = Rs.Fields("entrydate").Value
            ' Vch No. is written as empty text. The voucher can still be reached through the Tag.
            MProp(1) = ""
            MProp(2) = Rs.Fields("pname").Value
            ' The voucher amount is formatted with 2 decimals and summed into footer slot 3, under
            ' the Amount column.
            MProp(3) = ReplaceNumeric(Rs.Fields("vchamt").Value, 2)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                Throw_Total_Footer(3) = 0
            End If
            Throw_Total_Footer(3) = ReplaceNumeric(CDbl(Throw_Total_Footer(3)) + CDbl(Rs.Fields("vchamt").Value), 2)

            MItem = New ListViewItem(MProp)
            ' The Tag has three fields, vchcode, vchtype and seriescode, each followed by ";".
            MItem.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("vchtype").Value & ";" & Rs.Fields("seriescode").Value & ";"
            MastList.Items.Add(MItem)
            Rs.MoveNext()
        End While
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The saved widths are applied after the rows are added, and the normal exit that follows
        ' sets only reportAbort.
        FillUserControl24("TDSOnPayment2", MastList)
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
