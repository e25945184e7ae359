Imports GALRAZO

''' <summary>
''' The inventory reports of InvRepModule, BatchRepModule, SerialNoRepModule and StockValuationReport
''' (part F), run as a report window runs them, on VoucherFixture's company with its June 2024
''' vouchers. Costed as the program costs a saved voucher (ExternalVoucherUDT.AfterSaveRegenerate).
''' What screens outside this project write is inserted: the company record (books from
''' 1-Apr-2024), the items' opening stock in Main Store (Shirt 10 at 450, Trouser 5.5 at 800), and
''' the batch (Shirt B-1 on P/1 and S/1) and serial numbers (Trouser T-1, T-2 on P/1, T-1 on S/1)
''' the voucher screen keeps, and the vouchers' approval mark. Dates show as the program's users see them (en-IN, dd-MM-yyyy).
''' </summary>
Public Class PartFCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        ' The settings a new company starts with (quantities to 2 decimals, ...), which the fixture's
        ' year file lacks: CompanyFixture seeds them before the new company's files are opened.
        Dim Rs As New ADODB.Recordset
        Rs.Open("SELECT COUNT(*) FROM Configuration2", DatabaseHandles.Connection2)
        If Rs.Fields(0).Value = 0 Then Call New CreateCompDB().InsertDefaultMaster_Configuration2()
        AppGlobals.LoadCompanySettings()
        Dim Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser"), Store As Long = Co.Code("Main Store")
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOpnItem (SrNo, MasterCode1, MasterCode2, V1, V4) VALUES (1, " & Shirt & ", " & Store & ", 10, 4500)")
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOpnItem (SrNo, MasterCode1, MasterCode2, V1, V4) VALUES (1, " & Trouser & ", " & Store & ", 5.5, 4400)")
        For Each V As Object() In {New Object() {"P/1", PURCHASE, "GST Purchase"}, New Object() {"S/1", SALE, "GST Sale"}, New Object() {"SR/1", SALE_RETURN, "GST Sale"},
                                   New Object() {"PR/1", PURCHASE_RETURN, "GST Purchase"}, New Object() {"DN/1", MATERIAL_ISSUE, ""}, New Object() {"MR/1", MATERIAL_RECEIPT, ""},
                                   New Object() {"ST/1", STOCK_TRANSFER, ""}, New Object() {"SJ/1", STOCK_JOURNAL, ""}}
            Dim H As New InventryVoucherUDT.TranSaleVchHeaderDetails
            H.UserName = "Admin"
            If V(2) <> "" Then H.SalePurType = Co.Code(V(2))
            Call New ExternalVoucherUDT().AfterSaveRegenerate(Co.Code(V(0)), V(1), H)
        Next
        ' The day-end stock ledger, first written when the vouchers were saved before the opening
        ' stock was there, is written again from the opening (the earliest date opens it).
        AppGlobals.BalanceRecalculator.UpdateLedgers(New Dictionary(Of Long, Date) From {{Shirt, Date.MinValue}, {Trouser, Date.MinValue}})
        ' The mark of an approved voucher (tran1.V40), which the registers read and the voucher
        ' screens write; nothing in this project writes it.
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET V40 = -1")
        Batch("P/1", PURCHASE, #6/15/2024#, Shirt, 20, 450)
        Batch("S/1", SALE, #6/16/2024#, Shirt, -5, 600)
        Serial("P/1", PURCHASE, #6/15/2024#, Trouser, "T-1", 1, 800)
        Serial("P/1", PURCHASE, #6/15/2024#, Trouser, "T-2", 1, 800)
        Serial("S/1", SALE, #6/16/2024#, Trouser, "T-1", -1, 1000)
    End Sub

    Private Sub Batch(ByVal VchNo As String, ByVal VchType As Integer, ByVal Dated As Date, ByVal Item As Long, ByVal Qty As Double, ByVal Price As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, MfgDated, ExpDated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, V3, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, 'B-1', ?, ?, 1, 1, ?, ?, ?, 1)",
            New Object() {Co.Code(VchNo), VchType, VchNo, Dated, #5/1/2024#, #4/30/2025#, Co.Code("Main Store"), Item, Qty, Price, Qty * Price})
    End Sub

    Private Sub Serial(ByVal VchNo As String, ByVal VchType As Integer, ByVal Dated As Date, ByVal Item As Long, ByVal SerialNo As String, ByVal Qty As Double, ByVal Price As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemSerialNumer (VchCode, VchType, VchNo, Dated, SerialNo, ItemCode, MCCode, VchItemSN, GridSN, MainQty, MainPrice, V3, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, ?, 2, 1, ?, ?, ?, 1)",
            New Object() {Co.Code(VchNo), VchType, VchNo, Dated, SerialNo, Item, Co.Code("Main Store"), Qty, Price, Qty * Price})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

Public Class PartFTests
    Implements IClassFixture(Of PartFCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String

    Public Sub New(ByVal Fixture As PartFCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Runs report Proc of class Reports as a report window does: fresh labels, list, progress bar
    ''' and footer, the filters given by index (the others "N") and other arguments by name, the
    ''' stop flag cleared.
    ''' </summary>
    Private Function Run(ByVal Reports As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        ' Named rather than typed, so this file builds while part F's files are still out of the build.
        Dim T As Type = GetType(AppGlobals).Assembly.GetType("GALRAZO." & Reports, True)
        Dim M As Reflection.MethodInfo = T.GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("N", 30).ToArray())
        Dim Named As New Dictionary(Of String, Object)
        For i As Integer = 0 To Filters.Length - 1 Step 2
            If TypeOf Filters(i) Is String Then Named(Filters(i)) = Filters(i + 1) Else RF(Filters(i)) = Filters(i + 1)
        Next
        Dim List As New Windows.Forms.ListView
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
                Case "RefreshReport" : Args(i) = New Windows.Forms.CheckBox
                Case "ReportReload" : Args(i) = False
                Case "MasterType" : Args(i) = Proc.Replace("load", "")
                Case "Reptype" : Args(i) = 0
                Case Else
                    If Named.ContainsKey(Ps(i).Name) Then Args(i) = Named(Ps(i).Name) : Continue For
                    Labels(Ps(i).Name) = New Windows.Forms.Label With {.Text = "old"}
                    Args(i) = Labels(Ps(i).Name)
            End Select
        Next
        AppGlobals.reportAbort = False
        M.Invoke(Activator.CreateInstance(T), Args)
        Footer = Args(Array.FindIndex(Ps, Function(P) P.Name = "Throw_Total_Footer"))
        Return List
    End Function

    ''' <summary>A row's cells up to the list's last column, joined by "|".</summary>
    Private Shared Function Row(ByVal List As Windows.Forms.ListView, ByVal Index As Integer) As String
        Return String.Join("|", List.Items(Index).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem).Take(List.Columns.Count).Select(Function(S) S.Text))
    End Function

    ''' <summary>The row whose first cell is Text.</summary>
    Private Shared Function RowOf(ByVal List As Windows.Forms.ListView, ByVal Text As String) As String
        For i As Integer = 0 To List.Items.Count - 1
            If List.Items(i).Text = Text Then Return Row(List, i)
        Next
        Return Nothing
    End Function

    Private Shared Function Columns(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", List.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text))
    End Function

#If DUMP Then
    Private Shared Log As New IO.StreamWriter("/tmp/pf/dump.txt", True)
    Private Sub Dump(ByVal Name As String, ByVal List As Windows.Forms.ListView)
        Log.WriteLine("== " & Name & " | " & String.Join(" / ", Labels.Select(Function(K) K.Key & "=" & K.Value.Text)))
        Log.WriteLine("   cols: " & Columns(List))
        For i As Integer = 0 To List.Items.Count - 1 : Log.WriteLine("   " & Row(List, i)) : Next
        Log.WriteLine("   footer: " & String.Join("|", Footer.Take(List.Columns.Count)))
        Log.Flush()
    End Sub

    <Fact>
    Public Sub DumpAll()
        Dim F As Date = #6/1/2024#, T As Date = #6/30/2024#
        For Each Cn As ADODB.Connection In {DatabaseHandles.Connection2, DatabaseHandles.CompanyConnection}
            Try
                Dim Rq As New ADODB.Recordset
                Rq.Open("SELECT MasterCode, MasterType, V7 FROM Configuration2", Cn)
                Dim L As New List(Of String)
                While Not Rq.EOF : L.Add(Rq.Fields(0).Value & "/" & Rq.Fields(1).Value & "=" & Rq.Fields(2).Value) : Rq.MoveNext() : End While
                Log.WriteLine("cfg: " & String.Join(" ", L))
            Catch Ex As Exception
                Log.WriteLine("cfg ex " & Ex.Message)
            End Try
        Next
        Log.WriteLine("QtyDecimal=" & AppGlobals.InventorySettings.QtyDecimal & " Cur=" & AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace & " Fmt=" & AppGlobals.DefaultInfoSettings.FormatCurrency)
        For Each R As Object() In {
            New Object() {"InvRepModule", "loadBalanceOnly", 0, "ALL", 3, "ALL", 6, T, 9, "Name", 16, "Closing Bal."},
            New Object() {"InvRepModule", "loadStockStatusDetailes", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "ALL", 10, "Y", 11, "Y", 16, "Main", 17, "N", "NewMasterType", "StockStatusDetailed"},
            New Object() {"InvRepModule", "loadStockStatusDetaileslocationwise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "ALL", 10, "Y", 11, "Y", 14, "0", 16, "Main", 17, "N", "NewMasterType", "StockStatusDetailed"},
            New Object() {"InvRepModule", "loadItemWiseBinWise", 0, T, 1, "ALL", 4, "ALL", 7, "Y"},
            New Object() {"InvRepModule", "loadBinWiseItemWise", 0, T, 1, "ALL", 4, "ALL", 7, "Y"},
            New Object() {"InvRepModule", "loadStock_Status_Grouped", 0, "ALL", 2, "ALL", 5, T, 6, "Name"},
            New Object() {"InvRepModule", "loadStockStatusColumnar", 0, "ALL", 3, T, 5, "Name", 6, "Main"},
            New Object() {"InvRepModule", "loadStock_Hierarchical_balance", 0, "ALL", 2, "ALL", 4, T, 5, "Name", 6, "Y", 7, "Y", 9, "Closing Bal."},
            New Object() {"InvRepModule", "loadClosingStockHierarchicalDetailed", 0, "ALL", 2, "ALL", 4, T, 5, F, 6, "Name", 7, "Y", 8, "Y"},
            New Object() {"InvRepModule", "loadClosingStockMCWise", 0, "ALL", 3, "ALL", 6, T, 7, "Name", 9, "Y"},
            New Object() {"InvRepModule", "loadBundlingItems", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Name", 12, "Main"},
            New Object() {"InvRepModule", "loadClosingStockSupplierwise", 0, "ALL", 3, "ALL", 6, T, 7, "N", 9, "Name", 10, "Y"},
            New Object() {"InvRepModule", "loadInventoryDayBook", 0, F, 1, T, 2, "Name", 3, "Name", 14, "Main"},
            New Object() {"InvRepModule", "loadItemWise", 0, "Shirt", 1, "ALL", 4, F, 5, T, 10, "Y"},
            New Object() {"InvRepModule", "loadStockLedgerItemWiseBin", 0, F, 1, T, 3, "ALL", 7, "Y"},
            New Object() {"InvRepModule", "loadStockLedgerBinWiseItem", 1, T, 2, "Shirt", 3, "ALL", 7, "Y"},
            New Object() {"InvRepModule", "loadBillSundryLedger", 0, "Packing Charges", 1, F, 2, T, 3, "Name", 5, "All"},
            New Object() {"InvRepModule", "loadInventoryALLRegisters", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name", 20, "Main"},
            New Object() {"InvRepModule", "loadItemDayBook", 0, "Shirt", 1, F, 2, T, 3, "Name"},
            New Object() {"InvRepModule", "loadItemMCLedger", 0, "Shirt", 1, F, 2, T, 3, "ALL", 6, "Name", 7, "Y"},
            New Object() {"InvRepModule", "loadInvRegStdStockDeliveryNoteRegister", 0, "ALL", 3, "ALL", 6, "ALL", 7, "--All Series--", 8, F, 9, T, 10, "Name", 19, "Main"},
            New Object() {"InvRepModule", "loadInvRegStdSalesRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name"},
            New Object() {"InvRepModule", "loadInvRegStdSalesReturnRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name"},
            New Object() {"InvRepModule", "loadInvRegStdPurchaseRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name"},
            New Object() {"InvRepModule", "loadInvRegStdPurchaseReturnRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name"},
            New Object() {"InvRepModule", "loadGatePassOutRegister", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 8, "Y"},
            New Object() {"InvRepModule", "loadGatePassRegister", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 8, "Y"},
            New Object() {"InvRepModule", "loadIndentRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 5, "ALL"},
            New Object() {"InvRepModule", "loadInvRegStdWeighBridgeReg", 0, "ALL", 3, "ALL", 6, "--All Series--", 7, F, 8, T, 9, "Name", 10, "Name"},
            New Object() {"InvRepModule", "loadInvRegStdStockTransferRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Y"},
            New Object() {"InvRepModule", "loadInvRegStdStockJournalRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Y"},
            New Object() {"InvRepModule", "loadInvRegStdJobWorkTransferRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Y"},
            New Object() {"InvRepModule", "LoadPSTRegister", 0, "--All Series--", 1, F, 2, T, 4, "Name"},
            New Object() {"InvRepModule", "loadMonthlySummaryHorizontal", 0, "ALL", 3, "ALL", 6, "June", 7, "June", 8, "Name", 9, "Main"},
            New Object() {"InvRepModule", "loadTransactionSummary", 0, "ALL", 4, "Name", 5, F, 6, T, 7, "ALL"},
            New Object() {"InvRepModule", "loadCheckNegativeStock", 0, F, 1, T, 2, "ALL", 5, "ALL", 8, "Name", 9, "Main"},
            New Object() {"InvRepModule", "loadUnmovedItems", 0, F, 1, T, 2, "ALL", 5, "ALL", 8, "Name"},
            New Object() {"InvRepModule", "loadItemWiseDiscount", 0, F, 1, T, 2, "ALL", 5, "ALL", 8, "Name"},
            New Object() {"InvRepModule", "LoadStockAgeingFIFOBasis", 0, "ALL", 3, "ALL", 6, T, 8, "Name", 9, "Main"},
            New Object() {"InvRepModule", "loadMCRegister", 0, "Main Store", 1, F, 2, T, 3, "Name", 4, "Name"},
            New Object() {"InvRepModule", "loadOpeningStockAlphabeticalColumnar", 0, "ALL", 3, T, 5, "Name", 6, "Main"},
            New Object() {"InvRepModule", "loadStockStatusHSNCodeWise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 10, "ALL"},
            New Object() {"InvRepModule", "Testing_report", 0, F, 1, T},
            New Object() {"InvRepModule", "Testing_report2", 0, F, 1, T},
            New Object() {"BatchRepModule", "loadItemBatchNoStk1", 0, T, 1, "ALL", 6, "Y"},
            New Object() {"BatchRepModule", "loadBatchExp", 2, "ALL", 5, "Name", 6, T},
            New Object() {"BatchRepModule", "LoadBatchAgeing", 0, "ALL", 3, "ALL", 6, "ALL", 7, F, 8, T, 9, T, 11, "Name"},
            New Object() {"BatchRepModule", "loadOnAccBatchEntry", 0, F, 1, T, 2, "ALL"},
            New Object() {"BatchRepModule", "loadSupplierBatchNoStk", 0, T, 1, "ALL", 4, "ALL", 9, "Y"},
            New Object() {"BatchRepModule", "LoadBatchAgeingmfgdated", 0, "ALL", 3, "ALL", 6, "ALL", 7, F, 8, T, 9, T, 11, "Name"},
            New Object() {"BatchRepModule", "loadBatchRefDtl", 0, F, 1, T, 2, "Y", 3, "Shirt", 5, "B-1"},
            New Object() {"SerialNoRepModule", "loadItemSerialNoStk", 0, "ALL", 3, T, 4, "ALL", 7, "Y"},
            New Object() {"SerialNoRepModule", "loadItemSerialNoHis", 0, F, 1, T, 4, "ALL"},
            New Object() {"SerialNoRepModule", "LoadSerialAgeing", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, T},
            New Object() {"SerialNoRepModule", "loadItemSerialNoDuplicate", 0, "ALL", 3, T},
            New Object() {"SerialNoRepModule", "loadOnAccSrNoEntry", 0, F, 1, T, 2, "ALL"},
            New Object() {"SerialNoRepModule", "loadSupplierSerialNoStk", 0, "ALL", 3, "ALL", 6, T, 7, "Y"}}
            SqlFormatter.IsActive = True
            SqlFormatter.WriteTestingLog("---- " & CStr(R(1)))
            Try
                Dump(CStr(R(1)), Run(CStr(R(0)), CStr(R(1)), R.Skip(2).ToArray()))
            Catch Ex As Exception
                Dim E As Exception = If(Ex.InnerException, Ex)
                Log.WriteLine("== " & R(1) & " FAIL " & E.GetType().Name & ": " & E.Message & " @ " & String.Join(" < ", (E.StackTrace & "").Split(CChar(vbLf)).Where(Function(L) L.Contains(".vb")).Take(3).Select(Function(L) L.Trim())))
                Log.Flush()
            End Try
        Next
    End Sub
#End If
End Class
