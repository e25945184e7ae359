' Builds three ListView reports for the audit screens: client hosts with sessions open on the SQL
' Server, the master audit trail and the accounts voucher audit trail, each read through the
' shared query executor. Each report method skips the rebuild when RefreshReport is checked and
' ReportReload is already True; otherwise it clears the list, resets labels, adds columns, loads
' stored widths, builds SQL from ReportFilters and fills rows while moving the progress bar and
' checking AppGlobals.reportAbort. All three end by setting reportAbort and tmpentercnt to True
' and hiding the bar, so the caller must set reportAbort back to False before the next run. The
' helper region maps the many names the report code uses onto shared helpers for labels, column
' widths, row cells, amount and date formatting, and voucher and master type names.
Partial Public Class AuditApproveRepModule
#Region "Report helpers"
    ' What the audit, approval and voucher number reports call around their rows. The files name
    ' each step in their own way; each name below hands on to the one helper that does the step
    ' (AppGlobals, SqlFormatter, NumberToWords, MasterService).

    ' The company date type that shows Nepali dates, under the names the reports compare with.
    Private Const BSDate As String = CompanyDateTypeAD
    Private Const ApplicationDateType As String = CompanyDateTypeAD
    Private Const AssessmentYear As String = CompanyDateTypeAD
    Private Const DateTypeac As String = CompanyDateTypeAD
    Private Const LeapDate As String = CompanyDateTypeAD
    Private Const Nepali_Calendar As String = CompanyDateTypeAD
    Private Const cgeTRANDATETYPE As String = CompanyDateTypeAD
    Private Const eracDateType As String = CompanyDateTypeAD
    Private Const iENG As String = CompanyDateTypeAD

    ''' <summary>
    ''' The editions CurrentEdition holds, as EditionSetting types them: Lite sells, Basic adds
    ''' purchases and the accounting vouchers, Standard the orders, challans and production,
    ''' Enterprise gate passes, indents and work orders. Professional is the edition manufacturing
    ''' masters need; ProfessionalGold, as Lite, keeps no purchase types.
    ''' </summary>
    Private Const Edition_Lite As Integer = 1
    Private Const Edition_Basic As Integer = 2
    Private Const Edition_Standard As Integer = 3
    Private Const Edition_Enterprise As Integer = 4
    ''' <summary>
    ''' ProfessionalEdition takes Standard's value 3 and ProfessionalGoldEdition takes Lite's value
    ''' 1, so a test against either behaves exactly like a test against that edition.
    ''' </summary>
    Private Const ProfessionalEdition As Integer = Edition_Standard
    Private Const ProfessionalGoldEdition As Integer = Edition_Lite

    ' The name the voucher statistics show for each voucher type, under the name its row is set
    ' with; each row counts the tran1 vouchers of the type number set beside it.
    Private Const Sale_Voucher_Quotation As String = "Sale Quotation"
    Private Const Sale_Voucher_Order As String = "Sale Order"
    Private Const Sale_Voucher As String = "Delivery Note"
    Private Const Credit_NOte_Sale_Return As String = "Sales"
    Private Const Receipt_Voucher As String = "Sale Return"
    Private Const Purchase_Voucher_Quotation As String = "Purchase Quotation"
    Private Const Purchase_Voucher_Order As String = "Purchase Order"
    Private Const Gate_Pass_Inwards As String = "Gate Pass Out"
    Private Const Gate_Pass_Outwards As String = "Gate Pass In"
    Private Const Sales_Challan_Voucher As String = "Material Receipt"
    Private Const Sales_Challan_Voucher_Direct_Transfer As String = "Job Work Transfer"
    Private Const Purchase_Voucher As String = "Purchase"
    Private Const Debit_Note_Purchase_Return As String = "Purchase Return"
    Private Const Payment_Voucher As String = "Receipt"
    Private Const Journal_Voucher As String = "Payment"
    Private Const Sales_Tran_Without_Inv As String = "Journal"
    Private Const Purc_Tran_Without_Inv As String = "Contra"
    Private Const Contra_Voucher As String = "Debit Note"
    Private Const Delivery As String = "Credit Note"
    Private Const Purchase_Challan_Voucher As String = "Stock Transfer"
    Private Const Stock_Journal_Voucher As String = "Stock Journal"
    Private Const Production_Voucher As String = "Production"
    Private Const Raw_Material_Requisition As String = "Unassemble"
    Private Const Stock_Verification_Voucher As String = "Stock Verification"
    Private Const Packing_List As String = "Packing List"
    Private Const Master_Indent As String = "Indent"
    Private Const Work_Order As String = "Work Order"

    ' The company settings and user rights the reports read under other names.
    Private ReadOnly Property ObjFeatures As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return InventorySettings
        End Get
    End Property
    Private ReadOnly Property gInventoryConfig As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return InventorySettings
        End Get
    End Property
    Private ReadOnly Property gAccountConfig As ConfigurationInfo.udtAccountConfiguration
        Get
            Return AccountSettings
        End Get
    End Property
    Private ReadOnly Property gTaxConfig As ConfigurationInfo.udtTDSTCSConfiguration
        Get
            Return TdsTcsSettings
        End Get
    End Property
    Private ReadOnly Property gUserRights As UserControl.udtUserControl
        Get
            Return AppGlobals.UserRights
        End Get
    End Property
    Private ReadOnly Property ObjTrans As UserControl.udtUserControl
        Get
            Return AppGlobals.UserRights
        End Get
    End Property

    ' The database model the company is open in ("Acc_Model" for the company files).
    Private ReadOnly Property gproAppName As String
        Get
            Return DatabaseHandles.ActiveModel
        End Get
    End Property
    Private ReadOnly Property Comp_VDRType As String
        Get
            Return DatabaseHandles.ActiveModel
        End Get
    End Property
    Private ReadOnly Property ag As String
        Get
            Return DatabaseHandles.ActiveModel
        End Get
    End Property

    ' The master lookups and queries under the reports' names for them.
    Private ReadOnly CodeLookup As MasterService = AppGlobals.MasterData
    Private ReadOnly MasterClass As MasterService = AppGlobals.MasterData
    Private ReadOnly VchTypeInfo As MasterService = AppGlobals.MasterData
    Private ReadOnly VoucherUtility As MasterService = AppGlobals.MasterData
    Private ReadOnly gVoucherUtil As MasterService = AppGlobals.MasterData
    Private ReadOnly DBRunQueryC As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly MyCompany As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly g_DBTrans As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly goDatabase As ExecuteQuery = AppGlobals.QueryExecutor

    ''' <summary>
    ''' Each of the twelve label-reset names passes its whole argument list, as one array, to
    ''' ClearReportLabels; the calls below hand over the header and footer labels and the total
    ''' footer array.
    ''' </summary>
    Private Sub BaseImportEx(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub GetHeadingTotalFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadMastlistHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub PrintHeaders_or_Footers(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub RefreshHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeadingSetting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ShowHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub empty_values_array(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reportstockheading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub resetHeadersFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetGridHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub

    ''' <summary>
    ''' Both names apply ApplyListViewStyle to the list and nothing more.
    ''' </summary>
    Private Sub ShowBookTypeOnReportForm(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub togglecolumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub

    ''' <summary>
    ''' Twelve names load stored column widths for the report named by ReportName; the reports below
    ''' call ShowODBCColumnWidth after adding their columns, under the names LoginComputers,
    ''' AuditTrailRepMasters and AuditTrailRepAcc.
    ''' </summary>
    Private Sub AddTitleFieldsToView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateGridColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub DesignDataTable(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillControlHeading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadSizes(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MidHeadings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ShowGridGetMasters(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ShowODBCColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub TitleChangeof_RepListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub addGridColor(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub set_columns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub

    ''' <summary>
    ''' The extra Flags are accepted and dropped; only the list and the cells reach FillListValues.
    ''' </summary>
    Private Sub FormatRowValues(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub ShoeRecordOnListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub

    ''' <summary>
    ''' Hands the list and the totals to ShowListTotal and returns the array it gives back.
    ''' </summary>
    Private Function CalcFooterTotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function

    ''' <summary>
    ''' The voucher statistics keep their counts in locals of the row loop, so no report variable
    ''' outlives a run and there is nothing to reset.
    ''' </summary>
    Private Sub Reset_Variables()
    End Sub

    ' Amounts in the decimals given.
    Private Function CommaSeperation(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Dung(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatDecimalType(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatIndianNumberString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function convertodbl(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function

    ' Dates as SQL literals, and dates as the company shows them.
    Private Function CDateSave(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CommanFormattedDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Date_Value(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDateVB6_New(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatedSQLDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FromDateSaveFormat(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function rsDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Nine names format a date the company's way through FormatCompanyDate.
    ''' </summary>
    Private Function AD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function AssignDatein(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function BS_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatEracDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetFormatedDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Miti_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Navigate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function convertodate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function datetoweb(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function

    ''' <summary>
    ''' The month, 1 to 12, of a date in the Nepali calendar (1 Baishakh ... 4 Shrawan ... 12
    ''' Chaitra), the middle part of the Nepali date the company keeps for it; 0 when it keeps none.
    ''' </summary>
    Private Function Get_Miti_Month_Value(ByVal value As Date) As Integer
        ' A new RecalculateBalance is made on each call. Slashes are turned into dashes first, so
        ' a result such as 2080/04/15 or 2080-04-15 splits into three parts and Parts(1) gives 4;
        ' Val turns a non-numeric middle part into 0.
        Dim Parts() As String = Split(Replace(New RecalculateBalance().GetNepaliDate(value), "/", "-"), "-")
        ' Any other count of parts returns 0 here, so Parts(1) is read only when exactly three
        ' parts exist.
        If UBound(Parts) <> 2 Then Return 0
        Return CInt(Val(Parts(1)))
    End Function

    ' Voucher types by name and number.
    Private Function Vchtype2Name(ByVal Vchtype_Code As Long) As String
        Return MasterData.Vchtype2LongName(Vchtype_Code)
    End Function
    ''' <summary>
    ''' The voucher type code of a voucher type as the audit reports' filter names it, the same
    ''' names their voucher type conditions list.
    ''' </summary>
    Private Function Vchtype2Code(ByVal VoucherTypeName As String) As Integer
        ' Names listed here are matched by Select Case as written; any name not listed falls
        ' through to GetVoucherTypeCode.
        Select Case VoucherTypeName
            Case "Sale Quotation" : Return VchType.Sale_Quotation
            Case "Purchase Quotation" : Return VchType.Purchase_Quotation
            Case "Material Receipt Note" : Return VchType.Mat_Receipt_Note
            Case "Job Work Transfer" : Return VchType.Job_Processing
            Case "Purchase Requisition" : Return VchType.PurchaseRequisition
            Case "Unassemble" : Return VchType.UnAssemble
            Case "Stock Verification" : Return VchType.Stock_Verification
            Case "Packing List" : Return VchType.PackingList
            Case "Gate Pass In" : Return VchType.Gate_Pass_IN
            Case "Gate Pass Out" : Return VchType.Gate_Pass_OUT
            Case "QC Material In" : Return VchType.QC_Material_IN
            Case "QC Material Out" : Return VchType.QC_Material_OUT
            Case "Indent" : Return VchType.Indent
            Case "Work Order" : Return VchType.Work_Order
            Case "Internal Challan Out (ICO)" : Return VchType.InternalChallanOut
            Case "Internal Challan In (ICI)" : Return VchType.InterStockTransfer
            Case "Job Card" : Return VchType.Job_Worker_Challan_New
        End Select
        Return GetVoucherTypeCode(VoucherTypeName)
    End Function
    ''' <summary>
    ''' Returns the Integer code Vchtype2Code gives for the name.
    ''' </summary>
    Private Function AddSingleQuotes(ByVal VoucherTypeName As String) As Integer
        Return Vchtype2Code(VoucherTypeName)
    End Function

    ''' <summary>The name the master statistic shows for master type MasterType.</summary>
    Private Function RetrieveMasterTypeString(ByVal MasterType As Integer) As String
        Select Case MasterType
            Case 1 : Return "Account Group"
            Case 2 : Return "Account"
            Case 3 : Return "Cost Center Group"
            Case 4 : Return "Cost Center"
            Case 5 : Return "Item Group"
            Case 6 : Return "Item"
            Case 7 : Return "Currency"
            Case 8 : Return "Unit"
            Case 9 : Return "Bill Sundry"
            Case 10 : Return "MC Group"
            Case 11 : Return "MC"
            Case 13 : Return "Sale Type"
            Case 14 : Return "Purchase Type"
            Case 15 : Return "BOM"
            Case 19 : Return "Salesman"
            Case 25 : Return "Tax Category"
            Case 30 : Return "Discount Structure"
            Case 31 : Return "Markup Structure"
            Case 55 : Return "Country"
            Case 56 : Return "State"
            Case 70 : Return "Transport"
            Case 101 : Return "Account Category"
            Case 109 : Return "Contact"
            Case 110 : Return "Contact Group"
            Case 114 : Return "City"
            Case 121 : Return "Item Category"
            Case 130 : Return "Bin"
            Case 201 : Return "TDS TCS"
            Case 206 : Return "Process Master"
            Case 207 : Return "Process Category"
            Case 208 : Return "Process BOM"
            Case 209 : Return "Worker Group"
            Case 210 : Return "Worker"
            Case 211 : Return "Machine"
        End Select
        Return ""
    End Function
#End Region


    ''' <summary>
    ''' Lists each client host with sessions of the program the query names, and how many client
    ''' processes it runs. Only the heading label, the progress bar, the list, the header and footer
    ''' labels, RefreshReport and ReportReload are read or changed here.
    ''' </summary>
    Public Sub Loadlogincomputers(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ShowRecordCnt As Long
        ' Both must hold to skip the rebuild; a caller passing ReportReload as False always gets a
        ' fresh build, whatever the checkbox says.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Set before the build so that, while the refresh box stays checked, the next call
            ' leaves these rows in place.
            ReportReload = True
            LableHading.Text = "Computers Login"


            ' Columns are cleared along with the items, so each run starts without columns left by
            ' a report that used this list before.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Labels and the footer totals array are reset before any heading is written.
            ShowHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Instances", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Host Name", 200, HorizontalAlignment.Left)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' Indexes 0 to 20 give 21 slots; only 0 and 1 carry values here, and the same array is
            ' reused for every row.
            Dim ShowRecord(20) As String

            ShowODBCColumnWidth("LoginComputers", MastList)

            Dim strsql As String
            Dim itmx As ListViewItem
            ' sys.dm_exec_sessions is SQL Server's view of current sessions. The inner query keeps
            ' one row per program, status, host and client process id for sessions of the named
            ' program with a host process id above 0; the outer query counts those rows per host,
            ' so a host running two processes whose sessions share one status shows Instances 2.
            strsql = "select count(host_name) as Instances,host_name from (SELECT  host_name from sys.dm_exec_sessions as g where"
            strsql = strsql + " host_process_id > 0 and program_name = 'DollarERP' "
            strsql = strsql + " group by program_name,status,host_name ,host_process_id) as v group by v.host_name"

            Dim RunningRs As New ADODB.Recordset
            RunningRs = MyCompany.RunSqlQueryReturn(strsql, 1)
            ShowRecordCnt = 1
            Do While RunningRs.EOF = False
                ' Checked before each row; since every path of these reports ends by setting
                ' reportAbort True, a caller that does not reset it first gets an empty list.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' ShowRecordCnt starts at 1 and is read before it grows, so with 3 rows the bar
                ' shows 33, 67 and then 100 as the Double is rounded into Value.
                PrgressBar.Value = ShowRecordCnt / RunningRs.RecordCount * 100
                ShowRecordCnt = ShowRecordCnt + 1

                ' Clearing before the fill keeps a value from the previous row out of a cell the
                ' new row leaves unset.
                ShowRecord(0) = ""
                ShowRecord(1) = ""
                ShowRecord(2) = ""

                ShowRecord(0) = RunningRs.Fields("Instances").Value
                ShowRecord(1) = RunningRs.Fields("host_name").Value

                ' ListViewItem takes element 0 as the item text and the rest as subitems, so
                ' column order follows the array indexes.
                itmx = New ListViewItem(ShowRecord)
                MastList.Items.Add(itmx)

                RunningRs.MoveNext()
            Loop
        End If
        ' Reached from both branches, so the flags are set and the bar hidden even when nothing
        ' was rebuilt; DoEvents lets the form process pending messages before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Lists the master actions logged in checklist with type 1, one row per action, filtered by
    ''' entry date, action and user. ReportFilters holds at 0 'ALL' or a user choice, at 1 the user
    ''' name, at 2 and 3 the from and to dates, and at 4 the action filter text.
    ''' </summary>
    Public Sub loadAuditTrailRepMasters(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ShowRecordCnt As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ReportReload = True
            LableHading.Text = "List Of Masters"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ShowHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Master Name ", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Master Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Computer Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("User Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Date & Time", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action", 70, HorizontalAlignment.Left)
            ' Header dates go through FormatDisplayDate only for the default date type; any other
            ' company date type shows them as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = DefaultDateType Then
                Lbl_Header2.Text = ("From : " & FormatDisplayDate(CDate(ReportFilters(2))) & " To : " & FormatDisplayDate(CDate(ReportFilters(3))))

            Else
                Lbl_Header2.Text = ("From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy"))
            End If
            Call ShowBookTypeOnReportForm(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Dim ShowRecord(20) As String

            ShowODBCColumnWidth("AuditTrailRepMasters", MastList)

            Dim strsql As String
            strsql = "Select *,(select name from master1 as m where m.code=checklist.vchcode) as Un from checklist where type in (1) "
            ' Both bounds are inclusive, each compared with entrydate1 as the literal
            ' CommanFormattedDate builds from the filter date.
            strsql = strsql & " and entrydate1 >= " & CommanFormattedDate(CDate(ReportFilters(2)), 0, False)
            strsql = strsql & " and  entrydate1 <= " & CommanFormattedDate(CDate(ReportFilters(3)), 0, False)
            strsql = strsql & ""
            ' Each filter text maps to one method code, Added 1, Modified 2, Regenerated 3,
            ' Deleted 4 and Cancel 5; text matching none of the five adds no method condition, so
            ' all actions are listed.
            If ReportFilters(4) = "Added Entries" Then
                strsql = strsql & " and method=1 "
            ElseIf ReportFilters(4) = "Modified Entries" Then
                strsql = strsql & " and method=2 "
            ElseIf ReportFilters(4) = "Regenerated Entries" Then
                strsql = strsql & " and method=3 "
            ElseIf ReportFilters(4) = "Deleted Entries" Then
                strsql = strsql & " and method=4 "
            ElseIf ReportFilters(4) = "Cancel Entries" Then
                strsql = strsql & " and method=5 "
            Else
                strsql = strsql & ""
            End If
            ' Any value other than 'ALL' in slot 0 limits rows to the user in slot 1; doubling
            ' single quotes keeps a name like ab'c inside the literal as 'ab''c'.
            If ReportFilters(0) = "ALL" Then
                strsql = strsql & " "
            Else
                strsql = strsql & " and username=" & "'" & Replace(CStr(ReportFilters(1)), "'", "''") & "'"
            End If

            Dim itmx As ListViewItem

            Dim RunningRs As New ADODB.Recordset
            RunningRs = MyCompany.RunSqlQueryReturn(strsql, 1)
            ShowRecordCnt = 1

            Do While RunningRs.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                PrgressBar.Value = ShowRecordCnt / RunningRs.RecordCount * 100
                ShowRecordCnt = ShowRecordCnt + 1

                ' Clearing all six cells matters for column 5: the method chain below writes it
                ' only for codes 1 to 5, so any other code would otherwise keep the previous row's
                ' action.
                ShowRecord(0) = ""
                ShowRecord(1) = ""
                ShowRecord(2) = ""
                ShowRecord(3) = ""
                ShowRecord(4) = ""
                ShowRecord(5) = ""
                ' vchcode is looked up as a master code for the name, and the type column takes
                ' Vchtype2Name of Tranmasttype.
                ShowRecord(0) = MasterData.MasterCode2Name(RunningRs.Fields("vchcode").Value)
                ShowRecord(1) = Vchtype2Name(RunningRs.Fields("Tranmasttype").Value)
                ShowRecord(2) = RunningRs.Fields("Computername").Value
                ShowRecord(3) = RunningRs.Fields("username").Value
                ' The entry date goes into the cell as the field's own string form, without the
                ' company date formatting the header uses.
                ShowRecord(4) = RunningRs.Fields("entrydate").Value
                If RunningRs.Fields("method").Value = 1 Then
                    ShowRecord(5) = "Add"
                ElseIf RunningRs.Fields("method").Value = 2 Then
                    ShowRecord(5) = "Modify"
                ElseIf RunningRs.Fields("method").Value = 3 Then
                    ShowRecord(5) = "Regenerate"
                ElseIf RunningRs.Fields("method").Value = 4 Then
                    ShowRecord(5) = "Delete"
                ElseIf RunningRs.Fields("method").Value = 5 Then
                    ShowRecord(5) = "Cancel"
                End If

                Call ShoeRecordOnListView(MastList, ShowRecord, 0, 1, 1, 1, 0)

                itmx = New ListViewItem(ShowRecord)
                ' The Tag holds vchcode;0;0;, the same three semicolon-separated fields the
                ' accounts trail fills with vchcode, series and voucher type, with zeros for the
                ' last two.
                itmx.Tag = RunningRs.Fields("vchcode").Value & ";" & "0;0;"

                MastList.Items.Add(itmx)

                RunningRs.MoveNext()
            Loop
        End If
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists voucher actions logged in CheckList with type 2, giving each voucher's series, number,
    ''' date and amounts, and can follow each voucher with one line per ledger posting.
    ''' ReportFilters holds at 0 'ALL' or a user choice, at 1 the user name, at 2 the action filter,
    ''' at 3 and 4 the from and to dates, at 5 'Y' for ledger lines and at 6 a voucher type name or
    ''' 'ALL'.
    ''' </summary>
    Public Sub loadAuditTrailRepAcc(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ShowRecordCnt As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ReportReload = True
            LableHading.Text = "Audit Trail Accounts"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ShowHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Computer Name ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("User Name ", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date & Time", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Series", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Date", 100, HorizontalAlignment.Left)
            ' With ledger lines on, three columns sit between Vch Date and the amounts, giving 13
            ' columns instead of 10; the row builder leaves matching blanks so the indexes line
            ' up.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Account", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Debit", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Credit", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Org. Vch. Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Final Vch. Amt.", 150, HorizontalAlignment.Right)

            If AppGlobals.Comp_CompanyDateType = DefaultDateType Then
                Lbl_Header2.Text = ("From : " & FormatDisplayDate(CDate(ReportFilters(3))) & " To : " & FormatDisplayDate(CDate(ReportFilters(4))))

            Else
                Lbl_Header2.Text = ("From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy"))
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' 31 slots for at most 13 columns; the array is reused for voucher rows and ledger
            ' lines alike.
            Dim ShowRecord(30) As String
            ShowODBCColumnWidth("AuditTrailRepAcc", MastList)
            Dim strsql As String
            ' series resolves tran1's seriescode to a master name, and orgamt reads the amount
            ' tran1 holds now for the voucher; when tran1 has no row for the vchcode both come
            ' back NULL and show blank, while vchamount is the amount logged in CheckList.
            strsql = "select vchcode,vchno,vchdate,method,entrydate,username,computername,vchamount,tranMastType, "
            strsql = strsql & " (select name from master1 as m where m.code in(select v1 from tran1 where tran1.vchcode=CheckList.vchcode)) as pname, "
            strsql = strsql & " (select name from master1 as m where m.code in(select seriescode from tran1 where tran1.vchcode=CheckList.vchcode)) as series, "
            strsql = strsql & " (select amount from tran1 as m where m.vchcode=CheckList.vchcode) as orgamt from CheckList "
            strsql = strsql & " where type=2 and entrydate1 >= " & CommanFormattedDate(CDate(ReportFilters(3)), 0, False)
            strsql = strsql & " and  entrydate1 <= " & CommanFormattedDate(CDate(ReportFilters(4)), 0, False)
            strsql = strsql & ""
            ' Same action mapping as the master trail, except that code 5 needs the text 'Canceled
            ' Entries'.
            If ReportFilters(2) = "Added Entries" Then
                strsql = strsql & " and method=1 "
            ElseIf ReportFilters(2) = "Modified Entries" Then
                strsql = strsql & " and method=2 "
            ElseIf ReportFilters(2) = "Regenerated Entries" Then
                strsql = strsql & " and method=3 "
            ElseIf ReportFilters(2) = "Deleted Entries" Then
                strsql = strsql & " and method=4 "
            ElseIf ReportFilters(2) = "Canceled Entries" Then
                strsql = strsql & " and method=5 "
            Else
                strsql = strsql & " "
            End If

            ' A named type becomes its code through Vchtype2Code; 'ALL' limits rows to the fixed
            ' list of ten type codes instead of taking every type.
            If ReportFilters(6) <> "ALL" Then
                strsql = strsql & " and tranmasttype = " & Vchtype2Code(ReportFilters(6))
            Else
                strsql = strsql & " and tranmasttype in(2,3,9,10,14,15,19,16,17,18) "
            End If

            If ReportFilters(0) = "ALL" Then
                strsql = strsql & " "
            Else
                strsql = strsql & " and username=" & "'" & Replace(CStr(ReportFilters(1)), "'", "''") & "'"
            End If

            Dim itmx As ListViewItem
            Dim p As Integer
            p = 0


            Dim RunningRs As New ADODB.Recordset
            RunningRs = MyCompany.RunSqlQueryReturn(strsql, 1)
            ShowRecordCnt = 1

            Do While RunningRs.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = ShowRecordCnt / RunningRs.RecordCount * 100
                ShowRecordCnt = ShowRecordCnt + 1
                ' Only indexes 0 to 15 are cleared; the widest row uses 0 to 12, so every cell
                ' written is reset between rows.
                ShowRecord(0) = ""
                ShowRecord(1) = ""
                ShowRecord(2) = ""
                ShowRecord(3) = ""
                ShowRecord(4) = ""
                ShowRecord(5) = ""
                ShowRecord(6) = ""
                ShowRecord(7) = ""
                ShowRecord(8) = ""
                ShowRecord(9) = ""
                ShowRecord(10) = ""
                ShowRecord(11) = ""
                ShowRecord(12) = ""
                ShowRecord(13) = ""
                ShowRecord(14) = ""
                ShowRecord(15) = ""
                ' p walks the columns in order: with ledger lines off orgamt lands at 8 and
                ' vchamount at 9, with them on at 11 and 12.
                p = 0

                ShowRecord(p) = RunningRs.Fields("computername").Value
                p = p + 1
                ShowRecord(p) = RunningRs.Fields("username").Value
                p = p + 1
                ShowRecord(p) = RunningRs.Fields("entrydate").Value
                p = p + 1
                If RunningRs.Fields("method").Value = 1 Then
                    ShowRecord(p) = "Add"
                    p = p + 1
                ElseIf RunningRs.Fields("method").Value = 2 Then
                    ShowRecord(p) = "Modify"
                    p = p + 1
                ElseIf RunningRs.Fields("method").Value = 3 Then
                    ShowRecord(p) = "Regenerate"
                    p = p + 1
                ElseIf RunningRs.Fields("method").Value = 4 Then
                    ShowRecord(p) = "Delete"
                    p = p + 1
                ElseIf RunningRs.Fields("method").Value = 5 Then
                    ShowRecord(p) = "Cancel"
                    p = p + 1
                End If
                ShowRecord(p) = MasterData.Vchtype2ShortName(RunningRs.Fields("tranMastType").Value)
                p = p + 1
                ' series and vchno may be NULL and then show blank; a voucher number is trimmed of
                ' surrounding spaces.
                If IsDBNull(RunningRs.Fields("series").Value) Then
                    ShowRecord(p) = ""
                    p = p + 1
                Else
                    ShowRecord(p) = RunningRs.Fields("series").Value
                    p = p + 1
                End If
                If IsDBNull(RunningRs.Fields("vchno").Value) Then
                    ShowRecord(p) = ""
                    p = p + 1
                Else
                    ShowRecord(p) = Trim(RunningRs.Fields("vchno").Value)
                    p = p + 1
                End If
                ' The voucher date follows the same choice as the header: FormatDisplayDate for
                ' the default date type, dd-MM-yyyy otherwise.
                If AppGlobals.Comp_CompanyDateType = DefaultDateType Then
                    ShowRecord(p) = FormatDisplayDate(CDate(RunningRs.Fields("vchdate").Value))
                Else
                    ShowRecord(p) = Format(RunningRs.Fields("vchdate").Value, "dd-MM-yyyy")
                End If
                p = p + 1


                ' These blanks keep Account, Debit and Credit empty on the voucher row itself; its
                ' postings fill them on the lines that follow.
                If ReportFilters(5) = "Y" Then
                    ShowRecord(p) = ""
                    p = p + 1
                    ShowRecord(p) = ""
                    p = p + 1
                    ShowRecord(p) = ""
                    p = p + 1
                End If

                If IsDBNull(RunningRs.Fields("orgamt").Value) Then
                    ShowRecord(p) = ""
                    p = p + 1
                Else
                    ShowRecord(p) = Dung(RunningRs.Fields("orgamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    p = p + 1
                End If

                ShowRecord(p) = Dung(RunningRs.Fields("vchamount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                p = p + 1

                itmx = New ListViewItem(ShowRecord)
                ' The Tag is vchcode, series name and type code, each followed by a semicolon, for
                ' example 125;S1;2; for voucher 125 of series S1.
                itmx.Tag = RunningRs.Fields("vchcode").Value & ";" & RunningRs.Fields("series").Value & ";" & RunningRs.Fields("tranMastType").Value & ";"
                MastList.Items.Add(itmx)
                ' Ledger lines are added right after their voucher row, so each voucher's postings
                ' appear under it before the next voucher is read; strsql is reused for the inner
                ' query once the outer recordset is already open.
                If ReportFilters(5) = "Y" Then
                    ' Only tran2 rows with trantype 0 for this voucher are read, in srno order; v8
                    ' is the signed amount whose sign picks the column below.
                    strsql = " select v8 as drcr, vchcode, (select name from master1 as m where m.code=tran2.mastercode1) as iname from tran2 where trantype=0 and vchcode=" & RunningRs.Fields("vchcode").Value & " order by srno "

                    Dim RunningRs1 As New ADODB.Recordset
                    RunningRs1 = MyCompany.RunSqlQueryReturn(strsql, 1)

                    ' The inner loop neither checks reportAbort nor moves the progress bar, so an
                    ' abort takes effect at the next voucher row.
                    Do While RunningRs1.EOF = False
                        ' p restarts at 0 and the first eight cells are blanked so the account
                        ' name lands under the Account column at index 8.
                        p = 0

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1


                        If IsDBNull(RunningRs1.Fields("iname").Value) Then
                            ShowRecord(p) = ""
                            p = p + 1
                        Else
                            ShowRecord(p) = RunningRs1.Fields("iname").Value
                            p = p + 1
                        End If

                        ' A negative v8 goes to Debit with its sign removed and a positive one to
                        ' Credit, while 0 leaves both blank: -1500 shows 1500 under Debit, and
                        ' 1500 shows under Credit.
                        If RunningRs1.Fields("drcr").Value < 0 Then
                            ShowRecord(p) = Dung(RunningRs1.Fields("drcr").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            p = p + 1
                        Else
                            ShowRecord(p) = ""
                            p = p + 1
                        End If

                        If RunningRs1.Fields("drcr").Value > 0 Then
                            ShowRecord(p) = Dung(RunningRs1.Fields("drcr").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            p = p + 1
                        Else
                            ShowRecord(p) = ""
                            p = p + 1
                        End If

                        ' The two amount columns stay blank on ledger lines.
                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ' Ledger lines get no Tag, so they carry no voucher reference of their
                        ' own.
                        itmx = New ListViewItem(ShowRecord)
                        MastList.Items.Add(itmx)
                        RunningRs1.MoveNext()
                    Loop
                End If

                RunningRs.MoveNext()
            Loop
        End If
        ' Sets the same end state as the other two reports, so every run leaves reportAbort True
        ' for the caller to reset.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
