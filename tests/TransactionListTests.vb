Imports GALRAZO

''' <summary>
''' The transaction lists of ReportTransactionList, run as a report window runs them, on
''' VoucherFixture's company with June 2024 vouchers, plus, saved through InventryVoucherUDT: on
''' 20-Jun-2024 one voucher of each kind the fixture has none of (quotations, gate passes, work
''' order, indent, packing list, stock taking, job work, internal challans, job card, weighbridge,
''' production, unassemble), each with Shirt 6 and Trouser 4 or as noted below; on 21-Jun-2024 an
''' open (pending) voucher of each kind, Trouser 3, in the program's fixed series of open
''' vouchers; on 10-Jul-2024 vouchers of series QC Main, whose settings ask for QC (SeriesConfig,
''' which no screen of this project writes), Trouser 3 each, purchase P/QC marked checked
''' (VchQCItems, written by the QC screen outside this project). The company record is inserted as
''' AccountSummaryAndRegisterTests does. Dates show as the program's users see them (en-IN, dd-MM-yyyy).
''' </summary>
Public Class TransactionListsCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()
        Dim Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser"), Store As Long = Co.Code("Main Store")
        Dim Ram As Long = Co.Code("Ram Traders"), Shyam As Long = Co.Code("Shyam and Sons"), Shop As Long = Co.Code("Shop")
        Dim Two As Object() = {New Object() {Shirt, 6.0, 500.0}, New Object() {Trouser, 4.0, 900.0}}
        Dim One As Object() = {New Object() {Trouser, 3.0, 850.0}}
        For Each T As Object() In {New Object() {SALE_QUOTATION, "SQ/1", Ram}, New Object() {PURCHASE_QUOTATION, "PQ/1", Shyam}, New Object() {GATE_PASS_IN, "GPI/1", Shyam},
                                   New Object() {GATE_PASS_OUT, "GPO/1", Ram}, New Object() {WORK_ORDER, "WO/1", Ram}, New Object() {PACKING_LIST, "PL/1", Ram},
                                   New Object() {PSTK_VERIFICATION, "PS/1", 0L}, New Object() {Job_Card_No, "JC/1", Ram}, New Object() {Weigh_Bridge, "WB/1", Ram}}
            Save(T(0), T(1), #6/20/2024#, T(2), Two)
        Next
        ' An in-house requisition from the consumed lines' centre; job work moving Trouser 3 out.
        Save(INDENT, "IN/1", #6/20/2024#, 0, Two, 0, One, 37)
        Save(JOB_WORK_TRANSFER, "JW/1", #6/20/2024#, Shyam, Two, 0, One)
        ' Internal challans from Main Store to Shop (kept in the party field): issued for
        ' consumption (issue mode 19), received against a stock transfer (receipt mode 46).
        Save(INTERNAL_CHALLAN_OUT, "ICO/1", #6/20/2024#, Shop, Two, 0, Nothing, 0, 19)
        Save(INTERNAL_CHALLAN_IN, "ICI/1", #6/20/2024#, Shop, Two, 0, Nothing, 46, 0, 46)
        ' Production of Shirt 2 from Trouser 4 in Main Store, and the reverse unassembled.
        Save(PRODUCTION, "PD/1", #6/20/2024#, Store, {New Object() {Shirt, 2.0, 1700.0}}, 0, {New Object() {Trouser, 4.0, 850.0}})
        Save(UNASSEMBLE, "UA/1", #6/20/2024#, 0, {New Object() {Trouser, 4.0, 850.0}}, 0, {New Object() {Shirt, 2.0, 1700.0}})
        For Each T As Object() In {New Object() {SALE_ORDER, "SO/O", Ram, 1289}, New Object() {PURCHASE_ORDER, "PO/O", Shyam, 1290}, New Object() {MATERIAL_ISSUE, "DN/O", Ram, 1291},
                                   New Object() {MATERIAL_RECEIPT, "MR/O", Shyam, 1374}, New Object() {SALE_QUOTATION, "SQ/O", Ram, 1375}, New Object() {PURCHASE_QUOTATION, "PQ/O", Shyam, 1485},
                                   New Object() {GATE_PASS_IN, "GPI/O", Shyam, 1486}, New Object() {GATE_PASS_OUT, "GPO/O", Ram, 1487}, New Object() {Job_Card_No, "JC/O", Ram, 1489}}
            Save(T(0), T(1), #6/21/2024#, T(2), One, T(3))
        Next
        Save(INDENT, "IN/O", #6/21/2024#, 0, One, 1488, One, 37)
        Save(INTERNAL_CHALLAN_OUT, "ICO/O", #6/21/2024#, Shop, One, 1491, Nothing, 0, 19)

        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "QC Main" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
        Dim QC As Long = Co.Config.AfterSaveMasterCode
        DatabaseHandles.Connection2.Execute("INSERT INTO SeriesConfig (Code, B87) VALUES (" & QC & ", -1)")
        For Each T As Object() In {New Object() {PURCHASE, "P/QC", Shyam}, New Object() {MATERIAL_RECEIPT, "MR/QC", Shyam}, New Object() {STOCK_TRANSFER, "ST/QC", 0L}, New Object() {INTERNAL_CHALLAN_IN, "ICI/QC", Shop}}
            Save(T(0), T(1), #7/10/2024#, T(2), One, QC)
        Next
        Save(STOCK_JOURNAL, "SJ/QC", #7/10/2024#, 0, One, QC, {New Object() {Shirt, 1.0, 500.0}})
        Save(PRODUCTION, "PD/QC", #7/10/2024#, Store, One, QC, {New Object() {Shirt, 1.0, 500.0}})
        DatabaseHandles.Connection2.Execute("INSERT INTO VchQCItems (SrNo, ItemCode, MCCode, Vchcode) VALUES (1, " & Trouser & ", " & Store & ", " & Co.Code("P/QC") & ")")
    End Sub

    ''' <summary>An inventory voucher of Main Store in series Series; RecType and the issue and receipt modes as given.</summary>
    Private Sub Save(ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Party As Long, ByVal Items As Object(), Optional ByVal Series As Long = 0,
                     Optional ByVal Consumed As Object() = Nothing, Optional ByVal RecType As Long = 0, Optional ByVal IssueMode As Long = 0, Optional ByVal ReceiptMode As Long = 0)
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, VchType, VchNo, Dated, Party, 0, Items, Nothing, 0, Consumed)
        H.SeriesCode = Series : H.Rectype = RecType : H.MatIssRecType = IssueMode : H.RectypeAdjustID = ReceiptMode
        Co.Code(VchNo) = New InventryVoucherUDT().SaveInvVoucher(H, VchType, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

Public Class TransactionListTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Runs list Proc as a report window does: fresh labels, list, progress bar and footer, the
    ''' filters of Spec ("index=value;..." over all "N"; "S" stands for all series, the dates
    ''' From and To and the name columns 3 and 4, "O" for the open lists' dates and name columns
    ''' 2 and 3), the report's ReportID, the items picked (codes), the stop flag cleared. Returns
    ''' the filled list.
    ''' </summary>
    Private Function Run(ByVal Proc As String, ByVal ReportID As String, ByVal Spec As String, ByVal From As Date, ByVal [To] As Date,
                         Optional ByVal Refresh As Boolean = False, Optional ByVal List As Windows.Forms.ListView = Nothing, Optional ByVal PickedItems As String = "") As Windows.Forms.ListView
        Dim Reports As Type = GetType(ReportTransactionList)
        Dim M As Reflection.MethodInfo = Reports.GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("N", 30).ToArray())
        For Each Part As String In Spec.Split(";"c)
            If Part = "S" Then
                RF(0) = "--All Series--" : RF(1) = From : RF(2) = [To] : RF(3) = "Name" : RF(4) = "Name"
            ElseIf Part = "O" Then
                RF(0) = From : RF(1) = [To] : RF(2) = "Name" : RF(3) = "Name"
            ElseIf Part <> "" Then
                RF(CInt(Part.Split("="c)(0))) = Part.Split("="c)(1)
            End If
        Next
        If List Is Nothing Then List = New Windows.Forms.ListView
        Dim Ps() As Reflection.ParameterInfo = M.GetParameters()
        Dim Args(Ps.Length - 1) As Object
        Labels = New Dictionary(Of String, Windows.Forms.Label)
        For i As Integer = 0 To Ps.Length - 1
            Select Case Ps(i).Name
                Case "MastList" : Args(i) = List
                Case "PrgressBar" : Args(i) = New Windows.Forms.ProgressBar
                Case "ReportFilters" : Args(i) = RF
                Case "Throw_Total_Footer" : Args(i) = New String(49) {}
                Case "SelectedMaster" : Args(i) = New String() {}
                Case "RefreshReport" : Args(i) = New Windows.Forms.CheckBox With {.Checked = Refresh}
                Case "ReportReload" : Args(i) = Refresh
                Case "ReportID" : Args(i) = ReportID
                Case Else
                    Labels(Ps(i).Name) = New Windows.Forms.Label With {.Text = "old"}
                    Args(i) = Labels(Ps(i).Name)
            End Select
        Next
        AppGlobals.TempSelectedItem = PickedItems : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
        AppGlobals.reportAbort = False
        M.Invoke(Activator.CreateInstance(Reports), Args)
        Footer = Args(Array.FindIndex(Ps, Function(P) P.Name = "Throw_Total_Footer"))
        Return List
    End Function

    ''' <summary>
    ''' Each list, run over June 2024 (July for the QC lists), shows the lines of the fixture's
    ''' vouchers of its kind: Rows are its rows joined by " / " (a row ending in "*" is matched by
    ''' its start: columns the fixture's vouchers leave empty follow), Totals its footer totals
    ''' as "column=total;..." ("*" where the fixture leaves them unknown), Heading its heading.
    ''' </summary>
    <Theory>
    <InlineData("LoadWeighBridgeList", "", "S;5=Y;6=Y", "List of Weighing Bridge Vouchers", "20-06-2024|WB/1|Ram Traders||0.00| / 20-06-2024|WB/1|Ram Traders|Shirt|6.00|Pcs / 20-06-2024|WB/1|Ram Traders|Trouser|4.00|Pcs", "4=10.00")>
    <InlineData("LoadUnassemble", "", "S", "List of Production Decompose Vouncher", "20-06-2024|UA/1|Main Store|Trouser|||4.00|Pcs / |||Shirt|2.00|Pcs||", "")>
    <InlineData("loadInvReportList", "SalesList", "S;16=All;18=ITEM AMOUNT", "Sales List", "16-06-2024|S/1|Ram Traders|Shirt|5.00|Pcs / |||Trouser|2.00|Pcs", "4=7.00")>
    <InlineData("loadInvReportList", "SaleOrderList", "S;16=All;18=ITEM AMOUNT", "Sale Order List", "20-06-2024|SO/1|Ram Traders|Shirt|20.00|Pcs / |||Trouser|10.00|Pcs / 21-06-2024|SO/O|Ram Traders|Trouser|3.00|Pcs", "4=33.00")>
    <InlineData("loadInvReportList", "PurchReturnList", "S;16=All;18=ITEM AMOUNT", "Purchase Return List", "17-06-2024|PR/1|Shyam and Sons|Trouser|1.00|Pcs", "4=1.00")>
    <InlineData("LoadInvReport_Rec_CrnoteList", "RecList", "S;5=All", "List of Receipt Vouchers", "21-06-2024|R/1|Cash|4,000.00|| / ||Ram Traders||4,000.00|", "3=4,000.00;4=4,000.00")>
    <InlineData("LoadInvReport_Rec_CrnoteList", "DrNoteList", "S;5=All", "List of Debit Note", "23-06-2024|DR/1|Shyam and Sons|250.00| / ||Purchase|-250.00|", "3=0.00")>
    <InlineData("loadIntChallanList", "IntChallanOutList", "S", "List of Internal Challan Issue Vouchers", "20-06-2024|ICO/1|Consumption|Main Store|Shop|Shirt|6.00| / |||Main Store|Shop|Trouser|4.00|", "6=10.00")>
    <InlineData("loadIntChallanList", "IntChallanInList", "S", "List of Internal Challan Receipt Vouchers", "20-06-2024|ICI/1|Against Stock Transfer|Main Store|Shop|Shirt|6.00| / |||Main Store|Shop|Trouser|4.00|", "6=10.00")>
    <InlineData("loadSaleOrderList", "", "S", "List of Sale Order Vouchers", "20-06-2024|SO/1|Ram Traders|Shirt|20.00|Pcs / |||Trouser|10.00|Pcs", "4=30.00")>
    <InlineData("loadSaleOrderListOpen", "", "O", "List of Sale Order Vouchers Open", "21-06-2024|SO/O|Ram Traders|Trouser|3.00|Pcs", "4=3.00")>
    <InlineData("loadMatIssueList", "", "S", "List of Delivery Note Vouchers", "18-06-2024|DN/1|Ram Traders|Shirt|2.00|Pcs / || |Trouser|1.00|Pcs", "4=3.00")>
    <InlineData("loadMatIssueListOpen", "", "O", "List of Delivery Note Vouchers Open", "21-06-2024|DN/O|Ram Traders|Trouser|3.00|Pcs", "4=3.00")>
    <InlineData("LoadSalesList", "", "S", "List of Sales Vouchers", "16-06-2024|S/1|Ram Traders|Shirt|5.00|Pcs / |||Trouser|2.00|Pcs", "4=7.00")>
    <InlineData("LoadSalesReturn", "", "S", "List of Sales Return Vouchers", "17-06-2024|SR/1|Ram Traders|Shirt|1.00|Pcs", "4=1.00")>
    <InlineData("loadPurchQuotationList", "", "S", "List of Purchase Quotation Vouchers", "20-06-2024|PQ/1|Shyam and Sons|Shirt|6.00|Pcs / |||Trouser|4.00|Pcs", "4=10.00")>
    <InlineData("loadPurchQuotationListOpen", "", "O", "List of Purchase Quotation Vouchers Open", "21-06-2024|PQ/O|Shyam and Sons|Trouser|3.00|Pcs", "4=3.00")>
    <InlineData("loadPurchOrderList", "", "S", "List of Purchase Order Vouchers", "20-06-2024|PO/1|Shyam and Sons|Shirt|20.00|Pcs / |||Trouser|10.00|Pcs", "4=30.00")>
    <InlineData("loadPurchOrderListOpen", "", "O", "List of Purchase Order Vouchers Open", "21-06-2024|PO/O|Shyam and Sons|Trouser|3.00|Pcs", "4=3.00")>
    <InlineData("LoadGatePassOutList", "", "S", "List of Gate Pass Out Vouchers", "20-06-2024|GPO/1|Ram Traders|Shirt / |||Trouser", "")>
    <InlineData("LoadGatePassOutListOpen", "", "O", "List of Gate Pass Out Vouchers Open", "21-06-2024|GPO/O|Ram Traders|*", "4=3.00")>
    <InlineData("LoadGatePassInList", "", "S", "List of Gate Pass In Vouchers", "20-06-2024|GPI/1|Shyam and Sons|Shirt / |||Trouser", "")>
    <InlineData("LoadGatePassInListOpen", "", "O", "List of Gate Pass In Vouchers Open", "21-06-2024|GPI/O|Shyam and Sons|*", "4=3.00")>
    <InlineData("loadMatRetList", "", "S", "List of Material Receipt Vouchers", "18-06-2024|MR/1|Shyam and Sons|Shirt|3.00|Pcs / |||Trouser|3.00|Pcs", "4=6.00")>
    <InlineData("loadMatRetListOpen", "", "O", "List of Material Receipt Vouchers Open", "21-06-2024|MR/O|Shyam and Sons|Trouser|3.00|Pcs", "4=3.00")>
    <InlineData("loadJobWrkTranList", "", "S", "List of Job Work Transfer Vouchers", "20-06-2024|JW/1|Main Store|Main Store|Shirt|6.00| / ||||||", "5=6.00")>
    <InlineData("LoadPurchaseList", "", "S", "List of Purchase Vouchers", "15-06-2024|P/1|Shyam and Sons|Shirt|20.00|Pcs / |||Trouser|10.00|Pcs", "4=30.00")>
    <InlineData("loadPurchaseReturn", "", "S", "List of Purchase Return Vouchers", "17-06-2024|PR/1|Shyam and Sons|Trouser|1.00|Pcs", "4=1.00")>
    <InlineData("loadRecList", "", "S;5=All", "List of Receipt Vouchers", "21-06-2024|R/1|Cash|4,000.00|| / ||Ram Traders||4,000.00|", "3=4,000.00;4=4,000.00")>
    <InlineData("loadPayList", "", "S;5=All", "List of Payment Voucher", "21-06-2024|PY/1|Shyam and Sons|5,000.00|| / ||Bank||5,000.00|", "3=5,000.00;4=5,000.00")>
    <InlineData("loadJournalList", "", "S;5=All", "List of Journal Vouchers", "22-06-2024|J/1|Purchase|300.00| | / ||Cash| |200.00| / ||Bank| |100.00|", "3=300.00;4=300.00")>
    <InlineData("loadContralList", "", "S", "List of Contra Vouchers", "22-06-2024|C/1|Bank|1,000.00| | / ||Cash| |1,000.00|", "3=1,000.00;4=1,000.00")>
    <InlineData("loadDebitNoteList", "", "S;5=All", "List of Debit Note", "23-06-2024|DR/1|Shyam and Sons|250.00|", "3=250.00")>
    <InlineData("loadCreditNoteList", "", "S;5=All", "List of Credit Note", "23-06-2024|CR/1|Sales|-150.00|", "3=-150.00")>
    <InlineData("loadStkTransList", "", "S", "List of Stock Transfer Vouchers", "19-06-2024|ST/1|Main Store|Shop|Shirt|4.00| / ||Main Store|Shop|Trouser|2.00|", "5=6.00")>
    <InlineData("loadStkJournalList", "", "S", "List of Stock Journal Vouchers", "19-06-2024|SJ/1|Shirt|Pcs|1.00| / ||Trouser|Pcs||2.00", "4=1.00;5=2.00")>
    <InlineData("loadBlendProdList", "", "O", "List of Blend Production Vouchers", "19-06-2024|SJ/1|Shirt|Pcs|1.00| / ||Trouser|Pcs||2.00", "4=1.00;5=2.00")>
    <InlineData("LoadProductionList", "", "S", "List of Production Vouchers", "20-06-2024|PD/1|Generated|Main Store|Shirt|2.00|Pcs|| / ||||Trouser|||4.00|Pcs", "5=2.00;7=4.00")>
    <InlineData("LoadProductionList1", "", "S", "List of Production Vouchers", "20-06-2024|PD/1|Generated MC|Main Store|Shirt|2.00|Pcs / 20-06-2024|PD/1|Consumed MC|Main Store|Trouser|4.00|Pcs", "5=6.00")>
    <InlineData("LoadPStkVerificationList", "", "S", "List of Physical Stock Taking", "20-06-2024|PS/1|Main Store|Item", "")>
    <InlineData("loadIndentList", "", "S", "List of Indent Vouchers", "20-06-2024|IN/1|Main Store|Main Store|Shirt|6.00| / ||||Trouser|4.00|", "5=10.00")>
    <InlineData("loadIndentList_Old", "", "S", "List of Indent Vouchers", "20-06-2024|IN/1|Main Store|Main Store|Shirt|6.00| / ||||Trouser|4.00|", "5=10.00")>
    <InlineData("loadIndentListOpen", "", "O", "List of Indent Vouchers Open", "21-06-2024|IN/O|Main Store|Main Store|Trouser|3.00|", "5=3.00")>
    <InlineData("LoadJobCardCreationList", "", "S;3=All", "Job Card No List", "20-06-2024|JC/1|*", "*")>
    <InlineData("LoadJobCardCreationListOpen", "", "O", "Job Card No List Open", "21-06-2024|JC/O|*", "")>
    <InlineData("loadIntChallanOutList", "", "S", "List of Internal Challan Out Vouchers", "20-06-2024|ICO/1|Consumption|Main Store|Shop|Shirt|6.00| / |||Main Store|Shop|Trouser|4.00|", "6=10.00")>
    <InlineData("loadIntChallanOutListOpen", "", "O", "List of Internal Challan Out Vouchers Open", "21-06-2024|ICO/O|Consumption|Main Store|Shop|Trouser|3.00|", "6=3.00")>
    <InlineData("loadIntChallanInList", "", "S", "List of Internal Challan In Vouchers", "20-06-2024|ICI/1|Stock Transfer|Main Store|Shop|Shirt|6.00| / |||Main Store|Shop|Trouser|4.00|", "6=10.00")>
    <InlineData("loadSaleQuotationList", "", "S", "List of Sale Quotation Vouchers", "20-06-2024|SQ/1|Ram Traders|Shirt|6.00|Pcs / |||Trouser|4.00|Pcs", "4=10.00")>
    <InlineData("loadSaleQuotationListOpen", "", "O", "List of Sale Quotation Vouchers Open", "21-06-2024|SQ/O|Ram Traders|Trouser|3.00|Pcs", "4=3.00")>
    <InlineData("LoadListOfVch", "", "S;5=Sales", "Sales List", "16-06-2024|S/1|Ram Traders|Shirt|5.00|Pcs / |||Trouser|2.00|Pcs", "4=7.00")>
    <InlineData("LoadListOfVch", "", "S;5=Sale Order", "Sale Order List", "20-06-2024|SO/1|Ram Traders|Shirt|20.00|Pcs / |||Trouser|10.00|Pcs / 21-06-2024|SO/O|Ram Traders|Trouser|3.00|Pcs", "4=33.00")>
    <InlineData("PaymentAdvice", "paymentreport", "S;5=All", "List of Payment Voucher", "21-06-2024|PY/1|Shyam and Sons|5,000.00|| / ||Bank||5,000.00|", "3=5,000.00;4=5,000.00")>
    <InlineData("loadQCMatRetList", "", "S;Q", "List of Material Receipt for QC", "10-07-2024|QC Main|MR/QC|Shyam and Sons|Pending", "")>
    <InlineData("LoadQCPurchaseList", "", "S;Q", "List of Purchase for QC", "10-07-2024|QC Main|P/QC|Shyam and Sons|Done", "")>
    <InlineData("LoadQCPurchaseList", "", "S;Q;6=Y", "List of Purchase for QC", "10-07-2024|QC Main|P/QC|Shyam and Sons|Trouser|3.00|Pcs|Done", "5=3.00")>
    <InlineData("LoadQCICRList", "", "S;Q;6=Y", "List of Internal Challan Receipt for QC", "10-07-2024|QC Main|ICI/QC|Main Store|Trouser|3.00|Pcs|Pending", "5=3.00")>
    <InlineData("loadQCStkTransList", "", "S;Q", "List of Stock Transfer for QC", "10-07-2024|QC Main|ST/QC|Main Store|Pending", "")>
    <InlineData("loadQCStkJournalList", "", "S;Q;6=Y", "List of Stock Journal for QC", "10-07-2024|QC Main|SJ/QC||Trouser|3.00|Pcs|Pending", "5=3.00")>
    <InlineData("LoadQCProductionList", "", "S;Q", "List of Production for QC", "10-07-2024|QC Main|PD/QC|Generated MC|Trouser|Main Store|Pending / |||Consumed MC|Shirt|Main Store|Pending", "")>
    Public Sub ListShowsTheLinesOfItsVouchers(ByVal Proc As String, ByVal ReportID As String, ByVal Spec As String, ByVal Heading As String, ByVal Rows As String, ByVal Totals As String)
        Dim QC As Boolean = Spec.Contains("Q")
        Dim List As Windows.Forms.ListView = Run(Proc, ReportID, Spec.Replace(";Q", ""), If(QC, #7/1/2024#, #6/1/2024#), If(QC, #7/31/2024#, #6/30/2024#))
        Assert.Equal(Heading, Labels("LableHading").Text)
        Dim Expected() As String = Rows.Split(New String() {" / "}, StringSplitOptions.None)
        Assert.Equal(Expected.Length, List.Items.Count)
        For i As Integer = 0 To Expected.Length - 1
            If Expected(i).EndsWith("*") Then
                Assert.StartsWith(Expected(i).TrimEnd("*"c), Row(List, i))
            Else
                Assert.Equal(Expected(i), Row(List, i))
            End If
        Next
        Dim Shown As String = String.Join(";", Footer.Select(Function(T, i) If(T = "", "", i & "=" & T)).Where(Function(T) T <> ""))
        If Totals <> "*" Then Assert.Equal(Totals, Shown)
    End Sub

    ''' <summary>
    ''' Over May 2024, when no voucher was made, each kind of list shows its columns and no row,
    ''' heads itself with the range asked for and leaves its totals blank.
    ''' </summary>
    <Theory>
    <InlineData("LoadWeighBridgeList", "", "S;5=Y;6=Y")>
    <InlineData("loadInvReportList", "SalesList", "S;16=All;18=ITEM AMOUNT")>
    <InlineData("LoadInvReport_Rec_CrnoteList", "RecList", "S;5=All")>
    <InlineData("LoadSalesList", "", "S")>
    <InlineData("loadSaleOrderListOpen", "", "O")>
    <InlineData("loadRecList", "", "S;5=All")>
    <InlineData("loadStkTransList", "", "S")>
    <InlineData("LoadProductionList", "", "S")>
    <InlineData("loadMatRetListOpen", "", "O")>
    <InlineData("LoadQCPurchaseList", "", "S")>
    Public Sub ListOfAMonthWithoutVouchersIsEmpty(ByVal Proc As String, ByVal ReportID As String, ByVal Spec As String)
        Dim List As Windows.Forms.ListView = Run(Proc, ReportID, Spec, #5/1/2024#, #5/31/2024#)
        Assert.True(List.Columns.Count > 0)
        Assert.Empty(List.Items)
        Assert.Equal("From : 01-05-2024 To : 31-05-2024", Labels("Lbl_Header5").Text)
        Assert.All(Footer, Sub(T) Assert.True(T = "" OrElse T Is Nothing))
    End Sub

    ''' <summary>The register of a voucher kind keeps to the items picked for it.</summary>
    <Fact>
    Public Sub RegisterKeepsToThePickedItems()
        Dim List As Windows.Forms.ListView = Run("loadInvReportList", "SalesList", "S;16=All;18=ITEM AMOUNT", #6/1/2024#, #6/30/2024#, False, Nothing, CStr(Co.Code("Trouser")))
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("16-06-2024|S/1|Ram Traders|Trouser|2.00|Pcs", Row(List, 0))
        Assert.Equal("2.00", Footer(4))
    End Sub

    ''' <summary>
    ''' A list run again with the refresh box ticked while a load is on only stops that load: the
    ''' rows already shown stay. The unassembled list's window only clears its list.
    ''' </summary>
    <Fact>
    Public Sub RefreshWhileLoadingStopsTheLoad()
        Dim List As Windows.Forms.ListView = Run("LoadSalesList", "", "S", #6/1/2024#, #6/30/2024#)
        Assert.Equal(2, List.Items.Count)
        Run("LoadSalesList", "", "S", #5/1/2024#, #5/31/2024#, True, List)
        Assert.True(AppGlobals.reportAbort)
        Assert.Equal(2, List.Items.Count)

        Run("LoadUnassembleList", "", "S", #6/1/2024#, #6/30/2024#, False, List)
        Assert.Empty(List.Items)
        Assert.Empty(List.Columns)
    End Sub
End Class

''' <summary>The transaction lists' filters written as text, for ReportRunner.</summary>
Friend Module TransactionListFilters
    ''' <summary>
    ''' The filters of Spec ("index=value;..."; "S" stands for all series, the dates From and To and
    ''' the name columns 3 and 4, "O" for the open lists' dates and name columns 2 and 3) as
    ''' ReportRunner's index, value pairs, in Spec's order.
    ''' </summary>
    Friend Function SpecFilters(ByVal Spec As String, Optional ByVal From As Date = Nothing, Optional ByVal [To] As Date = Nothing) As List(Of Object)
        Dim Filters As New List(Of Object)
        For Each Part As String In Spec.Split(";"c)
            If Part = "S" Then
                Filters.AddRange(New Object() {0, "--All Series--", 1, From, 2, [To], 3, "Name", 4, "Name"})
            ElseIf Part = "O" Then
                Filters.AddRange(New Object() {0, From, 1, [To], 2, "Name", 3, "Name"})
            ElseIf Part <> "" Then
                Filters.Add(CInt(Part.Split("="c)(0))) : Filters.Add(Part.Split("="c)(1))
            End If
        Next
        Return Filters
    End Function
End Module

''' <summary>
''' The transaction lists on lines the fixture's vouchers don't have: each case saves its own vouchers
''' (from August 2024, a month for each test) through InventryVoucherUDT in TransactionListsCompany's company.
''' </summary>
Public Class ReturnsQuotationsOrdersAndGatePassesListTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs list Proc with the filters of Spec over From to To (SpecFilters), no masters picked; returns the filled list.</summary>
    Private Function Run(ByVal Proc As String, ByVal Spec As String, ByVal From As Date, ByVal [To] As Date) As Windows.Forms.ListView
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
        Return New ReportRunner().Run("ReportTransactionList", Proc, SpecFilters(Spec, From, [To]).Concat({"ReportID", ""}).ToArray())
    End Function

    ''' <summary>Saves an inventory voucher of Main Store, Trouser 3 at 850, in series Series, after Change (when given) has altered it; returns its code.</summary>
    Private Function Save(ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Party As Long, ByVal Series As Long, Optional ByVal Change As Action(Of InventryVoucherUDT.TranSaleVchHeaderDetails) = Nothing) As Long
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, VchType, VchNo, Dated, Party, 0, {New Object() {Co.Code("Trouser"), 3.0, 850.0}}, Nothing)
        H.SeriesCode = Series
        If Change IsNot Nothing Then Change(H)
        Co.Code(VchNo) = New InventryVoucherUDT().SaveInvVoucher(H, VchType, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Return Co.Code(VchNo)
    End Function

    ''' <summary>
    ''' A voucher line kept without a material centre (Trouser 3 at 850, no centre on the line or
    ''' the voucher) is listed with the material centre column on: the centre's cell stays empty.
    ''' </summary>
    <Theory>
    <InlineData("LoadSalesReturn", SALE_RETURN, "SR/8", 0, "S;5=Y", "Ram Traders")>
    <InlineData("loadPurchQuotationList", PURCHASE_QUOTATION, "PQ/8", 0, "S;5=Y", "Shyam and Sons")>
    <InlineData("loadPurchQuotationListOpen", PURCHASE_QUOTATION, "PQ/8O", 1485, "O;4=Y", "Shyam and Sons")>
    <InlineData("loadPurchOrderList", PURCHASE_ORDER, "PO/8", 0, "S;5=Y", "Shyam and Sons")>
    <InlineData("loadPurchOrderListOpen", PURCHASE_ORDER, "PO/8O", 1290, "O;4=Y", "Shyam and Sons")>
    Public Sub ListShowsALineWithoutMaterialCentre(ByVal Proc As String, ByVal VchType As Integer, ByVal VchNo As String, ByVal Series As Long, ByVal Spec As String, ByVal Party As String)
        Save(VchType, VchNo, #8/5/2024#, Co.Code(Party), Series, Sub(H)
                                                                  H.MatCent = 0 : H.GridInfo(0).MatCentCode = 0 : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = 0
                                                              End Sub)
        Dim List As Windows.Forms.ListView = Run(Proc, Spec, #8/1/2024#, #8/31/2024#)
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("05-08-2024|" & VchNo & "|" & Party & "||Trouser|3.00|Pcs", Row(List, 0))
    End Sub

    ''' <summary>
    ''' An open gate pass whose line has no unit (Trouser 3 at 850, unit left empty) is listed
    ''' with the material centre and amount columns on: the unit's cell stays empty.
    ''' </summary>
    <Theory>
    <InlineData("LoadGatePassOutListOpen", GATE_PASS_OUT, "GPO/10O", 1487, "Ram Traders", "|850.00|2,550.00")>
    <InlineData("LoadGatePassInListOpen", GATE_PASS_IN, "GPI/10O", 1486, "Shyam and Sons", "|2,550.00")>
    Public Sub OpenGatePassShowsALineWithoutUnit(ByVal Proc As String, ByVal VchType As Integer, ByVal VchNo As String, ByVal Series As Long, ByVal Party As String, ByVal Amounts As String)
        Save(VchType, VchNo, #10/5/2024#, Co.Code(Party), Series, Sub(H) H.GridInfo(0).MainUnit = 0)
        Dim List As Windows.Forms.ListView = Run(Proc, "O;3=Y;4=Y", #10/1/2024#, #10/31/2024#)
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("05-10-2024|" & VchNo & "|" & Party & "|Main Store||3.00|" & Amounts, Row(List, 0))
    End Sub

    ''' <summary>
    ''' Two vouchers (Trouser 3 at 850 each) listed with tax number, material centre, price and
    ''' optional fields on, for all series (columns Op1 to Op20 after the amount): the first has
    ''' optional fields Urgent and By hand (VchOtherInfo, which no code of this project writes),
    ''' the second none, so its optional cells stay empty.
    ''' </summary>
    <Theory>
    <InlineData("LoadSalesReturn", SALE_RETURN, "SR", "S;5=Y;6=Y;7=Y;13=Y", "Ram Traders")>
    <InlineData("loadPurchQuotationList", PURCHASE_QUOTATION, "PQ", "S;5=Y;6=Y;7=Y;10=Y", "Shyam and Sons")>
    <InlineData("loadPurchOrderList", PURCHASE_ORDER, "PO", "S;5=Y;6=Y;7=Y;10=Y", "Shyam and Sons")>
    <InlineData("LoadGatePassOutList", GATE_PASS_OUT, "GPO", "S;4=Y;5=Y;6=Y;7=Y;9=Main", "Ram Traders")>
    <InlineData("LoadGatePassInList", GATE_PASS_IN, "GPI", "S;4=Y;5=Y;6=Y;7=Y;9=Main", "Shyam and Sons")>
    Public Sub OptionalFieldsStayWithTheirVoucher(ByVal Proc As String, ByVal VchType As Integer, ByVal VchNo As String, ByVal Spec As String, ByVal Party As String)
        Const Line As String = "Main Store|Trouser|3.00|Pcs|850.00|2,550.00"
        Dim First As Long = Save(VchType, VchNo & "/9A", #9/5/2024#, Co.Code(Party), 0)
        Save(VchType, VchNo & "/9B", #9/6/2024#, Co.Code(Party), 0)
        DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, Op1, Op2) VALUES (" & First & ", 'Urgent', 'By hand')")
        Dim List As Windows.Forms.ListView = Run(Proc, Spec, #9/1/2024#, #9/30/2024#)
        Assert.Equal(2, List.Items.Count)
        Assert.Equal("05-09-2024|" & VchNo & "/9A|" & Party & "|07AAACR1234A1Z5|" & Line & "|Urgent|By hand" & New String("|"c, 18), Row(List, 0))
        Assert.Equal("06-09-2024|" & VchNo & "/9B|" & Party & "|07AAACR1234A1Z5|" & Line & New String("|"c, 20), Row(List, 1))
    End Sub
End Class

''' <summary>
''' The material receipt lists (loadMatRetList, loadMatRetListOpen) on TransactionListsCompany's vouchers,
''' with the columns a line or voucher may leave empty.
''' </summary>
Public Class MaterialReceiptsListTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs list Proc with the filters of Spec over From to To (SpecFilters); returns the filled list.</summary>
    Private Function Run(ByVal Proc As String, ByVal Spec As String, ByVal From As Date, ByVal [To] As Date) As Windows.Forms.ListView
        Return New ReportRunner().Run("ReportTransactionList", Proc, SpecFilters(Spec, From, [To]).ToArray())
    End Function

    ''' <summary>
    ''' Saves a material receipt of Shyam and Sons in Series on Dated: Shirt 2 at 450, its line in
    ''' no material centre, with the line's parameter details Params.
    ''' </summary>
    Private Sub SaveReceipt(ByVal VchNo As String, ByVal Dated As Date, ByVal Series As Long, Optional ByVal Params As NewMasterService.udtItmParameterDetails() = Nothing)
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, MATERIAL_RECEIPT, VchNo, Dated, Co.Code("Shyam and Sons"), 0, {New Object() {Co.Code("Shirt"), 2.0, 450.0}}, Nothing)
        H.SeriesCode = Series : H.MatCent = 0 : H.GridInfo(0).MatCentCode = 0 : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = 0
        H.GridInfo(0).udtVchItemMCBinRef(0).udtItmParameterRef = Params
        Co.Code(VchNo) = New InventryVoucherUDT().SaveInvVoucher(H, MATERIAL_RECEIPT, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
    End Sub

    ''' <summary>
    ''' With the material centre column on, a receipt whose line is in no material centre (a
    ''' company that keeps none) lists with that cell blank; the open list (series 1374) too.
    ''' </summary>
    <Theory>
    <InlineData("loadMatRetList", "S;5=Y", 0L, "MR/NM")>
    <InlineData("loadMatRetListOpen", "O;4=Y", 1374L, "MR/NMO")>
    Public Sub AReceiptWithoutMaterialCentreListsWithThatCellBlank(ByVal Proc As String, ByVal Spec As String, ByVal Series As Long, ByVal VchNo As String)
        SaveReceipt(VchNo, #8/12/2024#, Series)
        Dim L As Windows.Forms.ListView = Run(Proc, Spec, #8/1/2024#, #8/31/2024#)
        Assert.Equal("Date|Vch No|Party Name|Material Centre|Item Name|Qty|Unit", Columns(L))
        Assert.Equal({"12-08-2024|" & VchNo & "|Shyam and Sons||Shirt|2.00|Pcs"}, Rows(L))
    End Sub

    ''' <summary>
    ''' With the work order columns on, a line's batch rows (BatchDetails, which no voucher save of
    ''' this project writes) put their caption and batch under Item Name, and leave the item
    ''' line's quantity, unit and party order cells blank.
    ''' </summary>
    <Theory>
    <InlineData("loadMatRetList", "S;12=Y;9=Y;14=Y", "MR/1", "Shirt", "18-06-2024|MR/1|||Shyam and Sons|Shirt|3.00|Pcs||18-06-2024| / |||||***** Batch no. wise details *****||||| / |||||B-7       3.00||||| / |||||Trouser|3.00|Pcs||18-06-2024|")>
    <InlineData("loadMatRetListOpen", "O;11=Y;8=Y", "MR/O", "Trouser", "21-06-2024|MR/O|||Shyam and Sons|Trouser|3.00|Pcs / |||||***** Batch no. wise details *****|| / |||||B-7       3.00||")>
    Public Sub BatchRowsSitUnderItemNameBesideTheWorkOrderColumns(ByVal Proc As String, ByVal Spec As String, ByVal VchNo As String, ByVal Item As String, ByVal Expected As String)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, V3) VALUES (?, 4, ?, #18-Jun-2024#, 'B-7', ?, ?, 1, 1, 3, 450, 1350)",
                                           New Object() {Co.Code(VchNo), VchNo, Co.Code("Main Store"), Co.Code(Item)})
        Dim L As Windows.Forms.ListView = Run(Proc, Spec, #6/1/2024#, #6/30/2024#)
        Assert.Equal(Expected, String.Join(" / ", Rows(L)))
    End Sub

    ''' <summary>
    ''' With parameter details on, a line of an item of Garments (whose parameters are set by
    ''' group) shows its parameters under Garments' own configuration (ParameterConfig, which no
    ''' screen of this project writes): P1 Fit.
    ''' </summary>
    <Theory>
    <InlineData("loadMatRetList", "S;10=Y", 0L, "MR/P")>
    <InlineData("loadMatRetListOpen", "O;9=Y", 1374L, "MR/PO")>
    Public Sub ParameterRowsFollowTheItemGroupsConfiguration(ByVal Proc As String, ByVal Spec As String, ByVal Series As Long, ByVal VchNo As String)
        SaveReceipt(VchNo, #9/5/2024#, Series, {New NewMasterService.udtItmParameterDetails With {.Para1 = "Slim", .MainQty = 2}})
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1) VALUES (" & Co.Code("Garments") & ", 1, 'Fit')")
        Try
            Dim L As Windows.Forms.ListView = Run(Proc, Spec, #9/1/2024#, #9/30/2024#)
            Assert.Equal({"05-09-2024|" & VchNo & "|Shyam and Sons|Shirt|2.00|Pcs", "|||***** Parameters wise details *****||", "|||P1(Fit) : Slim , Qty : 2.00(Pcs)||"}, Rows(L))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM ParameterConfig WHERE P1 = 'Fit'")
        End Try
    End Sub
End Class

''' <summary>
''' The transaction lists with more of their filters on, on TransactionListsCompany's vouchers: the marker
''' column of unapproved vouchers, the narrations and optional fields of credit notes.
''' </summary>
Public Class CreditNotesAndStockTransfersListTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner

    ''' <summary>
    ''' Adds to the company, once: a second credit note, CR/2 of 24-Jun-2024 (Sales debited 100,
    ''' Ram Traders credited), and CR/1's optional fields 1 to 3 (VchOtherInfo, written by the
    ''' voucher screen outside this project).
    ''' </summary>
    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        If Not Co.Code.ContainsKey("CR/2") Then
            Co.Code("CR/2") = VoucherFixture.SaveAcc(Co, CR_NOTE, "CR/2", #6/24/2024#, {New Object() {Co.Code("Sales"), -100.0}, New Object() {Co.Code("Ram Traders"), 100.0}}, Nothing)
            DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, Op1, Op2, Op3) VALUES (" & Co.Code("CR/1") & ", 'By road', 'Delhi', 'Urgent')")
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs list Proc for all series over From to To with the filters of Spec (SpecFilters), no masters picked; returns the filled list.</summary>
    Private Function Run(ByVal Proc As String, ByVal Spec As String, ByVal From As Date, ByVal [To] As Date) As Windows.Forms.ListView
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
        Return Runner.Run("ReportTransactionList", Proc, SpecFilters("S;" & Spec, From, [To]).ToArray())
    End Function

    Private Function Totals() As String
        Return String.Join(";", Runner.Footer.Select(Function(T, i) If(T = "", "", i & "=" & T)).Where(Function(T) T <> ""))
    End Function

    ''' <summary>
    ''' With the marker column of unapproved vouchers shown, each line of a stock transfer stays
    ''' under its heading, and the quantities add up under Quantity.
    ''' </summary>
    <Fact>
    Public Sub StockTransferLinesKeepTheMarkerColumn()
        Dim List As Windows.Forms.ListView = Run("loadStkTransList", "13=Y", #6/1/2024#, #6/30/2024#)
        Assert.Equal(2, List.Items.Count)
        Assert.Equal("|19-06-2024|ST/1|Main Store|Shop|Shirt|4.00|", Row(List, 0))
        Assert.Equal("|||Main Store|Shop|Trouser|2.00|", Row(List, 1))
        Assert.Equal("6=6.00", Totals())
    End Sub

    ''' <summary>With narrations shown, each credit note's narration follows it once.</summary>
    <Fact>
    Public Sub CreditNoteNarrationsShowOnce()
        Dim List As Windows.Forms.ListView = Run("loadCreditNoteList", "5=All;7=Y", #6/1/2024#, #6/30/2024#)
        Assert.Equal({"23-06-2024|CR/1|Sales|-150.00|", "||Voucher CR/1||", "24-06-2024|CR/2|Sales|-100.00|", "||Voucher CR/2||"},
                     Enumerable.Range(0, List.Items.Count).Select(Function(i) Row(List, i)).ToArray())
        Assert.Equal("3=-250.00", Totals())
    End Sub

    ''' <summary>
    ''' With the optional fields of all series shown, CR/1 shows its own and CR/2, which has
    ''' none, shows them blank.
    ''' </summary>
    <Fact>
    Public Sub CreditNoteOptionalFieldsStayWithTheirVoucher()
        Dim List As Windows.Forms.ListView = Run("loadCreditNoteList", "5=All;8=Y", #6/1/2024#, #6/30/2024#)
        Assert.Equal(2, List.Items.Count)
        Assert.Equal("23-06-2024|CR/1|Sales|-150.00||By road|Delhi|Urgent" & New String("|"c, 17), Row(List, 0))
        Assert.Equal("24-06-2024|CR/2|Sales|-100.00|" & New String("|"c, 20), Row(List, 1))
    End Sub
End Class

''' <summary>
''' More of the transaction lists on TransactionListsCompany, each test on vouchers of its own month saved through
''' the program, with the optional fields a voucher keeps in VchOtherInfo (written by the optional
''' window, outside this project).
''' </summary>
Public Class SalesAndInternalChallansListTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        ' No masters picked, as a report window starts.
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Saves inventory voucher VchNo of Main Store, in series Series, through the program; Items are {item, qty, price}. Returns its code.</summary>
    Private Function Save(ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Party As Long, ByVal Items As Object(), Optional ByVal IssueMode As Long = 0, Optional ByVal Series As Long = 0) As Long
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, VchType, VchNo, Dated, Party, If(VchType = SALE, Co.Code("GST Sale"), 0L), Items, Nothing)
        H.MatIssRecType = IssueMode : H.SeriesCode = Series
        Return New InventryVoucherUDT().SaveInvVoucher(H, VchType, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
    End Function

    ''' <summary>Gives voucher VchCode the optional fields Prefix1 to Prefix20.</summary>
    Private Sub SaveOptionals(ByVal VchCode As Long, ByVal Prefix As String)
        DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, " & String.Join(", ", Enumerable.Range(1, 20).Select(Function(i) "Op" & i)) & ") VALUES (" & VchCode & ", " &
                                            String.Join(", ", Enumerable.Range(1, 20).Select(Function(i) "'" & Prefix & i & "'")) & ")")
    End Sub

    ''' <summary>The sales list over From to To, all series, names as the name columns, all units, item amounts, the other filters as given.</summary>
    Private Function SalesList(ByVal From As Date, ByVal [To] As Date, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Return Runner.Run("ReportTransactionList", "loadInvReportList", New Object() {0, "--All Series--", 1, From, 2, [To], 3, "Name", 4, "Name", 16, "All", 18, "ITEM AMOUNT", "ReportID", "SalesList"}.Concat(Filters).ToArray())
    End Function

    ''' <summary>
    ''' With vouchers without lines asked for, the sales list shows, in red, the sale of 5-Aug-2024
    ''' saved without lines in August, and not in June; also with the alternate and sub units on.
    ''' </summary>
    <Fact>
    Public Sub SalesListShowsASaleWithoutLinesInRedInItsMonthOnly()
        Save(SALE, "S/E", #8/5/2024#, Co.Code("Ram Traders"), New Object() {})
        Assert.Equal({"16-06-2024|S/1|Ram Traders|Shirt|5.00|Pcs", "|||Trouser|2.00|Pcs"}, Rows(SalesList(#6/1/2024#, #6/30/2024#, 17, "Y")))
        Dim L As Windows.Forms.ListView = SalesList(#8/1/2024#, #8/31/2024#, 17, "Y")
        Assert.Equal({"05-08-2024|S/E|Ram Traders|DateMissingNT|0.00|"}, Rows(L))
        Assert.Equal(Drawing.Color.Red, L.Items(0).ForeColor)
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.AltUnit = True : AppGlobals.InventorySettings.SubUnit = True
            Assert.Equal({"05-08-2024|S/E|Ram Traders|DateMissingNT|0.00||0.00||0.00|"}, Rows(SalesList(#8/1/2024#, #8/31/2024#, 17, "Y")))
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
    End Sub

    ''' <summary>
    ''' With every column of the sales list on (unapproved mark, tax number, material centre, prices,
    ''' main, alternate and sub units, optional fields), September's sales S/A (Shirt 1 at 500, with
    ''' optional fields V1 to V20) and S/B (Trouser 2 at 900, with none) fill all 37 columns, S/B's
    ''' optional cells blank.
    ''' </summary>
    <Fact>
    Public Sub SalesListWithEveryColumnOnShowsEachSalesOwnOptionalFields()
        SaveOptionals(Save(SALE, "S/A", #9/5/2024#, Co.Code("Ram Traders"), {New Object() {Co.Code("Shirt"), 1.0, 500.0}}), "V")
        Save(SALE, "S/B", #9/6/2024#, Co.Code("Ram Traders"), {New Object() {Co.Code("Trouser"), 2.0, 900.0}})
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim L As Windows.Forms.ListView
        Try
            AppGlobals.InventorySettings.AltUnit = True : AppGlobals.InventorySettings.SubUnit = True
            L = SalesList(#9/1/2024#, #9/30/2024#, 5, "Y", 6, "Y", 7, "Y", 13, "Y", 15, "Y")
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
        Assert.Equal(37, L.Columns.Count)
        Assert.Equal({"|05-09-2024|S/A|Ram Traders||Main Store|Shirt|1.00|Pcs|500.00|0.00||0.00|0.00||0.00|500.00|" & String.Join("|", Enumerable.Range(1, 20).Select(Function(i) "V" & i)),
                      "|06-09-2024|S/B|Ram Traders||Main Store|Trouser|2.00|Pcs|900.00|0.00||0.00|0.00||0.00|1,800.00" & New String("|"c, 20)}, Rows(L))
        Assert.Equal("3.00", Runner.Footer(7))
        Assert.Equal("2,300.00", Runner.Footer(16))
    End Sub

    ''' <summary>
    ''' With optional fields on, August's internal challans issued ICO/A (Shirt 1, with optional
    ''' fields A1 to A20) and ICO/B (Trouser 2, with none) each show their own: ICO/B's are blank.
    ''' </summary>
    <Fact>
    Public Sub InternalChallanListShowsEachVouchersOwnOptionalFields()
        SaveOptionals(Save(INTERNAL_CHALLAN_OUT, "ICO/A", #8/5/2024#, Co.Code("Shop"), {New Object() {Co.Code("Shirt"), 1.0, 500.0}}, 19), "A")
        Save(INTERNAL_CHALLAN_OUT, "ICO/B", #8/6/2024#, Co.Code("Shop"), {New Object() {Co.Code("Trouser"), 2.0, 900.0}}, 19)
        Dim L As Windows.Forms.ListView = Runner.Run("ReportTransactionList", "loadIntChallanList", 0, "--All Series--", 1, #8/1/2024#, 2, #8/31/2024#, 3, "Name", 10, "Y", "ReportID", "IntChallanOutList")
        Assert.Equal(28, L.Columns.Count)
        Assert.Equal({"05-08-2024|ICO/A|Consumption|Main Store|Shop|Shirt|1.00||" & String.Join("|", Enumerable.Range(1, 20).Select(Function(i) "A" & i)),
                      "06-08-2024|ICO/B|Consumption|Main Store|Shop|Trouser|2.00|" & New String("|"c, 20)}, Rows(L))
    End Sub

    ''' <summary>
    ''' The sales list of series Retail, a sales series whose settings (made by the series screen,
    ''' outside this project) keep two optional fields, Vehicle No and Driver, heads its optional
    ''' columns with them and shows October's sale S/R of that series with its fields R1 and R2.
    ''' </summary>
    <Fact>
    Public Sub SalesListOfASeriesHeadsItsOptionalColumnsWithTheSeriesCaptions()
        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "Retail" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
        Dim Code As Long = Co.Config.AfterSaveMasterCode
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V1 = " & SALE & ", V14 = 2 WHERE Code = " & Code)
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type) VALUES (" & Code & ", 1, 'Vehicle No', 1)")
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type) VALUES (" & Code & ", 2, 'Driver', 1)")
        SaveOptionals(Save(SALE, "S/R", #10/5/2024#, Co.Code("Ram Traders"), {New Object() {Co.Code("Shirt"), 1.0, 500.0}}, 0, Code), "R")
        Dim L As Windows.Forms.ListView = SalesList(#10/1/2024#, #10/31/2024#, 0, "Retail", 13, "Y")
        Assert.Equal("Date|Vch No|Party Name|Item Name|Qty (Main)|Unit (Main)|Vehicle No|Driver", String.Join("|", L.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text)))
        Assert.Equal({"05-10-2024|S/R|Ram Traders|Shirt|1.00|Pcs|R1|R2"}, Rows(L))
    End Sub
End Class

''' <summary>
''' The lists of ReportTransactionList that look further than TransactionListTests does: one series chosen,
''' the detail lines of an item, the optional fields. Each test adds its own vouchers to
''' TransactionListsCompany, in August or September 2024, when the fixture has none.
''' </summary>
Public Class PackingListsIndentsReceiptsAndStockCountsTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Runs list Proc over the month of 2024 Month (August unless given), series Series, names by
    ''' Name, ReportID ReportID, then the filters of Spec (SpecFilters), no masters picked.
    ''' </summary>
    Private Function Run(ByVal Proc As String, ByVal Series As String, ByVal Spec As String, Optional ByVal Month As Integer = 8, Optional ByVal ReportID As String = "") As Windows.Forms.ListView
        Dim From As New Date(2024, Month, 1)
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
        Return New ReportRunner().Run("ReportTransactionList", Proc, New Object() {0, Series, 1, From, 2, From.AddMonths(1).AddDays(-1), 3, "Name", 4, "Name", "ReportID", ReportID}.Concat(SpecFilters(Spec)).ToArray())
    End Function

    ''' <summary>
    ''' Packing list PL/2 (5-Aug, Shirt 2 for Ram Traders, packing sale S/1) in series Packing Main
    ''' (the series screen, outside this project, keeps its voucher type, 35, in V1): the list of that
    ''' one series shows it.
    ''' </summary>
    <Fact>
    Public Sub PackingListOfOneSeriesShowsItsVouchers()
        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "Packing Main" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V1 = " & PACKING_LIST & " WHERE Code = " & Co.Config.AfterSaveMasterCode)
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PACKING_LIST, "PL/2", #8/5/2024#, Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), 2.0, 500.0}}, Nothing)
        H.SeriesCode = Co.Config.AfterSaveMasterCode
        Dim PL As Long = New InventryVoucherUDT().SaveInvVoucher(H, PACKING_LIST, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        ' What the packing screen, outside this project, adds: sale S/1 packed (Tran1 ExternalVchCode,
        ' PackStatus 1), its 2 Shirt packed as 2 Pcs (V33, V34) in carton BOX-1 marked GS-01.
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET ExternalVchCode = " & Co.Code("S/1") & ", PackStatus = 1 WHERE VchCode = " & PL)
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V33 = 2, V34 = " & Co.Code("Pcs") & ", T24 = 'BOX-1', T25 = 'GS-01' WHERE VchCode = " & PL)
        Dim List As Windows.Forms.ListView = Run("LoadPackingListList", "Packing Main", "")
        Assert.Equal(1, List.Items.Count)
        ' Its sale's type has no short name here: no series of sales keeps one (V1 9, its Alias).
        Assert.Equal("05-08-2024|PL/2|Ram Traders|Shirt|2.00|Pcs|2.00|Pcs|BOX-1|GS-01|Packed|S/1|", Row(List, 0))
    End Sub

    ''' <summary>
    ''' Indent IN/2 (5-Aug, in-house): Shirt 6, all of colour Red, for Main Store out of Trouser 3,
    ''' and the same open (pending) as IN/O2, out of Shirt 6 (as the fixture's open indent), in the
    ''' program's fixed series of open indents. Garments, Shirt's group, keeps its own parameters
    ''' (Colour; ParameterConfig, which only the setup screen writes). With the parameter details
    ''' asked for (Spec), the indent lists show Shirt's colour line under it.
    ''' </summary>
    <Theory>
    <InlineData("loadIndentList", "7=Y", "IN/2")>
    <InlineData("loadIndentList_Old", "7=Y", "IN/2")>
    <InlineData("loadIndentListOpen", "0=01-08-2024;1=31-08-2024;2=Name;3=N;4=N;6=Y", "IN/O2")>
    Public Sub IndentListShowsTheParametersOfItsLines(ByVal Proc As String, ByVal Spec As String, ByVal VchNo As String)
        If Not Co.Code.ContainsKey("IN/2") Then
            AccountingVoucherUDT.RunParamQuery("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1) VALUES (?, 1, 'Colour')", New Object() {Co.Code("Garments")})
            For Each No As String In {"IN/2", "IN/O2"}
                Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, INDENT, No, #8/5/2024#, 0, 0, {New Object() {Co.Code("Shirt"), 6.0, 500.0}}, Nothing, 0,
                                                                                                    {If(No = "IN/O2", New Object() {Co.Code("Shirt"), 6.0, 500.0}, New Object() {Co.Code("Trouser"), 3.0, 850.0})})
                H.Rectype = 37 : H.SeriesCode = If(No = "IN/O2", 1488, 0)
                H.GridInfo(0).udtVchItemMCBinRef(0).udtItmParameterRef = {New NewMasterService.udtItmParameterDetails With {.Para1 = "Red", .MainQty = 6}}
                Co.Code(No) = New InventryVoucherUDT().SaveInvVoucher(H, INDENT, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
            Next
        End If
        Dim List As Windows.Forms.ListView = Run(Proc, "--All Series--", Spec)
        Assert.Equal("05-08-2024|" & VchNo & "|Main Store|Main Store|Shirt|6.00| / ||||***** Parameters wise details *****|| / ||||P1(Colour) : Red , Qty : 6.00(Pcs)||",
                     String.Join(" / ", Enumerable.Range(0, List.Items.Count).Select(Function(i) Row(List, i))))
    End Sub

    ''' <summary>
    ''' In September two vouchers of a kind, the first with optional fields (the last, Op20, "Truck
    ''' 7"; VchOtherInfo, which the voucher screen outside this project writes), the next without:
    ''' receipts R/8 and R/9 (Cash 100 from Ram Traders), stock counts PS/2 and PS/3 (Shirt 1),
    ''' indents IN/3 and IN/4 (Shirt 1 out of Trouser 1). With the optional fields shown, each row's
    ''' last column (Op20) holds its own voucher's, blank for the second voucher and the narration
    ''' rows (with and without narrations for the receipts, with and without item lines for the
    ''' stock counts); Rows gives the rows as Shown does.
    ''' </summary>
    <Theory>
    <InlineData("LoadInvReport_Rec_CrnoteList", "RecList", "5=All;8=Y", "02-09-2024|R/8|Cash|100.00|||..|Truck 7 / ||Ram Traders||100.00||..|Truck 7 / 03-09-2024|R/9|Cash|100.00|||..| / ||Ram Traders||100.00||..|")>
    <InlineData("LoadInvReport_Rec_CrnoteList", "RecList", "5=All;7=Y;8=Y", "02-09-2024|R/8|Cash|100.00|||..|Truck 7 / ||Ram Traders||100.00||..|Truck 7 / ||Voucher R/8||||..| / 03-09-2024|R/9|Cash|100.00|||..| / ||Ram Traders||100.00||..| / ||Voucher R/9||||..|")>
    <InlineData("LoadPStkVerificationList", "", "3=Y;10=Y", "02-09-2024|PS/2|Main Store|Item|Shirt|1.00|Pcs|..|Truck 7 / 03-09-2024|PS/3|Main Store|Item|Shirt|1.00|Pcs|..|")>
    <InlineData("LoadPStkVerificationList", "", "10=Y", "02-09-2024|PS/2|Main Store|Item|..|Truck 7 / 03-09-2024|PS/3|Main Store|Item|..|")>
    <InlineData("loadIndentList", "", "9=Y", "02-09-2024|IN/3|Main Store|Main Store|Shirt|1.00||..|Truck 7 / 03-09-2024|IN/4|Main Store|Main Store|Shirt|1.00||..|")>
    <InlineData("loadIndentList_Old", "", "9=Y", "02-09-2024|IN/3|Main Store|Main Store|Shirt|1.00||..|Truck 7 / 03-09-2024|IN/4|Main Store|Main Store|Shirt|1.00||..|")>
    Public Sub ListShowsEachVoucherItsOwnOptionalFields(ByVal Proc As String, ByVal ReportID As String, ByVal Spec As String, ByVal Rows As String)
        If Not Co.Code.ContainsKey("R/8") Then
            Dim Cash As Long = Co.Code("Cash"), Ram As Long = Co.Code("Ram Traders"), Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser")
            For Each No As String In {"R/8", "R/9"}
                Co.Code(No) = VoucherFixture.SaveAcc(Co, RECEIPT, No, If(No = "R/8", #9/2/2024#, #9/3/2024#), {New Object() {Cash, -100.0}, New Object() {Ram, 100.0}}, Nothing)
            Next
            For Each No As String In {"PS/2", "PS/3"}
                Co.Code(No) = VoucherFixture.SaveInv(Co, PSTK_VERIFICATION, No, If(No = "PS/2", #9/2/2024#, #9/3/2024#), 0, 0, {New Object() {Shirt, 1.0, 500.0}}, Nothing)
            Next
            For Each No As String In {"IN/3", "IN/4"}
                Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, INDENT, No, If(No = "IN/3", #9/2/2024#, #9/3/2024#), 0, 0, {New Object() {Shirt, 1.0, 500.0}}, Nothing, 0, {New Object() {Trouser, 1.0, 850.0}})
                H.Rectype = 37
                Co.Code(No) = New InventryVoucherUDT().SaveInvVoucher(H, INDENT, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
            Next
            For Each No As String In {"R/8", "PS/2", "IN/3"}
                DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, Op20) VALUES (" & Co.Code(No) & ", 'Truck 7')")
            Next
        End If
        Dim List As Windows.Forms.ListView = Run(Proc, "--All Series--", Spec, 9, ReportID)
        Assert.Equal(Rows, String.Join(" / ", Enumerable.Range(0, List.Items.Count).Select(Function(i) Shown(Row(List, i)))))
    End Sub

    ''' <summary>A row of a list ending in the 20 optional columns, with Op1 to Op19 as ".." where all are blank.</summary>
    Private Shared Function Shown(ByVal Row As String) As String
        Dim C() As String = Row.Split("|"c)
        Dim Ops() As String = C.Skip(C.Length - 20).Take(19).ToArray()
        Return String.Join("|", C.Take(C.Length - 20)) & "|" & If(Ops.All(Function(O) O = ""), "..", String.Join("|", Ops)) & "|" & C.Last()
    End Function
End Class

''' <summary>
''' More of the transaction lists, each over vouchers a test saves in a month of its own on TransactionListsCompany,
''' through the program's calls; by SQL only what no code of this project writes: a voucher's
''' optional fields (VchOtherInfo, the voucher screen's), a voucher cancelled (Tran1.Cancelled,
''' the cancel step's), the voucher type of a series (series config, Master1.V1).
''' </summary>
Public Class AccountPurchaseAndJobWorkListsTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>The rows of list Proc over series Series and the month of Month, names by Name; Filters as index, value pairs over all "N".</summary>
    Private Function Run(ByVal Proc As String, ByVal Series As String, ByVal Month As Date, ByVal ParamArray Filters() As Object) As String()
        Dim F As New List(Of Object) From {0, Series, 1, Month, 2, Month.AddMonths(1).AddDays(-1), 3, "Name", 4, "Name"}
        F.AddRange(Filters)
        Return Rows(Runner.Run("ReportTransactionList", Proc, F.ToArray()))
    End Function

    ''' <summary>Each debit note's narration shows once, under its own row.</summary>
    <Fact>
    Public Sub DebitNoteListShowsEachNarrationOnceUnderItsVoucher()
        Dim Shyam As Long = Co.Code("Shyam and Sons"), Purchase As Long = Co.Code("Purchase")
        VoucherFixture.SaveAcc(Co, DR_NOTE, "DR/A", #8/5/2024#, {New Object() {Shyam, -100.0}, New Object() {Purchase, 100.0}}, Nothing)
        VoucherFixture.SaveAcc(Co, DR_NOTE, "DR/B", #8/6/2024#, {New Object() {Shyam, -200.0}, New Object() {Purchase, 200.0}}, Nothing)
        Assert.Equal({"05-08-2024|DR/A|Shyam and Sons|100.00|", "||Voucher DR/A||", "06-08-2024|DR/B|Shyam and Sons|200.00|", "||Voucher DR/B||"},
                     Run("loadDebitNoteList", "--All Series--", #8/1/2024#, 5, "All", 7, "Y"))
    End Sub

    ''' <summary>
    ''' With the optional fields shown, a voucher with a third field of "Chq 101" shows it on its
    ''' rows; the next voucher, which has none, and the journal's narration rows show that column
    ''' blank.
    ''' </summary>
    <Theory>
    <InlineData("loadRecList", RECEIPT, 9, "5=All;8=Y", 8, "Chq 101,Chq 101,,")>
    <InlineData("loadPayList", PAYMENT, 10, "5=All;8=Y", 8, "Chq 101,Chq 101,,")>
    <InlineData("loadContralList", CONTRA, 11, "6=Y", 8, "Chq 101,Chq 101,,")>
    <InlineData("loadDebitNoteList", DR_NOTE, 12, "5=All;8=Y", 7, "Chq 101,")>
    <InlineData("loadJournalList", JOURNAL, 7, "5=All;7=Y;8=Y", 8, "Chq 101,Chq 101,,,,")>
    Public Sub AccountListShowsOptionalFieldsOnlyOnTheirVoucher(ByVal Proc As String, ByVal VchType As Integer, ByVal Month As Integer, ByVal Spec As String, ByVal Op3 As Integer, ByVal Expected As String)
        Dim Bank As Long = Co.Code("Bank"), Cash As Long = Co.Code("Cash")
        Dim First As Long = VoucherFixture.SaveAcc(Co, VchType, "OF/A", New Date(2024, Month, 5), {New Object() {Bank, -100.0}, New Object() {Cash, 100.0}}, Nothing)
        VoucherFixture.SaveAcc(Co, VchType, "OF/B", New Date(2024, Month, 6), {New Object() {Cash, -200.0}, New Object() {Bank, 200.0}}, Nothing)
        DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, Op3) VALUES (" & First & ", 'Chq 101')")
        Dim Filters As New List(Of Object)
        For Each Part As String In Spec.Split(";"c)
            Filters.Add(CInt(Part.Split("="c)(0))) : Filters.Add(Part.Split("="c)(1))
        Next
        Dim Shown() As String = Run(Proc, "--All Series--", New Date(2024, Month, 1), Filters.ToArray())
        Dim Thirds() As String = Shown.Select(Function(R) R.Split("|"c)(Op3)).ToArray()
        Assert.Equal(Expected, String.Join(",", Thirds))
    End Sub

    ''' <summary>
    ''' With the material centre column on, a purchase and a purchase return whose line has no
    ''' material centre (as in a company that keeps none) show that cell blank.
    ''' </summary>
    <Theory>
    <InlineData("LoadPurchaseList", PURCHASE, "P/N")>
    <InlineData("loadPurchaseReturn", PURCHASE_RETURN, "PR/N")>
    Public Sub PurchaseListsShowALineWithoutMaterialCentre(ByVal Proc As String, ByVal VchType As Integer, ByVal VchNo As String)
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, VchType, VchNo, #11/5/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Co.Code("Shirt"), 2.0, 450.0}}, Nothing)
        H.MatCent = 0 : H.GridInfo(0).MatCentCode = 0 : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = 0
        Call New InventryVoucherUDT().SaveInvVoucher(H, VchType, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Assert.Equal({"05-11-2024|" & VchNo & "|Shyam and Sons||Shirt|2.00|Pcs"}, Run(Proc, "--All Series--", #11/1/2024#, 5, "Y"))
    End Sub

    ''' <summary>
    ''' The job work list of series JW Main leaves out a cancelled job work voucher of the
    ''' program's default series.
    ''' </summary>
    <Fact>
    Public Sub JobWorkListOfASeriesLeavesOutCancelledVouchersOfOtherSeries()
        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "JW Main" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
        Dim JW As Long = Co.Config.AfterSaveMasterCode
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V1 = " & JOB_WORK_TRANSFER & " WHERE Code = " & JW)
        Dim Shyam As Long = Co.Code("Shyam and Sons"), Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser")
        ' JW/A moves Trouser 1 out for Shirt 2; JW/C, of the default series, is kept without lines
        ' (as a cancelled voucher is) and cancelled.
        For Each T As Object() In {New Object() {"JW/A", JW, New Object() {New Object() {Shirt, 2.0, 500.0}}, New Object() {New Object() {Trouser, 1.0, 850.0}}}, New Object() {"JW/C", 0L, New Object() {}, Nothing}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, JOB_WORK_TRANSFER, T(0), #10/7/2024#, Shyam, 0, T(2), Nothing, 0, T(3))
            H.SeriesCode = T(1)
            Co.Code(T(0)) = New InventryVoucherUDT().SaveInvVoucher(H, JOB_WORK_TRANSFER, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET Cancelled = -1 WHERE VchCode = " & Co.Code("JW/C"))
        Assert.Equal({"07-10-2024|JW/A|Main Store|Main Store|Shirt|2.00|", "||||||"}, Run("loadJobWrkTranList", "JW Main", #10/1/2024#, 9, "Y"))
    End Sub
End Class

''' <summary>
''' The sales list (LoadSalesList) with optional fields on, on TransactionListsCompany's company: sales of
''' their own month saved through the program, their optional fields in VchOtherInfo and a
''' series' optional-field settings in Master1 and MasterOptional (both written by screens
''' outside this project).
''' </summary>
Public Class SalesListTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Saves sale VchNo of Ram Traders from Main Store in series Series through the program, with one line {item, qty, price}; gives it optional fields Prefix1 to Prefix20 unless Prefix is "".</summary>
    Private Sub SaveSale(ByVal VchNo As String, ByVal Dated As Date, ByVal Line As Object(), ByVal Prefix As String, Optional ByVal Series As Long = 0)
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, VchNo, Dated, Co.Code("Ram Traders"), Co.Code("GST Sale"), {Line}, Nothing)
        H.SeriesCode = Series
        Dim Code As Long = New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        If Prefix = "" Then Return
        DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, " & String.Join(", ", Enumerable.Range(1, 20).Select(Function(i) "Op" & i)) & ") VALUES (" & Code & ", " &
                                            String.Join(", ", Enumerable.Range(1, 20).Select(Function(i) "'" & Prefix & i & "'")) & ")")
    End Sub

    ''' <summary>
    ''' The sales list of series Counter, a sales series whose settings keep two optional fields,
    ''' Vehicle No and Driver, heads its optional columns with them and shows November's sale S/C
    ''' of that series (Shirt 1 at 500) with its fields C1 and C2.
    ''' </summary>
    <Fact>
    Public Sub SalesListOfASeriesHeadsItsOptionalColumnsWithTheSeriesCaptions()
        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "Counter" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
        Dim Code As Long = Co.Config.AfterSaveMasterCode
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V1 = " & SALE & ", V14 = 2 WHERE Code = " & Code)
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type) VALUES (" & Code & ", 1, 'Vehicle No', 1)")
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type) VALUES (" & Code & ", 2, 'Driver', 1)")
        SaveSale("S/C", #11/5/2024#, New Object() {Co.Code("Shirt"), 1.0, 500.0}, "C", Code)
        Dim L As Windows.Forms.ListView = Runner.Run("ReportTransactionList", "LoadSalesList", 0, "Counter", 1, #11/1/2024#, 2, #11/30/2024#, 3, "Name", 4, "Name", 13, "Y")
        Assert.Equal("Date|Vch No|Party Name|Item Name|Qty|Unit|Vehicle No|Driver", Columns(L))
        Assert.Equal({"05-11-2024|S/C|Ram Traders|Shirt|1.00|Pcs|C1|C2"}, Rows(L))
    End Sub

    ''' <summary>
    ''' With the optional fields of all series on, December's sales S/D (Shirt 1 at 500, with
    ''' optional fields D1 to D20) and S/E (Trouser 2 at 900, with none) each show their own:
    ''' S/E's are blank.
    ''' </summary>
    <Fact>
    Public Sub SalesListShowsEachSalesOwnOptionalFields()
        SaveSale("S/D", #12/5/2024#, New Object() {Co.Code("Shirt"), 1.0, 500.0}, "D")
        SaveSale("S/E", #12/6/2024#, New Object() {Co.Code("Trouser"), 2.0, 900.0}, "")
        Dim L As Windows.Forms.ListView = Runner.Run("ReportTransactionList", "LoadSalesList", 0, "--All Series--", 1, #12/1/2024#, 2, #12/31/2024#, 3, "Name", 4, "Name", 13, "Y")
        Assert.Equal({"05-12-2024|S/D|Ram Traders|Shirt|1.00|Pcs|" & String.Join("|", Enumerable.Range(1, 20).Select(Function(i) "D" & i)),
                      "06-12-2024|S/E|Ram Traders|Trouser|2.00|Pcs" & New String("|"c, 20)}, Rows(L))
    End Sub
End Class

''' <summary>
''' The indent lists on an in-house indent of January 2025 whose second line goes to another
''' centre: Shirt 6 for Main Store and Trouser 2 for Shop, out of Trouser 3 (saved through
''' InventryVoucherUDT on TransactionListsCompany's company), as IN/5 and, in the program's fixed series of
''' open indents, IN/O5.
''' </summary>
Public Class IndentLinesOfAnotherCentreTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Each list shows its indent under the voucher's centres with Shirt's 6 and the Shop line's
    ''' item without a quantity, as the lists give one To centre a voucher; the total is 6.
    ''' </summary>
    <Theory>
    <InlineData("loadIndentList", "IN/5")>
    <InlineData("loadIndentList_Old", "IN/5")>
    <InlineData("loadIndentListOpen", "IN/O5")>
    Public Sub ListShowsTheIndentWithALineOfAnotherCentre(ByVal Proc As String, ByVal VchNo As String)
        If Not Co.Code.ContainsKey("IN/5") Then
            For Each No As String In {"IN/5", "IN/O5"}
                Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, INDENT, No, #1/6/2025#, 0, 0, {New Object() {Co.Code("Shirt"), 6.0, 500.0}, New Object() {Co.Code("Trouser"), 2.0, 850.0}}, Nothing, 0, {New Object() {Co.Code("Trouser"), 3.0, 850.0}})
                H.Rectype = 37 : H.SeriesCode = If(No = "IN/O5", 1488, 0)
                H.GridInfo(1).MatCentCode = Co.Code("Shop") : H.GridInfo(1).udtVchItemMCBinRef(0).MCCode = Co.Code("Shop")
                Co.Code(No) = New InventryVoucherUDT().SaveInvVoucher(H, INDENT, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
            Next
        End If
        Dim Runner As New ReportRunner
        Dim Filters As Object() = If(Proc = "loadIndentListOpen", New Object() {0, #1/1/2025#, 1, #1/31/2025#, 2, "Name"}, New Object() {0, "--All Series--", 1, #1/1/2025#, 2, #1/31/2025#, 3, "Name", 4, "Name"})
        Assert.Equal({"06-01-2025|" & VchNo & "|Main Store|Main Store|Shirt|6.00|", "||||Trouser||"}, Rows(Runner.Run("ReportTransactionList", Proc, Filters)))
        Assert.Equal("6.00", Runner.Footer(5))
    End Sub
End Class

''' <summary>
''' The transaction lists on a line's serial numbers and on a QC production line without a material
''' centre, each case on vouchers of its own month of early 2025 saved through InventryVoucherUDT.
''' </summary>
Public Class SerialsAndQCProductionListTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Saves an inventory voucher of Main Store on the 6th of 2025 Month, Trouser 3 at 850, in series Series, after Change (when given) has altered it; returns its code.</summary>
    Private Function Save(ByVal VchType As Integer, ByVal VchNo As String, ByVal Month As Integer, ByVal Party As Long, ByVal Series As Long, Optional ByVal Change As Action(Of InventryVoucherUDT.TranSaleVchHeaderDetails) = Nothing) As Long
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, VchType, VchNo, New Date(2025, Month, 6), Party, 0, {New Object() {Co.Code("Trouser"), 3.0, 850.0}}, Nothing)
        H.SeriesCode = Series
        If Change IsNot Nothing Then Change(H)
        Return New InventryVoucherUDT().SaveInvVoucher(H, VchType, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
    End Function

    ''' <summary>
    ''' With serial details on, a line whose Trouser 3 carry serial T-9 (ItemSerialNumer, which
    ''' the serial window outside this project writes, keyed to the line by VchItemSN) shows the
    ''' serial heading and T-9 with its quantity under Item Name, after Lead's cells.
    ''' </summary>
    <Theory>
    <InlineData("loadMatIssueListOpen", MATERIAL_ISSUE, "DN/SO", 1291L, "O;7=Y", 1, "Ram Traders", "|| |")>
    <InlineData("loadMatIssueList", MATERIAL_ISSUE, "DN/S", 0L, "S;8=Y", 4, "Ram Traders", "|| |")>
    <InlineData("loadMatRetList", MATERIAL_RECEIPT, "MR/S", 0L, "S;8=Y", 2, "Shyam and Sons", "|||")>
    <InlineData("loadMatRetListOpen", MATERIAL_RECEIPT, "MR/SO", 1374L, "O;7=Y", 3, "Shyam and Sons", "|||")>
    Public Sub SerialRowsFollowTheirLine(ByVal Proc As String, ByVal VchType As Integer, ByVal VchNo As String, ByVal Series As Long, ByVal Spec As String, ByVal Month As Integer, ByVal Party As String, ByVal Lead As String)
        Dim Code As Long = Save(VchType, VchNo, Month, Co.Code(Party), Series)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemSerialNumer (VchCode, VchType, VchNo, Dated, SerialNo, ItemCode, VchItemSN, GridSN, MainQty, V3) SELECT VchCode, VchType, ?, Dated, 'T-9', MasterCode1, SrNo, 1, 3, 2550 FROM Tran2 WHERE VchCode = ? AND TranType = 1",
                                           New Object() {VchNo, Code})
        Dim From As New Date(2025, Month, 1)
        Dim L As Windows.Forms.ListView = New ReportRunner().Run("ReportTransactionList", Proc, SpecFilters(Spec, From, From.AddMonths(1).AddDays(-1)).ToArray())
        Assert.Equal({New Date(2025, Month, 6).ToString("dd-MM-yyyy") & "|" & VchNo & "|" & Party & "|Trouser|3.00|Pcs", Lead & "***** serial no. wise details *****||", Lead & "T-9       3.00||"}, Rows(L))
    End Sub

    ''' <summary>
    ''' Production PD/Q2 of series QC Two (whose settings ask for QC; SeriesConfig, which no
    ''' screen of this project writes), made of Trouser 3 out of Shirt 1 in no material centre (a
    ''' company that keeps none), shows in the production lists with the centre's cells blank.
    ''' </summary>
    <Theory>
    <InlineData("LoadQCProductionList", "06-01-2025|QC Two|PD/Q2|Generated MC|Trouser||Pending / |||Consumed MC|Shirt||Pending")>
    <InlineData("LoadProductionList", "06-01-2025|PD/Q2|Generated||Trouser|3.00|Pcs|| / ||||Shirt|||1.00|Pcs")>
    <InlineData("LoadProductionList1", "06-01-2025|PD/Q2|Generated MC||Trouser|3.00|Pcs / 06-01-2025|PD/Q2|Consumed MC||Shirt|1.00|Pcs")>
    Public Sub ProductionListsShowLinesWithoutMaterialCentre(ByVal Proc As String, ByVal Expected As String)
        If Not Co.Code.ContainsKey("PD/Q2") Then
            Dim Series As New MasterConfig.udtMasterGeneral
            Series.Name = "QC Two" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
            DatabaseHandles.Connection2.Execute("INSERT INTO SeriesConfig (Code, B87) VALUES (" & Co.Config.AfterSaveMasterCode & ", -1)")
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PRODUCTION, "PD/Q2", #1/6/2025#, 0, 0, {New Object() {Co.Code("Trouser"), 3.0, 850.0}}, Nothing, 0, {New Object() {Co.Code("Shirt"), 1.0, 500.0}})
            H.SeriesCode = Co.Config.AfterSaveMasterCode : H.MatCent = 0
            For Each G As InventryVoucherUDT.TranSaleVchBodyDetails() In {H.GridInfo, H.GridInfoConsumed}
                G(0).MatCentCode = 0 : G(0).udtVchItemMCBinRef(0).MCCode = 0
            Next
            Co.Code("PD/Q2") = New InventryVoucherUDT().SaveInvVoucher(H, PRODUCTION, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        End If
        Dim L As Windows.Forms.ListView = New ReportRunner().Run("ReportTransactionList", Proc, SpecFilters("S", #1/1/2025#, #1/31/2025#).ToArray())
        Assert.Equal(Expected, String.Join(" / ", Rows(L)))
    End Sub
End Class

''' <summary>
''' The payment list (PaymentAdvice), the list of vouchers of a chosen kind (LoadListOfVch) and the
''' decompose list (LoadUnassemble) on TransactionListsCompany's vouchers and vouchers saved in a month of
''' their own through the program; optional fields in VchOtherInfo (the voucher screen's).
''' </summary>
Public Class PaymentsVoucherKindsAndDecomposeListTests
    Implements IClassFixture(Of TransactionListsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As TransactionListsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedAccount = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>The rows of list Proc for all series over From to To, names by Name; Filters as index, value pairs over all "N".</summary>
    Private Function Run(ByVal Proc As String, ByVal From As Date, ByVal [To] As Date, ByVal ParamArray Filters() As Object) As String()
        Return Rows(New ReportRunner().Run("ReportTransactionList", Proc, New Object() {0, "--All Series--", 1, From, 2, [To], 3, "Name", 4, "Name"}.Concat(Filters).ToArray()))
    End Function

    ''' <summary>
    ''' With the approval column, narrations and optional fields shown, August's payments PY/A and
    ''' PY/B (Shyam and Sons paid 100 and 200 from Cash) each have their narration under Account,
    ''' and the narration of the last one, PY/B, whose optional fields are Chq 7 to Chq 9, shows
    ''' none of them.
    ''' </summary>
    <Fact>
    Public Sub PaymentListPutsNarrationsUnderAccountWithNothingElse()
        Dim Shyam As Long = Co.Code("Shyam and Sons"), Cash As Long = Co.Code("Cash")
        VoucherFixture.SaveAcc(Co, PAYMENT, "PY/A", #8/5/2024#, {New Object() {Shyam, -100.0}, New Object() {Cash, 100.0}}, Nothing)
        Dim B As Long = VoucherFixture.SaveAcc(Co, PAYMENT, "PY/B", #8/6/2024#, {New Object() {Shyam, -200.0}, New Object() {Cash, 200.0}}, Nothing)
        DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, Op1, Op2, Op3) VALUES (" & B & ", 'Chq 7', 'Chq 8', 'Chq 9')")
        Dim None As String = New String("|"c, 20), Ops As String = "|Chq 7|Chq 8|Chq 9" & New String("|"c, 17)
        Assert.Equal({"|05-08-2024|PY/A|Shyam and Sons|100.00||" & None, "|||Cash||100.00|" & None, "|||Voucher PY/A|||" & None,
                      "|06-08-2024|PY/B|Shyam and Sons|200.00||" & Ops, "|||Cash||200.00|" & Ops, "|||Voucher PY/B|||" & None},
                     Run("PaymentAdvice", #8/1/2024#, #8/31/2024#, 5, "All", 7, "Y", 8, "Y", 9, "Y", "ReportID", "paymentreport"))
    End Sub

    ''' <summary>With narrations shown, the list of sales shows June's S/1 (Shirt 5, Trouser 2) with its narration once.</summary>
    <Fact>
    Public Sub ListOfSalesShowsANarrationOncePerVoucher()
        Assert.Equal({"16-06-2024|S/1|Ram Traders|Shirt|5.00|Pcs", "|||Voucher S/1||", "|||||", "|||Trouser|2.00|Pcs"},
                     Run("LoadListOfVch", #6/1/2024#, #6/30/2024#, 5, "Sales", 15, "Y"))
    End Sub

    ''' <summary>
    ''' With prices shown, an unassembly UA/8 of August, kept in no material centre, generating
    ''' Trouser 4 at 850 with no unit from Shirt 2 at 500, lists with the centre and that unit blank.
    ''' </summary>
    <Fact>
    Public Sub DecomposeListShowsALineWithoutCentreOrUnit()
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, UNASSEMBLE, "UA/8", #8/7/2024#, 0, 0, {New Object() {Co.Code("Trouser"), 4.0, 850.0}}, Nothing, 0, {New Object() {Co.Code("Shirt"), 2.0, 500.0}})
        H.MatCent = 0 : H.GridInfo(0).MatCentCode = 0 : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = 0 : H.GridInfo(0).MainUnit = 0
        H.GridInfoConsumed(0).MatCentCode = 0 : H.GridInfoConsumed(0).udtVchItemMCBinRef(0).MCCode = 0
        Call New InventryVoucherUDT().SaveInvVoucher(H, UNASSEMBLE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Assert.Equal({"07-08-2024|UA/8||Trouser|||||4.00||850.00|3,400.00", "|||Shirt|2.00|Pcs|500.00|1,000.00||||"},
                     Run("LoadUnassemble", #8/1/2024#, #8/31/2024#, 4, "Y"))
    End Sub
End Class
