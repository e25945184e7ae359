' Builds a bill-wise salesman commission report into a details ListView. One query lists the
' vouchers in the date range that pass the account, voucher-type and salesman filters. For each of
' those vouchers a second query groups its tran2 lines by salesman to get sale amount, commission
' basis and commission. Columns are added first, and the row code must fill the shared string
' array p in the same column order, moving an index forward past each optional column. Running
' footer totals are kept per column in Throw_Total_Footer and then passed, with the filled list,
' to StockValuationReport.CalculateAccountTotal. ReportReload and the reportAbort option decide
' whether a call rebuilds the list, leaves it as it is, or stops partway.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System
Imports ADODB
Imports System.Data.OleDb
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 account scope, 1 group name, 2 account or category
    ''' name, 3 and 4 from and to dates, 5 "Y" to add vchtype 3 and 10 beside 9 and 2, 6 "Y" for a
    ''' quantity column, 7 quantity unit, 8 voucher type, 9 salesman choice, 10 "Y" to show voucher
    ''' cells once per voucher, 11 "Y" for one row per item. ByRef lets the caller see ReportReload
    ''' become True and the footer array replaced at the end.
    ''' </summary>
    Public Sub LoadSalemanBillWise(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim StockItemname As String
        Dim StockItemField As String
        ' Holds the vchcode of the voucher whose fixed cells were last written. It is 0 at the
        ' start of each call and is set only when filter 10 is "Y", so the voucher cells are
        ' skipped only in that mode.
        Dim AccountCode As Long
        Dim FieldName As String
        Dim ItemField As String
        Dim SpaceStr As String
        Dim SearchCode As String
        Dim Item As System.Windows.Forms.ListViewItem
        Dim InsertTotalAmount As Double
        Dim ItemCnt As Integer
        Dim ColCount As Integer
        ' SMCheck is the configured number of salesmen. It is held as Object and compared
        ' late-bound with 1, 2 and 3. It decides both the column groups and the shape of the
        ' per-voucher query. Any other count adds no salesman groups and sets no SM flag.
        Dim SMCheck As Object
        ' When non-zero, the commission basis comes from each tran2 line (v90, v91, v92) and is
        ' part of the grouping. When zero, the basis is looked up from the salesman's master1 row.
        Dim SepComm As Object
        Dim fldName, toFldName As String
        Dim rsTran As ADODB.Recordset
        Dim rsItemName As ADODB.Recordset
        ' Go by use, not by name: SMCommAmount, SMPurchaseAmount and SMSale hold the commission
        ' for salesman 1, 2 and 3 on the current row. SMSaleAmount, SMPurItemName and SMPartyName
        ' hold their commission basis text.
        Dim SMSaleValue As Double
        Dim SMPurchaseValue As Double
        Dim SMCommAmount As Double
        Dim SMPurchaseAmount As Double
        Dim SMSale As Double
        Dim SMSaleAmount As String
        Dim SMPurItemName As String
        Dim SMPartyName As String
        Dim SMItemName As String
        ' These hold the key of the last salesman block written for positions 1 to 3. They are
        ' compared only when all salesmen are shown and two or three are configured, so that a
        ' block matching the previous row is blanked.
        Dim CheckCode1 As Long
        Dim CheckCode2 As Long
        Dim CheckCode3 As Long
        ' True when that salesman's commission setting is the exact text "Voucher Level". In that
        ' case the inner query takes commission from a tran1 sum for the whole voucher instead of
        ' summing the grouped tran2 lines.
        Dim AppSM1 As Boolean
        Dim AppSM2 As Boolean
        Dim AppSM3 As Boolean
        ' Set for each salesman position up to the configured count. They guard reads of the s1,
        ' s2 and s3 columns, which the inner query only selects for those positions.
        Dim SM1 As Boolean
        Dim SM2 As Boolean
        Dim SM3 As Boolean
        Dim ColCount1 As Integer
        ' One row's cell texts, indexed by column. The same array is reused for every list row and
        ' handed to the ListViewItem constructor.
        Dim p() As String


        ' A checked refresh box with ReportReload already True leaves the current list untouched.
        ' The method only sets the same two finished flags a full load sets at its end, hides the
        ' progress bar and pumps pending messages.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before building so that a later call with the refresh box checked takes the
            ' branch above. Because the argument is ByRef, the caller keeps this state between
            ' calls and must reset it to force another build.
            ReportReload = True

            LableHading.Text = "Bill wise Commission Report"
            ' Both rows and columns are cleared because the column set depends on this run's
            ' filters and salesman settings.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The heading helper gets the header labels, footer labels and footer array before any
            ' column or row is added. Lbl_Header4 and Lbl_Header5 are written again further down.
            StockValuationReport.UpdateReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            SMCheck = AppGlobals.AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman
            SepComm = AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMSepComm

            ' The five fixed columns always come first. The row code relies on them filling p(0)
            ' to p(4): date, type, number, party and bill amount.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)

            ' Optional columns follow in a fixed order: item name, then quantity, then salesman
            ' groups. The row code writes cells in that same order, so moving a column here means
            ' moving its cell code too.
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Items Name", 330, HorizontalAlignment.Left)
            End If

            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
            End If
            ' With ALL, one four-column group (name, sale amount, commission basis, commission
            ' amount) is added per configured salesman. For example, two salesmen give 5 fixed
            ' columns plus 8 salesman columns, before any optional ones.
            If ReportFilters(9) = "ALL" Then
                If SMCheck = 1 Then
                    MastList.Columns.Add("SalesMan 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                ElseIf SMCheck = 2 Then
                    MastList.Columns.Add("SalesMan 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("SalesMan 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                ElseIf SMCheck = 3 Then
                    MastList.Columns.Add("SalesMan 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("SalesMan 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("SalesMan 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                End If
            Else
                ' A single chosen salesman gets one group under its own number. Any value of
                ' filter 9 other than ALL or these three labels adds no salesman columns at all.
                If ReportFilters(9) = "SaleMan 1" Then
                    MastList.Columns.Add("SalesMan 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "SaleMan 2" Then
                    MastList.Columns.Add("SalesMan 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "SaleMan 3" Then
                    MastList.Columns.Add("SalesMan 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                End If
            End If

            ' This gives 21 slots. The widest layout needs 19: 5 fixed columns, item, quantity,
            ' and three groups of four.
            ReDim p(20)

            ' List properties and page fitting are applied only after every column exists, because
            ' both work on the finished column set.
            StockValuationReport.SetListViewProperty("SalemanBillWise", MastList)
            StockValuationReport.FitToPageWidth(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            InsertTotalAmount = 0
            SMItemName = ""


            ' In item mode SMItemName is "-1", otherwise it is empty. It is joined in front of the
            ' keys stored in CheckCode1 to CheckCode3 after each salesman block.
            If ReportFilters(11) = "Y" Then
                SMItemName = "-1"
            End If

            ' Lbl_Header4 describes the account scope, using the group name from slot 1 or the
            ' account or category name from slot 2. An unknown scope leaves the label as the
            ' heading helper set it.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "Account Name : All Account "
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Account Group :  " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Account Name  :  " & ReportFilters(2)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header4.Text = "Account Name : Selected Account "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Account Category  :  " & ReportFilters(2)
            End If

            ' The date range uses the company's entry-date formatter when the company date type
            ' matches DateFormatTag. Otherwise it uses a fixed day-month-year pattern with dashes.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header5.Text = "From : " & StockValuationReport.GetEntryDate(ReportFilters(3)) & " To : " & StockValuationReport.GetEntryDate(ReportFilters(4))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If


            SearchCode = ""
            ItemCnt = 0
            ' The type list starts with "-1" so the IN clause is never empty. For example, with
            ' only SMSale and SMReceipt on and filter 5 not "Y", it becomes "-1,9,14", and with no
            ' flags on it stays "-1" and matches no real type.
            fldName = "-1"
            ' Filter 5 "Y" pairs 3 with 9 and 10 with 2 for sales and purchases. Payment (19) and
            ' receipt (14) are the same in both branches.
            If ReportFilters(5) = "Y" Then
                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMSale Then
                    fldName = fldName & ",9,3"
                End If

                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPurchase Then
                    fldName = fldName & ",2,10"
                End If


                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPayment Then
                    fldName = fldName & ",19"
                End If


                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMReceipt Then
                    fldName = fldName & ",14"
                End If
            Else
                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMSale Then
                    fldName = fldName & ",9"
                End If

                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPurchase Then
                    fldName = fldName & ",2"
                End If

                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPayment Then
                    fldName = fldName & ",19"
                End If

                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMReceipt Then
                    fldName = fldName & ",14"
                End If
            End If

            ' ALL uses the list built from the settings above. A named type is used whether or not
            ' its settings flag is on. Any other value leaves toFldName unset, which adds nothing
            ' to the query, so no type condition applies.
            If ReportFilters(8) = "ALL" Then
                toFldName = " and  t2.vchtype  in (" & fldName & ")  "
            ElseIf ReportFilters(5) = "Y" Then
                If ReportFilters(8) = "SALE" Then
                    toFldName = " and  t2.vchtype in(3,9) "
                ElseIf ReportFilters(8) = "PURCHASE" Then
                    toFldName = " and  t2.vchtype in(10,2) "
                ElseIf ReportFilters(8) = "RECEIPT" Then
                    toFldName = " and  t2.vchtype = " & 14
                ElseIf ReportFilters(8) = "PAYMENT" Then
                    toFldName = " and  t2.vchtype = " & 19
                End If
            Else
                If ReportFilters(8) = "SALE" Then
                    toFldName = " and  t2.vchtype = " & 9
                ElseIf ReportFilters(8) = "PURCHASE" Then
                    toFldName = " and  t2.vchtype = " & 2
                ElseIf ReportFilters(8) = "RECEIPT" Then
                    toFldName = " and  t2.vchtype = " & 14
                ElseIf ReportFilters(8) = "PAYMENT" Then
                    toFldName = " and  t2.vchtype = " & 19
                End If
            End If

            FieldName = ""
            ItemField = ""
            SpaceStr = ""

            ' In item mode, tran2.mastercode1 is selected and grouped, with its master1 name as
            ' Iname. Each item of a voucher then becomes its own rsTran row, and the inner query
            ' is narrowed to that item.
            If ReportFilters(11) = "Y" Then
                FieldName = ",t2.mastercode1"
                ItemField = ",(select name from master1 where code = t2.mastercode1) as Iname"

            End If

            ' There is one row per voucher (and per item in item mode). Each row has series, date,
            ' code, type and number, tran1's amount, the summed quantity columns v145, v146 and
            ' v147 as main, alt and sub quantity, and the party name from master1 by tran1.v1.
            StockItemField = "select t2.seriescode" & FieldName & ItemField & ",t2.dated,t2.vchcode,t2.vchtype,t2.vchno,t1.amount,sum(t2.v145) as mainqty,sum(t2.v146) as altqty,sum(t2.v147) as subqty,(select m.name from master1 as m where m.code=t1.v1) as pname"
            StockItemField = StockItemField + " from tran2 as t2 Right join  tran1 as  t1 on t1.vchcode = t2.vchcode "
            ' Vouchers of vchtype 16 are kept only when tran1.v15 is non-zero. Every other type
            ' passes this condition and then meets the voucher-type condition.
            StockItemField = StockItemField & " where  ( (t1.v15<>0 and t1.vchtype=16) or t1.vchtype <> 16 ) " & toFldName

            ' The range uses Between, so both end dates are included. Dates go through
            ' SqlFormatter for the database's literal syntax. The inner queries use the same two
            ' bounds with >= and <=.
            StockItemField = StockItemField & " and t2.dated Between " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and  " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""

            ' The account scope always filters on tran1.v1. ONE resolves the name to a code.
            ' SELECTED inserts the prepared TempSelectedAccount text as an in-list. GROUP uses
            ' master1 rows under the groups from GetMasterGroup, with -1 appended to that list.
            ' CATEGORY uses mastercategory membership.
            If ReportFilters(0) = "ONE" Then
                StockItemField = StockItemField & " and t1.v1= " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            ElseIf ReportFilters(0) = "SELECTED" Then
                StockItemField = StockItemField & " and t1.v1 in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ") "
            ElseIf ReportFilters(0) = "GROUP" Then
                StockItemField = StockItemField & " and t1.v1 in (select code from master1 where parentgrp in ( " & StockValuationReport.GetMasterGroup(ReportFilters(1), False) & "-1) ) "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                StockItemField = StockItemField & " and t1.v1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
            End If

            ' Only with ALL are vouchers without a salesman dropped. A line is kept when any
            ' configured salesman code among v84, v85 and v86 is non-zero. A single chosen
            ' salesman adds no such condition here.
            If ReportFilters(9) = "ALL" Then
                If SMCheck = 1 Then
                    StockItemField = StockItemField + " and t2.v84 <> 0 "
                ElseIf SMCheck = 2 Then
                    StockItemField = StockItemField + "  and (t2.v84 <> 0 or t2.v85 <> 0) "
                ElseIf SMCheck = 3 Then
                    StockItemField = StockItemField + "  and (t2.v84 <> 0 or t2.v85 <> 0 or t2.v86 <> 0) "
                End If
            End If

            ' t1.amount and t1.v1 are grouped so the selected amount and party lookup are valid.
            ' Ordering by date, number and code keeps all rows of one voucher together, which the
            ' previous-row checks on AccountCode and CheckCode need.
            StockItemField = StockItemField & " group by t2.seriescode,t2.dated,t2.vchcode,t2.vchtype,t2.vchno,t1.amount,t1.v1" & FieldName
            StockItemField = StockItemField + " order by t2.dated,t2.vchno,t2.vchcode"


            rsTran = New ADODB.Recordset
            ' Every later step reads the current row of this recordset, including vchcode and
            ' vchtype when the inner query is built.
            rsTran = AppGlobals.QueryExecutor.RunSqlQueryReturn(StockItemField, 1)

            ' The counter is reset so the bar runs from the first voucher of this load. It is kept
            ' outside this method.
            ProgressCounter = 1
            AppSM1 = False
            AppSM2 = False
            AppSM3 = False

            ' Each position is checked on its own, so salesman 1 can be at voucher level while
            ' salesman 2 sums line commission.
            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp1 = "Voucher Level" Then
                AppSM1 = True
            End If

            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp2 = "Voucher Level" Then
                AppSM2 = True
            End If

            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp3 = "Voucher Level" Then
                AppSM3 = True
            End If


            ' -1 as a start value keeps the first salesman block of the load from being treated as
            ' a repeat.
            CheckCode1 = -1
            CheckCode2 = -1
            CheckCode3 = -1

            SM1 = False
            SM2 = False
            SM3 = False


            ' The flags follow the configured count, not filter 9. The reading code below still
            ' picks columns by filter 9 first and then by these flags.
            If SMCheck = 1 Then
                SM1 = True

            ElseIf SMCheck = 2 Then
                SM1 = True
                SM2 = True
            ElseIf SMCheck = 3 Then
                SM1 = True
                SM2 = True
                SM3 = True
            End If

            ' ColCount is the write index for the salesman cells. It is reset here and again for
            ' each voucher and each inner row.
            ColCount = 0

            rsItemName = New ADODB.Recordset
            ' Painting is suspended while rows are added. Both the normal end and the abort exit
            ' call EndUpdate.
            MastList.BeginUpdate()
            ' The loop runs only when RecordCount reports a positive count. If it does not, the
            ' list keeps its headers and no rows, and the totals step still runs.
            If rsTran.RecordCount > 0 Then
                Do While Not rsTran.EOF
                    ' This is checked once per voucher, before that voucher's rows. On True the
                    ' list is let paint again and the method returns: rows already added stay in
                    ' the list, and the steps after the loop (footer totals, hiding the progress
                    ' bar) do not run. The flag must be False when a load starts, or the first
                    ' voucher exits.
                    If StockValuationReport.ReportOptions.reportAbort Then MastList.EndUpdate() : Exit Sub

                    ' Example: with 8 vouchers, the third gives 3/8*100 = 37.5, and CInt rounds
                    ' half to even, giving 38. The first gives 12.5, which rounds to 12, and the
                    ' last gives exactly 100.
                    PrgressBar.Value = (CInt(ProgressCounter / rsTran.RecordCount * 100))
                    ProgressCounter += 1

                    ' Clears the shared cells before this voucher's inner query, so text from the
                    ' previous voucher cannot appear in its rows.
                    p(0) = ""
                    p(1) = ""
                    p(2) = ""
                    p(3) = ""
                    p(4) = ""
                    p(5) = ""
                    p(6) = ""
                    p(7) = ""
                    p(8) = ""
                    p(9) = ""
                    p(10) = ""
                    p(11) = ""
                    p(12) = ""
                    p(13) = ""
                    p(14) = ""
                    p(15) = ""
                    p(16) = ""
                    p(17) = ""

                    ' Reset per voucher. It is set from the voucher amount further down but is not
                    ' read when cells are built.
                    InsertTotalAmount = 0
                    ' Two query families follow. With a separate basis, grouping includes the
                    ' basis columns v90, v91 and v92 from each line. Without it, the basis is a
                    ' master1 lookup per salesman and grouping uses only the salesman codes.
                    If SepComm <> 0 Then
                        If ReportFilters(9) = "ALL" Then
                            If SMCheck = 1 Then
                                ' With one salesman: the sale amount is sum(v151) and the taxable
                                ' value sum(v45) for the lines of each salesman-and-basis pair in
                                ' the voucher. The salesman name comes from master1 by code v84.
                                StockItemname = "select sum(v45) as taxableval,sum(v151) as s1saleamt "
                                If AppSM1 = True Then
                                    ' At voucher level, the commission is the sum of tran1.v10
                                    ' over rows with the same voucher code, type and series. Every
                                    ' salesman row of that voucher therefore shows the same
                                    ' figure. Otherwise it is sum(v93) over only the grouped
                                    ' lines.
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s1commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
                                End If

                                StockItemname = StockItemname + " from tran2 where "
                                ' The voucher is matched by code and type from the current rsTran
                                ' row. Only trantype 1 lines inside the report dates are read,
                                ' which keeps the inner sums within the outer query's range.
                                StockItemname = StockItemname + "   vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & " and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                                ' In item mode, sums cover only the lines of the item of the
                                ' current rsTran row. This gives one set of salesman figures per
                                ' item row.
                                If ReportFilters(11) = "Y" Then
                                    StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                                End If

                                StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v84,v90 "
                            ElseIf SMCheck = 2 Then
                                ' With two salesmen, s1saleamt and s2saleamt are the same
                                ' sum(v151) over the grouped lines. Both salesmen in a row
                                ' therefore show the same sale amount.
                                StockItemname = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,sum(v151)  as s2saleamt "
                                If AppSM1 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s1commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
                                End If

                                If AppSM2 = True Then
                                    ' Salesman 2 at voucher level sums tran1.v17. Otherwise it
                                    ' sums its line commission v94.
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91, (select sum(v17) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
                                End If

                                StockItemname = StockItemname + " from tran2 where "
                                StockItemname = StockItemname + "   vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & " and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                                If ReportFilters(11) = "Y" Then
                                    StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                                End If


                                ' Grouping by both codes and both bases gives one inner row per
                                ' distinct combination. For example, lines carrying salesman pairs
                                ' (5,7) and (5,8) give two rows, and salesman 1's block then
                                ' repeats on the second.
                                StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v84,v85,v90,v91 "

                            ElseIf SMCheck = 3 Then
                                ' With three salesmen, salesman 3 uses code v86 and basis v92. Its
                                ' commission is either tran1.v22 at voucher level or the line sum
                                ' of v95.
                                StockItemname = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,sum(v151)  as s3saleamt "

                                If AppSM1 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s1commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
                                End If

                                If AppSM2 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91, (select sum(v17) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
                                End If

                                If AppSM3 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,(select sum(v22) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s3commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,sum(v95) as s3commamt"
                                End If

                                StockItemname = StockItemname + " from tran2 where "
                                StockItemname = StockItemname + "   vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & " and trantype = 1  " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""
                                If ReportFilters(11) = "Y" Then
                                    StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                                End If

                                StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v84,v85,v86,v90,v91,v92 "
                            End If


                        ElseIf ReportFilters(9) = "SaleMan 1" Then
                            ' A single chosen salesman selects only that position's name, code,
                            ' basis and commission. The aliases keep the s1, s2 or s3 prefix, so
                            ' the reading code finds the column it expects.
                            StockItemname = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty "
                            If AppSM1 = True Then
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s1commamt"
                            Else
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
                            End If
                            StockItemname = StockItemname + " from tran2 where "
                            StockItemname = StockItemname + "  vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & "  and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                            If ReportFilters(11) = "Y" Then
                                StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                            End If


                            StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v84,v90 "

                        ElseIf ReportFilters(9) = "SaleMan 2" Then
                            ' Salesman 2 alone: sale amount is sum(v151) under the s2saleamt
                            ' alias. Commission is either tran1.v17 or the line sum of v94.
                            StockItemname = "select sum(v45) as taxableval,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty "
                            If AppSM2 = True Then
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91, (select sum(v17) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
                            Else
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
                            End If
                            StockItemname = StockItemname + " from tran2 where "
                            StockItemname = StockItemname + "  vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & "  and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                            If ReportFilters(11) = "Y" Then
                                StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                            End If
                            StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v85,v91 "
                        ElseIf ReportFilters(9) = "SaleMan 3" Then
                            ' Salesman 3 alone: sale amount is sum(v151) under s3saleamt.
                            ' Commission is either tran1.v22 or the line sum of v95.
                            StockItemname = "select sum(v45) as taxableval,sum(v151) as s3saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty "
                            If AppSM3 = True Then
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,(select sum(v22) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s3commamt"
                            Else
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,sum(v95) as s3commamt"
                            End If
                            StockItemname = StockItemname + " from tran2 where "
                            StockItemname = StockItemname + "  vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & "  and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                            If ReportFilters(11) = "Y" Then
                                StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                            End If
                            StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v86,v92 "
                        End If
                    Else
                        ' Without a separate basis, the basis is v1 of the master1 row with
                        ' mastertype 19 and the salesman's code. It is aliased as v90, v91 or v92
                        ' so the reading code is the same in both families. Grouping uses only the
                        ' salesman codes, so each distinct salesman gives one row.
                        If ReportFilters(9) = "ALL" Then
                            If SMCheck = 1 Then
                                StockItemname = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty "
                                If AppSM1 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s1commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
                                End If
                                StockItemname = StockItemname + " from tran2 where "
                                StockItemname = StockItemname + "   vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & "  and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                                If ReportFilters(11) = "Y" Then
                                    StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                                End If

                                ' Grouping only by v84 gives at most one inner row per salesman in
                                ' the voucher, since the basis is fixed per salesman in this
                                ' family.
                                StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v84 "
                            ElseIf SMCheck = 2 Then
                                StockItemname = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty "
                                If AppSM1 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s1commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
                                End If

                                If AppSM2 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,(select sum(v17) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
                                End If
                                StockItemname = StockItemname + " from tran2 where "
                                StockItemname = StockItemname + "  vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & "  and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                                If ReportFilters(11) = "Y" Then
                                    StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                                End If


                                ' One inner row per distinct pair of salesman 1 and 2 codes in the
                                ' voucher.
                                StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v84,v85 "
                            ElseIf SMCheck = 3 Then
                                StockItemname = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,sum(v151)  as s3saleamt "
                                If AppSM1 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s1commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
                                End If

                                If AppSM2 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,(select sum(v17) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
                                End If

                                If AppSM3 = True Then
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,(select sum(v22) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s3commamt"
                                Else
                                    StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,sum(v95) as s3commamt"
                                End If


                                StockItemname = StockItemname + " from tran2 where "
                                StockItemname = StockItemname + "  vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & "  and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                                If ReportFilters(11) = "Y" Then
                                    StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                                End If

                                ' One inner row per distinct triple of salesman codes in the
                                ' voucher.
                                StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v84,v85,v86 "
                            End If


                        ElseIf ReportFilters(9) = "SaleMan 1" Then
                            ' Single-salesman query for the master1 basis family. It has the same
                            ' columns as the other family, with the basis taken from the
                            ' salesman's master row.
                            StockItemname = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty "
                            If AppSM1 = True Then
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s1commamt"
                            Else
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
                            End If

                            StockItemname = StockItemname + " from tran2 where "
                            StockItemname = StockItemname + "  vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & "  and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                            If ReportFilters(11) = "Y" Then
                                StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                            End If
                            StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v84 "
                        ElseIf ReportFilters(9) = "SaleMan 2" Then
                            ' Salesman 2 alone in the master1 basis family, grouped by its code
                            ' v85 only.
                            StockItemname = "select sum(v45) as taxableval,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty "
                            If AppSM2 = True Then
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,(select sum(v17) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
                            Else
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
                            End If

                            StockItemname = StockItemname + " from tran2 where "
                            StockItemname = StockItemname + "  vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & "  and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                            If ReportFilters(11) = "Y" Then
                                StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                            End If
                            StockItemname = StockItemname + " group by vchcode,vchtype,seriescode,v85 "
                        ElseIf ReportFilters(9) = "SaleMan 3" Then
                            ' Salesman 3 alone in the master1 basis family, grouped by its code
                            ' v86 only.
                            StockItemname = "select sum(v45) as taxableval,sum(v151) as s3saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty "
                            If AppSM3 = True Then
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,(select sum(v22) from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s3commamt"
                            Else
                                StockItemname = StockItemname + ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,sum(v95) as s3commamt"
                            End If

                            StockItemname = StockItemname + " from tran2 where "
                            StockItemname = StockItemname + "  vchcode=" & rsTran!vchcode & " and vchtype=" & rsTran!VCHTYPE & " and trantype = 1 " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) + " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) + ""

                            If ReportFilters(11) = "Y" Then
                                StockItemname = StockItemname + " and mastercode1 = " & rsTran!Mastercode1 & ""
                            End If
                            StockItemname = StockItemname + " group by vchcode,vchtype,seriescode, v86 "
                        End If
                    End If

                    ColCount = 0
                    ColCount1 = 0
                    ' Each row of this result becomes at most one list row. A voucher with no
                    ' matching trantype 1 lines adds no rows.
                    rsItemName = AppGlobals.QueryExecutor.RunSqlQueryReturn(StockItemname, 1)

                    If rsItemName.RecordCount > 0 Then
                        Do While Not rsItemName.EOF
                            ' ColCount1 restarts at the date column for each inner row. The fixed
                            ' and optional cells are written again, or skipped, for every row.
                            ColCount1 = 0

                            p(0) = ""
                            p(1) = ""
                            p(2) = ""
                            p(3) = ""
                            p(4) = ""
                            p(5) = ""
                            p(6) = ""
                            p(7) = ""
                            p(8) = ""
                            p(9) = ""
                            p(10) = ""
                            p(11) = ""
                            p(12) = ""
                            p(13) = ""
                            p(14) = ""
                            p(15) = ""
                            p(16) = ""
                            p(17) = ""

                            ' Under Option Strict Off, the zeros given to the String variables
                            ' below become the text "0". A basis that is null in the query
                            ' therefore shows as "0" in its column.
                            SMSaleValue = 0
                            SMPurchaseValue = 0
                            SMCommAmount = 0
                            SMPurchaseAmount = 0
                            SMSale = 0
                            SMSaleAmount = 0
                            SMPurItemName = 0
                            SMPartyName = 0
                            InsertTotalAmount = 0

                            ' The first row of a voucher writes its five fixed cells. If filter 10
                            ' is "Y", later rows of the same voucher skip them, so a voucher with
                            ' two salesman rows shows date, type, number, party and amount once.
                            If Not AccountCode = rsTran!vchcode Then
                                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                    ' The date follows the same company date-type choice as the
                                    ' header range.
                                    p(ColCount1) = StockValuationReport.GetEntryDate(rsTran!Dated)
                                Else
                                    p(ColCount1) = Format(rsTran!Dated.Value, "dd-MM-yyyy")
                                End If

                                ColCount1 += 1
                                p(ColCount1) = AppGlobals.MasterData.Vchtype2ShortName(rsTran!VCHTYPE)

                                ColCount1 += 1
                                ' The voucher number is trimmed, so padding in the stored value
                                ' does not reach the list or the blank-row check.
                                p(ColCount1) = Trim(rsTran!VchNo)

                                ColCount1 += 1
                                ' A null party name leaves the cell blank but still moves the
                                ' index on, so the bill amount always lands in p(4).
                                If Not IsDBNull(rsTran!pname.Value) Then
                                    p(ColCount1) = rsTran!pname
                                    ColCount1 += 1
                                Else
                                    ColCount1 += 1
                                End If
                                ' For vchtype 3 and 10 the sign is flipped for display and for the
                                ' footer, so an amount of -1500 shows and adds as 1500. Other
                                ' types keep their stored sign.
                                If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                    p(ColCount1) = NumberToWords.FormatAmount(rsTran!amount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    ' Footer pattern used throughout: a blank slot becomes "0", is
                                    ' parsed with CDbl, the new value is added, and the result is
                                    ' stored again as text formatted to the currency decimal
                                    ' places. Without filter 10, each repeated row adds the bill
                                    ' amount again.
                                    If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                    Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + (rsTran!amount * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    p(ColCount1) = NumberToWords.FormatAmount(rsTran!amount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                    Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + rsTran!amount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                ColCount1 += 1
                            Else

                                p(ColCount1) = ""
                                p(ColCount1) = ""
                                p(ColCount1) = ""
                                p(ColCount1) = ""
                                p(ColCount1) = ""

                                ' The index jumps straight to 5. The item, quantity and salesman
                                ' cells then keep their columns while the five voucher cells stay
                                ' blank.
                                ColCount1 = 5

                            End If

                            ' The item name comes from the outer row, so it repeats on every
                            ' salesman row of the same item. A null name still moves the index on.
                            If ReportFilters(11) = "Y" Then
                                If Not IsDBNull(rsTran!Iname.Value) Then
                                    p(ColCount1) = rsTran!Iname
                                    ColCount1 += 1
                                Else
                                    ColCount1 += 1
                                End If

                            End If


                            ' Main reads mainqty, Sub reads subqty, and any other unit reads
                            ' altqty. All three come from the outer rsTran row, not from the
                            ' salesman row.
                            If ReportFilters(6) = "Y" Then
                                If ReportFilters(7) = "Main" Then
                                    ' Types 3 and 10 always flip the sign, so -4 shows as 4 and 4
                                    ' shows as -4. Other types show the absolute value: positive
                                    ' stays, negative is flipped, so -4 shows as 4.
                                    If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!mainqty * -1, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + (rsTran!mainqty * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf rsTran!mainqty > 0 Then
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!mainqty, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + rsTran!mainqty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    Else
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!mainqty * -1, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + (rsTran!mainqty * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf ReportFilters(7) = "Sub" Then
                                    If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!subqty * -1, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + (rsTran!subqty * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf rsTran!subqty > 0 Then
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!subqty, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + rsTran!subqty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    Else
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!subqty * -1, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + (rsTran!subqty * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                Else
                                    If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!altqty * -1, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + (rsTran!altqty * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf rsTran!altqty > 0 Then
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!altqty, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + rsTran!altqty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    Else
                                        p(ColCount1) = GetQtyDecimalFormat(rsTran!altqty * -1, AppGlobals.InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCount1))) = 0 Then Throw_Total_Footer(ColCount1) = CStr(0)
                                        Throw_Total_Footer(ColCount1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount1)) + (rsTran!altqty * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                                ' The index moves past the quantity column once, whichever unit
                                ' was chosen.
                                ColCount1 += 1

                            End If

                            ' The salesman cells start at the first index after the fixed and
                            ' optional columns. This matches where their header groups were added.
                            ColCount = ColCount1

                            If ReportFilters(10) = "Y" Then
                                ' Stored after the fixed cells are built, so the comparison above
                                ' holds only for the next row of the same voucher.
                                AccountCode = rsTran!vchcode
                            End If


                            If Not IsDBNull(rsTran!amount.Value) Then
                                InsertTotalAmount = rsTran!amount
                            End If

                            ' Commission figures are read only for positions enabled by the
                            ' configured count. A null value leaves 0. Each value goes through
                            ' FormatAmount and is then held as a Double.
                            If ReportFilters(9) = "ALL" Then
                                If SM1 = True Then
                                    If Not IsDBNull(rsItemName!s1commamt.Value) Then
                                        SMCommAmount = NumberToWords.FormatAmount(rsItemName!s1commamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If

                                If SM2 = True Then
                                    If Not IsDBNull(rsItemName!s2commamt.Value) Then
                                        SMPurchaseAmount = NumberToWords.FormatAmount(rsItemName!s2commamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If

                                If SM3 = True Then
                                    If Not IsDBNull(rsItemName!s3commamt.Value) Then
                                        SMSale = NumberToWords.FormatAmount(rsItemName!s3commamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                            Else
                                If ReportFilters(9) = "SaleMan 1" Then
                                    If SM1 = True Then
                                        If Not IsDBNull(rsItemName!s1commamt.Value) Then
                                            SMCommAmount = NumberToWords.FormatAmount(rsItemName!s1commamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    End If
                                ElseIf ReportFilters(9) = "SaleMan 2" Then
                                    If SM2 = True Then
                                        If Not IsDBNull(rsItemName!s2commamt.Value) Then
                                            SMPurchaseAmount = NumberToWords.FormatAmount(rsItemName!s2commamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    End If
                                ElseIf ReportFilters(9) = "SaleMan 3" Then
                                    If SM3 = True Then
                                        If Not IsDBNull(rsItemName!s3commamt.Value) Then
                                            SMSale = NumberToWords.FormatAmount(rsItemName!s3commamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    End If
                                End If
                            End If

                            ' Basis texts are copied as they are for each enabled position. A null
                            ' leaves the "0" set above.
                            If ReportFilters(9) = "ALL" Then
                                If SM1 = True Then
                                    If Not IsDBNull(rsItemName!v90.Value) Then
                                        SMSaleAmount = rsItemName!v90
                                    End If
                                End If
                                If SM2 = True Then
                                    If Not IsDBNull(rsItemName!v91.Value) Then
                                        SMPurItemName = rsItemName!v91
                                    End If
                                End If
                                If SM3 = True Then
                                    If Not IsDBNull(rsItemName!v92.Value) Then
                                        SMPartyName = rsItemName!v92
                                    End If
                                End If
                            Else
                                If ReportFilters(9) = "SaleMan 1" Then
                                    If SM1 = True Then
                                        If Not IsDBNull(rsItemName!v90.Value) Then
                                            SMSaleAmount = rsItemName!v90
                                        End If
                                    End If
                                ElseIf ReportFilters(9) = "SaleMan 2" Then
                                    If SM2 = True Then
                                        If Not IsDBNull(rsItemName!v91.Value) Then
                                            SMPurItemName = rsItemName!v91
                                        End If
                                    End If
                                ElseIf ReportFilters(9) = "SaleMan 3" Then
                                    If SM3 = True Then
                                        If Not IsDBNull(rsItemName!v92.Value) Then
                                            SMPartyName = rsItemName!v92
                                        End If
                                    End If
                                End If
                            End If

                            ' ALL writes one group per configured salesman: name, sale amount,
                            ' basis, commission. Types 3 and 10 flip the sign of sale amount and
                            ' commission. The basis is written unchanged.
                            If ReportFilters(9) = "ALL" Then
                                If SMCheck = 1 Then
                                    If Not IsDBNull(rsItemName!s1name.Value) Then
                                        p(ColCount) = rsItemName!s1name
                                    End If
                                    ColCount += 1
                                    If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                        p(ColCount) = NumberToWords.FormatAmount(rsItemName!s1saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s1saleamt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                        p(ColCount) = SMSaleAmount
                                        ColCount += 1
                                        ' This commission cell and its footer use SMCommAmount,
                                        ' the salesman 1 commission read above.
                                        p(ColCount) = NumberToWords.FormatAmount(SMCommAmount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMCommAmount * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                    Else
                                        p(ColCount) = NumberToWords.FormatAmount(rsItemName!s1saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s1saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                        p(ColCount) = SMSaleAmount
                                        ColCount += 1
                                        p(ColCount) = NumberToWords.FormatAmount(SMCommAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMCommAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                    End If
                                ElseIf SMCheck = 2 Then
                                    ' The key joins voucher code and salesman code as digits, so
                                    ' voucher 125 with salesman 7 compares as 1257. A match with
                                    ' the stored key blanks this block, so a salesman repeated on
                                    ' the next row of the same voucher is not counted twice.
                                    If Not CheckCode1 = rsTran!vchcode & rsItemName!v84 Then
                                        If Not IsDBNull(rsItemName!s1name.Value) Then
                                            p(ColCount) = rsItemName!s1name
                                        End If
                                        ColCount += 1
                                        If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s1saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s1saleamt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMSaleAmount
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMCommAmount * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMCommAmount * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        Else
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s1saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s1saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMSaleAmount
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMCommAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMCommAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        End If
                                    Else
                                        ' A blanked block still moves ColCount on by four, so the
                                        ' next salesman's cells stay under their own headers.
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                    End If
                                    ' Stored after the block is handled, whether it was written or
                                    ' blanked. The value is SMItemName joined with the voucher and
                                    ' salesman codes, converted into the Long variable.
                                    CheckCode1 = (SMItemName & rsTran!vchcode & rsItemName!v84)

                                    ' Salesman 2 repeats the same check with code v85. Its
                                    ' commission is SMPurchaseAmount and its basis is
                                    ' SMPurItemName.
                                    If Not CheckCode2 = rsTran!vchcode & rsItemName!v85 Then
                                        If Not IsDBNull(rsItemName!s2name.Value) Then
                                            p(ColCount) = rsItemName!s2name
                                        End If
                                        ColCount += 1
                                        If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s2saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s2saleamt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMPurItemName
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMPurchaseAmount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMPurchaseAmount * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        Else
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s2saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s2saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMPurItemName
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMPurchaseAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMPurchaseAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        End If
                                    Else
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                    End If
                                    CheckCode2 = (SMItemName & rsTran!vchcode & rsItemName!v85)
                                ElseIf SMCheck = 3 Then
                                    If Not CheckCode1 = rsTran!vchcode & rsItemName!v84 Then
                                        If Not IsDBNull(rsItemName!s1name.Value) Then
                                            p(ColCount) = rsItemName!s1name
                                        End If
                                        ColCount += 1
                                        If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s1saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s1saleamt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMSaleAmount
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMCommAmount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMCommAmount * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        Else
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s1saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s1saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMSaleAmount
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMCommAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMCommAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        End If
                                    Else
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                    End If

                                    CheckCode1 = (SMItemName & rsTran!vchcode & rsItemName!v84)

                                    If Not CheckCode2 = rsTran!vchcode & rsItemName!v85 Then
                                        If Not IsDBNull(rsItemName!s2name.Value) Then
                                            p(ColCount) = rsItemName!s2name
                                        End If
                                        ColCount += 1
                                        If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s2saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s2saleamt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMPurItemName
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMPurchaseAmount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMPurchaseAmount * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        Else
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s2saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s2saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMPurItemName
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMPurchaseAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMPurchaseAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        End If
                                    Else
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                    End If
                                    CheckCode2 = (SMItemName & rsTran!vchcode & rsItemName!v85)

                                    ' Salesman 3's block uses SMPartyName as basis and SMSale as
                                    ' commission, with the same blanking rule and the same
                                    ' four-cell advance.
                                    If Not CheckCode3 = rsTran!vchcode & rsItemName!v86 Then
                                        If Not IsDBNull(rsItemName!s3name.Value) Then
                                            p(ColCount) = rsItemName!s3name
                                        End If
                                        ColCount += 1
                                        If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s3saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s3saleamt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMPartyName
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMSale * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMSale * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        Else
                                            p(ColCount) = NumberToWords.FormatAmount(rsItemName!s3saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s3saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                            p(ColCount) = SMPartyName
                                            ColCount += 1
                                            p(ColCount) = NumberToWords.FormatAmount(SMSale, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                            Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMSale, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ColCount += 1
                                        End If
                                    Else
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                        p(ColCount) = ""
                                        ColCount += 1
                                    End If
                                    CheckCode3 = (SMItemName & rsTran!vchcode & rsItemName!v86)
                                End If
                            Else
                                ' A single chosen salesman has no repeat check. Every inner row
                                ' writes the group at ColCount, which matches the only group added
                                ' to the header.
                                If ReportFilters(9) = "SaleMan 1" Then
                                    If Not IsDBNull(rsItemName!s1name.Value) Then
                                        p(ColCount) = rsItemName!s1name
                                    End If
                                    ColCount += 1
                                    If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                        p(ColCount) = NumberToWords.FormatAmount(rsItemName!s1saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s1saleamt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                        p(ColCount) = SMSaleAmount
                                        ColCount += 1
                                        p(ColCount) = NumberToWords.FormatAmount(SMCommAmount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMCommAmount * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                    Else
                                        p(ColCount) = NumberToWords.FormatAmount(rsItemName!s1saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s1saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                        p(ColCount) = SMSaleAmount
                                        ColCount += 1
                                        p(ColCount) = NumberToWords.FormatAmount(SMCommAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMCommAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                    End If

                                ElseIf ReportFilters(9) = "SaleMan 2" Then
                                    If Not IsDBNull(rsItemName!s2name.Value) Then
                                        p(ColCount) = rsItemName!s2name
                                    End If
                                    ColCount += 1
                                    If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                        p(ColCount) = NumberToWords.FormatAmount(rsItemName!s2saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        ' This footer sum is formatted with a literal 2 as its
                                        ' decimal argument.
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s2saleamt * -1), 2)
                                        ColCount += 1
                                        p(ColCount) = SMPurItemName
                                        ColCount += 1
                                        p(ColCount) = NumberToWords.FormatAmount(SMPurchaseAmount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMPurchaseAmount * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                    Else
                                        p(ColCount) = NumberToWords.FormatAmount(rsItemName!s2saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s2saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                        p(ColCount) = SMPurItemName
                                        ColCount += 1
                                        p(ColCount) = NumberToWords.FormatAmount(SMPurchaseAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMPurchaseAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                    End If

                                ElseIf ReportFilters(9) = "SaleMan 3" Then
                                    If Not IsDBNull(rsItemName!s3name.Value) Then
                                        p(ColCount) = rsItemName!s3name
                                    End If
                                    ColCount += 1
                                    If rsTran!VCHTYPE = 3 Or rsTran!VCHTYPE = 10 Then
                                        p(ColCount) = NumberToWords.FormatAmount(rsItemName!s3saleamt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (rsItemName!s3saleamt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                        p(ColCount) = SMPartyName
                                        ColCount += 1
                                        p(ColCount) = NumberToWords.FormatAmount(SMSale * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + (SMSale * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                    Else
                                        p(ColCount) = NumberToWords.FormatAmount(rsItemName!s3saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + rsItemName!s3saleamt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                        p(ColCount) = SMPartyName
                                        ColCount += 1
                                        p(ColCount) = NumberToWords.FormatAmount(SMSale, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = CStr(0)
                                        Throw_Total_Footer(ColCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCount)) + SMSale, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ColCount += 1
                                    End If
                                End If
                            End If


                            ' Counts the non-blank cells among the list's columns. Slots of p
                            ' beyond the last column are not checked.
                            ItemCnt = 0
                            Dim m As Integer

                            For m = 0 To MastList.Columns.Count - 1
                                If Len(Trim(p(m))) > 0 Then
                                    ItemCnt = ItemCnt + 1
                                End If
                            Next

                            ' A row with every visible cell blank is not added, so an inner row
                            ' that wrote nothing visible leaves no gap in the list.
                            If ItemCnt > 0 Then
                                ' The helper gets the filled cell array and the voucher code
                                ' before the ListViewItem is built from the same array and added.
                                StockValuationReport.LoadMastListItem(MastList, p, rsTran!vchcode, 1, 1, 1, 0)
                                Item = New System.Windows.Forms.ListViewItem(p)
                                ' The tag holds voucher code, type and series, each followed by a
                                ' semicolon. For example, voucher 125 of type 9 in series 1 gives
                                ' "125;9;1;", and splitting on ";" gives four parts with an empty
                                ' last one.
                                Item.Tag = rsTran!vchcode & ";" & rsTran!VCHTYPE & ";" & rsTran!seriescode & ";"
                                MastList.Items.Add(Item)
                            End If

                            ' Advances to the next salesman row of the same voucher. The outer
                            ' MoveNext below then moves to the next voucher or item row.
                            rsItemName.MoveNext()
                        Loop
                    End If
                    rsTran.MoveNext()
                Loop
            End If
            ' Painting resumes only after every voucher has been read. The abort exit in the loop
            ' calls EndUpdate itself.
            MastList.EndUpdate()

            ' The footer array is replaced by the helper's return value. Because the parameter is
            ' ByRef, the caller sees the new array.
            Throw_Total_Footer = StockValuationReport.CalculateAccountTotal(MastList, Throw_Total_Footer)

            ' A completed load sets the same finished flags and hides the bar exactly as the
            ' refresh branch does at the top.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

        End If

    End Sub
End Class
