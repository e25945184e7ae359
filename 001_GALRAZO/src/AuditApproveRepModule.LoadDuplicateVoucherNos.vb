' Builds the "Duplicate Voucher Nos" report: it lists each voucher in the chosen date range whose
' trimmed voucher number occurs more than once within the chosen voucher type or series.
' LoadDuplicateVoucherNos first resets the list view and the header and footer labels. It then
' runs one query for the candidate vouchers and a second, grouped query that counts each trimmed
' number, and checks every candidate against the count rows. The filter array supplies, by
' position, the voucher type label, the series name or "--All Series--", and the from and to
' dates. The series choice decides both the column layout and whether rows are filtered by voucher
' type or by series code. The ByRef ReportReload flag and the tmpentercnt and reportAbort flags
' carry state between calls and to code outside this method.
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports System.Math
Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' ReportFilters is read by position: (0) voucher type label, (1) series name or "--All
    ''' Series--", (2) from date, (3) to date. The method writes report text into LableHading,
    ''' Lbl_Header4 and Lbl_Header5, fills MastList, and passes the remaining header and footer
    ''' labels and Throw_Total_Footer on to RefreshHeaderFooter.
    ''' </summary>
    Public Sub LoadDuplicateVoucherNos(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpCnt As Long
        ' Re-entry guard. Once ReportReload is True and the refresh box is ticked, the call only
        ' raises the completion flags, hides the progress bar and pumps pending window messages so
        ' the hide is painted, then returns with the current list untouched. When the box is
        ' unticked, the report is rebuilt on every call.
        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work so that a later call with the refresh box ticked takes the early
        ' exit above. The caller sees the change because the flag is passed ByRef.
        ReportReload = True
        LableHading.Text = "Duplicate Voucher Nos"
        ' Items and columns are both cleared because the column set differs between the two series
        ' modes (six columns for all series, five for one). Old columns left in place would
        ' misalign the new rows.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Resets the shared header and footer labels and the footer totals array before this
        ' report writes its own header text below.
        Call RefreshHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The literal "--All Series--" must match the filter text exactly; any other value is
        ' treated as a series name. In all-series mode the extra Vch Series column sits at index
        ' 1, which shifts Vch No., Party, Amount and Reason one place right. The row-filling code
        ' below follows the same two layouts.
        If ReportFilters(1) = "--All Series--" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Series", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Reason", 300, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Reason", 300, HorizontalAlignment.Left)

        End If

        ' Row buffer of nine slots (indices 0 to 8), reused for every row added. Only slots 0 to 3
        ' are reset per candidate. Later slots are simply overwritten when a row is added, which
        ' is enough because each add assigns every slot its layout displays.
        Dim ListItm(8) As String
        Call TitleChangeof_RepListView("DuplicateVoucherNos", MastList)
        Dim lvItem As New ListViewItem

        ' Details view is what shows the column headers and the subitems built from the row
        ' buffer; other list views display only each item's first text.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Echoes the raw voucher type label and series name from the filters into the second
        ' visible header line.
        Lbl_Header4.Text = "Voucher Type : " & ReportFilters(0) & " ;Series : " & ReportFilters(1)
        ' This date-format choice is repeated for each row's Date column. When the company date
        ' type equals the application date type, the project formatter is used; otherwise a fixed
        ' two-digit day, two-digit month, four-digit year pattern applies.
        If Comp_CompanyDateType = ApplicationDateType Then
            Lbl_Header5.Text = "From : " & GetFormatedDateString(ReportFilters(2)) & " To : " & GetFormatedDateString(ReportFilters(3))
        Else
            ' CDate throws InvalidCastException when the filter text is not a recognisable date,
            ' so positions 2 and 3 must hold valid date strings.
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        ' Candidate query: one row per tran1 record, with its trimmed number exposed as vch. That
        ' is the value later compared against the counts.
        Dim sqlstring = "select dated,vchtype,vchcode,trim(vchno) as vch,amount,"
        ' The series name comes from a correlated lookup in master1 by code. A code with no match
        ' yields NULL, which the & "" concatenation used when filling rows turns into an empty
        ' cell.
        sqlstring = sqlstring & "seriescode,(select name from master1 as m where m.code=tran1.seriescode) as series,"
        ' The party name is looked up the same way from the v1 code. The trailing space keeps the
        ' next appended clause from fusing with the table name.
        sqlstring = sqlstring & "(select name from master1 as m where m.code=tran1.v1)as party from tran1 "
        ' Rows whose number is blank or only spaces are dropped. Under SQL null rules a NULL vchno
        ' also fails this test, so vch is never null in the candidate result.
        sqlstring = sqlstring & " where len(trim(vchno))>0 "
        ' Both bounds are inclusive. FromDateSaveFormat's result is spliced into the SQL text with
        ' no quotes added here, so it must already be a literal the dated column can be compared
        ' with.
        sqlstring = sqlstring & " and dated>=" & FromDateSaveFormat(CDate(ReportFilters(2)), 0, False) & " and dated<=" & FromDateSaveFormat(CDate(ReportFilters(3)), 0, False) & ""

        ' In all-series mode the filter is by voucher type. Each label maps to one VchType member,
        ' some under different names, for example "Job Card" to Job_Worker_Challan_New and
        ' "Internal Challan In (ICI)" to InterStockTransfer. A label outside this ladder adds no
        ' type condition. The same ladder appears three more times below, so a new voucher type
        ' must be added in all four places.
        If ReportFilters(1) = "--All Series--" Then
            If ReportFilters(0) = "Payment" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Payment & " "
            ElseIf ReportFilters(0) = "Receipt" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Receipt & "  "
            ElseIf ReportFilters(0) = "Contra" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Contra & "  "
            ElseIf ReportFilters(0) = "Journal" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Journal & "  "
            ElseIf ReportFilters(0) = "Credit Note" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.CreditNote & "  "
            ElseIf ReportFilters(0) = "Debit Note" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.DebitNote & "  "
            ElseIf ReportFilters(0) = "Sales" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Sales & "  "
            ElseIf ReportFilters(0) = "Purchase" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Purchase & "  "
            ElseIf ReportFilters(0) = "Purchase Return" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.PurchaseReturn & "  "
            ElseIf ReportFilters(0) = "Sale Return" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.SalesReturn & "  "
            ElseIf ReportFilters(0) = "Sale Quotation" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Sale_Quotation & "  "
            ElseIf ReportFilters(0) = "Sale Order" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.SalesOrder & "  "
            ElseIf ReportFilters(0) = "Delivery Note" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Delivery_Note & "  "
            ElseIf ReportFilters(0) = "Purchase Quotation" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Purchase_Quotation & "  "
            ElseIf ReportFilters(0) = "Purchase Order" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.PurchaseOrder & "  "
            ElseIf ReportFilters(0) = "Material Receipt Note" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Mat_Receipt_Note & "  "
            ElseIf ReportFilters(0) = "Job Work Transfer" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Job_Processing & "  "
            ElseIf ReportFilters(0) = "Purchase Requisition" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.PurchaseRequisition & "  "
            ElseIf ReportFilters(0) = "Stock Transfer" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.StockTransfer & "  "
            ElseIf ReportFilters(0) = "Stock Journal" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.StockJournal & "  "
            ElseIf ReportFilters(0) = "Production" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Production & "  "
            ElseIf ReportFilters(0) = "Unassemble" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.UnAssemble & "  "
            ElseIf ReportFilters(0) = "Stock Verification" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Stock_Verification & "  "
            ElseIf ReportFilters(0) = "Packing List" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.PackingList & "  "
            ElseIf ReportFilters(0) = "Gate Pass In" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Gate_Pass_IN & "  "
            ElseIf ReportFilters(0) = "Gate Pass Out" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Gate_Pass_OUT & "  "
            ElseIf ReportFilters(0) = "QC Material In" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.QC_Material_IN & "  "
            ElseIf ReportFilters(0) = "QC Material Out" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.QC_Material_OUT & "  "
            ElseIf ReportFilters(0) = "Indent" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Indent & "  "
            ElseIf ReportFilters(0) = "Work Order" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Work_Order & "  "
            ElseIf ReportFilters(0) = "Internal Challan Out (ICO)" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.InternalChallanOut & "  "
            ElseIf ReportFilters(0) = "Internal Challan In (ICI)" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.InterStockTransfer & "  "
            ElseIf ReportFilters(0) = "Job Card" Then
                sqlstring = sqlstring & " and vchtype=" & VchType.Job_Worker_Challan_New & "  "
            End If
        Else
            ' With a named series, only seriescode is filtered. The voucher type serves just to
            ' resolve the series name to its code through MasterSeriesName2Code, whose result is
            ' spliced in unquoted.
            If ReportFilters(0) = "Payment" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Payment) & "" & ""
            ElseIf ReportFilters(0) = "Receipt" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Receipt) & "" & ""
            ElseIf ReportFilters(0) = "Contra" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Contra) & "" & ""
            ElseIf ReportFilters(0) = "Journal" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Journal) & "" & ""
            ElseIf ReportFilters(0) = "Credit Note" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.CreditNote) & "" & ""
            ElseIf ReportFilters(0) = "Debit Note" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.DebitNote) & "" & ""
            ElseIf ReportFilters(0) = "Sales" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Sales) & "" & ""
            ElseIf ReportFilters(0) = "Purchase" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Purchase) & "" & ""
            ElseIf ReportFilters(0) = "Purchase Return" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseReturn) & "" & ""
            ElseIf ReportFilters(0) = "Sale Return" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.SalesReturn) & "" & ""
            ElseIf ReportFilters(0) = "Sale Quotation" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Sale_Quotation) & "" & "  "
            ElseIf ReportFilters(0) = "Sale Order" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.SalesOrder) & "" & "  "
            ElseIf ReportFilters(0) = "Delivery Note" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Delivery_Note) & "" & "  "
            ElseIf ReportFilters(0) = "Purchase Quotation" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Purchase_Quotation) & "" & "  "
            ElseIf ReportFilters(0) = "Purchase Order" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseOrder) & "" & "  "
            ElseIf ReportFilters(0) = "Material Receipt Note" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Mat_Receipt_Note) & "" & "  "
            ElseIf ReportFilters(0) = "Job Work Transfer" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Job_Processing) & "" & "  "
            ElseIf ReportFilters(0) = "Purchase Requisition" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseRequisition) & "" & "  "
            ElseIf ReportFilters(0) = "Stock Transfer" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.StockTransfer) & "" & "  "
            ElseIf ReportFilters(0) = "Stock Journal" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.StockJournal) & "" & "  "
            ElseIf ReportFilters(0) = "Production" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Production) & "" & "  "
            ElseIf ReportFilters(0) = "Unassemble" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.UnAssemble) & "" & "  "
            ElseIf ReportFilters(0) = "Stock Verification" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Stock_Verification) & "" & "  "
            ElseIf ReportFilters(0) = "Packing List" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.PackingList) & "" & "  "
            ElseIf ReportFilters(0) = "Gate Pass In" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Gate_Pass_IN) & "" & "  "
            ElseIf ReportFilters(0) = "Gate Pass Out" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Gate_Pass_OUT) & "" & "  "
            ElseIf ReportFilters(0) = "QC Material In" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.QC_Material_IN) & "" & "  "
            ElseIf ReportFilters(0) = "QC Material Out" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.QC_Material_OUT) & "" & "  "
            ElseIf ReportFilters(0) = "Indent" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Indent) & "" & "  "
            ElseIf ReportFilters(0) = "Work Order" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Work_Order) & "" & "  "
            ElseIf ReportFilters(0) = "Internal Challan Out (ICO)" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.InternalChallanOut) & "" & "  "
            ElseIf ReportFilters(0) = "Internal Challan In (ICI)" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.InterStockTransfer) & "" & "  "
            ElseIf ReportFilters(0) = "Job Card" Then
                sqlstring = sqlstring & " and seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Job_Worker_Challan_New) & "" & "  "

            End If
        End If
        ' Sorting by the stored number and then the date places vouchers that share a number next
        ' to each other, earliest first, so duplicates show as adjacent rows.
        sqlstring = sqlstring & " order by vchno,dated"

        ' The recordset created here is replaced by the one the executor returns. It is then read
        ' forward only, through EOF and MoveNext.
        Dim dtaDTTran As New ADODB.Recordset
        dtaDTTran = QueryExecutor.RunSqlQueryReturn(sqlstring, 1)

        tmpCnt = 1
        Dim tmpvchno = "33333333"
        Dim tmpvchcode As Long = -1
        ' Outer pass: one iteration per candidate voucher, each of which is compared against the
        ' complete set of count rows.
        Do While dtaDTTran.EOF = False

            ' Clears the slots common to both layouts, so a row added for this candidate never
            ' carries the previous candidate's date, series or number.
            ListItm(0) = ""
            ListItm(1) = ""
            ListItm(2) = ""
            ListItm(3) = ""

            ' Count query: the number of tran1 rows per trimmed number within the same type or
            ' series. It has no date or blank-number condition, so a voucher inside the range is
            ' reported when its number also appears on a voucher outside the range. The text never
            ' depends on the current candidate, so every outer pass runs the same query and gets
            ' the same counts.
            Dim occurence_string = "select trim(vchno) as vch,count(vchno) as occurence from tran1 where "

            ' Mirrors the candidate query's filter ladder but starts the where clause directly,
            ' without "and". The two ladders must stay in step, or the counts will cover a
            ' different set of vouchers than the candidates.
            If ReportFilters(1) = "--All Series--" Then
                If ReportFilters(0) = "Payment" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Payment & " "
                ElseIf ReportFilters(0) = "Receipt" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Receipt & "  "
                ElseIf ReportFilters(0) = "Contra" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Contra & "  "
                ElseIf ReportFilters(0) = "Journal" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Journal & "  "
                ElseIf ReportFilters(0) = "Credit Note" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.CreditNote & "  "
                ElseIf ReportFilters(0) = "Debit Note" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.DebitNote & "  "
                ElseIf ReportFilters(0) = "Sales" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Sales & "  "
                ElseIf ReportFilters(0) = "Purchase" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Purchase & "  "
                ElseIf ReportFilters(0) = "Purchase Return" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.PurchaseReturn & "  "
                ElseIf ReportFilters(0) = "Sale Return" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.SalesReturn & "  "
                ElseIf ReportFilters(0) = "Sale Quotation" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Sale_Quotation & "  "
                ElseIf ReportFilters(0) = "Sale Order" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.SalesOrder & "  "
                ElseIf ReportFilters(0) = "Delivery Note" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Delivery_Note & "  "
                ElseIf ReportFilters(0) = "Purchase Quotation" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Purchase_Quotation & "  "
                ElseIf ReportFilters(0) = "Purchase Order" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.PurchaseOrder & "  "
                ElseIf ReportFilters(0) = "Material Receipt Note" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Mat_Receipt_Note & "  "
                ElseIf ReportFilters(0) = "Job Work Transfer" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Job_Processing & "  "
                ElseIf ReportFilters(0) = "Purchase Requisition" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.PurchaseRequisition & "  "
                ElseIf ReportFilters(0) = "Stock Transfer" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.StockTransfer & "  "
                ElseIf ReportFilters(0) = "Stock Journal" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.StockJournal & "  "
                ElseIf ReportFilters(0) = "Production" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Production & "  "
                ElseIf ReportFilters(0) = "Unassemble" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.UnAssemble & "  "
                ElseIf ReportFilters(0) = "Stock Verification" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Stock_Verification & "  "
                ElseIf ReportFilters(0) = "Packing List" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.PackingList & "  "
                ElseIf ReportFilters(0) = "Gate Pass In" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Gate_Pass_IN & "  "
                ElseIf ReportFilters(0) = "Gate Pass Out" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Gate_Pass_OUT & "  "
                ElseIf ReportFilters(0) = "QC Material In" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.QC_Material_IN & "  "
                ElseIf ReportFilters(0) = "QC Material Out" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.QC_Material_OUT & "  "
                ElseIf ReportFilters(0) = "Indent" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Indent & "  "
                ElseIf ReportFilters(0) = "Work Order" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Work_Order & "  "
                ElseIf ReportFilters(0) = "Internal Challan Out (ICO)" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.InternalChallanOut & "  "
                ElseIf ReportFilters(0) = "Internal Challan In (ICI)" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.InterStockTransfer & "  "
                ElseIf ReportFilters(0) = "Job Card" Then
                    occurence_string = occurence_string & " vchtype=" & VchType.Job_Worker_Challan_New & "  "
                End If
            Else
                ' Series mode again filters only by the resolved series code. The counts therefore
                ' include every voucher type stored under that code.
                If ReportFilters(0) = "Payment" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Payment) & "" & ""
                ElseIf ReportFilters(0) = "Receipt" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Receipt) & "" & ""
                ElseIf ReportFilters(0) = "Contra" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Contra) & "" & ""
                ElseIf ReportFilters(0) = "Journal" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Journal) & "" & ""
                ElseIf ReportFilters(0) = "Credit Note" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.CreditNote) & "" & ""
                ElseIf ReportFilters(0) = "Debit Note" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.DebitNote) & "" & ""
                ElseIf ReportFilters(0) = "Sales" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Sales) & "" & ""
                ElseIf ReportFilters(0) = "Purchase" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Purchase) & "" & ""
                ElseIf ReportFilters(0) = "Purchase Return" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseReturn) & "" & ""
                ElseIf ReportFilters(0) = "Sale Return" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.SalesReturn) & "" & ""
                ElseIf ReportFilters(0) = "Sale Quotation" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Sale_Quotation) & "" & "  "
                ElseIf ReportFilters(0) = "Sale Order" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.SalesOrder) & "" & "  "
                ElseIf ReportFilters(0) = "Delivery Note" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Delivery_Note) & "" & "  "
                ElseIf ReportFilters(0) = "Purchase Quotation" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Purchase_Quotation) & "" & "  "
                ElseIf ReportFilters(0) = "Purchase Order" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseOrder) & "" & "  "
                ElseIf ReportFilters(0) = "Material Receipt Note" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Mat_Receipt_Note) & "" & "  "
                ElseIf ReportFilters(0) = "Job Work Transfer" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Job_Processing) & "" & "  "
                ElseIf ReportFilters(0) = "Purchase Requisition" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseRequisition) & "" & "  "
                ElseIf ReportFilters(0) = "Stock Transfer" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.StockTransfer) & "" & "  "
                ElseIf ReportFilters(0) = "Stock Journal" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.StockJournal) & "" & "  "
                ElseIf ReportFilters(0) = "Production" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Production) & "" & "  "
                ElseIf ReportFilters(0) = "Unassemble" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.UnAssemble) & "" & "  "
                ElseIf ReportFilters(0) = "Stock Verification" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Stock_Verification) & "" & "  "
                ElseIf ReportFilters(0) = "Packing List" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.PackingList) & "" & "  "
                ElseIf ReportFilters(0) = "Gate Pass In" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Gate_Pass_IN) & "" & "  "
                ElseIf ReportFilters(0) = "Gate Pass Out" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Gate_Pass_OUT) & "" & "  "
                ElseIf ReportFilters(0) = "QC Material In" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.QC_Material_IN) & "" & "  "
                ElseIf ReportFilters(0) = "QC Material Out" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.QC_Material_OUT) & "" & "  "
                ElseIf ReportFilters(0) = "Indent" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Indent) & "" & "  "
                ElseIf ReportFilters(0) = "Work Order" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Work_Order) & "" & "  "
                ElseIf ReportFilters(0) = "Internal Challan Out (ICO)" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.InternalChallanOut) & "" & "  "
                ElseIf ReportFilters(0) = "Internal Challan In (ICI)" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.InterStockTransfer) & "" & "  "
                ElseIf ReportFilters(0) = "Job Card" Then
                    occurence_string = occurence_string & " seriescode = " & MasterSeriesName2Code(ReportFilters(1), VchType.Job_Worker_Challan_New) & "" & "  "
                End If
            End If
            ' Grouping is on the trimmed vchno, the same value that is selected, so counts are per
            ' trimmed number and are compared against the trimmed number.
            occurence_string = occurence_string & " group by trim(vchno)"
            Dim dtaocc As New ADODB.Recordset
            ' A fresh count recordset per candidate, so each inner scan starts at the first group.
            dtaocc = QueryExecutor.RunSqlQueryReturn(occurence_string, 1)

            ' Scans every count row for each candidate, so the work grows with candidates times
            ' distinct numbers. Because grouping yields one row per trimmed number, at most one
            ' count row can match, and each duplicate candidate is added exactly once.
            Do While dtaocc.EOF = False
                ' This check always passes for candidate rows, since blank and null numbers were
                ' excluded by the candidate query. The MoveNext that advances this scan sits
                ' inside this branch.
                If IsDBNull(dtaDTTran.Fields("vch").Value) = False Then


                    ' Worked example: candidates A1 (earlier date), A1 (later date) and B2 give
                    ' count rows A1=2 and B2=1. Each A1 candidate meets the A1=2 row and is
                    ' listed. B2 never passes this test and produces no row.
                    If dtaocc.Fields("occurence").Value > 1 Then
                        ' Compares two trimmed values, so padding spaces in the stored numbers do
                        ' not hide a duplicate.
                        If dtaDTTran.Fields("vch").Value = dtaocc.Fields("vch").Value Then

                            ' The branch choice must match the column layout chosen at the top, or
                            ' values would land under the wrong headers.
                            If ReportFilters(1) = "--All Series--" Then
                                If Comp_CompanyDateType = ApplicationDateType Then
                                    ListItm(0) = GetFormatedDateString(dtaDTTran.Fields("dated").Value)
                                Else
                                    ListItm(0) = Format(dtaDTTran.Fields("dated").Value, "dd-MM-yyyy")
                                End If

                                ' Concatenating with an empty string turns a NULL lookup result
                                ' into an empty string, so a voucher with an unknown series or
                                ' party still lists.
                                ListItm(1) = dtaDTTran.Fields("series").Value & ""
                                ListItm(2) = dtaDTTran.Fields("vch").Value
                                ListItm(3) = dtaDTTran.Fields("party").Value & ""
                                ' Amount is formatted by the project's number formatter using the
                                ' shared CurrencyDecimalPlace setting, unlike the raw date in the
                                ' Reason column.
                                ListItm(4) = FormatIndianNumberString(dtaDTTran.Fields("amount").Value, CurrencyDecimalPlace)
                                ' Reason shows the raw dated value through VB's default
                                ' date-to-string conversion. Its format can therefore differ from
                                ' the Date column, which uses the formatting choice made above.
                                ListItm(5) = "Used on : " & dtaDTTran.Fields("dated").Value
                                lvItem = New ListViewItem(ListItm)
                                MastList.Items.Add(lvItem)

                            Else
                                ' Single-series layout: the same values as above without the
                                ' series name, so every field moves one slot left and slot 5 is
                                ' not assigned.
                                If Comp_CompanyDateType = ApplicationDateType Then
                                    ListItm(0) = GetFormatedDateString(dtaDTTran.Fields("dated").Value)
                                Else
                                    ListItm(0) = Format(dtaDTTran.Fields("dated").Value, "dd-MM-yyyy")
                                End If

                                ' vch is assigned without & "" because the candidate query never
                                ' returns it as null.
                                ListItm(1) = dtaDTTran.Fields("vch").Value
                                ListItm(2) = dtaDTTran.Fields("party").Value & ""
                                ListItm(3) = FormatIndianNumberString(dtaDTTran.Fields("amount").Value, CurrencyDecimalPlace)
                                ' Same raw-date reason text as the all-series layout, here in slot
                                ' 4 because this layout has no series column.
                                ListItm(4) = "Used on : " & dtaDTTran.Fields("dated").Value
                                lvItem = New ListViewItem(ListItm)
                                MastList.Items.Add(lvItem)

                            End If

                        End If

                    End If
                    ' Advances the count scan. Every count row is visited for each candidate,
                    ' matching or not.
                    dtaocc.MoveNext()
                End If

            Loop
            ' Moves to the next candidate only after its full count scan has finished.
            dtaDTTran.MoveNext()

        Loop

        ' Leaves the same two flags set and the progress bar hidden, just as the early-exit path
        ' does, so callers see the same end state either way. This method never shows or advances
        ' the progress bar.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
    End Sub

End Class
