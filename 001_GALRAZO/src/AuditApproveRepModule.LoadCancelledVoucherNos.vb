' Fills a ListView with the cancelled vouchers of one voucher type within a date range, optionally
' narrowed to a single series. It resets the list and header labels and picks a four- or
' five-column layout. It then builds a SQL query over tran1, with master1 lookups for the series,
' party and material-center names, and walks the ADODB recordset, adding one row per voucher while
' advancing a progress bar. ReportFilters is read by position: index 0 is the voucher type name, 1
' the series name or "--All Series--", 2 and 3 the from and to dates. ReportReload and
' AppGlobals.reportAbort decide whether the list is rebuilt and whether the row loop stops early.
' Both exit paths set reportAbort and tmpentercnt to True and hide the progress bar.
Imports ADODB
Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' Most parameters are form controls passed ByRef so this routine can write their text and
    ''' contents directly. Of the flags, only ReportReload is assigned here, and the change is seen
    ''' by the caller; SelectedMaster is not read.
    ''' </summary>
    Public Sub LoadCancelledVoucherNos(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView _
                                       , ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label _
                                       , ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label _
                                       , ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String _
                                       , ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of rows read so far, used only to compute the progress percentage.
        Dim tranCnt As Long

        ' When the refresh box is ticked and an earlier call already loaded the list, nothing is
        ' queried; the list keeps its old rows and only the closing flag and progress-bar steps
        ' run. With "And", both operands are always evaluated.
        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with RefreshReport checked takes the
            ' skip branch above.
            ReportReload = True

            LableHading.Text = "Cancelled Voucher Nos"

            ' Clears rows and columns before rebuilding, so column order always matches the layout
            ' chosen below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called before any columns are added; the caller's header and footer labels and the
            ' Throw_Total_Footer array are handed over unchanged.
            Call BaseImportEx(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' With all series selected, an extra "Vch Series" column is inserted at position 2.
            ' The row-filling code further down must use the same test so that item indexes line
            ' up with these columns.
            If ReportFilters(1) = "--All Series--" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch Series", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party", 240, HorizontalAlignment.Left)
                MastList.Columns.Add("Material Center", 240, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party", 240, HorizontalAlignment.Left)
                MastList.Columns.Add("Material Center", 240, HorizontalAlignment.Left)
            End If
            ' Nine slots are declared, but each row only ever writes indexes 0 to 4. Passing the
            ' whole array to ListViewItem creates nine subitems, and the slots past the last
            ' column are left empty.
            Dim item(8) As String
            ' Runs only after the columns for the chosen layout exist, and is given the report key
            ' "CancelledVoucherNos".
            Call MidHeadings("CancelledVoucherNos", MastList)
            Dim Lvwitm As New ListViewItem
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Echoes the raw filter strings, so an unrecognised voucher type name still appears
            ' here even though it adds no SQL condition below.
            Lbl_Header4.Text = "Voucher Type : " & ReportFilters(0) & " ;" & "Series : " & ReportFilters(1)
            ' The header dates use the same calendar switch as the Date column, so the header
            ' range and the row dates always display in the same calendar.
            If AppGlobals.Comp_CompanyDateType = BSDATE Then
                Lbl_Header5.Text = "From : " & BS_Date(CDate(ReportFilters(2))) & " To : " & BS_Date(CDate(ReportFilters(3)))
            Else
                ' CDate parses the filter strings using the current culture, and the results are
                ' shown as two-digit day, two-digit month and four-digit year, separated by
                ' hyphens.
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If

            Dim sSql As String
            ' Series, material-center and party names are resolved with correlated subqueries on
            ' master1, keyed by seriescode, v2 and v1. A missing master row yields NULL rather
            ' than dropping the voucher.
            sSql = "select dated,vchtype,vchcode,vchno,cancelled"
            sSql = sSql & ",seriescode,(select name from master1 as m where m.code=tran1.seriescode) as series"
            sSql = sSql & ",(select name from master1 as m where m.code=tran1.v2) as mcname"
            sSql = sSql & ",(select name from master1 as m where m.code=tran1.v1)as party from tran1 "
            sSql = sSql & " where"
            ' Both bounds are inclusive, and the dates are inlined into the SQL text as produced
            ' by FormatDate.
            sSql = sSql & " dated>=" & FormatDate(CDate(ReportFilters(2)), 0, False) & " and dated<=" & FormatDate(CDate(ReportFilters(3)), 0, False) & " "
            ' Any nonzero cancelled value counts as cancelled.
            sSql = sSql & " and  cancelled<>0 "

            ' Without a chosen series, the voucher type alone is filtered. If the type name
            ' matches none of the branches, no vchtype clause is added, so cancelled vouchers of
            ' every type in the date range are listed.
            If ReportFilters(1) = "--All Series--" Then
                If ReportFilters(0) = "Payment" Then
                    sSql = sSql & " and vchtype=" & VchType.Payment & " "
                ElseIf ReportFilters(0) = "Receipt" Then
                    sSql = sSql & " and vchtype=" & VchType.Receipt & "  "
                ElseIf ReportFilters(0) = "Contra" Then
                    sSql = sSql & " and vchtype=" & VchType.Contra & "  "
                ElseIf ReportFilters(0) = "Journal" Then
                    sSql = sSql & " and vchtype=" & VchType.Journal & "  "
                ElseIf ReportFilters(0) = "Credit Note" Then
                    sSql = sSql & " and vchtype=" & VchType.CreditNote & "  "
                ElseIf ReportFilters(0) = "Debit Note" Then
                    sSql = sSql & " and vchtype=" & VchType.DebitNote & "  "
                ElseIf ReportFilters(0) = "Sales" Then
                    sSql = sSql & " and vchtype=" & VchType.Sales & "  "
                ElseIf ReportFilters(0) = "Purchase" Then
                    sSql = sSql & " and vchtype=" & VchType.Purchase & "  "
                ElseIf ReportFilters(0) = "Purchase Return" Then
                    sSql = sSql & " and vchtype=" & VchType.PurchaseReturn & "  "
                ElseIf ReportFilters(0) = "Sale Return" Then
                    sSql = sSql & " and vchtype=" & VchType.SalesReturn & "  "
                ElseIf ReportFilters(0) = "Sale Quotation" Then
                    sSql = sSql & " and vchtype=" & VchType.SaleQuotation & "  "
                ElseIf ReportFilters(0) = "Sale Order" Then
                    sSql = sSql & " and vchtype=" & VchType.SaleOrder & "  "
                ElseIf ReportFilters(0) = "Delivery Note" Then
                    sSql = sSql & " and vchtype=" & VchType.DeliveryNote & "  "
                ElseIf ReportFilters(0) = "Purchase Quotation" Then
                    sSql = sSql & " and vchtype=" & VchType.PurchaseQuotation & "  "
                ElseIf ReportFilters(0) = "Purchase Order" Then
                    sSql = sSql & " and vchtype=" & VchType.PurchaseOrder & "  "
                ElseIf ReportFilters(0) = "Material Receipt Note" Then
                    sSql = sSql & " and vchtype=" & VchType.MaterialReceipt & "  "
                ElseIf ReportFilters(0) = "Job Work Transfer" Then
                    sSql = sSql & " and vchtype=" & VchType.JobWorkTransfer & "  "
                ElseIf ReportFilters(0) = "Purchase Requisition" Then
                    sSql = sSql & " and vchtype=" & VchType.PurchaseRequisition & "  "
                ElseIf ReportFilters(0) = "Stock Transfer" Then
                    sSql = sSql & " and vchtype=" & VchType.StockTransfer & "  "
                ElseIf ReportFilters(0) = "Stock Journal" Then
                    sSql = sSql & " and vchtype=" & VchType.StockJournal & "  "
                ElseIf ReportFilters(0) = "Production" Then
                    ' The "Production" menu name is mapped to the Manufacturing voucher type.
                    sSql = sSql & " and vchtype=" & VchType.Manufacturing & "  "
                ElseIf ReportFilters(0) = "Unassemble" Then
                    sSql = sSql & " and vchtype=" & VchType.Unassemble & "  "
                ElseIf ReportFilters(0) = "Stock Verification" Then
                    sSql = sSql & " and vchtype=" & VchType.StockVerification & "  "
                ElseIf ReportFilters(0) = "Packing List" Then
                    sSql = sSql & " and vchtype=" & VchType.PackingList & "  "
                ElseIf ReportFilters(0) = "Gate Pass In" Then
                    sSql = sSql & " and vchtype=" & VchType.GatePassIn & "  "
                ElseIf ReportFilters(0) = "Gate Pass Out" Then
                    sSql = sSql & " and vchtype=" & VchType.GatePassOut & "  "
                ElseIf ReportFilters(0) = "QC Material In" Then
                    sSql = sSql & " and vchtype=" & VchType.QCMaterialIn & "  "
                ElseIf ReportFilters(0) = "QC Material Out" Then
                    sSql = sSql & " and vchtype=" & VchType.QCMaterialOut & "  "
                ElseIf ReportFilters(0) = "Indent" Then
                    sSql = sSql & " and vchtype=" & VchType.Indent & "  "
                ElseIf ReportFilters(0) = "Work Order" Then
                    sSql = sSql & " and vchtype=" & VchType.WorkOrder & "  "
                ElseIf ReportFilters(0) = "Internal Challan Out (ICO)" Then
                    sSql = sSql & " and vchtype=" & VchType.InternalChallanOut & "  " 'Challan Out
                ElseIf ReportFilters(0) = "Internal Challan In (ICI)" Then
                    ' "Internal Challan In (ICI)" is filtered by VchType.InterStockTransfer, and
                    ' the series branch below uses the same constant for this name.
                    sSql = sSql & " and vchtype=" & VchType.InterStockTransfer & "  "
                ElseIf ReportFilters(0) = "Job Card" Then
                    sSql = sSql & " and vchtype=" & VchType.JobCard & "  "
                End If
            Else
                ' With a specific series, only seriescode is filtered. The voucher type is used
                ' only to look up the series code by name, and no vchtype clause is added. An
                ' unmatched type name adds no series clause at all.
                If ReportFilters(0) = "Payment" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Payment) & ""
                ElseIf ReportFilters(0) = "Receipt" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Receipt) & ""
                ElseIf ReportFilters(0) = "Contra" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Contra) & ""
                ElseIf ReportFilters(0) = "Journal" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Journal) & ""
                ElseIf ReportFilters(0) = "Credit Note" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.CreditNote) & ""
                ElseIf ReportFilters(0) = "Debit Note" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.DebitNote) & ""
                ElseIf ReportFilters(0) = "Sales" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Sales) & ""
                ElseIf ReportFilters(0) = "Purchase" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Purchase) & ""
                ElseIf ReportFilters(0) = "Purchase Return" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseReturn) & ""
                ElseIf ReportFilters(0) = "Sale Return" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.SalesReturn) & ""
                ElseIf ReportFilters(0) = "Sale Quotation" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.SaleQuotation) & "  "
                ElseIf ReportFilters(0) = "Sale Order" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.SaleOrder) & "  "
                ElseIf ReportFilters(0) = "Delivery Note" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.DeliveryNote) & "  "
                ElseIf ReportFilters(0) = "Purchase Quotation" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseQuotation) & "  "
                ElseIf ReportFilters(0) = "Purchase Order" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseOrder) & "  "
                ElseIf ReportFilters(0) = "Material Receipt Note" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.MaterialReceipt) & "  "
                ElseIf ReportFilters(0) = "Job Work Transfer" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.JobWorkTransfer) & "  "
                ElseIf ReportFilters(0) = "Purchase Requisition" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseRequisition) & "  "
                ElseIf ReportFilters(0) = "Stock Transfer" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.StockTransfer) & "  "
                ElseIf ReportFilters(0) = "Stock Journal" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.StockJournal) & "  "
                ElseIf ReportFilters(0) = "Production" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Manufacturing) & "  "
                ElseIf ReportFilters(0) = "Unassemble" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Unassemble) & "  "
                ElseIf ReportFilters(0) = "Stock Verification" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.StockVerification) & "  "
                ElseIf ReportFilters(0) = "Packing List" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.PackingList) & "  "
                ElseIf ReportFilters(0) = "Gate Pass In" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.GatePassIn) & "  "
                ElseIf ReportFilters(0) = "Gate Pass Out" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.GatePassOut) & "  "
                ElseIf ReportFilters(0) = "QC Material In" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.QCMaterialIn) & "  "
                ElseIf ReportFilters(0) = "QC Material Out" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.QCMaterialOut) & "  "
                ElseIf ReportFilters(0) = "Indent" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Indent) & "  "
                ElseIf ReportFilters(0) = "Work Order" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.WorkOrder) & "  "
                ElseIf ReportFilters(0) = "Internal Challan Out (ICO)" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.InternalChallanOut) & "  "
                ElseIf ReportFilters(0) = "Internal Challan In (ICI)" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.InterStockTransfer) & "  "
                ElseIf ReportFilters(0) = "Job Card" Then
                    sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.JobCard) & "  "
                End If
            End If


            Dim rscn As Recordset
            rscn = New ADODB.Recordset
            ' The recordset returned by QueryExecutor replaces the one created on the line above,
            ' and that returned recordset is the one iterated and closed below.
            rscn = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            tranCnt = 1
            While rscn.EOF = False
                ' reportAbort is checked before each row but is not cleared by this method. It
                ' must therefore be False on entry for any rows to load; rows added before the
                ' abort stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' Long division gives a Double that is rounded into the Integer Value. For
                ' example, with 3 records, the rows give 1/3*100 = 33.3 → 33, then 67, then 100,
                ' so the last row reaches 100.
                PrgressBar.Value = tranCnt / rscn.RecordCount * 100
                tranCnt = tranCnt + 1
                ' Blanks the reused slots so a NULL field does not carry over the previous row's
                ' text.
                item(0) = "" : item(1) = "" : item(2) = "" : item(3) = "" : item(4) = ""
                ' The date is formatted the same way in both layouts. Only the positions of party
                ' and material center shift, depending on whether the series column exists.
                If ReportFilters(1) = "--All Series--" Then
                    If AppGlobals.Comp_CompanyDateType = BSDATE Then
                        item(0) = BS_Date(rscn.Fields("dated").Value)
                    Else
                        item(0) = Format(rscn.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ' Voucher numbers are trimmed, which strips any padding stored with the value.
                    ' The other text fields are shown as stored.
                    If Not IsDBNull(rscn.Fields("vchno").Value) Then item(1) = Trim(rscn.Fields("vchno").Value)
                    If Not IsDBNull(rscn.Fields("series").Value) Then item(2) = rscn.Fields("series").Value
                    If Not IsDBNull(rscn.Fields("party").Value) Then item(3) = rscn.Fields("party").Value
                    If Not IsDBNull(rscn.Fields("mcname").Value) Then item(4) = rscn.Fields("mcname").Value

                Else

                    If AppGlobals.Comp_CompanyDateType = BSDATE Then
                        item(0) = BS_Date(rscn.Fields("dated").Value)
                    Else
                        item(0) = Format(rscn.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    If Not IsDBNull(rscn.Fields("vchno").Value) Then item(1) = Trim(rscn.Fields("vchno").Value)
                    ' Without the series column, party moves to index 2 and material center to
                    ' index 3, matching the four-column layout.
                    If Not IsDBNull(rscn.Fields("party").Value) Then item(2) = rscn.Fields("party").Value
                    If Not IsDBNull(rscn.Fields("mcname").Value) Then item(3) = rscn.Fields("mcname").Value

                End If

                ' A fresh ListViewItem is built from the array for each row, so the array can be
                ' refilled without altering rows already added.
                Lvwitm = New ListViewItem(item)
                MastList.Items.Add(Lvwitm)
                rscn.MoveNext()

            End While
            ' Reached both after the last row and after an abort.
            rscn.Close()

        End If

        ' Runs after both the skip path and a full load. It leaves reportAbort True and hides the
        ' progress bar, and DoEvents lets the form repaint the finished list. Showing the progress
        ' bar again is left to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
