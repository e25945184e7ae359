' Builds a bill-wise salesman commission report in a ListView. One query over tran1 picks the
' vouchers that pass the date, account and voucher-type filters. For each voucher, a second query
' over tran2 groups its lines by salesman to get sale amount, commission percentage and commission
' amount. ReportFilters is read by position and decides the columns, the SQL and which cells
' repeat. Each row is built in a string array whose indices match the columns, and its quantity,
' bill, sale and commission cells are also added into Throw_Total_Footer at the same index. The
' reportAbort flag, shared with the caller, stops the voucher loop.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class AccRepModule

  ''' <summary>
  ''' ReportReload and RefreshReport form a one-shot gate. When the checkbox is ticked and
  ''' ReportReload is already True, the method returns at once. Otherwise it sets ReportReload to
  ''' True, so the next ticked call skips the rebuild. Throw_Total_Footer is handed to ClearHeaders
  ''' with the labels, and is replaced at the end by the result of AccountReportThrowMatrix, so the
  ''' caller sees the totals through the ByRef. The method never sets reportAbort to False and sets
  ''' it to True on exit, so it must be cleared before each run or the voucher loop stops at its
  ''' first record.
  ''' </summary>
  Public Sub LoadSalemanBillWise_old(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
    Dim Qty As Double
    ' Code of the last voucher whose own cells were printed. It keeps its initial 0 unless
    ' ReportFilters(10) is "Y".
    Dim OldTranCode As Long
    ' Row buffer in which cell k goes to ListView column k. The loops below blank cells 0 to 17,
    ' which covers the widest layout of quantity on and three salesmen.
    Dim EntryLine() As String
    Dim Result As Double
    Dim ListItem As System.Windows.Forms.ListViewItem
    Dim i As Integer
    ' Running column index while a row is filled. It starts at the bill-amount column, 4 or 5, and
    ' moves up by one per cell. Every salesman group advances it by exactly four, even when the
    ' group is left blank, so later groups stay under their own headings.
    Dim TotalCol As Integer
    ' RecMaster holds the voucher list for the whole run, and RecTran is replaced by the
    ' per-voucher query on each pass of the outer loop.
    Dim RecMaster As ADODB.Recordset
    Dim RecTran As ADODB.Recordset
    Dim qrytran As String
    ' Holds the SMSepComm setting as Object. Under Option Strict Off the test SalesManComm1 <> 0
    ' is resolved at run time.
    Dim SalesManComm1 As Object
    ' Percentages are kept as text because they are only displayed with a % suffix and never
    ' totalled.
    Dim CommPerc1 As String
    Dim CommPerc2 As String
    Dim CommPerc3 As String
    ' Commission amounts for the current grouped row. They are reset to 0 before each row so a
    ' null or unread field shows 0.
    Dim SalesManComm1Amt As Double
    Dim SalesManComm2Amt As Double
    Dim SalesManComm3Amt As Double
    ' Keys of the form vchcode;salesmancode that remember which salesman was printed last for
    ' groups 1 to 3. They live across vouchers and are compared only when NoOfSaleman is 2 or 3
    ' under the ALL filter.
    Dim smID1 As String
    Dim smID2 As String
    Dim smID3 As String
    ' True when the matching CommissionApp setting equals "Voucher Level". The commission then
    ' comes from a tran1 sum for the whole voucher instead of a sum over the grouped tran2 lines.
    Dim CommAppLevel1 As Boolean
    Dim CommAppLevel2 As Boolean
    Dim CommAppLevel3 As Boolean
    Dim qrytran1 As String
    Dim VchType As String
    ' Loop index used when counting the non-empty cells of a row.
    Dim temp As Integer
    Dim strAmount As String
    ' Declared as Object, so NoOfSaleman = 1 and the like compare at run time. A value outside 1
    ' to 3 adds no salesman columns under ALL and leaves all three SalesMan flags False.
    Dim NoOfSaleman As Object
    Dim ItemCount As Integer
    ' The SalesMan flags mirror NoOfSaleman; with 2, SalesMan1 and SalesMan2 are True. They guard
    ' the reads of fields such as s2commamt and v91, which exist in the ALL query only when that
    ' many salesmen are configured.
    Dim SalesMan1, SalesMan2, SalesMan3 As Boolean
    If RefreshReport.Checked And ReportReload Then
      StockValuationReport.ReportOptions.tmpentercnt = True
      StockValuationReport.ReportOptions.reportAbort = True
      PrgressBar.Visible = False
      ' DoEvents pumps pending messages so the hidden progress bar repaints before control
      ' returns. The normal exit at the end does the same.
      System.Windows.Forms.Application.DoEvents()
      Exit Sub
    Else
      ReportReload = True
    End If
    LableHading.Text = "Bill wise Commission Report"
    ' Items and columns are both cleared because the columns are rebuilt from the current filters
    ' on every run.
    MastList.Items.Clear()
    MastList.Columns.Clear()
    MastList.Refresh()
    StockValuationReport.ClearHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
    NoOfSaleman = AppGlobals.AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman
    SalesManComm1 = AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMSepComm
    ' The fixed columns are Date 0, Type 1, Vch No 2 and Party Name 3. When quantity is shown it
    ' takes 4 and pushes Bill Amount to 5; otherwise Bill Amount is 4. Each salesman then adds a
    ' group of four: name, sale amount, commission basis and commission amount. With quantity on
    ' and three salesmen, that gives 6 + 3 × 4 = 18 columns, indices 0 to 17.
    MastList.Columns.Add("Date", 100, System.Windows.Forms.HorizontalAlignment.Center)
    MastList.Columns.Add("Type", 100, System.Windows.Forms.HorizontalAlignment.Left)
    MastList.Columns.Add("Vch No", 100, System.Windows.Forms.HorizontalAlignment.Left)
    MastList.Columns.Add("Party Name", 330, System.Windows.Forms.HorizontalAlignment.Left)
    ' ReportFilters(6) = "Y" is the one switch for this column, for filling EntryLine(4) and for
    ' footer cell 4 below. The places must agree, or every later cell lands one column off.
    If ReportFilters(6) = "Y" Then MastList.Columns.Add("Qty.", 150, System.Windows.Forms.HorizontalAlignment.Right)
    MastList.Columns.Add("Bill Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
    ' ReportFilters(9) picks the salesman groups. ALL shows as many groups as NoOfSaleman.
    ' "SaleMan 1", "SaleMan 2" or "SaleMan 3" shows only that group, placed right after Bill
    ' Amount whichever salesman it is. Any other value adds no salesman columns.
    If ReportFilters(9) = "ALL" Then
      If NoOfSaleman = 1 Then
        MastList.Columns.Add("SalesMan 1", 200, System.Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
      ElseIf NoOfSaleman = 2 Then
        MastList.Columns.Add("SalesMan 1", 200, System.Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("SalesMan 2", 200, System.Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
      ElseIf NoOfSaleman = 3 Then
        MastList.Columns.Add("SalesMan 1", 200, System.Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("SalesMan 2", 200, System.Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("SalesMan 3", 200, System.Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
      End If
    ElseIf ReportFilters(9) = "SaleMan 1" Then
      MastList.Columns.Add("SalesMan 1", 200, System.Windows.Forms.HorizontalAlignment.Left)
      MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
      MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
      MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
    ElseIf ReportFilters(9) = "SaleMan 2" Then
      MastList.Columns.Add("SalesMan 2", 200, System.Windows.Forms.HorizontalAlignment.Left)
      MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
      MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
      MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
    ElseIf ReportFilters(9) = "SaleMan 3" Then
      MastList.Columns.Add("SalesMan 3", 200, System.Windows.Forms.HorizontalAlignment.Left)
      MastList.Columns.Add("Sale Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
      MastList.Columns.Add("Commission Basis", 150, System.Windows.Forms.HorizontalAlignment.Right)
      MastList.Columns.Add("Commission Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)

    End If

    ' ReDim to 20 gives 21 slots. The layouts above use at most 18, and slots 18 to 20 are never
    ' assigned.
    ReDim EntryLine(20)
    ' FitListHeading is given the report key only after all columns exist. The calls that follow
    ' turn the list into a gridded detail view with whole-row selection.
    Call StockValuationReport.FitListHeading("SalemanBillWise", MastList)
    Call StockValuationReport.ListViewBackcolorWhite(MastList)
    MastList.View = System.Windows.Forms.View.Details
    MastList.GridLines = True
    MastList.FullRowSelect = True

    Qty = 0
    ' Lbl_Header4 describes the account scope chosen by ReportFilters(0). GROUP shows the group
    ' name from index 1, while ONE and CATEGORY both show the name at index 2. An unrecognised
    ' scope leaves the label text unchanged.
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
    ' The company date format is used through ToFromDate when Comp_CompanyDateType equals
    ' DateFormatTag; otherwise the fixed dd-MM-yyyy pattern is used. ReportFilters(3) and (4) must
    ' convert with CDate, since they are converted here and again for every SQL bound.
    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
      Lbl_Header5.Text = "From : " & StockValuationReport.ToFromDate(CDate(ReportFilters(3))) & " To : " & StockValuationReport.ToFromDate(CDate(ReportFilters(4)))
    Else
      Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
    End If
    qrytran1 = ""
    ItemCount = 0
    ' strAmount collects the voucher types enabled in the salesman settings as a comma list for
    ' the IN clause used when ReportFilters(8) is ALL. Starting at -1 keeps the list from ever
    ' being empty: with every flag off the clause reads in (-1). With SMSale and SMReceipt on and
    ' ReportFilters(5) not "Y", it becomes -1,9,14.
    strAmount = "-1"
    ' With ReportFilters(5) = "Y", each enabled sale or purchase flag adds a paired type as well
    ' (3 with 9, 10 with 2). Payment and receipt add the same single type either way.
    If ReportFilters(5) = "Y" Then
      If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
        strAmount = strAmount & ",9,3"
      End If
      If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
        strAmount = strAmount & ",2,10"
      End If
      If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
        strAmount = strAmount & ",19"
      End If
      If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
        strAmount = strAmount & ",14"
      End If
    Else
      If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
        strAmount = strAmount & ",9"
      End If
      If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
        strAmount = strAmount & ",2"
      End If
      If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
        strAmount = strAmount & ",19"
      End If
      If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
        strAmount = strAmount & ",14"
      End If
    End If
    ' VchType is the SQL fragment for the voucher-type filter. A named type uses the same pairing
    ' as above but ignores the settings flags, so SALE is allowed even when SMSale is False. An
    ' unrecognised ReportFilters(8) leaves VchType as Nothing, which concatenates as an empty
    ' string and drops the type filter.
    If ReportFilters(8) = "ALL" Then
      VchType = " and vchtype  in (" & strAmount & ")  "
    Else
      If ReportFilters(5) = "Y" Then
        If ReportFilters(8) = "SALE" Then
          VchType = " and vchtype in(3,9) "
        ElseIf ReportFilters(8) = "PURCHASE" Then
          VchType = " and vchtype in(10,2) "
        ElseIf ReportFilters(8) = "RECEIPT" Then
          VchType = " and vchtype = " & 14
        ElseIf ReportFilters(8) = "PAYMENT" Then
          VchType = " and vchtype = " & 19
        End If
      Else
        If ReportFilters(8) = "SALE" Then
          VchType = " and vchtype = " & 9
        ElseIf ReportFilters(8) = "PURCHASE" Then
          VchType = " and vchtype = " & 2
        ElseIf ReportFilters(8) = "RECEIPT" Then
          VchType = " and vchtype = " & 14
        ElseIf ReportFilters(8) = "PAYMENT" Then
          VchType = " and vchtype = " & 19
        End If
      End If
    End If

    ' The master query returns one row per tran1 record. Correlated subqueries sum v145, v146 and
    ' v147 over all tran2 lines with the same vchcode into mainqty, altqty and subqty, which feed
    ' the quantity column. Another subquery fetches the party name. Rows with vchtype 16 pass only
    ' when v15 is non-zero; any other type passes that first test and then meets the VchType
    ' fragment.
    qrytran = "select seriescode,dated,vchcode,vchtype,vchno,amount,v1,"
    qrytran = qrytran & "  (select sum(v145) from tran2 as t where t.vchcode=tran1.vchcode) as mainqty, "
    qrytran = qrytran & "  (select sum(v146) from tran2 as t where t.vchcode=tran1.vchcode) as altqty, "
    qrytran = qrytran & "  (select sum(v147) from tran2 as t where t.vchcode=tran1.vchcode) as subqty, "
    qrytran = qrytran & "  (select m.name from master1 as m where m.code=tran1.v1) as pname from tran1 where   ( (v15<>0 and vchtype=16) or vchtype <> 16 ) " & VchType & ""
    ' Both date bounds are inclusive and built by SqlFormatter.FormatDateLiteral from the filter
    ' strings. The same bounds are applied again to tran2 in every per-voucher query.
    qrytran = qrytran & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
    qrytran = qrytran & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""

    ' The account scope restricts tran1.v1. ONE resolves the name in ReportFilters(2) with
    ' MasterName2Code(..., 2, 0). SELECTED inserts TempSelectedAccount as it stands, so it must
    ' already be a comma list of codes. CATEGORY resolves the category name with type 101 and
    ' matches through mastercategory. ALL adds nothing.
    If ReportFilters(0) = "ONE" Then
      qrytran = qrytran & " and v1= " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
    ElseIf ReportFilters(0) = "ALL" Then
    ElseIf ReportFilters(0) = "SELECTED" Then
      qrytran = qrytran & " and v1 in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ") "
    ElseIf ReportFilters(0) = "GROUP" Then
      Dim strGroup As String
      ' strGroup is followed directly by -1) in the SQL, so GetGroup must return either an empty
      ' string or a list that ends in a comma. For example, 12,15, gives in (12,15,-1) and an
      ' empty result gives in (-1).
      strGroup = StockValuationReport.GetGroup(ReportFilters(1), False)
      qrytran = qrytran & " and v1 in (select code from master1 where parentgrp in ( " & strGroup & "-1) ) "
    ElseIf ReportFilters(0) = "CATEGORY" Then
      qrytran = qrytran & " and v1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
    End If

    ' Rows come out by date, then voucher number, then voucher code. The blanking of repeated
    ' voucher cells compares only with the row printed just before, so it acts only on rows that
    ' come out next to each other.
    qrytran = qrytran & " order by dated,vchno,vchcode"

    RecMaster = New Recordset

    ' A RecordCount of 0 or less skips the whole loop. Otherwise it is the denominator of the
    ' progress percentage.
    RecMaster = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrytran, 1)
    ' ProgressCounter is read before it is incremented, so with 4 vouchers the bar shows 25, 50,
    ' 75 and 100.
    ProgressCounter = 1
    CommAppLevel1 = False
    CommAppLevel2 = False
    CommAppLevel3 = False
    ' Only the exact text "Voucher Level" selects voucher-level commission; any other setting
    ' value gives the line-level sum.
    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp1 = "Voucher Level" Then CommAppLevel1 = True
    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp2 = "Voucher Level" Then CommAppLevel2 = True
    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp3 = "Voucher Level" Then CommAppLevel3 = True
    ' These starting keys contain no semicolon, while every key built below contains one, so the
    ' first row of the run never matches and each salesman group prints.
    smID1 = "-1"
    smID2 = "-1"
    smID3 = "-1"
    SalesMan1 = False
    SalesMan2 = False
    SalesMan3 = False
    If NoOfSaleman = 1 Then
      SalesMan1 = True
    ElseIf NoOfSaleman = 2 Then
      SalesMan1 = True
      SalesMan2 = True
    ElseIf NoOfSaleman = 3 Then
      SalesMan1 = True
      SalesMan2 = True
      SalesMan3 = True
    End If
    i = 0
    RecTran = New Recordset
    If RecMaster.RecordCount > 0 Then
      Do While Not RecMaster.EOF
        ' Checked once per voucher before any work. Leaving here returns without building the
        ' footer totals or hiding the progress bar.
        If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub

        PrgressBar.Value = CInt(ProgressCounter / RecMaster.RecordCount * 100)
        ProgressCounter = ProgressCounter + 1
        ' Cells 0 to 17 are blanked per voucher and again per grouped row, because EntryLine is
        ' reused and conditional writes would otherwise leave the previous row's text in place.
        EntryLine(0) = ""
        EntryLine(1) = ""
        EntryLine(2) = ""
        EntryLine(3) = ""
        EntryLine(4) = ""
        EntryLine(5) = ""
        EntryLine(6) = ""
        EntryLine(7) = ""
        EntryLine(8) = ""
        EntryLine(9) = ""
        EntryLine(10) = ""
        EntryLine(11) = ""
        EntryLine(12) = ""
        EntryLine(13) = ""
        EntryLine(14) = ""
        EntryLine(15) = ""
        EntryLine(16) = ""
        EntryLine(17) = ""
        Qty = 0

        ' When SMSepComm is non-zero, the percentages v90, v91 and v92 are read from the tran2
        ' lines and are part of the grouping, so the same salesman with two percentages gives two
        ' rows. When it is zero, each percentage is v1 of the master1 record with mastertype 19
        ' whose code is the salesman code, and grouping uses the salesman codes only.
        If SalesManComm1 <> 0 Then

          ' Each per-voucher query sums v45 as taxableval and v151 as the sale amount. It limits
          ' tran2 to the current vchcode and vchtype with trantype = 1 and the report dates. It
          ' groups by vchcode, vchtype and seriescode plus the salesman columns, giving one row
          ' per salesman combination; for example, lines with salesman 1 codes 7 and 8 give two
          ' rows.
          If ReportFilters(9) = "ALL" Then

            If NoOfSaleman = 1 Then

              ' The party name subquery has RecMaster's v1 pasted into its SQL text, so each
              ' voucher's query carries its own account code.
              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s1saleamt,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              ' With voucher-level commission, the amount is a correlated sum of tran1.v10 over
              ' the same vchcode, vchtype and seriescode, the same value on every grouped row of
              ' that voucher. Otherwise it is sum(v93) over the lines of the group alone. Salesmen
              ' 2 and 3 follow the same pattern with v17 or v94 and with v22 or v95.
              If CommAppLevel1 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s1commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
              End If

              qrytran1 = qrytran1 & " from tran2 where "

              qrytran1 = qrytran1 & "   vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & " and trantype = 1 "

              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""

              ' With a single salesman, v90 is grouped too, so each distinct percentage of the
              ' same salesman forms its own row and its own line in the report.
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v84,v90 "

            ElseIf NoOfSaleman = 2 Then
              ' For two or three salesmen, s1saleamt, s2saleamt and s3saleamt are each sum(v151)
              ' over the same grouped lines, so every salesman group in a row shows the same sale
              ' amount.
              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,sum(v151)  as s2saleamt,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel1 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s1commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
              End If

              If CommAppLevel2 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91, (select sum(v17) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
              End If

              qrytran1 = qrytran1 & " from tran2 where "

              qrytran1 = qrytran1 & "   vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & " and trantype = 1 "

              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              ' Grouping by both salesman codes and both percentages yields one row per
              ' combination. The smID1 and smID2 checks below stop a salesman repeated on
              ' consecutive rows from being shown and totalled twice.
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v84,v85,v90,v91 "


            ElseIf NoOfSaleman = 3 Then
              ' Field order differs from the two-salesman query, which does not matter because the
              ' row code reads every field by name.
              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,sum(v151)  as s3saleamt,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel1 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s1commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
              End If

              If CommAppLevel2 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91, (select sum(v17) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
              End If

              If CommAppLevel3 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,(select sum(v22) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s3commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,sum(v95) as s3commamt"
              End If

              qrytran1 = qrytran1 & " from tran2 where "

              qrytran1 = qrytran1 & "   vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & " and trantype = 1  "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v84,v85,v86,v90,v91,v92 "

            End If
          Else
            ' A single-salesman filter selects only that salesman's name, code, percentage and
            ' commission fields. The row-filling code below reads only those fields for the same
            ' filter value, so the two lists must match.
            If ReportFilters(9) = "SaleMan 1" Then

              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel1 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s1commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
              End If

              qrytran1 = qrytran1 & " from tran2 where "

              qrytran1 = qrytran1 & "  vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & "  and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v84,v90 "
            ElseIf ReportFilters(9) = "SaleMan 2" Then
              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel2 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91, (select sum(v17) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
              End If
              qrytran1 = qrytran1 & " from tran2 where "
              qrytran1 = qrytran1 & "  vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & "  and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v85,v91 "
            ElseIf ReportFilters(9) = "SaleMan 3" Then

              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s3saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel3 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,(select sum(v22) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode)  as s3commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,sum(v95) as s3commamt"
              End If

              qrytran1 = qrytran1 & " from tran2 where "
              qrytran1 = qrytran1 & "  vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & "  and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v86,v92 "

            End If
          End If
        Else
          ' In this branch v90, v91 and v92 are produced by subqueries on master1, so the GROUP BY
          ' lists only salesman codes. Keeping the aliases v90 to v92 lets the row code read the
          ' percentage the same way in both branches.
          If ReportFilters(9) = "ALL" Then
            If NoOfSaleman = 1 Then

              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"
              If CommAppLevel1 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s1commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
              End If
              qrytran1 = qrytran1 & " from tran2 where "
              qrytran1 = qrytran1 & "   vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & "  and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              ' Grouping only by v84 gives one row per distinct salesman 1 in the voucher, with
              ' sale amount and line commission summed over that salesman's lines.
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v84 "


            ElseIf NoOfSaleman = 2 Then
              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel1 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s1commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
              End If

              If CommAppLevel2 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,(select sum(v17) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
              End If

              qrytran1 = qrytran1 & " from tran2 where "
              qrytran1 = qrytran1 & "  vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & "  and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              ' One row per distinct pair of salesman 1 and salesman 2 codes, so a salesman shared
              ' by two pairs appears on two rows and relies on the smID keys to print once when
              ' the rows are adjacent.
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v84,v85 "

            ElseIf NoOfSaleman = 3 Then

              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,sum(v151)  as s3saleamt,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel1 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s1commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
              End If

              If CommAppLevel2 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,(select sum(v17) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
              End If

              If CommAppLevel3 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,(select sum(v22) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s3commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,sum(v95) as s3commamt"
              End If

              qrytran1 = qrytran1 & " from tran2 where "
              qrytran1 = qrytran1 & "  vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & "  and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              ' Three salesman codes in the grouping can split a voucher into as many rows as
              ' there are distinct triples among its trantype-1 lines.
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v84,v85,v86 "

            End If
          Else
            If ReportFilters(9) = "SaleMan 1" Then
              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"
              If CommAppLevel1 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90, (select sum(v10) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s1commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
              End If
              qrytran1 = qrytran1 & " from tran2 where "
              qrytran1 = qrytran1 & "  vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & "  and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v84 "

            ElseIf ReportFilters(9) = "SaleMan 2" Then
              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel2 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,(select sum(v17) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s2commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
              End If
              qrytran1 = qrytran1 & " from tran2 where "
              qrytran1 = qrytran1 & "  vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & "  and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              ' Grouped by salesman 2 code alone, matching the single group of four columns filled
              ' for the "SaleMan 2" filter.
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode,v85 "

            ElseIf ReportFilters(9) = "SaleMan 3" Then

              qrytran1 = "select sum(v45) as taxableval,sum(v151) as s3saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & RecMaster.Fields("v1").Value & ") as pname"

              If CommAppLevel3 = True Then
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,(select sum(v22) from tran1 where vchcode = tran2.vchcode " _
                                    & "and vchtype = tran2.vchtype and seriescode = tran2.seriescode) as s3commamt"
              Else
                qrytran1 = qrytran1 & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,sum(v95) as s3commamt"
              End If
              qrytran1 = qrytran1 & " from tran2 where "
              qrytran1 = qrytran1 & "  vchcode=" & RecMaster.Fields("vchcode").Value & " and vchtype=" & RecMaster.Fields("vchtype").Value & " and trantype = 1 "
              qrytran1 = qrytran1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
              qrytran1 = qrytran1 & " group by vchcode,vchtype,seriescode, v86 "

            End If
          End If
        End If

        i = 0
        ' A voucher with no tran2 lines of trantype 1 in the date range returns no rows, so it
        ' adds no report line and none of its amounts reach the footer, not even the bill amount.
        RecTran = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrytran1, 1)

        If RecTran.RecordCount > 0 Then
          Do While Not RecTran.EOF
            ' Blanking again per grouped row matters because several cells are filled
            ' conditionally; for example, a null s1name leaves its cell untouched. The commission
            ' and percentage variables are reset for the same reason, so a null field shows 0
            ' rather than the previous row's value.
            EntryLine(0) = ""
            EntryLine(1) = ""
            EntryLine(2) = ""
            EntryLine(3) = ""
            EntryLine(4) = ""
            EntryLine(5) = ""
            EntryLine(6) = ""
            EntryLine(7) = ""
            EntryLine(8) = ""
            EntryLine(9) = ""
            EntryLine(10) = ""
            EntryLine(11) = ""
            EntryLine(12) = ""
            EntryLine(13) = ""
            EntryLine(14) = ""
            EntryLine(15) = ""
            EntryLine(16) = ""
            EntryLine(17) = ""
            SalesManComm1Amt = 0
            SalesManComm2Amt = 0
            SalesManComm3Amt = 0
            CommPerc1 = CStr(0)
            CommPerc2 = CStr(0)
            CommPerc3 = CStr(0)
            Qty = 0
            ' When the voucher code differs from OldTranCode, this row prints the voucher's date,
            ' type, number, party, quantity and bill amount and adds the last two to the footer.
            ' OldTranCode changes only when ReportFilters(10) is "Y"; the later rows of that
            ' voucher then show those cells blank and add nothing again. With any other value,
            ' every grouped row repeats them and each adds them to the totals.
            If OldTranCode <> RecMaster.Fields("vchcode").Value Then

              If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                EntryLine(0) = StockValuationReport.ToFromDate(CDate(RecMaster.Fields("dated").Value))
              Else
                EntryLine(0) = Format(RecMaster.Fields("dated").Value, "dd-MM-yyyy")
              End If
              ' Vchtype2ShortName turns the numeric type into the text for the Type column, and
              ' Trim strips padding from the voucher number.
              EntryLine(1) = AppGlobals.MasterData.Vchtype2ShortName(RecMaster.Fields("vchtype").Value)
              EntryLine(2) = Trim(RecMaster.Fields("vchno").Value)
              ' The party name comes from the per-voucher pname. The IsDBNull check leaves the
              ' cell blank when no master1 row matches the account code.
              If Not IsDBNull(RecTran.Fields("pname").Value) Then
                EntryLine(3) = RecTran.Fields("pname").Value
              End If

              ' ReportFilters(7) picks mainqty for "Main", subqty for "Sub" and altqty for
              ' anything else. For vchtype 3 or 10 the sum is always negated, so 12 shows as -12
              ' and -12 as 12. For other types a positive sum is kept and anything else is
              ' negated, so both 12 and -12 show as 12.
              If ReportFilters(6) = "Y" Then
                If ReportFilters(7) = "Main" Then

                  If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("mainqty").Value * (-1)), AppGlobals.InventorySettings.QtyDecimal)
                    ' Footer cells are strings; a blank one is set to 0 first so CDbl can parse
                    ' it. The running total is formatted with CurrencyDecimalPlace while the cell
                    ' uses QtyDecimal, so the two can show different decimals.
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("mainqty").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                  ElseIf RecMaster.Fields("mainqty").Value > 0 Then
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("mainqty").Value), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("mainqty").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                  Else
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("mainqty").Value * (-1)), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("mainqty").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  End If
                ElseIf ReportFilters(7) = "Sub" Then
                  If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("subqty").Value * (-1)), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("subqty").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                  ElseIf RecMaster.Fields("subqty").Value > 0 Then
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("subqty").Value), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("subqty").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  Else
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("subqty").Value * (-1)), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("subqty").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  End If
                Else
                  If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("altqty").Value * (-1)), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("altqty").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  ElseIf RecMaster.Fields("altqty").Value > 0 Then
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("altqty").Value), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("altqty").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  Else
                    EntryLine(4) = FormatQty(CStr(RecMaster.Fields("altqty").Value * (-1)), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RecMaster.Fields("altqty").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  End If
                End If
                ' TotalCol now names the bill-amount column: 5 with the quantity column, 4
                ' without.
                TotalCol = 5
              Else
                TotalCol = 4
              End If
              ' For vchtype 3 and 10 the bill amount is negated in both the cell and the footer.
              ' An amount of 1500 then shows as -1500 and lowers the column total by 1500, while
              ' other types add the amount as stored.
              If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecMaster.Fields("amount").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecMaster.Fields("amount").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
              Else
                EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecMaster.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecMaster.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
              End If

              ' Moves TotalCol to the first salesman column, where the salesman code below starts
              ' writing.
              TotalCol = TotalCol + 1


            Else
              ' Repeated row of the same voucher: the voucher cells, the quantity and the bill
              ' amount stay blank and nothing is added to those footers. TotalCol is still moved
              ' past them so the salesman cells keep their columns.
              EntryLine(0) = ""
              EntryLine(1) = ""
              EntryLine(2) = ""
              EntryLine(3) = ""
              If ReportFilters(6) = "Y" Then
                EntryLine(4) = ""
                TotalCol = 5
              Else
                TotalCol = 4
              End If
              EntryLine(TotalCol) = ""
              TotalCol = TotalCol + 1
            End If
            ' Updated after the voucher cells so the check above compares with the previous row.
            ' Because it is set for each grouped row, the second and later rows of one voucher are
            ' the ones blanked.
            If ReportFilters(10) = "Y" Then OldTranCode = RecMaster.Fields("vchcode").Value
            If Not IsDBNull(RecMaster.Fields("amount").Value) Then Result = RecMaster.Fields("amount").Value

            ' Commission is formatted with CurrencyDecimalPlace and parsed back to Double, so the
            ' cell and the footer use the same displayed figure. The SalesMan flags block reads of
            ' fields the query lacks. With a single-salesman filter whose flag is False, such as
            ' "SaleMan 3" while NoOfSaleman is 1, the amount stays 0 even though the query
            ' returned it.
            If ReportFilters(9) = "ALL" Then
              If SalesMan1 Then
                If Not IsDBNull(RecTran.Fields("s1commamt").Value) Then SalesManComm1Amt = CDbl(NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1commamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
              End If
              If SalesMan2 Then
                If Not IsDBNull(RecTran.Fields("s2commamt").Value) Then SalesManComm2Amt = CDbl(NumberToWords.FormatAmount(CDbl(RecTran.Fields("s2commamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
              End If
              If SalesMan3 Then
                If Not IsDBNull(RecTran.Fields("s3commamt").Value) Then SalesManComm3Amt = CDbl(NumberToWords.FormatAmount(CDbl(RecTran.Fields("s3commamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
              End If
            Else
              If ReportFilters(9) = "SaleMan 1" Then
                If SalesMan1 Then
                  If Not IsDBNull(RecTran.Fields("s1commamt").Value) Then SalesManComm1Amt = CDbl(NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1commamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                End If
              ElseIf ReportFilters(9) = "SaleMan 2" Then
                If SalesMan2 Then
                  If Not IsDBNull(RecTran.Fields("s2commamt").Value) Then SalesManComm2Amt = CDbl(NumberToWords.FormatAmount(CDbl(RecTran.Fields("s2commamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                End If
              ElseIf ReportFilters(9) = "SaleMan 3" Then
                If SalesMan3 Then
                  If Not IsDBNull(RecTran.Fields("s3commamt").Value) Then SalesManComm3Amt = CDbl(NumberToWords.FormatAmount(CDbl(RecTran.Fields("s3commamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                End If
              End If
            End If
            ' A null percentage keeps the initial "0", which displays as 0%. The same flag guards
            ' apply as for the amounts, so an unflagged filter also shows 0%.
            If ReportFilters(9) = "ALL" Then
              If SalesMan1 Then
                If Not IsDBNull(RecTran.Fields("v90").Value) Then CommPerc1 = RecTran.Fields("v90").Value
              End If
              If SalesMan2 Then
                If Not IsDBNull(RecTran.Fields("v91").Value) Then CommPerc2 = RecTran.Fields("v91").Value
              End If
              If SalesMan3 Then
                If Not IsDBNull(RecTran.Fields("v92").Value) Then CommPerc3 = RecTran.Fields("v92").Value
              End If
            Else
              If ReportFilters(9) = "SaleMan 1" Then
                If SalesMan1 Then
                  If Not IsDBNull(RecTran.Fields("v90").Value) Then CommPerc1 = RecTran.Fields("v90").Value
                End If
              ElseIf ReportFilters(9) = "SaleMan 2" Then
                If SalesMan2 Then
                  If Not IsDBNull(RecTran.Fields("v91").Value) Then CommPerc2 = RecTran.Fields("v91").Value
                End If
              ElseIf ReportFilters(9) = "SaleMan 3" Then
                If SalesMan3 Then
                  If Not IsDBNull(RecTran.Fields("v92").Value) Then CommPerc3 = RecTran.Fields("v92").Value
                End If
              End If
            End If

            ' Fills the salesman groups starting at TotalCol. Each group writes name, sale amount,
            ' percentage and commission, and adds the sale amount and the commission to the footer
            ' at their own indices; the percentage column is not totalled.
            If ReportFilters(9) = "ALL" Then

              ' With one salesman there is no smID check, so every grouped row prints and totals
              ' its salesman in full.
              If NoOfSaleman = 1 Then

                If Not IsDBNull(RecTran.Fields("s1name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s1name").Value
                TotalCol = TotalCol + 1

                ' The sale amount is negated for vchtype 3 and 10 as the bill amount is, but the
                ' commission is added as fetched for every type.
                If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s1saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = CommPerc1 & "%"
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                Else
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s1saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = CommPerc1 & "%"
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                End If

              ElseIf NoOfSaleman = 2 Then

                ' With two or more salesmen, one voucher can return several rows that differ only
                ' in salesman 2 or 3, so salesman 1 can repeat on consecutive rows. The key joins
                ' the voucher code, a semicolon and the salesman code, e.g. voucher 125 with salesman
                ' 7 gives 125;7. While the key is unchanged, the four salesman-1 cells are left
                ' blank, so that salesman's sale and commission reach the footer once. smID1
                ' starts at -1, so the first row always prints.
                If smID1 <> RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v84").Value Then

                  If Not IsDBNull(RecTran.Fields("s1name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s1name").Value
                  TotalCol = TotalCol + 1


                  If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s1saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc1 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm1Amt, 2)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm1Amt, 2)
                    TotalCol = TotalCol + 1
                  Else
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s1saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc1 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                  End If
                Else
                  ' Same key as the previous row: the four cells are blanked but TotalCol still
                  ' moves by four, so salesman 2 stays under its own heading.
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                End If

                ' Stored after use so the next grouped row compares against this one. Each
                ' salesman keeps its own key, so salesman 1 can be blanked while salesman 2
                ' prints.
                smID1 = RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v84").Value


                ' Salesman 2 uses a key built from the voucher code and v85, such as 125;4, and is
                ' blanked only when the previous row had that same key. The per-voucher query has
                ' no ORDER BY, so equal keys separated by another row print and total again.
                If smID2 <> RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v85").Value Then

                  If Not IsDBNull(RecTran.Fields("s2name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s2name").Value
                  TotalCol = TotalCol + 1


                  If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s2saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s2saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc2 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                  Else
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s2saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s2saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc2 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                  End If
                Else
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                End If

                smID2 = RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v85").Value

              ElseIf NoOfSaleman = 3 Then

                ' The three-salesman layout repeats the two-salesman logic and adds a third key
                ' built from v86.
                If smID1 <> RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v84").Value Then
                  If Not IsDBNull(RecTran.Fields("s1name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s1name").Value
                  TotalCol = TotalCol + 1


                  If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s1saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc1 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                  Else
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s1saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc1 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                  End If
                Else
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                End If

                smID1 = RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v84").Value

                If smID2 <> RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v85").Value Then


                  If Not IsDBNull(RecTran.Fields("s2name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s2name").Value
                  TotalCol = TotalCol + 1

                  If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s2saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s2saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc2 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                  Else
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s2saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s2saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc2 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                    TotalCol = TotalCol + 1
                  End If
                Else
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                End If
                smID2 = RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v85").Value

                ' Salesman 3's group ends the row. Afterwards TotalCol equals the column count: 18
                ' with the quantity column, 17 without.
                If smID3 <> RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v86").Value Then

                  If Not IsDBNull(RecTran.Fields("s3name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s3name").Value
                  TotalCol = TotalCol + 1

                  If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s3saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s3saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc3 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm3Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm3Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                  Else
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s3saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s3saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = CommPerc3 & "%"
                    TotalCol = TotalCol + 1
                    EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm3Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                    Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm3Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    TotalCol = TotalCol + 1
                  End If
                Else
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = ""
                  TotalCol = TotalCol + 1
                End If

                smID3 = RecMaster.Fields("vchcode").Value & ";" & RecTran.Fields("v86").Value
              End If
            Else
              ' A single-salesman filter has one group and no repeat check, so each grouped row
              ' shows and totals that salesman. The group sits right after Bill Amount whichever
              ' salesman is chosen.
              If ReportFilters(9) = "SaleMan 1" Then
                If Not IsDBNull(RecTran.Fields("s1name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s1name").Value
                TotalCol = TotalCol + 1

                If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s1saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = CommPerc1 & "%"
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                Else
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s1saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s1saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = CommPerc1 & "%"
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm1Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                End If

              ElseIf ReportFilters(9) = "SaleMan 2" Then
                If Not IsDBNull(RecTran.Fields("s2name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s2name").Value
                TotalCol = TotalCol + 1

                If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s2saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s2saleamt").Value * (-1)), 2)
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = CommPerc2 & "%"
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                Else
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s2saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s2saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = CommPerc2 & "%"
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm2Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                End If

              ElseIf ReportFilters(9) = "SaleMan 3" Then

                If Not IsDBNull(RecTran.Fields("s3name").Value) Then EntryLine(TotalCol) = RecTran.Fields("s3name").Value
                TotalCol = TotalCol + 1

                If RecMaster.Fields("vchtype").Value = 3 Or RecMaster.Fields("vchtype").Value = 10 Then
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s3saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s3saleamt").Value * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = CommPerc3 & "%"
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm3Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm3Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                Else
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(CDbl(RecTran.Fields("s3saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + CDbl(RecTran.Fields("s3saleamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = CommPerc3 & "%"
                  TotalCol = TotalCol + 1
                  EntryLine(TotalCol) = NumberToWords.FormatAmount(SalesManComm3Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  If Len(Trim(Throw_Total_Footer(TotalCol))) = 0 Then Throw_Total_Footer(TotalCol) = 0
                  Throw_Total_Footer(TotalCol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(TotalCol)) + SalesManComm3Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                  TotalCol = TotalCol + 1
                End If

              End If
            End If

            ' Counts non-empty cells across the actual column count, at most 18 and so within the
            ' 21 slots. A repeated voucher row whose salesmen all match the previous keys is
            ' wholly blank and is not added.
            i = 0
            For temp = 0 To MastList.Columns.Count - 1
              If Len(Trim(EntryLine(temp))) > 0 Then
                i = i + 1

              End If
            Next temp
            If i > 0 Then
              ' AccRepInsertType is called with the row buffer and the voucher code just before
              ' the row is added to the list.
              StockValuationReport.AccRepInsertType(MastList, EntryLine, 0, 1, 1, 1, RecMaster.Fields("vchcode").Value)
              ListItem = New System.Windows.Forms.ListViewItem(EntryLine)
              ' Tag packs vchcode;vchtype;seriescode with a trailing semicolon, such as 125;9;4;.
              ' The ListViewItem is built from the whole EntryLine array.
              ListItem.Tag = RecMaster.Fields("vchcode").Value & ";" & RecMaster.Fields("vchtype").Value & ";" & RecMaster.Fields("seriescode").Value & ";"
              MastList.Items.Add(ListItem)
            End If
            ' Apart from reportAbort, advancing RecTran here and RecMaster after the inner loop is
            ' the only way the two loops end.
            RecTran.MoveNext()
          Loop
        End If
        RecMaster.MoveNext()
      Loop
    End If
    ' The accumulated footer strings go to AccountReportThrowMatrix with the list, and its result
    ' replaces the ByRef array the caller reads.
    Throw_Total_Footer = StockValuationReport.AccountReportThrowMatrix(MastList, Throw_Total_Footer)


    ' Both flags are set to True at the normal end, as on the early exit, so a following run
    ' starts with reportAbort True unless the caller clears it.
    StockValuationReport.ReportOptions.tmpentercnt = True
    StockValuationReport.ReportOptions.reportAbort = True
    PrgressBar.Visible = False
    System.Windows.Forms.Application.DoEvents()
    Exit Sub

  End Sub

End Class
