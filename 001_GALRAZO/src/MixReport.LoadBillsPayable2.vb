' Builds an outstanding bills-payable report in a ListView from SQL run through
' QueryExecutor.RunSqlQueryReturn. Each payable reference becomes one row with its reference
' amount, pending amount and age, plus optional group, salesman, narration and adjustment cells.
' ReportFilters(0) chooses one account or a list of accounts, and the list path repeats the
' single-account logic per account behind a leading Account column. A column cursor fills a reused
' string array in the same order the columns were added. Totals run per currency, and optional
' receivable, on-account, opening and voucher sections follow.
Partial Public Class MixReport

    ''' <summary>
    ''' Settings arrive as positional ReportFilters entries, mostly compared with "Y", "N", "ALL",
    ''' "ONE" or "Due". Beyond the listed indexes, the code reads 17 (receivable section), 18
    ''' (original bill amount column), 20 (salesman name) and 21 (whether settled references are
    ''' listed), so reading index 21 needs at least 22 entries. The heading, header and footer
    ''' labels and the progress bar are written directly. Lable11 is only handed to Fn_Print_Amt,
    ''' and Throw_Total_Footer only goes to SetReportForms.
    ''' </summary>
    Public Sub LoadBillsPayable2(ByRef LableHading As System.Windows.Forms.Label, ByRef Lable11 As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Read once per call. Its EnableGrpRef and SalesManBroker flags decide both which optional
        ' columns are added and which cells every row builder writes, so headers and cells stay
        ' aligned for the whole run.
        Dim AppConfig As ConfigurationInfo.udtAccountConfiguration = AppGlobals.AccountSettings
        Dim PrgressBarIntValue As Long

        Dim rstBillsReceivableDetails As ADODB.Recordset
        Dim TempStr As String
        Dim itmX As System.Windows.Forms.ListViewItem
        ' TmpInsert holds the cells of one single-account row and is reused for every row,
        ' including Total and section lines. After it is sized to 21 slots, the widest row reaches
        ' index 16: three fixed cells, the original amount, four amount and date cells, the group,
        ' three salesmen, narration and four adjustment cells.
        Dim TmpInsert() As String
        ' DueDayMin is the account's allowed day count read from master1. A row is coloured red
        ' only when its age exceeds this value, and it stays 0 when the lookup finds no row.
        Dim DueDayMin As Integer
        Dim tmpSQL As String
        Dim rstSQL As ADODB.Recordset
        ' DateFrom is not used as a date. It keeps the key refno@@@@@symbol@@@@@refcode of the
        ' last reference written, so a reference that repeats on the very next qualifying row is
        ' shown as a blank placeholder instead of a second full row.
        Dim DateFrom As String
        Dim DateTo As Date
        Dim RecStr5 As ADODB.Recordset
        Dim SQLTextStr5 As String
        Dim RecStr6 As ADODB.Recordset
        Dim SQLTextStr6 As String
        Dim TMPCODE As String
        Dim TmpCols As Long
        Dim TMPAMT(15) As Double
        Dim CatString As String
        Dim PrevRefNo As String

        Dim OrgAmt As Double
        Dim PendingAmt As Double
        Dim RefAmt As Double
        Dim TotOrgAmt As Double
        Dim TotRefAmt As Double
        Dim TotPendingAmt As Double
        Dim TotalOrgAmt As Double

        ' PrevMulCurr is the CurrCode of the row just processed, and CurrMulCurr is the CurrCode
        ' of the row after it. When the two differ, a currency run has ended, and that triggers
        ' its Total row.
        Dim PrevMulCurr As Long
        Dim CurrMulCurr As Long
        Dim MulCurrSymbol As String
        ' CenterStr plays the role of TmpInsert in the multi-account path. Every cell sits one
        ' place further right there, because of the leading Account column, so the widest row
        ' reaches index 17.
        Dim CenterStr() As String
        ' dayansajmt is the column cursor. Each cell is written at the cursor, and the cursor then
        ' moves on, so leaving out a cell that has a column would shift every later value under
        ' the wrong heading.
        Dim dayansajmt As Object
        Dim temArray As Object
        Dim colcremt As Integer

        ' RefAmtPrv is the signed reference figure of the current row. It is the row's own
        ' negative amount plus any positive Append Ref. amounts recorded against the same
        ' reference number and account.
        Dim OpeningAmount As Long, DueDays As Long, RefAmtPrv As Double
        Dim dated As DateTime
        Dim strgrpName As String
        Dim rststrgrp As ADODB.Recordset
        Dim DueDaysOne As Object
        Dim varCurrencyAmount As Object

        Dim DateLessstr As String
        Dim rstDateLess As ADODB.Recordset
        Dim dateLessDueday As Object
        Dim StrRecBill As String
        Dim rstRecBil As ADODB.Recordset
        Dim dateLessDueDayAmtRecBill As Object
        Dim StrAdjTran2 As String
        Dim rstAdjTran2 As ADODB.Recordset
        Dim DateLessDueDayAmtAdjTran2 As Object
        Dim VarPrevRefNo As Object
        Dim strClosebal As String
        Dim rstClosebal As ADODB.Recordset
        Dim ClosingBalAmt As Double
        Dim _StrAdjdetails As String
        Dim tmpOpeningAmt As Double
        Dim rststrRecBillAdvnc As ADODB.Recordset
        Dim StrRecBillAdvnc As String
        Dim rststrRecBillVouchers As ADODB.Recordset
        Dim StrRecBillVouchers As String
        Dim tmpmulcurr As Long
        Dim VarRecBillTotamount As Object

        Dim Tmpdated As String
        Dim rst3 As ADODB.Recordset
        Dim QRY3 As String
        Dim TempStr1 As String
        Dim tmprstbill As ADODB.Recordset
        Dim Tempqry As String
        Dim varRunSaleManMasterName As Object
        Dim varRunSaleMan As Object
        Dim StrRecBillJournal As String
        Dim rstRecBillJournal As ADODB.Recordset
        Dim varRunSaleManJournal As Object
        Dim varRunSaleManMasterNameJournal As Object
        Dim DateLessDueDayAmt As Object
        Dim varRunSaleManOne As Object
        Dim varRunSaleManOneName As Object

        Dim TOTLD As Integer
        Dim RSTTOTLD As ADODB.Recordset
        Dim EXPRSTR As String
        Dim RstRefNo As ADODB.Recordset
        Dim TotalAmt As Object
        Dim BillOfAmt As Object
        Dim refamt1 As Object
        Dim OpenAmt As Object
        Dim TmpTotal As Object
        Dim tmprststr As String
        Dim rstres As ADODB.Recordset
        Dim PrevRefCode As Long
        Dim CurrRefCode As Long
        Dim rststr As String

        ' This guard stops a reload. When the refresh box is checked and ReportReload is already
        ' True (any call that gets past this check sets it), the call only raises the two
        ' AppGlobals flags, hides the progress bar and returns. DoEvents lets the form process
        ' pending messages before the early return.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        ''FilterArraylist
        ''0=sortorder
        ''1=AccountGroupName
        ''2=AccountCategory or Accountname
        ''3=Refering Group ALL/One
        ''4=Refering GroupName
        ''5=Refering GroupCode
        ''6=Due/Bill
        ''7=Date From
        ''8=Date To
        ''9=ReportDate
        ''10=mastercolumname
        ''11=days
        ''12=Acocunt Balance
        ''13=Last Receipt
        ''14=Adj. Details
        ''15=Narration
        ''16=Salesman wise

        LableHading.Text = "Bills Payable"
        ' Rows and columns are removed before anything is added, because every row below is built
        ' against exactly the columns added in this call. Leftover columns would sit in front of
        ' the new ones and put every cell under the wrong heading.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Labels and the footer array go to SetReportForms first. This method then writes its own
        ' text into Lbl_Header2 to Lbl_Header5 and some footers, so for those labels the text set
        ' here comes last within this call.
        Call SetReportForms(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Scope ONE reports the single account named in ReportFilters(2). ALL, GROUP, SELECTED and
        ' CATEGORY take the multi-account path further down. Any other value adds no columns or
        ' rows and only reaches the closing flag updates at the end.
        If ReportFilters(0) = "ONE" Then
            ' Column order fixes cell order. Ref. No., Type and Dated take indexes 0 to 2, then
            ' come the optional original amount, then Reference Amt., Pending Amt, Due Date and
            ' Days. Every row builder below writes cells in exactly this sequence, so a column
            ' added, removed or moved here must be handled the same way in all of them.
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
            If ReportFilters(18) = "Y" Then MastList.Columns.Add("Org. Bill Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Reference Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Days", 100, HorizontalAlignment.Right)
            ' The Reference Group column appears only when grouping is enabled and all groups are
            ' reported. With one group chosen, the group name goes into the header line instead,
            ' and rows write no group cell.
            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                If ReportFilters(3) = "ALL" Then
                    MastList.Columns.Add("Reference Group", 160, HorizontalAlignment.Left)
                End If
            End If
            ' When salesmen are enabled, the three salesman columns are always added together.
            ' Rows always fill three cells for them, even when a salesman slot is disabled or has
            ' no name.
            If AppConfig.SalesManBroker Then
                MastList.Columns.Add("Saleman1", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman2", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman3", 160, HorizontalAlignment.Left)
            End If
            If ReportFilters(15) = "Y" Then
                MastList.Columns.Add("Narration", 200, HorizontalAlignment.Left)
            End If

            ' Adjustment columns are added last, after narration. Adjustment lines pad every
            ' earlier column with blanks and then fill only these four.
            If ReportFilters(14) = "Y" Then
                MastList.Columns.Add("Adj By", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Clr. Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Amt", 100, HorizontalAlignment.Right)
            End If

            ' This is called once all the report's own columns exist and before any row is added.
            ' The multi-account path passes the same report name.
            Call addcolintolistviews("OutstandingBillsPayable", MastList)

            ' A fresh 21-slot array is made here. Reference rows clear indexes 0 to 16, which
            ' covers the widest layout listed with the field.
            ReDim TmpInsert(20)

            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The account code comes from MasterName2Code applied to the account name. If master1
            ' returns no row, DueDayMin stays 0, and then any reference with a positive age is
            ' coloured red.
            DueDayMin = 0
            tmpSQL = "select v3 from master1 where code = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0)
            rstSQL = New ADODB.Recordset
            rstSQL = QueryExecutor.RunSqlQueryReturn(tmpSQL, 1)
            If rstSQL.RecordCount > 0 Then
                DueDayMin = rstSQL.Fields("v3").Value
            End If

            ' The previous-reference key is seeded with text that has no @@@@@ separator. Every
            ' real key contains that separator, so the first reference can never be mistaken for a
            ' repeat.
            DateFrom = "99999999999.99"
            ' Header dates follow the company date type. ConvertDisplayDate is used when the type
            ' equals ConvertDateType; otherwise the filter text is parsed with CDate and formatted
            ' as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                Lbl_Header5.Text = "Report Date As On : " & ConvertDisplayDate(ReportFilters(9))
            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
            End If
            If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                Lbl_Header4.Text = "Date From : " & ConvertDisplayDate(ReportFilters(7)) & " To : " & ConvertDisplayDate(ReportFilters(8))
            Else
                Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
            End If

            Lbl_Header2.Text = "AccountName : " & ReportFilters(2)
            ' When grouping is enabled, Lbl_Header3 names either all groups or the chosen group.
            ' If ReportFilters(3) is neither ALL nor ONE, the label is left as it was.
            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                If ReportFilters(3) = "ALL" Then
                    Lbl_Header3.Text = "All Reference Group "
                ElseIf ReportFilters(3) = "ONE" Then
                    Lbl_Header3.Text = "Reference Group Name : " & ReportFilters(5)
                End If
            End If

            ' This is the main payable query. Each selected masteropening row brings its reference
            ' group name, the master1 column named by ReportFilters(10), the account's b6 flag,
            ' the currency code, the original bill amount, the salesman flags and names, the
            ' voucher's series code from tran1 and a pending sum per reference.
            TempStr = "select mastercode,(select name from master1 where code=masteropening.refgrp) as refgrpName" _
                     & ",(select " & ReportFilters(10) & " from master1 where code=masteropening.mastercode)as Account,vchcode,vchtype,refno,dated,duedate,amount,narration   "
            TempStr = TempStr + " ,(select m1.b6 from master1 as m1 where m1.code=masteropening.mastercode) as enabmulcurr"
            TempStr = TempStr + " ,CurrCode as mulcurr,orginalbillamt,enablesaleman1,enablesaleman2,enablesaleman3,refcode"
            TempStr = TempStr + " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "

            ' pending adds every masteropening amount with the same refno, refcode, account and
            ' currency, so it nets the negative opening row against later entries. Example: a new
            ' reference of -1000 and an adjustment of +400 give -600, shown as 600 once negated. A
            ' result of 0 marks a reference with nothing left open.
            TempStr = TempStr + " ,(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.refcode=masteropening.refcode and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "
            TempStr = TempStr + " ,(select s1.name from master1 as s1 where s1.code = masteropening.saleman1) as sm1"
            TempStr = TempStr + " ,(select s2.name from master1 as s2 where s2.code = masteropening.saleman2) as sm2"
            TempStr = TempStr + " ,(select s3.name from master1 as s3 where s3.code = masteropening.saleman3) as sm3"


            ' Only New Ref. and Advance rows with negative amounts start a payable reference.
            ' Because these amounts are negative, the cells below multiply by -1 to show positive
            ' figures.
            TempStr = TempStr + " from masteropening where method in('new ref.','Advance') and amount<0 "
            ' With grouping enabled and a single group chosen, only references in that group are
            ' read. The group name in ReportFilters(5) is turned into a code by MasterName2Code.
            ' ALL adds no condition.
            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                If ReportFilters(3) = "ALL" Then
                    TempStr = TempStr & ""
                ElseIf ReportFilters(3) = "ONE" Then
                    TempStr = TempStr & "  and refgrp= " & MasterData.MasterName2Code(ReportFilters(5), 115, 0)
                End If
            End If
            ' Salesman-wise filtering keeps a reference when any of its three salesman slots holds
            ' the code of the salesman named in ReportFilters(20). The filter applies only when
            ' salesmen are enabled in the settings.
            If AppConfig.SalesManBroker Then
                If ReportFilters(16) = "Y" Then
                    TempStr = TempStr & " and (saleman1=" & MasterData.MasterName2Code(ReportFilters(20), 19, 0) & " or saleman2=" & MasterData.MasterName2Code(ReportFilters(20), 19, 0) & " or saleman3=" & MasterData.MasterName2Code(ReportFilters(20), 19, 0) & ") "
                End If
            End If

            ' Both date bounds are inclusive. The filter text is parsed with CDate, and
            ' DateConversion renders each bound for the SQL text.
            TempStr = TempStr + "  and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""

            ' Rows are ordered by date, then reference code, then currency. A repeated reference
            ' is only recognised when its rows arrive one after another in this order. Rows of one
            ' currency form runs that other currencies can interrupt, and each run gets its own
            ' Total row.
            TempStr = TempStr & " and mastercode in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ") order by dated,refcode,CurrCode "


            rstBillsReceivableDetails = New ADODB.Recordset
            rstBillsReceivableDetails = QueryExecutor.RunSqlQueryReturn(TempStr, 1)

            ' All per-report running state starts empty here. The multi-account path repeats the
            ' same reset for each account.
            PrevRefNo = ""
            dayansajmt = 0
            TotRefAmt = 0
            TotPendingAmt = 0
            TotalOrgAmt = 0
            TotOrgAmt = 0
            ' Both currency markers start at -1, so the first row normally differs from
            ' PrevMulCurr and resets the totals, which are already zero at that point.
            CurrMulCurr = -1
            RefAmtPrv = 0
            MulCurrSymbol = ""
            PrevMulCurr = -1
            PrgressBarIntValue = 1
            Do While Not rstBillsReceivableDetails.EOF

                ' The counter starts at 1, so the bar shows the share of rows started. With 3 rows
                ' it reads about 33, 67 and then 100. The Double quotient from / is converted to
                ' the integer Value.
                PrgressBar.Value = PrgressBarIntValue / rstBillsReceivableDetails.RecordCount * 100
                PrgressBarIntValue = PrgressBarIntValue + 1


                ' This sums the positive 'Append Ref.' amounts that carry the same ref no. The sum
                ' is matched on refno and account and added to this row's own amount to give the
                ' reference figure. With no matching row, SUM returns NULL and only the row's own
                ' amount is used.
                StrRecBillAdvnc = "select sum(amount) as refamt from masteropening where method='Append Ref.' and amount>0 and refno='" & Replace(rstBillsReceivableDetails.Fields("refno").Value & "", "'", "''") & "' and mastercode=" & rstBillsReceivableDetails.Fields("mastercode").Value
                ' The sum query returns one row even when nothing matches, with a NULL refamt. The
                ' branches below turn that NULL into 0. A recordset reporting no rows falls back
                ' to the row's own amount.
                rststrRecBillAdvnc = New ADODB.Recordset
                rststrRecBillAdvnc = QueryExecutor.RunSqlQueryReturn(StrRecBillAdvnc, 1)
                If rststrRecBillAdvnc.RecordCount > 0 Then
                    If Not IsDBNull(rststrRecBillAdvnc.Fields("refamt").Value) Then
                        ' RefAmtPrv is a Double, so the sum keeps its fraction when it is shown.
                        ' For example, 200.25 + (-1500.75) = -1300.5, which is shown as 1300.50.
                        RefAmtPrv = rststrRecBillAdvnc.Fields("refamt").Value + rstBillsReceivableDetails.Fields("amount").Value
                    Else
                        RefAmtPrv = 0 + rstBillsReceivableDetails.Fields("amount").Value
                    End If
                Else
                    RefAmtPrv = rstBillsReceivableDetails.Fields("amount").Value
                End If


                ' Every cell the widest row can use, indexes 0 to 16, is blanked. This keeps text
                ' from the previous reference, or from a Total row, out of cells that this row
                ' leaves unset.
                TmpInsert(0) = ""
                TmpInsert(1) = ""
                TmpInsert(2) = ""
                TmpInsert(3) = ""
                TmpInsert(4) = ""
                TmpInsert(5) = ""
                TmpInsert(6) = ""
                TmpInsert(7) = ""
                TmpInsert(8) = ""
                TmpInsert(9) = ""
                TmpInsert(10) = ""
                TmpInsert(11) = ""
                TmpInsert(12) = ""
                TmpInsert(13) = ""
                TmpInsert(14) = ""
                TmpInsert(15) = ""
                TmpInsert(16) = ""

                ' The currency symbol is filled only for accounts whose b6 flag equals -1, and is
                ' looked up by MasterCode2Name from the currency code. For other accounts it stays
                ' empty, so amounts begin with a single space and the repeat key has an empty
                ' currency part.
                If rstBillsReceivableDetails.Fields("enabmulcurr").Value = -1 Then
                    MulCurrSymbol = MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mulcurr").Value)
                Else
                    MulCurrSymbol = ""
                End If

                ' A change of currency from the previous row starts new running totals. The Total
                ' row for the finished run was already written at the end of the previous pass
                ' through the loop.
                If Not PrevMulCurr = rstBillsReceivableDetails.Fields("mulcurr").Value Then
                    TotRefAmt = 0
                    TotPendingAmt = 0
                    TotalOrgAmt = 0
                End If
                PrevMulCurr = rstBillsReceivableDetails.Fields("mulcurr").Value

                ' Age in days runs from the due date (when ReportFilters(6) is Due) or from the
                ' bill date (any other value) up to the report date in ReportFilters(9). Example:
                ' due 1 March with report date 31 March gives 30, and a due date of 10 April gives
                ' -10.
                If ReportFilters(6) = "Due" Then
                    DueDaysOne = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("duedate").Value, ReportFilters(9))
                Else
                    DueDaysOne = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("dated").Value, ReportFilters(9))
                End If

                ' The age is compared with the minimum-days filter, and VB converts numeric filter
                ' text such as "30" for the comparison. With a filter of 0, a reference that is
                ' not yet due has a negative age and is skipped entirely, with its adjustment
                ' lines, and adds nothing to the totals.
                If DueDaysOne >= ReportFilters(11) Then
                    ' When ReportFilters(21) is N, only references with a non-zero pending sum are
                    ' listed. A reference with a pending sum of 0 falls to the ElseIf, which also
                    ' fails for N, so nothing at all is written for it.
                    If rstBillsReceivableDetails.Fields("pending").Value <> 0 And ReportFilters(21) = "N" Then
                        ' A row whose key matches the last written reference takes the Else part
                        ' and becomes a blank placeholder. Only a new key fills the cells and adds
                        ' to the running totals.
                        If Not DateFrom = rstBillsReceivableDetails.Fields("refno").Value & "@@@@@" & MulCurrSymbol & "@@@@@" & rstBillsReceivableDetails.Fields("refcode").Value Then
                            ' The reference number goes in as it comes from the recordset, and
                            ' Type shows the short name that Vchtype2ShortName gives for the
                            ' voucher type.
                            TmpInsert(0) = rstBillsReceivableDetails.Fields("refno").Value
                            TmpInsert(1) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                            If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                TmpInsert(2) = ConvertDisplayDate(rstBillsReceivableDetails.Fields("dated").Value)
                            Else
                                TmpInsert(2) = Format(rstBillsReceivableDetails.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            ' The cursor starts at 3, just past Ref. No., Type and Dated, which
                            ' always exist.
                            dayansajmt = 3
                            ' The original bill amount is shown and totalled only when its column
                            ' exists. The total adds the FormatAmt result, the same two-decimal
                            ' figure that is displayed, so the Total agrees with the visible
                            ' cells.
                            If ReportFilters(18) = "Y" Then
                                TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                TotalOrgAmt = TotalOrgAmt + FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                dayansajmt = dayansajmt + 1
                            End If
                            ' Reference Amt. shows RefAmtPrv negated. Example: an own amount of
                            ' -1000 with no Append Ref. rows gives RefAmtPrv -1000, shown after
                            ' the symbol as a positive 1000 with two decimals.
                            TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt((RefAmtPrv * (-1)), 2)
                            TotRefAmt = TotRefAmt + FormatAmt(RefAmtPrv * (-1), 2)
                            dayansajmt = dayansajmt + 1
                            ' Pending Amt shows the negated pending sum, so an open balance of
                            ' -600 reads as 600. The total again adds the displayed two-decimal
                            ' figure.
                            TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt((rstBillsReceivableDetails.Fields("pending").Value * (-1)), 2)
                            TotPendingAmt = TotPendingAmt + FormatAmt((rstBillsReceivableDetails.Fields("pending").Value * (-1)), 2)
                            dayansajmt = dayansajmt + 1

                            ' Due Date is always written as dd-MM-yyyy, unlike Dated, which
                            ' follows the company date type.
                            TmpInsert(dayansajmt) = Format(rstBillsReceivableDetails.Fields("duedate").Value, "dd-MM-yyyy")
                            dayansajmt = dayansajmt + 1

                            ' Only a positive age is printed. An age of zero or less, which can
                            ' pass only when the minimum-days filter allows it, leaves a single
                            ' space in the Days cell.
                            If DueDaysOne > 0 Then
                                TmpInsert(dayansajmt) = DueDaysOne
                                dayansajmt = dayansajmt + 1
                            Else
                                TmpInsert(dayansajmt) = " "
                                dayansajmt = dayansajmt + 1
                            End If

                            ' The group cell is written only under the same two conditions that
                            ' added the Reference Group column. A reference with no group gets an
                            ' empty cell so the following cells stay in place.
                            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                If ReportFilters(3) = "ALL" Then
                                    If Not IsDBNull(rstBillsReceivableDetails.Fields("refgrpName").Value) Then
                                        TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("refgrpName").Value
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                End If
                            End If
                            ' Each salesman cell holds a name only when that slot's enable flag
                            ' equals -1 and the name lookup returned a value. In every other case
                            ' an empty cell is written, which keeps the three-cell block aligned.
                            If AppConfig.SalesManBroker Then
                                If rstBillsReceivableDetails.Fields("enablesaleman1").Value = -1 Then
                                    If Not IsDBNull(rstBillsReceivableDetails.Fields("sm1").Value) Then
                                        TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("sm1").Value
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                Else
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If

                                If rstBillsReceivableDetails.Fields("enablesaleman2").Value = -1 Then
                                    If Not IsDBNull(rstBillsReceivableDetails.Fields("sm2").Value) Then
                                        TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("sm2").Value
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                Else
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                                If rstBillsReceivableDetails.Fields("enablesaleman3").Value = -1 Then
                                    If Not IsDBNull(rstBillsReceivableDetails.Fields("sm3").Value) Then
                                        TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("sm3").Value
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                Else
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                            End If

                            ' Narration is the last main cell, so any adjustment cells start right
                            ' after it.
                            If ReportFilters(15) = "Y" Then
                                TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("narration").Value
                                dayansajmt = dayansajmt + 1
                            End If

                        Else
                            ' For a repeat of the previous reference, the same cell positions are
                            ' blanked so the row still lines up, and nothing is added to the
                            ' totals. The row is still added to the list with its tag and colour,
                            ' followed by its adjustment lines if they are enabled.
                            TmpInsert(0) = ""
                            TmpInsert(1) = ""
                            TmpInsert(2) = ""
                            dayansajmt = 3
                            If ReportFilters(18) = "Y" Then
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            End If
                            TmpInsert(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            TmpInsert(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            TmpInsert(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            If DueDaysOne > 0 Then
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            Else
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            End If

                            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                If ReportFilters(3) = "ALL" Then
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                            End If
                            If AppConfig.SalesManBroker Then
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            End If
                            If ReportFilters(15) = "Y" Then
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            End If
                        End If
                        ' The key is stored after either branch. A run of several identical keys
                        ' therefore gives one full row followed by blank rows.
                        DateFrom = rstBillsReceivableDetails.Fields("refno").Value & "@@@@@" & MulCurrSymbol & "@@@@@" & rstBillsReceivableDetails.Fields("refcode").Value

                        ' The item is built from all 21 slots of the array. Its Tag is set before
                        ' it is added to the list.
                        itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                        ' Red marks references older than the account's allowed days. Example:
                        ' with DueDayMin 30, an age of 45 gives 15, which is above 0, so the row
                        ' is red; an age of 30 gives 0 and keeps the default colour.
                        If DueDaysOne - DueDayMin > 0 Then
                            itmX.ForeColor = Color.Red
                        End If
                        ' The Tag is a semicolon list: tempvalue1, BillReferenceDetails, Y, the
                        ' account name from MasterCode2Name, the reference number, and Y, with a
                        ' trailing semicolon. Blank repeat rows and adjustment lines carry the
                        ' same tag as the full row.
                        itmX.Tag = "tempvalue1" & ";BillReferenceDetails;" & "Y" & ";" & (MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mastercode").Value) & ";") & rstBillsReceivableDetails.Fields("refno").Value & ";" & "Y" & ";"
                        MastList.Items.Add(itmX)

                        ' adjustment details of the reference
                        If ReportFilters(14) = "Y" Then

                            ' Adjustments are the Adj. Ref. rows that share this reference's
                            ' number, reference code, currency and account. The reference number
                            ' has single quotes doubled for the SQL literal. Each match becomes
                            ' its own line under the reference.
                            StrAdjTran2 = "select vchcode,vchtype,dated,narration,amount "
                            StrAdjTran2 = StrAdjTran2 + " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                            StrAdjTran2 = StrAdjTran2 & "  from masteropening  where refno='" & Replace(rstBillsReceivableDetails.Fields("refno").Value & "", "'", "''") & "' and refcode=" & rstBillsReceivableDetails.Fields("refcode").Value & " and CurrCode=" & rstBillsReceivableDetails.Fields("mulcurr").Value & " and method = 'Adj. Ref.' and mastercode=" & rstBillsReceivableDetails.Fields("mastercode").Value & ""
                            rstAdjTran2 = New ADODB.Recordset
                            rstAdjTran2 = QueryExecutor.RunSqlQueryReturn(StrAdjTran2, 1)
                            ' Each adjustment line writes as many leading blanks as the main row
                            ' has cells. It then fills Adj By, Dated, Clr. Days and Adj. Amt, so
                            ' these four values land under the adjustment columns.
                            Do While Not rstAdjTran2.EOF

                                ' The fixed blanks are three for Ref. No., Type and Dated, one for
                                ' the optional original amount, and then four for Reference Amt.,
                                ' Pending Amt, Due Date and Days. After that come the optional
                                ' group, salesman and narration blanks.
                                TmpInsert(0) = ""
                                TmpInsert(1) = ""
                                TmpInsert(2) = ""
                                dayansajmt = 3
                                If ReportFilters(18) = "Y" Then
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1

                                If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                    If ReportFilters(3) = "ALL" Then
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                End If
                                If AppConfig.SalesManBroker Then
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If

                                If ReportFilters(15) = "Y" Then
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If


                                ' Adj By shows the short name of the adjusting voucher's type. Its
                                ' date follows the company date type, as Dated does.
                                TmpInsert(dayansajmt) = MasterData.Vchtype2ShortName(rstAdjTran2.Fields("vchtype").Value)
                                dayansajmt = dayansajmt + 1
                                If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                    TmpInsert(dayansajmt) = ConvertDisplayDate(rstAdjTran2.Fields("dated").Value)
                                Else
                                    TmpInsert(dayansajmt) = Format(rstAdjTran2.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                dayansajmt = dayansajmt + 1

                                ' days between the bill and its adjustment
                                DateLessDueDayAmtAdjTran2 = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("dated").Value, rstAdjTran2.Fields("dated").Value)
                                ' Example: a bill dated 1 March and adjusted on 16 March gives 15
                                ' clearing days, while an adjustment on or before the bill date
                                ' leaves a space. A separate variable is used so that DueDaysOne
                                ' still holds the reference's age for the colour test below.
                                If DateLessDueDayAmtAdjTran2 > 0 Then
                                    TmpInsert(dayansajmt) = DateLessDueDayAmtAdjTran2
                                    dayansajmt = dayansajmt + 1
                                Else
                                    TmpInsert(dayansajmt) = " "
                                    dayansajmt = dayansajmt + 1
                                End If
                                ' Adjustment amounts are printed with their stored sign and are
                                ' not negated, unlike the reference and pending amounts.
                                TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstAdjTran2.Fields("amount").Value, 2)

                                dayansajmt = dayansajmt + 1

                                itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                                ' Adjustment lines take the colour of their reference. The test
                                ' uses the reference's age, not the clearing days.
                                If DueDaysOne - DueDayMin > 0 Then
                                    itmX.ForeColor = Color.Red
                                End If
                                itmX.Tag = "tempvalue1" & ";BillReferenceDetails;" & "Y" & ";" & (MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mastercode").Value) & ";") & rstBillsReceivableDetails.Fields("refno").Value & ";" & "Y" & ";"
                                MastList.Items.Add(itmX)
                                rstAdjTran2.MoveNext()
                            Loop
                        End If

                    ElseIf ReportFilters(21) = "Y" Then
                        ' When ReportFilters(21) is Y, every reference that passes the age filter
                        ' is listed whatever its pending sum, so fully settled references appear
                        ' as well.
                        If Not DateFrom = rstBillsReceivableDetails.Fields("refno").Value & "@@@@@" & MulCurrSymbol & "@@@@@" & rstBillsReceivableDetails.Fields("refcode").Value Then
                            TmpInsert(0) = rstBillsReceivableDetails.Fields("refno").Value
                            TmpInsert(1) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                            If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                TmpInsert(2) = ConvertDisplayDate(rstBillsReceivableDetails.Fields("dated").Value)
                            Else
                                TmpInsert(2) = Format(rstBillsReceivableDetails.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            dayansajmt = 3
                            If ReportFilters(18) = "Y" Then
                                TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                TotalOrgAmt = TotalOrgAmt + FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                dayansajmt = dayansajmt + 1
                            End If
                            ' Here Reference Amt. is only the row's own amount negated, without
                            ' the Append Ref. sum used in the N branch. Example: an own amount of
                            ' -800 with 300 appended shows 800 here but 500 under N.
                            TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("amount").Value * (-1), 2)
                            TotRefAmt = TotRefAmt + FormatAmt(rstBillsReceivableDetails.Fields("amount").Value * (-1), 2)
                            dayansajmt = dayansajmt + 1
                            ' Pending is still shown negated and totalled, so a settled reference
                            ' shows zero in this column.
                            TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt((rstBillsReceivableDetails.Fields("pending").Value * (-1)), 2)
                            TotPendingAmt = TotPendingAmt + FormatAmt((rstBillsReceivableDetails.Fields("pending").Value * (-1)), 2)
                            dayansajmt = dayansajmt + 1

                            TmpInsert(dayansajmt) = Format(rstBillsReceivableDetails.Fields("duedate").Value, "dd-MM-yyyy")
                            dayansajmt = dayansajmt + 1

                            If DueDaysOne > 0 Then
                                TmpInsert(dayansajmt) = DueDaysOne
                                dayansajmt = dayansajmt + 1
                            Else
                                TmpInsert(dayansajmt) = " "
                                dayansajmt = dayansajmt + 1
                            End If

                            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                If ReportFilters(3) = "ALL" Then
                                    If Not IsDBNull(rstBillsReceivableDetails.Fields("refgrpName").Value) Then
                                        TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("refgrpName").Value
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                End If
                            End If
                            If AppConfig.SalesManBroker Then
                                If rstBillsReceivableDetails.Fields("enablesaleman1").Value = -1 Then
                                    If Not IsDBNull(rstBillsReceivableDetails.Fields("sm1").Value) Then
                                        TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("sm1").Value
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                Else
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If

                                If rstBillsReceivableDetails.Fields("enablesaleman2").Value = -1 Then
                                    If Not IsDBNull(rstBillsReceivableDetails.Fields("sm2").Value) Then
                                        TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("sm2").Value
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                Else
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                                If rstBillsReceivableDetails.Fields("enablesaleman3").Value = -1 Then
                                    If Not IsDBNull(rstBillsReceivableDetails.Fields("sm3").Value) Then
                                        TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("sm3").Value
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                Else
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                            End If
                            If ReportFilters(15) = "Y" Then
                                TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("narration").Value
                                dayansajmt = dayansajmt + 1
                            End If

                        Else
                            ' A repeat of the previous key gets blanks only, laid out and skipped
                            ' in the totals exactly as in the N branch.
                            TmpInsert(0) = ""
                            TmpInsert(1) = ""
                            TmpInsert(2) = ""

                            dayansajmt = 3
                            If ReportFilters(18) = "Y" Then
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            End If
                            TmpInsert(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            TmpInsert(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            TmpInsert(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            If DueDaysOne > 0 Then
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            Else
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            End If
                            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                If ReportFilters(3) = "ALL" Then
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                            End If
                            If AppConfig.SalesManBroker Then
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            End If
                            If ReportFilters(15) = "Y" Then
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                            End If
                        End If
                        ' The key is stored after either branch, so the repeat check behaves as in
                        ' the N branch.
                        DateFrom = rstBillsReceivableDetails.Fields("refno").Value & "@@@@@" & MulCurrSymbol & "@@@@@" & rstBillsReceivableDetails.Fields("refcode").Value

                        itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                        If DueDaysOne - DueDayMin > 0 Then
                            itmX.ForeColor = Color.Red
                        End If
                        ' This is the same tag layout as the N branch. Settled references can
                        ' therefore be opened through the same reference-details tag.
                        itmX.Tag = "tempvalue1" & ";BillReferenceDetails;" & "Y" & ";" & (MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mastercode").Value) & ";") & rstBillsReceivableDetails.Fields("refno").Value & ";" & "Y" & ";"
                        MastList.Items.Add(itmX)


                        ' adjustment details of the reference
                        If ReportFilters(14) = "Y" Then

                            ' These are the same adjustment lines as in the N branch, written
                            ' under settled and open references alike.
                            StrAdjTran2 = "select vchcode,vchtype,dated,narration,amount "
                            StrAdjTran2 = StrAdjTran2 + " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                            StrAdjTran2 = StrAdjTran2 & "  from masteropening  where refno='" & Replace(rstBillsReceivableDetails.Fields("refno").Value & "", "'", "''") & "' and refcode=" & rstBillsReceivableDetails.Fields("refcode").Value & " and CurrCode=" & rstBillsReceivableDetails.Fields("mulcurr").Value & " and method = 'Adj. Ref.' and mastercode=" & rstBillsReceivableDetails.Fields("mastercode").Value & ""
                            rstAdjTran2 = New ADODB.Recordset
                            rstAdjTran2 = QueryExecutor.RunSqlQueryReturn(StrAdjTran2, 1)

                            ' The padding sequence in this loop has to match the main row layout,
                            ' just as in the N branch, or the four adjustment values drift out of
                            ' their columns.
                            Do While Not rstAdjTran2.EOF
                                TmpInsert(0) = ""
                                TmpInsert(1) = ""
                                TmpInsert(2) = ""
                                dayansajmt = 3
                                If ReportFilters(18) = "Y" Then
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                TmpInsert(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                    If ReportFilters(3) = "ALL" Then
                                        TmpInsert(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                End If
                                If AppConfig.SalesManBroker Then
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If
                                If ReportFilters(15) = "Y" Then
                                    TmpInsert(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                End If

                                TmpInsert(dayansajmt) = MasterData.Vchtype2ShortName(rstAdjTran2.Fields("vchtype").Value)
                                dayansajmt = dayansajmt + 1
                                If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                    TmpInsert(dayansajmt) = ConvertDisplayDate(rstAdjTran2.Fields("dated").Value)
                                Else
                                    TmpInsert(dayansajmt) = Format(rstAdjTran2.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                dayansajmt = dayansajmt + 1

                                ' days between the bill and its adjustment
                                DateLessDueDayAmtAdjTran2 = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("dated").Value, rstAdjTran2.Fields("dated").Value)
                                ' Clearing days here again use the separate variable, which leaves
                                ' DueDaysOne holding the reference age for the colour test.
                                If DateLessDueDayAmtAdjTran2 > 0 Then
                                    TmpInsert(dayansajmt) = DateLessDueDayAmtAdjTran2
                                    dayansajmt = dayansajmt + 1
                                Else
                                    TmpInsert(dayansajmt) = " "
                                    dayansajmt = dayansajmt + 1
                                End If

                                TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstAdjTran2.Fields("amount").Value, 2)

                                dayansajmt = dayansajmt + 1
                                itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                                If DueDaysOne - DueDayMin > 0 Then
                                    itmX.ForeColor = Color.Red
                                End If
                                itmX.Tag = "tempvalue1" & ";BillReferenceDetails;" & "Y" & ";" & (MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mastercode").Value) & ";") & rstBillsReceivableDetails.Fields("refno").Value & ";" & "Y" & ";"
                                MastList.Items.Add(itmX)
                                rstAdjTran2.MoveNext()
                            Loop
                        End If

                    End If
                End If


                ' The loop looks ahead after moving on: it reads the next row's currency, so a
                ' Total row can close the run that the current row ended. At EOF the loop exits,
                ' and the closing total after the loop covers the last run.
                rstBillsReceivableDetails.MoveNext()
                If Not rstBillsReceivableDetails.EOF Then
                    CurrMulCurr = rstBillsReceivableDetails.Fields("mulcurr").Value
                Else
                    Exit Do
                End If

                ' total per currency
                If CurrMulCurr <> PrevMulCurr Then
                    ' A run whose three totals are all zero gets no Total row. This happens, for
                    ' example, when every row in it failed the age or pending filter, or was a
                    ' blank repeat.
                    If Not ((TotalOrgAmt = 0) And (TotRefAmt = 0) And (TotPendingAmt = 0)) Then
                        ' The Total row puts its label in the first cell and the three totals at
                        ' the same cursor positions as the amount columns. Eleven blanks follow,
                        ' replacing text left by the last reference row in those cells.
                        TmpInsert(0) = "Total"
                        TmpInsert(1) = ""
                        TmpInsert(2) = ""
                        dayansajmt = 3
                        If ReportFilters(18) = "Y" Then
                            TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotalOrgAmt, 2)
                            dayansajmt = dayansajmt + 1
                        End If
                        TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotRefAmt, 2)
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotPendingAmt, 2)
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                        ' Blue is used for Total rows and section lines. Reference rows are either
                        ' default or red, and receivable, opening and voucher lines are chocolate.
                        itmX.ForeColor = Color.Blue

                        MastList.Items.Add(itmX)
                    End If
                End If
            Loop

            ' This is the closing Total for the last currency run. MulCurrSymbol still holds that
            ' run's symbol, because the last row processed set it.
            If Not ((TotalOrgAmt = 0) And (TotRefAmt = 0) And (TotPendingAmt = 0)) Then
                TmpInsert(0) = "Total"
                TmpInsert(1) = ""
                TmpInsert(2) = ""
                dayansajmt = 3
                If ReportFilters(18) = "Y" Then
                    TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotalOrgAmt, 2)
                    dayansajmt = dayansajmt + 1
                End If
                TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotRefAmt, 2)
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotPendingAmt, 2)
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                TmpInsert(dayansajmt) = ""
                dayansajmt = dayansajmt + 1
                itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                itmX.ForeColor = Color.Blue

                MastList.Items.Add(itmX)
            End If


            ' This optional receivable section is listed under the payable rows of the same
            ' account.
            If ReportFilters(17) = "Y" Then
                ' The totals are zeroed so that the receivable Total counts only this section.
                TotalOrgAmt = 0
                TotRefAmt = 0
                TotPendingAmt = 0

                ' ReDim gives a fresh array, which drops the cells left by the payable Total row
                ' before the heading line is built from it.
                ReDim TmpInsert(20)
                TmpInsert(0) = "Receivable Amount : - "
                itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                itmX.ForeColor = Color.Blue
                MastList.Items.Add(itmX)

                ' The receivable query picks positive New Ref., Append Ref. and Advance rows in
                ' the date range, with the same pending sum per reference as the payable query.
                TempStr = "select mastercode,(select " & ReportFilters(10) & " from master1 where code=masteropening.mastercode)as account,CurrCode,orginalbillamt,vchcode,vchtype,refno,dated,duedate,amount,narration   "
                TempStr = TempStr + " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                TempStr = TempStr + " ,(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno  and m1.refcode=masteropening.refcode and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "

                TempStr = TempStr + " from masteropening where method in('new ref.','Append Ref.','Advance') and amount>0 "
                TempStr = TempStr + "  and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""
                ' Here the account is matched by master1 name or alias among mastertype 2 rows,
                ' with single quotes doubled for the SQL literal, rather than through
                ' MasterName2Code.
                TempStr = TempStr & " and mastercode in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "'))  order by dated,vchcode "


                rstBillsReceivableDetails = New ADODB.Recordset
                rstBillsReceivableDetails = QueryExecutor.RunSqlQueryReturn(TempStr, 1)

                PrgressBarIntValue = 1
                ' Receivable rows use only the age filter. No pending check and no repeat check
                ' apply, so every qualifying row is listed.
                Do While Not rstBillsReceivableDetails.EOF
                    PrgressBar.Value = PrgressBarIntValue / rstBillsReceivableDetails.RecordCount * 100
                    PrgressBarIntValue = PrgressBarIntValue + 1

                    TmpInsert(0) = ""
                    TmpInsert(1) = ""
                    TmpInsert(2) = ""
                    TmpInsert(3) = ""
                    TmpInsert(4) = ""
                    TmpInsert(5) = ""
                    TmpInsert(6) = ""
                    TmpInsert(7) = ""
                    TmpInsert(8) = ""
                    TmpInsert(9) = ""
                    TmpInsert(10) = ""
                    TmpInsert(11) = ""
                    TmpInsert(12) = ""
                    TmpInsert(13) = ""
                    TmpInsert(14) = ""
                    TmpInsert(15) = ""
                    TmpInsert(16) = ""
                    ' The age rule here is the same as for payables: from the due date or the bill
                    ' date up to the report date.
                    If ReportFilters(6) = "Due" Then
                        DueDays = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("duedate").Value, ReportFilters(9))
                    Else
                        DueDays = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("dated").Value, ReportFilters(9))
                    End If

                    ' Rows younger than the minimum-days filter are left out, and the array stays
                    ' blank for them without any row being added.
                    If DueDays >= ReportFilters(11) Then
                        TmpInsert(0) = rstBillsReceivableDetails.Fields("refno").Value
                        TmpInsert(1) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                        If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                            TmpInsert(2) = ConvertDisplayDate(rstBillsReceivableDetails.Fields("dated").Value)
                        Else
                            TmpInsert(2) = Format(rstBillsReceivableDetails.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        ' These rows write no group or salesman cells, so narration follows Days
                        ' directly.
                        dayansajmt = 3
                        If ReportFilters(18) = "Y" Then
                            ' MulCurrSymbol is not recalculated in this section. It holds whatever
                            ' the last payable row read left in it, or is empty if there was none.
                            TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                            TotalOrgAmt = TotalOrgAmt + FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                            dayansajmt = dayansajmt + 1
                        End If
                        ' Amount and pending keep their stored positive sign here, and the totals
                        ' add the displayed two-decimal figures.
                        TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("amount").Value, 2)
                        TotRefAmt = TotRefAmt + FormatAmt(rstBillsReceivableDetails.Fields("amount").Value, 2)
                        dayansajmt = dayansajmt + 1
                        TmpInsert(dayansajmt) = MulCurrSymbol & " " & FormatAmt((rstBillsReceivableDetails.Fields("pending").Value), 2)
                        TotPendingAmt = TotPendingAmt + FormatAmt((rstBillsReceivableDetails.Fields("pending").Value), 2)
                        dayansajmt = dayansajmt + 1

                        TmpInsert(dayansajmt) = Format(rstBillsReceivableDetails.Fields("duedate").Value, "dd-MM-yyyy")
                        dayansajmt = dayansajmt + 1

                        If DueDays > 0 Then
                            TmpInsert(dayansajmt) = DueDays
                            dayansajmt = dayansajmt + 1
                        Else
                            TmpInsert(dayansajmt) = " "
                            dayansajmt = dayansajmt + 1
                        End If

                        If ReportFilters(15) = "Y" Then
                            TmpInsert(dayansajmt) = rstBillsReceivableDetails.Fields("narration").Value
                            dayansajmt = dayansajmt + 1
                        End If

                        ' Chocolate marks receivable lines. Their Tag lists vchcode, vchtype and
                        ' seriescode after tempvalue, which is a different layout from the payable
                        ' tag.
                        itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                        itmX.ForeColor = Color.Chocolate
                        itmX.Tag = "tempvalue" & ";" & rstBillsReceivableDetails.Fields("vchcode").Value & ";" & rstBillsReceivableDetails.Fields("vchtype").Value & ";" & rstBillsReceivableDetails.Fields("seriescode").Value & ";"
                        MastList.Items.Add(itmX)
                    End If
                    rstBillsReceivableDetails.MoveNext()
                Loop

                ' The receivable Total prints its figures without a currency symbol and is skipped
                ' when all three totals are zero.
                If Not ((TotalOrgAmt = 0) And (TotRefAmt = 0) And (TotPendingAmt = 0)) Then
                    TmpInsert(0) = "Total"
                    TmpInsert(1) = ""
                    TmpInsert(2) = ""

                    dayansajmt = 3
                    If ReportFilters(18) = "Y" Then
                        TmpInsert(dayansajmt) = FormatAmt(TotalOrgAmt, 2)
                        dayansajmt = dayansajmt + 1
                    End If
                    TmpInsert(dayansajmt) = FormatAmt(TotRefAmt, 2)
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = FormatAmt(TotPendingAmt, 2)
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    TmpInsert(dayansajmt) = ""
                    dayansajmt = dayansajmt + 1
                    itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                    itmX.ForeColor = Color.Blue

                    MastList.Items.Add(itmX)
                End If


            End If


            ' The salesman-wise extras are an On Account line, a separator, and then the opening
            ' and voucher lines whose amounts are not netted to zero by their references.
            If ReportFilters(16) = "Y" Then
                Dim tmpsalesman As Object
                tmpsalesman = 0

                Dim tmpsalesman1 As Object
                tmpsalesman1 = 0

                ' For the account, vchamt sums tran2.v3 in the date range. refamt sums
                ' masteropening amounts with vchtype above 0 in the range, and refamt1 sums those
                ' with vchtype 0 at any date. opening is master1.v12.
                TempStr = "select code,v12 as opening,(select sum(v3) from tran2 where mastercode1=master1.code "
                TempStr = TempStr + "  and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""
                TempStr = TempStr + " ) as vchamt  "

                TempStr = TempStr + "  ,(select sum(amount) from masteropening where mastercode=master1.code "
                TempStr = TempStr + "  and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""
                TempStr = TempStr + " and vchtype>0) as refamt "

                TempStr = TempStr + "  ,(select sum(amount) from masteropening where mastercode=master1.code " _
                 & " and vchtype=0) as refamt1"

                ' The account is found by name or alias among mastertype 2 masters, as in the
                ' receivable query.
                TempStr = TempStr & "  from master1 where code in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "'))"

                rstBillsReceivableDetails = New ADODB.Recordset
                rstBillsReceivableDetails = QueryExecutor.RunSqlQueryReturn(TempStr, 1)
                PrgressBarIntValue = 1
                Do While Not rstBillsReceivableDetails.EOF

                    PrgressBar.Value = PrgressBarIntValue / rstBillsReceivableDetails.RecordCount * 100
                    PrgressBarIntValue = PrgressBarIntValue + 1

                    TmpInsert(0) = ""
                    TmpInsert(1) = ""
                    TmpInsert(2) = ""
                    TmpInsert(3) = ""
                    TmpInsert(4) = ""
                    TmpInsert(5) = ""
                    TmpInsert(6) = ""
                    TmpInsert(7) = ""
                    TmpInsert(8) = ""
                    TmpInsert(9) = ""
                    TmpInsert(10) = ""
                    TmpInsert(11) = ""
                    TmpInsert(12) = ""
                    TmpInsert(13) = ""
                    TmpInsert(14) = ""
                    TmpInsert(15) = ""

                    ' Each aggregate that matched no rows comes back NULL and is turned into 0
                    ' here, so the addition below works on numbers only.
                    If Not IsDBNull(rstBillsReceivableDetails.Fields("vchamt").Value) Then
                        TotalAmt = rstBillsReceivableDetails.Fields("vchamt").Value
                    Else
                        TotalAmt = 0
                    End If

                    If Not IsDBNull(rstBillsReceivableDetails.Fields("refamt").Value) Then
                        BillOfAmt = rstBillsReceivableDetails.Fields("refamt").Value
                    Else
                        BillOfAmt = 0
                    End If
                    If Not IsDBNull(rstBillsReceivableDetails.Fields("refamt1").Value) Then
                        refamt1 = rstBillsReceivableDetails.Fields("refamt1").Value
                    Else
                        refamt1 = 0
                    End If

                    If Not IsDBNull(rstBillsReceivableDetails.Fields("opening").Value) Then
                        OpenAmt = rstBillsReceivableDetails.Fields("opening").Value
                    Else
                        OpenAmt = 0
                    End If

                    ' On Account is the sum of the four figures, formatted by Fn_Print_Amt with
                    ' Lable11. Example: vchamt 5000, refamt -3000, opening -1000 and refamt1 -500
                    ' give 500.
                    TmpInsert(0) = "On Account: " & Fn_Print_Amt(TotalAmt + BillOfAmt + OpenAmt + refamt1, Lable11)
                    itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                    itmX.ForeColor = Color.Blue
                    MastList.Items.Add(itmX)
                    rstBillsReceivableDetails.MoveNext()
                Loop

                ' This separator row sets indexes 0 to 15, in the order written, which replaces
                ' the On Account text in the first cell.
                TmpInsert(0) = "=============================="
                TmpInsert(1) = ""
                TmpInsert(2) = ""
                TmpInsert(3) = ""
                TmpInsert(4) = ""
                TmpInsert(5) = ""
                TmpInsert(6) = ""
                TmpInsert(7) = ""
                TmpInsert(8) = ""
                TmpInsert(9) = ""
                TmpInsert(10) = ""
                TmpInsert(11) = ""
                TmpInsert(13) = ""
                TmpInsert(14) = ""
                TmpInsert(15) = ""
                TmpInsert(12) = ""
                itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                itmX.ForeColor = Color.Blue
                MastList.Items.Add(itmX)

                ' add the unadjusted opening bills
                TempStr = " select vchtype,sum(amount) as amt ,mastercode ,(select v12 from master1 where code=masteropening.mastercode) as opning from masteropening where vchtype=0 and mastercode in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "')) and method = 'new ref.' group by mastercode ,vchtype"

                ' For opening amounts, vchtype 0 New Ref. rows are summed per account and type,
                ' and each sum comes with the account's opening figure v12.
                rstBillsReceivableDetails = New ADODB.Recordset
                rstBillsReceivableDetails = QueryExecutor.RunSqlQueryReturn(TempStr, 1)
                PrgressBarIntValue = 1
                Do While Not rstBillsReceivableDetails.EOF

                    PrgressBar.Value = PrgressBarIntValue / rstBillsReceivableDetails.RecordCount * 100
                    PrgressBarIntValue = PrgressBarIntValue + 1

                    TmpInsert(0) = ""
                    TmpInsert(1) = ""
                    TmpInsert(2) = ""
                    TmpInsert(3) = ""
                    TmpInsert(4) = ""
                    TmpInsert(5) = ""
                    TmpInsert(6) = ""
                    TmpInsert(7) = ""
                    TmpInsert(8) = ""
                    TmpInsert(9) = ""
                    TmpInsert(10) = ""
                    TmpInsert(11) = ""
                    TmpInsert(12) = ""
                    TmpInsert(13) = ""
                    TmpInsert(14) = ""
                    TmpInsert(15) = ""

                    ' The opening figure is added to the summed opening references. A result of 0
                    ' writes no line.
                    tmpsalesman = rstBillsReceivableDetails.Fields("opning").Value + rstBillsReceivableDetails.Fields("amt").Value

                    If Not tmpsalesman = 0 Then
                        ' Ref. No. and Type both show the voucher-type short name, and Dated shows
                        ' the date from OpeningDate formatted as dd-MM-yyyy.
                        TmpInsert(0) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                        TmpInsert(1) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                        TmpInsert(2) = Format(OpeningDate(""), "dd-MM-yyyy")
                        ' The amount is always shown as zero or negative. For example, 1200 prints
                        ' as -1200 and -300 stays -300.
                        If tmpsalesman > 0 Then
                            TmpInsert(3) = MulCurrSymbol & " " & FormatAmt(tmpsalesman * (-1), 2)
                        Else
                            TmpInsert(3) = MulCurrSymbol & " " & FormatAmt(tmpsalesman, 2)
                        End If

                        itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                        itmX.ForeColor = Color.Chocolate
                        ' The Tag for opening lines is tempvalue, then the voucher type, then the
                        ' account code twice.
                        itmX.Tag = "tempvalue" & ";" & rstBillsReceivableDetails.Fields("vchtype").Value & ";" & rstBillsReceivableDetails.Fields("mastercode").Value & ";" & rstBillsReceivableDetails.Fields("mastercode").Value & ";"
                        MastList.Items.Add(itmX)
                    End If
                    rstBillsReceivableDetails.MoveNext()
                Loop


                ' Voucher lines come from every tran2 row of the account in the date range. For
                ' each one, amt sums the masteropening amounts recorded against the same account,
                ' voucher code and type.
                StrAdjTran2 = " select vchtype,seriescode,vchcode,vchno,dated,v3,mastercode1,(select sum(amount) from masteropening where mastercode=tran2.mastercode1 and vchcode=tran2.vchcode and vchtype=tran2.vchtype) as amt from tran2 where mastercode1 in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "')) "
                StrAdjTran2 = StrAdjTran2 + "  and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""

                rstAdjTran2 = New ADODB.Recordset
                rstAdjTran2 = QueryExecutor.RunSqlQueryReturn(StrAdjTran2, 1)
                Do While Not rstAdjTran2.EOF
                    TmpInsert(0) = ""
                    TmpInsert(1) = ""
                    TmpInsert(2) = ""
                    TmpInsert(3) = ""
                    TmpInsert(4) = ""
                    TmpInsert(5) = ""
                    TmpInsert(6) = ""
                    TmpInsert(7) = ""
                    TmpInsert(8) = ""
                    TmpInsert(9) = ""
                    TmpInsert(10) = ""
                    TmpInsert(11) = ""
                    TmpInsert(12) = ""
                    TmpInsert(13) = ""
                    TmpInsert(14) = ""
                    TmpInsert(15) = ""

                    ' v3 is added to the referenced sum, and a NULL sum counts as 0.
                    If Not IsDBNull(rstAdjTran2.Fields("amt").Value) Then
                        tmpsalesman1 = rstAdjTran2.Fields("v3").Value + rstAdjTran2.Fields("amt").Value
                    Else
                        tmpsalesman1 = rstAdjTran2.Fields("v3").Value + 0
                    End If

                    ' Only vouchers not netted to zero are listed. Example: v3 800 with amt -800
                    ' gives 0 and no line, while amt -500 gives 300, shown as -300.
                    If Not tmpsalesman1 = 0 Then
                        ' Ref. No. shows the voucher number with surrounding spaces trimmed, and
                        ' Dated follows the company date type.
                        TmpInsert(0) = Trim(rstAdjTran2.Fields("vchno").Value)
                        TmpInsert(1) = MasterData.Vchtype2ShortName(rstAdjTran2.Fields("vchtype").Value)
                        If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                            TmpInsert(2) = ConvertDisplayDate(rstAdjTran2.Fields("dated").Value)
                        Else
                            TmpInsert(2) = Format(rstAdjTran2.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        If tmpsalesman1 > 0 Then
                            TmpInsert(3) = MulCurrSymbol & " " & FormatAmt(tmpsalesman1 * (-1), 2)
                        Else
                            TmpInsert(3) = MulCurrSymbol & " " & FormatAmt(tmpsalesman1, 2)
                        End If

                        itmX = New System.Windows.Forms.ListViewItem(TmpInsert)
                        itmX.ForeColor = Color.Chocolate
                        ' The voucher Tag uses the same tempvalue;vchcode;vchtype;seriescode
                        ' layout as receivable lines.
                        itmX.Tag = "tempvalue" & ";" & rstAdjTran2.Fields("vchcode").Value & ";" & rstAdjTran2.Fields("vchtype").Value & ";" & rstAdjTran2.Fields("seriescode").Value & ";"
                        MastList.Items.Add(itmX)
                    End If
                    rstAdjTran2.MoveNext()
                Loop
            End If


            ' The last-receipt footer exists only in the single-account path. It takes the
            ' account's tran2 row of voucher type 19 with the highest vchcode.
            If ReportFilters(13) = "Y" Then
                ' last receipt
                StrRecBillVouchers = "SELECT  top 1 v3 , dated from tran2 where mastercode1 in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "')) and vchtype=" & 19 & "  order by vchcode desc "

                rststrRecBillVouchers = New ADODB.Recordset
                rststrRecBillVouchers = QueryExecutor.RunSqlQueryReturn(StrRecBillVouchers, 1)

                ' TOP 1 means this loop runs at most once. When no such voucher exists,
                ' Lbl_Footer4 is not written here.
                Do While Not rststrRecBillVouchers.EOF
                    ' The date is appended as the recordset returns it, without the date
                    ' formatting used elsewhere.
                    Lbl_Footer4.Text = " Last Receipt:" & MulCurrSymbol & " " & FormatAmt(rststrRecBillVouchers.Fields("v3").Value, 2) & " On : " & rststrRecBillVouchers.Fields("dated").Value
                    rststrRecBillVouchers.MoveNext()
                Loop
            End If

            ' The ledger balance footer comes from GetAccountBalance for the account code, as of
            ' the end date in ReportFilters(8).
            If ReportFilters(12) = "Y" Then
                ClosingBalAmt = MasterData.GetAccountBalance(MasterData.MasterName2Code(ReportFilters(2), 2, 0), ReportFilters(8), 0, True, False)
                ' A negative balance is shown positive with Dr, and a zero or positive one with
                ' Cr. Example: -2500 reads 2500 Dr and 800 reads 800 Cr.
                If ClosingBalAmt < 0 Then
                    Lbl_Footer3.Text = "(Ledger Balance : " & MulCurrSymbol & " " & FormatAmt(ClosingBalAmt * (-1), 2) & " Dr)"
                Else
                    Lbl_Footer3.Text = "(Ledger Balance : " & MulCurrSymbol & " " & FormatAmt(ClosingBalAmt, 2) & " Cr)"
                End If
            End If

        ElseIf ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then

            ' In the multi-account layout, Account takes index 0. Every later column sits one
            ' place right of the single-account layout, and row cursors start at 4.
            MastList.Columns.Add("Account", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("Org. Bill Amt.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Reference Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Days", 100, HorizontalAlignment.Right)
            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                If ReportFilters(3) = "ALL" Then
                    MastList.Columns.Add("Reference Group", 160, HorizontalAlignment.Left)

                End If
            End If
            If AppConfig.SalesManBroker Then
                MastList.Columns.Add("Saleman1", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman2", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman3", 160, HorizontalAlignment.Left)
            End If

            If ReportFilters(15) = "Y" Then
                MastList.Columns.Add("Narration", 200, HorizontalAlignment.Left)
            End If
            If ReportFilters(14) = "Y" Then
                MastList.Columns.Add("Adj By", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Clr. Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Amt", 100, HorizontalAlignment.Right)
            End If


            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' CenterStr gets 21 slots. Reference rows clear indexes 0 to 17, which covers the
            ' widest layout including the Account cell.
            ReDim CenterStr(20)
            Call addcolintolistviews("OutstandingBillsPayable", MastList)

            ' The repeat key is seeded here and again for each account. A reference can therefore
            ' never be treated as a repeat of another account's last row, even with the same
            ' number and code.
            DateFrom = "99999999999.99"
            ClosingBalAmt = 0
            If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                Lbl_Header5.Text = "Report Date As On : " & ConvertDisplayDate(ReportFilters(9))
            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
            End If
            If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                Lbl_Header4.Text = "Date From : " & ConvertDisplayDate(ReportFilters(7)) & " To : " & ConvertDisplayDate(ReportFilters(8))
            Else
                Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
            End If
            ' Header 2 names the scope. For CATEGORY it shows the category name held in
            ' ReportFilters(2).
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "AccountName   :  All Account"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "AccountGroup Name  : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "AccountName   :  Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "AccountCategory  : " & ReportFilters(2)
            End If
            If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                If ReportFilters(3) = "ALL" Then
                    Lbl_Header3.Text = "All Reference Group "
                ElseIf ReportFilters(3) = "ONE" Then
                    Lbl_Header3.Text = "Reference Group Name : " & ReportFilters(5)
                End If
            End If
            ' The account list holds the distinct account codes found in masteropening, with their
            ' master1 names, filtered by scope. Only accounts with at least one masteropening row
            ' are reported.
            rststr = "select * from (select  mastercode,(select name from master1 where code=masteropening.mastercode) as pname from masteropening "
            If ReportFilters(0) = "ALL" Then
                rststr = rststr & " "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' GROUP keeps account masters whose parent group is in the list from
                ' getstringautofill. Because -1 is appended straight after that text, the text
                ' must be empty or end with a comma for the IN list to parse.
                rststr = rststr & " where mastercode in (select code from master1 where mastertype=2 and parentgrp in (" & getstringautofill(ReportFilters(1), False) & "-1)) "
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedAccount is placed inside IN (...) as it stands, so it must
                ' hold at least one account code, separated by commas.
                rststr = rststr & " where mastercode in (" & AppGlobals.TempSelectedAccount & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' CATEGORY keeps the accounts linked through mastercategory to the code that
                ' MasterName2Code gives for ReportFilters(2).
                rststr = rststr & " where mastercode in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
            End If
            ' Grouping by mastercode gives one row per account, and the outer query then orders
            ' the accounts by name.
            rststr = rststr & "  group by mastercode) as v order by pname "
            rstres = New ADODB.Recordset
            rstres = QueryExecutor.RunSqlQueryReturn(rststr, 1)

            ' With no accounts, the whole per-account block is skipped and only the closing flag
            ' updates run.
            If rstres.RecordCount > 0 Then
                Do While Not rstres.EOF
                    ' In this path the allowed days come from master1.v4, where the single-account
                    ' path reads v3. The value is reset to 0 for each account and stays 0 when no
                    ' row is found.
                    DueDayMin = 0
                    TempStr1 = "select v4 from master1 where code = " & rstres.Fields("mastercode").Value & ""
                    tmprstbill = New ADODB.Recordset
                    tmprstbill = QueryExecutor.RunSqlQueryReturn(TempStr1, 1)
                    If tmprstbill.RecordCount > 0 Then
                        DueDayMin = tmprstbill.Fields("v4").Value
                    End If

                    DateFrom = "99999999999.99"

                    ' This is the same payable query as in the single-account path, limited to the
                    ' current account's code from the account list.
                    TempStr = "select mastercode,(select name from master1 where code=masteropening.refgrp) as refgrpName" _
                    & ",(select " & ReportFilters(10) & " from master1 where code=masteropening.mastercode)as Account,vchcode,vchtype,refno,dated,duedate,amount,narration   "
                    TempStr = TempStr + " ,(select m1.b6 from master1 as m1 where m1.code=masteropening.mastercode) as enabmulcurr"
                    TempStr = TempStr + " ,CurrCode as mulcurr,orginalbillamt,enablesaleman1,enablesaleman2,enablesaleman3,refcode"
                    TempStr = TempStr + " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "

                    TempStr = TempStr + " ,(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.refcode=masteropening.refcode and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "
                    TempStr = TempStr + " ,(select s1.name from master1 as s1 where s1.code = masteropening.saleman1) as sm1"
                    TempStr = TempStr + " ,(select s2.name from master1 as s2 where s2.code = masteropening.saleman2) as sm2"
                    TempStr = TempStr + " ,(select s3.name from master1 as s3 where s3.code = masteropening.saleman3) as sm3"


                    TempStr = TempStr + " from masteropening where method in('new ref.','Advance') and amount<0 "


                    If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                        If ReportFilters(3) = "ALL" Then
                            TempStr = TempStr & ""
                        ElseIf ReportFilters(3) = "ONE" Then
                            TempStr = TempStr & "  and refgrp= " & MasterData.MasterName2Code(ReportFilters(5), 115, 0)
                        End If
                    End If
                    If AppConfig.SalesManBroker Then
                        If ReportFilters(16) = "Y" Then
                            TempStr = TempStr & " and (saleman1=" & MasterData.MasterName2Code(ReportFilters(20), 19, 0) & " or saleman2=" & MasterData.MasterName2Code(ReportFilters(20), 19, 0) & " or saleman3=" & MasterData.MasterName2Code(ReportFilters(20), 19, 0) & ") "
                        End If
                    End If

                    TempStr = TempStr + "  and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""

                    TempStr = TempStr & " and mastercode in (" & rstres.Fields("mastercode").Value & ") order by dated,refcode,CurrCode "


                    rstBillsReceivableDetails = New ADODB.Recordset
                    rstBillsReceivableDetails = QueryExecutor.RunSqlQueryReturn(TempStr, 1)

                    ' Totals, currency markers and the symbol restart for each account, so no
                    ' total ever mixes two accounts.
                    PrevRefNo = ""
                    dayansajmt = 0
                    TotRefAmt = 0
                    TotPendingAmt = 0
                    TotalOrgAmt = 0
                    TotOrgAmt = 0
                    CurrMulCurr = -1
                    RefAmtPrv = 0
                    MulCurrSymbol = ""
                    PrevMulCurr = -1
                    PrgressBarIntValue = 1
                    Do While Not rstBillsReceivableDetails.EOF

                        ' The progress bar restarts for each account and again for each section
                        ' within it.
                        PrgressBar.Value = PrgressBarIntValue / rstBillsReceivableDetails.RecordCount * 100
                        PrgressBarIntValue = PrgressBarIntValue + 1

                        ' This is the same appended-reference sum as in the single-account branch,
                        ' also matched on ref no and account.
                        StrRecBillAdvnc = "select sum(amount) as refamt from masteropening where method='append ref.' and amount>0 and refno='" & Replace(rstBillsReceivableDetails.Fields("refno").Value & "", "'", "''") & "' and mastercode=" & rstBillsReceivableDetails.Fields("mastercode").Value
                        ' Example: 250 appended and an own amount of -1000 give RefAmtPrv -750,
                        ' shown as 750. The NULL test is written the other way round but gives the
                        ' same result as in the single-account path.
                        rststrRecBillAdvnc = New ADODB.Recordset
                        rststrRecBillAdvnc = QueryExecutor.RunSqlQueryReturn(StrRecBillAdvnc, 1)

                        If rststrRecBillAdvnc.RecordCount > 0 Then
                            If IsDBNull(rststrRecBillAdvnc.Fields("refamt").Value) Then
                                RefAmtPrv = 0 + rstBillsReceivableDetails.Fields("amount").Value
                            Else
                                RefAmtPrv = rststrRecBillAdvnc.Fields("refamt").Value + rstBillsReceivableDetails.Fields("amount").Value
                            End If
                        Else
                            RefAmtPrv = rstBillsReceivableDetails.Fields("amount").Value
                        End If


                        ' Indexes 0 to 17 are blanked so no cell carries over from the previous
                        ' reference or account.
                        CenterStr(0) = ""
                        CenterStr(1) = ""
                        CenterStr(2) = ""
                        CenterStr(3) = ""
                        CenterStr(4) = ""
                        CenterStr(5) = ""
                        CenterStr(6) = ""
                        CenterStr(7) = ""
                        CenterStr(8) = ""
                        CenterStr(9) = ""
                        CenterStr(10) = ""
                        CenterStr(11) = ""
                        CenterStr(12) = ""
                        CenterStr(13) = ""
                        CenterStr(14) = ""
                        CenterStr(15) = ""
                        CenterStr(16) = ""
                        CenterStr(17) = ""

                        ' The symbol is filled only for accounts whose b6 flag equals -1, as in
                        ' the single-account path.
                        If rstBillsReceivableDetails.Fields("enabmulcurr").Value = -1 Then
                            MulCurrSymbol = MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mulcurr").Value)
                        Else
                            MulCurrSymbol = ""
                        End If

                        ' A new currency run starts its totals afresh. The previous run's Total
                        ' row was written at the end of the last pass through the loop.
                        If PrevMulCurr <> rstBillsReceivableDetails.Fields("mulcurr").Value Then
                            TotRefAmt = 0
                            TotPendingAmt = 0
                            TotalOrgAmt = 0
                        End If
                        PrevMulCurr = rstBillsReceivableDetails.Fields("mulcurr").Value

                        ' In this path the age is kept in dateLessDueDayAmt, and DueDaysOne is
                        ' reused below to hold clearing days.
                        If ReportFilters(6) = "Due" Then
                            dateLessDueDayAmt = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("duedate").Value, ReportFilters(9))
                        Else
                            dateLessDueDayAmt = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("dated").Value, ReportFilters(9))
                        End If

                        ' The filters are the same as in the single-account path: the minimum age
                        ' first, then open references only or all references, as ReportFilters(21)
                        ' says.
                        If dateLessDueDayAmt >= ReportFilters(11) Then
                            If rstBillsReceivableDetails.Fields("pending").Value <> 0 And ReportFilters(21) = "N" Then

                                If Not DateFrom = rstBillsReceivableDetails.Fields("refno").Value & "@@@@@" & MulCurrSymbol & "@@@@@" & rstBillsReceivableDetails.Fields("refcode").Value Then
                                    ' The account name goes only into the first full row of each
                                    ' reference. Blank repeat rows, adjustment lines and
                                    ' receivable lines leave the Account cell empty.
                                    CenterStr(0) = rstres.Fields("pname").Value
                                    CenterStr(1) = rstBillsReceivableDetails.Fields("refno").Value
                                    CenterStr(2) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                                    If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                        CenterStr(3) = ConvertDisplayDate(rstBillsReceivableDetails.Fields("dated").Value)
                                    Else
                                        CenterStr(3) = Format(rstBillsReceivableDetails.Fields("dated").Value, "dd-MM-yyyy")
                                    End If

                                    ' The cursor starts at 4, past Account, Ref. No., Type and
                                    ' Dated.
                                    dayansajmt = 4

                                    If ReportFilters(18) = "Y" Then
                                        CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                        TotalOrgAmt = TotalOrgAmt + FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                        dayansajmt = dayansajmt + 1
                                    End If

                                    ' The column shows RefAmtPrv, and the same figure
                                    ' goes into the total.
                                    CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt((RefAmtPrv * (-1)), 2)
                                    TotRefAmt = TotRefAmt + FormatAmt(RefAmtPrv * (-1), 2)
                                    dayansajmt = dayansajmt + 1

                                    ' Pending is negated for display and totalled as shown. For
                                    ' example, a pending sum of -600 shows 600.
                                    CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt((rstBillsReceivableDetails.Fields("pending").Value * (-1)), 2)
                                    TotPendingAmt = TotPendingAmt + FormatAmt((rstBillsReceivableDetails.Fields("pending").Value * (-1)), 2)
                                    dayansajmt = dayansajmt + 1

                                    ' The due date is always dd-MM-yyyy, and Days shows only a
                                    ' positive age.
                                    CenterStr(dayansajmt) = Format(rstBillsReceivableDetails.Fields("duedate").Value, "dd-MM-yyyy")
                                    dayansajmt = dayansajmt + 1

                                    If dateLessDueDayAmt > 0 Then
                                        CenterStr(dayansajmt) = dateLessDueDayAmt
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        CenterStr(dayansajmt) = " "
                                        dayansajmt = dayansajmt + 1
                                    End If

                                    If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                        If ReportFilters(3) = "ALL" Then
                                            If Not IsDBNull(rstBillsReceivableDetails.Fields("refgrpName").Value) Then
                                                CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("refgrpName").Value
                                                dayansajmt = dayansajmt + 1
                                            Else
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        End If
                                    End If
                                    If AppConfig.SalesManBroker Then
                                        If rstBillsReceivableDetails.Fields("enablesaleman1").Value = -1 Then
                                            If Not IsDBNull(rstBillsReceivableDetails.Fields("sm1").Value) Then
                                                CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("sm1").Value
                                                dayansajmt = dayansajmt + 1
                                            Else
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        Else
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If

                                        If rstBillsReceivableDetails.Fields("enablesaleman2").Value = -1 Then
                                            If Not IsDBNull(rstBillsReceivableDetails.Fields("sm2").Value) Then
                                                CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("sm2").Value
                                                dayansajmt = dayansajmt + 1
                                            Else
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        Else
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                        If rstBillsReceivableDetails.Fields("enablesaleman3").Value = -1 Then
                                            If Not IsDBNull(rstBillsReceivableDetails.Fields("sm3").Value) Then
                                                CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("sm3").Value
                                                dayansajmt = dayansajmt + 1
                                            Else
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        Else
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                    End If
                                    If ReportFilters(15) = "Y" Then
                                        CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("narration").Value
                                        dayansajmt = dayansajmt + 1
                                    End If

                                Else
                                    ' For a repeat key there are four leading blanks plus every
                                    ' optional cell, so the row lines up. The totals are
                                    ' untouched.
                                    CenterStr(0) = ""
                                    CenterStr(1) = ""
                                    CenterStr(2) = ""
                                    CenterStr(3) = ""

                                    dayansajmt = 4
                                    If ReportFilters(18) = "Y" Then
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                    CenterStr(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                    CenterStr(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                    CenterStr(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1

                                    If dateLessDueDayAmt > 0 Then
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If

                                    If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                        If ReportFilters(3) = "ALL" Then
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                    End If

                                    If AppConfig.SalesManBroker Then
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                    If ReportFilters(15) = "Y" Then
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If

                                End If
                                ' The key is stored after either branch, and it is cleared only
                                ' when the next account starts.
                                DateFrom = rstBillsReceivableDetails.Fields("refno").Value & "@@@@@" & MulCurrSymbol & "@@@@@" & rstBillsReceivableDetails.Fields("refcode").Value
                                itmX = New System.Windows.Forms.ListViewItem(CenterStr)

                                ' The row is red when the age exceeds the account's v4 limit.
                                ' Example: a limit of 15 and an age of 20 give 5, which is above
                                ' 0, so the row is red.
                                If dateLessDueDayAmt - DueDayMin > 0 Then
                                    itmX.ForeColor = Color.Red
                                End If
                                ' The Tag has the same layout as in the single-account path and
                                ' names the account by looking up its code.
                                itmX.Tag = "tempvalue1" & ";BillReferenceDetails;" & "Y" & ";" & (MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mastercode").Value) & ";") & rstBillsReceivableDetails.Fields("refno").Value & ";" & "Y" & ";"
                                MastList.Items.Add(itmX)

                                ' adjustment details of the reference
                                If ReportFilters(14) = "Y" Then
                                    ' These are the adjustment lines for this reference, matched
                                    ' on number, reference code, currency and account.
                                    StrAdjTran2 = "select vchcode,vchtype,dated,narration,amount "
                                    StrAdjTran2 = StrAdjTran2 + " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                                    StrAdjTran2 = StrAdjTran2 & "  from masteropening  where refno='" & Replace(rstBillsReceivableDetails.Fields("refno").Value & "", "'", "''") & "' and refcode=" & rstBillsReceivableDetails.Fields("refcode").Value & " and CurrCode=" & rstBillsReceivableDetails.Fields("mulcurr").Value & " and method = 'Adj. Ref.' and mastercode=" & rstBillsReceivableDetails.Fields("mastercode").Value & ""

                                    rstAdjTran2 = New ADODB.Recordset
                                    rstAdjTran2 = QueryExecutor.RunSqlQueryReturn(StrAdjTran2, 1)

                                    Do While Not rstAdjTran2.EOF
                                        ' There are four leading blanks here for Account, Ref.
                                        ' No., Type and Dated, followed by the same optional and
                                        ' fixed blanks as the main row.
                                        CenterStr(0) = ""
                                        CenterStr(1) = ""
                                        CenterStr(2) = ""
                                        CenterStr(3) = ""
                                        dayansajmt = 4
                                        If ReportFilters(18) = "Y" Then
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                            If ReportFilters(3) = "ALL" Then
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        End If
                                        If AppConfig.SalesManBroker Then
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If

                                        If ReportFilters(15) = "Y" Then
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If


                                        CenterStr(dayansajmt) = MasterData.Vchtype2ShortName(rstAdjTran2.Fields("vchtype").Value)
                                        dayansajmt = dayansajmt + 1
                                        If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                            CenterStr(dayansajmt) = ConvertDisplayDate(rstAdjTran2.Fields("dated").Value)
                                        Else
                                            CenterStr(dayansajmt) = Format(rstAdjTran2.Fields("dated").Value, "dd-MM-yyyy")
                                        End If
                                        dayansajmt = dayansajmt + 1

                                        ' days between the bill and its adjustment
                                        DueDaysOne = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("dated").Value, rstAdjTran2.Fields("dated").Value)
                                        ' In this path DueDaysOne holds the clearing days. The
                                        ' colour test uses dateLessDueDayAmt, the reference's age,
                                        ' so reusing DueDaysOne leaves the age untouched.
                                        If DueDaysOne > 0 Then
                                            CenterStr(dayansajmt) = DueDaysOne
                                            dayansajmt = dayansajmt + 1
                                        Else
                                            CenterStr(dayansajmt) = " "
                                            dayansajmt = dayansajmt + 1
                                        End If
                                        ' The adjustment amount keeps its stored sign.
                                        CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstAdjTran2.Fields("amount").Value, 2)

                                        dayansajmt = dayansajmt + 1
                                        itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                                        If dateLessDueDayAmt - DueDayMin > 0 Then
                                            itmX.ForeColor = Color.Red
                                        End If
                                        itmX.Tag = "tempvalue1" & ";BillReferenceDetails;" & "Y" & ";" & (MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mastercode").Value) & ";") & rstBillsReceivableDetails.Fields("refno").Value & ";" & "Y" & ";"
                                        MastList.Items.Add(itmX)
                                        rstAdjTran2.MoveNext()
                                    Loop
                                End If

                            ElseIf ReportFilters(21) = "Y" Then
                                ' Settled references are included here, because ReportFilters(21)
                                ' is Y, as in the single-account path.
                                If Not DateFrom = rstBillsReceivableDetails.Fields("refno").Value & "@@@@@" & MulCurrSymbol & "@@@@@" & rstBillsReceivableDetails.Fields("refcode").Value Then
                                    CenterStr(0) = rstres.Fields("pname").Value
                                    CenterStr(1) = rstBillsReceivableDetails.Fields("refno").Value
                                    CenterStr(2) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                                    If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                        CenterStr(3) = ConvertDisplayDate(rstBillsReceivableDetails.Fields("dated").Value)
                                    Else
                                        CenterStr(3) = Format(rstBillsReceivableDetails.Fields("dated").Value, "dd-MM-yyyy")
                                    End If

                                    dayansajmt = 4

                                    If ReportFilters(18) = "Y" Then
                                        CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                        TotalOrgAmt = TotalOrgAmt + FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                        dayansajmt = dayansajmt + 1
                                    End If

                                    ' The reference amount is only the row's own amount, without
                                    ' any Append Ref. rows, as in the single-account Y branch.
                                    CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("amount").Value * (-1), 2)
                                    TotRefAmt = TotRefAmt + FormatAmt(rstBillsReceivableDetails.Fields("amount").Value * (-1), 2)
                                    dayansajmt = dayansajmt + 1

                                    CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt((rstBillsReceivableDetails.Fields("pending").Value * (-1)), 2)
                                    TotPendingAmt = TotPendingAmt + FormatAmt((rstBillsReceivableDetails.Fields("pending").Value * (-1)), 2)
                                    dayansajmt = dayansajmt + 1

                                    CenterStr(dayansajmt) = Format(rstBillsReceivableDetails.Fields("duedate").Value, "dd-MM-yyyy")
                                    dayansajmt = dayansajmt + 1

                                    If dateLessDueDayAmt > 0 Then
                                        CenterStr(dayansajmt) = dateLessDueDayAmt
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        CenterStr(dayansajmt) = " "
                                        dayansajmt = dayansajmt + 1
                                    End If

                                    If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                        If ReportFilters(3) = "ALL" Then
                                            If Not IsDBNull(rstBillsReceivableDetails.Fields("refgrpName").Value) Then
                                                CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("refgrpName").Value
                                                dayansajmt = dayansajmt + 1
                                            Else
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        End If
                                    End If
                                    If AppConfig.SalesManBroker Then
                                        If rstBillsReceivableDetails.Fields("enablesaleman1").Value = -1 Then
                                            If Not IsDBNull(rstBillsReceivableDetails.Fields("sm1").Value) Then
                                                CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("sm1").Value
                                                dayansajmt = dayansajmt + 1
                                            Else
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        Else
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If

                                        If rstBillsReceivableDetails.Fields("enablesaleman2").Value = -1 Then
                                            If Not IsDBNull(rstBillsReceivableDetails.Fields("sm2").Value) Then
                                                CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("sm2").Value
                                                dayansajmt = dayansajmt + 1
                                            Else
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        Else
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                        If rstBillsReceivableDetails.Fields("enablesaleman3").Value = -1 Then
                                            If Not IsDBNull(rstBillsReceivableDetails.Fields("sm3").Value) Then
                                                CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("sm3").Value
                                                dayansajmt = dayansajmt + 1
                                            Else
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        Else
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                    End If
                                    If ReportFilters(15) = "Y" Then
                                        CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("narration").Value
                                        dayansajmt = dayansajmt + 1
                                    End If

                                Else
                                    ' A repeat key in the Y branch gives a blank row with the full
                                    ' cell count and no change to the totals.
                                    CenterStr(0) = ""
                                    CenterStr(1) = ""
                                    CenterStr(2) = ""
                                    CenterStr(3) = ""

                                    dayansajmt = 4
                                    If ReportFilters(18) = "Y" Then
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                    CenterStr(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                    CenterStr(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1
                                    CenterStr(dayansajmt) = ""
                                    dayansajmt = dayansajmt + 1

                                    If dateLessDueDayAmt > 0 Then
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    Else
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If

                                    If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                        If ReportFilters(3) = "ALL" Then
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                    End If

                                    If AppConfig.SalesManBroker Then
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If
                                    If ReportFilters(15) = "Y" Then
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                    End If

                                End If
                                DateFrom = rstBillsReceivableDetails.Fields("refno").Value & "@@@@@" & MulCurrSymbol & "@@@@@" & rstBillsReceivableDetails.Fields("refcode").Value
                                itmX = New System.Windows.Forms.ListViewItem(CenterStr)

                                If dateLessDueDayAmt - DueDayMin > 0 Then
                                    itmX.ForeColor = Color.Red
                                End If
                                itmX.Tag = "tempvalue1" & ";BillReferenceDetails;" & "Y" & ";" & (MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mastercode").Value) & ";") & rstBillsReceivableDetails.Fields("refno").Value & ";" & "Y" & ";"
                                MastList.Items.Add(itmX)

                                ' adjustment details of the reference
                                If ReportFilters(14) = "Y" Then
                                    ' These are the adjustment lines for settled and open
                                    ' references, built as in the N branch.
                                    StrAdjTran2 = "select vchcode,vchtype,dated,narration,amount "
                                    StrAdjTran2 = StrAdjTran2 + " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                                    StrAdjTran2 = StrAdjTran2 & "  from masteropening  where refno='" & Replace(rstBillsReceivableDetails.Fields("refno").Value & "", "'", "''") & "' and refcode=" & rstBillsReceivableDetails.Fields("refcode").Value & " and CurrCode=" & rstBillsReceivableDetails.Fields("mulcurr").Value & " and method = 'Adj. Ref.' and mastercode=" & rstBillsReceivableDetails.Fields("mastercode").Value & ""

                                    rstAdjTran2 = New ADODB.Recordset
                                    rstAdjTran2 = QueryExecutor.RunSqlQueryReturn(StrAdjTran2, 1)

                                    Do While Not rstAdjTran2.EOF
                                        CenterStr(0) = ""
                                        CenterStr(1) = ""
                                        CenterStr(2) = ""
                                        CenterStr(3) = ""
                                        dayansajmt = 4
                                        If ReportFilters(18) = "Y" Then
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        CenterStr(dayansajmt) = ""
                                        dayansajmt = dayansajmt + 1
                                        If AppConfig.udtAccountBillByBillConfigDet.EnableGrpRef Then
                                            If ReportFilters(3) = "ALL" Then
                                                CenterStr(dayansajmt) = ""
                                                dayansajmt = dayansajmt + 1
                                            End If
                                        End If
                                        If AppConfig.SalesManBroker Then
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If
                                        If ReportFilters(15) = "Y" Then
                                            CenterStr(dayansajmt) = ""
                                            dayansajmt = dayansajmt + 1
                                        End If

                                        CenterStr(dayansajmt) = MasterData.Vchtype2ShortName(rstAdjTran2.Fields("vchtype").Value)
                                        dayansajmt = dayansajmt + 1
                                        If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                            CenterStr(dayansajmt) = ConvertDisplayDate(rstAdjTran2.Fields("dated").Value)
                                        Else
                                            CenterStr(dayansajmt) = Format(rstAdjTran2.Fields("dated").Value, "dd-MM-yyyy")
                                        End If
                                        dayansajmt = dayansajmt + 1

                                        ' days between the bill and its adjustment
                                        DueDaysOne = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("dated").Value, rstAdjTran2.Fields("dated").Value)
                                        ' Clearing days are shown only when positive. The age used
                                        ' for colouring stays in dateLessDueDayAmt.
                                        If DueDaysOne > 0 Then
                                            CenterStr(dayansajmt) = DueDaysOne
                                            dayansajmt = dayansajmt + 1
                                        Else
                                            CenterStr(dayansajmt) = " "
                                            dayansajmt = dayansajmt + 1
                                        End If

                                        CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstAdjTran2.Fields("amount").Value, 2)

                                        dayansajmt = dayansajmt + 1
                                        itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                                        If dateLessDueDayAmt - DueDayMin > 0 Then
                                            itmX.ForeColor = Color.Red
                                        End If
                                        itmX.Tag = "tempvalue1" & ";BillReferenceDetails;" & "Y" & ";" & (MasterData.MasterCode2Name(rstBillsReceivableDetails.Fields("mastercode").Value) & ";") & rstBillsReceivableDetails.Fields("refno").Value & ";" & "Y" & ";"
                                        MastList.Items.Add(itmX)
                                        rstAdjTran2.MoveNext()
                                    Loop
                                End If

                            End If
                        End If
                        ' The loop moves on and peeks at the next currency. At EOF it leaves the
                        ' loop, and the per-account total below closes the last run.
                        rstBillsReceivableDetails.MoveNext()

                        If Not rstBillsReceivableDetails.EOF Then
                            CurrMulCurr = rstBillsReceivableDetails.Fields("mulcurr").Value
                        Else
                            Exit Do
                        End If

                        ' total per currency
                        If CurrMulCurr <> PrevMulCurr Then
                            ' This is the subtotal for the currency run just finished. It is
                            ' skipped when all three totals are zero.
                            If Not ((TotalOrgAmt = 0) And (TotRefAmt = 0) And (TotPendingAmt = 0)) Then
                                ' The Total label goes in the Account column. The amounts start at
                                ' index 4, which lines them up with the amount columns.
                                CenterStr(0) = "Total"
                                CenterStr(1) = ""
                                CenterStr(2) = ""
                                CenterStr(3) = ""
                                dayansajmt = 4
                                If ReportFilters(18) = "Y" Then
                                    CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotalOrgAmt, 2)
                                    dayansajmt = dayansajmt + 1
                                End If
                                CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotRefAmt, 2)
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotPendingAmt, 2)
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = ""
                                dayansajmt = dayansajmt + 1
                                itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                                itmX.ForeColor = Color.Blue

                                MastList.Items.Add(itmX)
                            End If
                        End If
                    Loop
                    ' This is the closing total for the account's last currency run, using the
                    ' symbol of that run.
                    If Not ((TotalOrgAmt = 0) And (TotRefAmt = 0) And (TotPendingAmt = 0)) Then
                        CenterStr(0) = "Total"
                        CenterStr(1) = ""
                        CenterStr(2) = ""
                        CenterStr(3) = ""
                        dayansajmt = 4
                        If ReportFilters(18) = "Y" Then
                            CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotalOrgAmt, 2)
                            dayansajmt = dayansajmt + 1
                        End If
                        CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotRefAmt, 2)
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(TotPendingAmt, 2)
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        CenterStr(dayansajmt) = ""
                        dayansajmt = dayansajmt + 1
                        itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                        itmX.ForeColor = Color.Blue

                        MastList.Items.Add(itmX)
                    End If


                    ' The receivable section is built per account and placed after that account's
                    ' payable rows and totals.
                    If ReportFilters(17) = "Y" Then
                        TotRefAmt = 0
                        TotPendingAmt = 0
                        TotalOrgAmt = 0

                        ' A fresh array is made for the receivable heading, which drops the cells
                        ' of the payable Total row.
                        ReDim CenterStr(20)
                        CenterStr(0) = "Receivable Amount : - "
                        itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                        itmX.ForeColor = Color.Blue
                        MastList.Items.Add(itmX)

                        ' This is the same receivable query as in the single-account path, limited
                        ' to the current account code.
                        TempStr = "select mastercode,(select " & ReportFilters(10) & " from master1 where code=masteropening.mastercode)as account,CurrCode,orginalbillamt,vchcode,vchtype,refno,dated,duedate,amount,narration   "
                        TempStr = TempStr + " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                        TempStr = TempStr + " ,(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.refcode=masteropening.refcode and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "
                        TempStr = TempStr + " from masteropening where method in('new ref.','Append Ref.','Advance') and amount>0 "
                        TempStr = TempStr + "  and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""

                        TempStr = TempStr + " and mastercode in (" & rstres.Fields("mastercode").Value & ")  order by dated,vchcode "


                        rstBillsReceivableDetails = New ADODB.Recordset
                        rstBillsReceivableDetails = QueryExecutor.RunSqlQueryReturn(TempStr, 1)
                        PrgressBarIntValue = 1
                        Do While Not rstBillsReceivableDetails.EOF

                            PrgressBar.Value = PrgressBarIntValue / rstBillsReceivableDetails.RecordCount * 100
                            PrgressBarIntValue = PrgressBarIntValue + 1

                            ' Indexes 0 to 16 are cleared. Receivable lines here reach index 9 at
                            ' most, so the rest stay blank.
                            CenterStr(0) = ""
                            CenterStr(1) = ""
                            CenterStr(2) = ""
                            CenterStr(3) = ""
                            CenterStr(4) = ""
                            CenterStr(5) = ""
                            CenterStr(6) = ""
                            CenterStr(7) = ""
                            CenterStr(8) = ""
                            CenterStr(9) = ""
                            CenterStr(10) = ""
                            CenterStr(11) = ""
                            CenterStr(12) = ""
                            CenterStr(13) = ""
                            CenterStr(14) = ""
                            CenterStr(15) = ""
                            CenterStr(16) = ""
                            If ReportFilters(6) = "Due" Then
                                DueDays = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("duedate").Value, ReportFilters(9))
                            Else
                                DueDays = DateDiff(DateInterval.Day, rstBillsReceivableDetails.Fields("dated").Value, ReportFilters(9))
                            End If

                            ' Only the age filter applies, as in the single-account receivable
                            ' section.
                            If DueDays >= ReportFilters(11) Then
                                ' The Account cell stays blank for receivable lines, and the
                                ' reference starts at index 1.
                                CenterStr(1) = rstBillsReceivableDetails.Fields("refno").Value
                                CenterStr(2) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                                If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                    CenterStr(3) = ConvertDisplayDate(rstBillsReceivableDetails.Fields("dated").Value)
                                Else
                                    CenterStr(3) = Format(rstBillsReceivableDetails.Fields("dated").Value, "dd-MM-yyyy")
                                End If

                                dayansajmt = 4

                                If ReportFilters(18) = "Y" Then
                                    CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                    TotalOrgAmt = TotalOrgAmt + FormatAmt(rstBillsReceivableDetails.Fields("orginalbillamt").Value, 2)
                                    dayansajmt = dayansajmt + 1
                                End If

                                ' Receivable amount and pending keep their stored positive sign,
                                ' and the totals add the displayed figures.
                                CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt(rstBillsReceivableDetails.Fields("amount").Value, 2)
                                TotRefAmt = TotRefAmt + FormatAmt(rstBillsReceivableDetails.Fields("amount").Value, 2)
                                dayansajmt = dayansajmt + 1
                                CenterStr(dayansajmt) = MulCurrSymbol & " " & FormatAmt((rstBillsReceivableDetails.Fields("pending").Value), 2)
                                TotPendingAmt = TotPendingAmt + FormatAmt((rstBillsReceivableDetails.Fields("pending").Value), 2)
                                dayansajmt = dayansajmt + 1

                                CenterStr(dayansajmt) = Format(rstBillsReceivableDetails.Fields("duedate").Value, "dd-MM-yyyy")
                                dayansajmt = dayansajmt + 1

                                If DueDays > 0 Then
                                    CenterStr(dayansajmt) = DueDays
                                    dayansajmt = dayansajmt + 1
                                Else
                                    CenterStr(dayansajmt) = " "
                                    dayansajmt = dayansajmt + 1
                                End If

                                If ReportFilters(15) = "Y" Then
                                    CenterStr(dayansajmt) = rstBillsReceivableDetails.Fields("narration").Value
                                    dayansajmt = dayansajmt + 1
                                End If

                                ' The line is chocolate and carries the
                                ' tempvalue;vchcode;vchtype;seriescode Tag.
                                itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                                itmX.ForeColor = Color.Chocolate
                                itmX.Tag = "tempvalue" & ";" & rstBillsReceivableDetails.Fields("vchcode").Value & ";" & rstBillsReceivableDetails.Fields("vchtype").Value & ";" & rstBillsReceivableDetails.Fields("seriescode").Value & ";"
                                MastList.Items.Add(itmX)
                            End If
                            rstBillsReceivableDetails.MoveNext()
                        Loop

                        ' The receivable Total label goes in index 1, the Ref. No. column, and its
                        ' figures carry no currency symbol.
                        If Not ((TotalOrgAmt = 0) And (TotRefAmt = 0) And (TotPendingAmt = 0)) Then
                            CenterStr(1) = "Total"
                            CenterStr(2) = ""
                            CenterStr(3) = ""
                            dayansajmt = 4
                            If ReportFilters(18) = "Y" Then
                                CenterStr(dayansajmt) = FormatAmt(TotalOrgAmt, 2)
                                dayansajmt = dayansajmt + 1
                            End If
                            CenterStr(dayansajmt) = FormatAmt(TotRefAmt, 2)
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = FormatAmt(TotPendingAmt, 2)
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            CenterStr(dayansajmt) = ""
                            dayansajmt = dayansajmt + 1
                            itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                            itmX.ForeColor = Color.Blue

                            MastList.Items.Add(itmX)
                        End If


                    End If


                    ' The salesman-wise extras are built per account, in the same three parts as
                    ' in the single-account path.
                    If ReportFilters(16) = "Y" Then
                        Dim tmpsalesman As Object
                        tmpsalesman = 0
                        Dim tmpsalesman1 As Object
                        tmpsalesman1 = 0
                        ' The On Account figures are the same as before, restricted to the current
                        ' account code.
                        TempStr = "select code,v12 as opening,(select sum(v3) from tran2 where mastercode1=master1.code "
                        TempStr = TempStr + "   and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""
                        TempStr = TempStr + " ) as vchamt  "

                        TempStr = TempStr + "  ,(select sum(amount) from masteropening where mastercode=master1.code "
                        TempStr = TempStr + "   and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""
                        TempStr = TempStr + " and vchtype>0) as refamt "

                        TempStr = TempStr + "  ,(select sum(amount) from masteropening where mastercode=master1.code " _
                         & " and vchtype=0) as refamt1"

                        TempStr = TempStr & "  from master1 where code in (" & rstres.Fields("mastercode").Value & ")"

                        rstBillsReceivableDetails = New ADODB.Recordset
                        rstBillsReceivableDetails = QueryExecutor.RunSqlQueryReturn(TempStr, 1)
                        PrgressBarIntValue = 1
                        Do While Not rstBillsReceivableDetails.EOF
                            PrgressBar.Value = PrgressBarIntValue / rstBillsReceivableDetails.RecordCount * 100
                            PrgressBarIntValue = PrgressBarIntValue + 1

                            CenterStr(0) = ""
                            CenterStr(1) = ""
                            CenterStr(2) = ""
                            CenterStr(3) = ""
                            CenterStr(4) = ""
                            CenterStr(5) = ""
                            CenterStr(6) = ""
                            CenterStr(7) = ""
                            CenterStr(8) = ""
                            CenterStr(9) = ""
                            CenterStr(10) = ""
                            CenterStr(11) = ""
                            CenterStr(12) = ""
                            CenterStr(13) = ""
                            CenterStr(14) = ""
                            CenterStr(15) = ""

                            If Not IsDBNull(rstBillsReceivableDetails.Fields("vchamt").Value) Then
                                TotalAmt = rstBillsReceivableDetails.Fields("vchamt").Value
                            Else
                                TotalAmt = 0
                            End If

                            If Not IsDBNull(rstBillsReceivableDetails.Fields("refamt").Value) Then
                                BillOfAmt = rstBillsReceivableDetails.Fields("refamt").Value
                            Else
                                BillOfAmt = 0
                            End If
                            If Not IsDBNull(rstBillsReceivableDetails.Fields("refamt1").Value) Then
                                refamt1 = rstBillsReceivableDetails.Fields("refamt1").Value
                            Else
                                refamt1 = 0
                            End If

                            If Not IsDBNull(rstBillsReceivableDetails.Fields("opening").Value) Then
                                OpenAmt = rstBillsReceivableDetails.Fields("opening").Value
                            Else
                                OpenAmt = 0
                            End If

                            ' On Account here is the sum of the four figures, each already turned
                            ' from NULL into 0 where needed.
                            CenterStr(0) = "On Account: " & Fn_Print_Amt(TotalAmt + BillOfAmt + OpenAmt + refamt1, Lable11)
                            itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                            itmX.ForeColor = Color.Blue
                            MastList.Items.Add(itmX)
                            rstBillsReceivableDetails.MoveNext()
                        Loop
                        ' A separator line follows the account's On Account line.
                        CenterStr(0) = "=============================="
                        CenterStr(1) = ""
                        CenterStr(2) = ""
                        CenterStr(3) = ""
                        CenterStr(4) = ""
                        CenterStr(5) = ""
                        CenterStr(6) = ""
                        CenterStr(7) = ""
                        CenterStr(8) = ""
                        CenterStr(9) = ""
                        CenterStr(10) = ""
                        CenterStr(11) = ""
                        CenterStr(13) = ""
                        CenterStr(14) = ""
                        CenterStr(15) = ""
                        CenterStr(12) = ""
                        itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                        itmX.ForeColor = Color.Blue
                        MastList.Items.Add(itmX)

                        ' add the unadjusted opening bills
                        TempStr = " select vchtype,sum(amount) as amt ,mastercode ,(select v12 from master1 where code=masteropening.mastercode) as opning from masteropening where vchtype=0 and mastercode in (" & rstres.Fields("mastercode").Value & ") and method in ('new ref.','Append Ref.') group by mastercode ,vchtype"

                        ' Here the opening sum covers both New Ref. and Append Ref. rows of
                        ' vchtype 0, while the single-account path takes New Ref. only.
                        rstBillsReceivableDetails = New ADODB.Recordset
                        rstBillsReceivableDetails = QueryExecutor.RunSqlQueryReturn(TempStr, 1)
                        PrgressBarIntValue = 1
                        Do While Not rstBillsReceivableDetails.EOF
                            PrgressBar.Value = PrgressBarIntValue / rstBillsReceivableDetails.RecordCount * 100
                            PrgressBarIntValue = PrgressBarIntValue + 1

                            CenterStr(0) = ""
                            CenterStr(1) = ""
                            CenterStr(2) = ""
                            CenterStr(3) = ""
                            CenterStr(4) = ""
                            CenterStr(5) = ""
                            CenterStr(6) = ""
                            CenterStr(7) = ""
                            CenterStr(8) = ""
                            CenterStr(9) = ""
                            CenterStr(10) = ""
                            CenterStr(11) = ""
                            CenterStr(12) = ""
                            CenterStr(13) = ""
                            CenterStr(14) = ""
                            CenterStr(15) = ""

                            ' The opening figure is added to the summed opening references, and a
                            ' result of zero writes no line.
                            tmpsalesman = rstBillsReceivableDetails.Fields("opning").Value + rstBillsReceivableDetails.Fields("amt").Value

                            If Not tmpsalesman = 0 Then
                                ' The Account cell is blank. The type name fills Ref. No. and
                                ' Type, the opening date fills Dated, and the amount, made zero or
                                ' negative, goes to index 4.
                                CenterStr(0) = ""
                                CenterStr(1) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                                CenterStr(2) = MasterData.Vchtype2ShortName(rstBillsReceivableDetails.Fields("vchtype").Value)
                                CenterStr(3) = Format(OpeningDate(""), "dd-MM-yyyy")
                                If tmpsalesman > 0 Then
                                    CenterStr(4) = MulCurrSymbol & " " & FormatAmt(tmpsalesman * (-1), 2)
                                Else
                                    CenterStr(4) = MulCurrSymbol & " " & FormatAmt(tmpsalesman, 2)
                                End If

                                itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                                itmX.ForeColor = Color.Chocolate
                                itmX.Tag = "tempvalue" & ";" & rstBillsReceivableDetails.Fields("vchtype").Value & ";" & rstBillsReceivableDetails.Fields("mastercode").Value & ";" & rstBillsReceivableDetails.Fields("mastercode").Value & ";"
                                MastList.Items.Add(itmX)
                            End If
                            rstBillsReceivableDetails.MoveNext()
                        Loop


                        ' These are the voucher lines for the current account in the date range,
                        ' each with its summed masteropening amount.
                        StrAdjTran2 = " select vchtype,seriescode,vchcode,vchno,dated,v3,mastercode1,(select sum(amount) from masteropening where mastercode=tran2.mastercode1 and vchcode=tran2.vchcode and vchtype=tran2.vchtype) as amt from tran2 where mastercode1 in (" & rstres.Fields("mastercode").Value & ") "
                        StrAdjTran2 = StrAdjTran2 + "   and dated >= " & DateConversion(CDate(ReportFilters(7)), 0, False) & " and dated <= " & DateConversion(CDate(ReportFilters(8)), 0, False) & ""

                        rstAdjTran2 = New ADODB.Recordset
                        rstAdjTran2 = QueryExecutor.RunSqlQueryReturn(StrAdjTran2, 1)
                        Do While Not rstAdjTran2.EOF
                            CenterStr(0) = ""
                            CenterStr(1) = ""
                            CenterStr(2) = ""
                            CenterStr(3) = ""
                            CenterStr(4) = ""
                            CenterStr(5) = ""
                            CenterStr(6) = ""
                            CenterStr(7) = ""
                            CenterStr(8) = ""
                            CenterStr(9) = ""
                            CenterStr(10) = ""
                            CenterStr(11) = ""
                            CenterStr(12) = ""
                            CenterStr(13) = ""
                            CenterStr(14) = ""
                            CenterStr(15) = ""

                            If Not IsDBNull(rstAdjTran2.Fields("amt").Value) Then
                                tmpsalesman1 = rstAdjTran2.Fields("v3").Value + rstAdjTran2.Fields("amt").Value
                            Else
                                tmpsalesman1 = rstAdjTran2.Fields("v3").Value + 0
                            End If

                            ' A line is listed only when v3 and the referenced sum do not cancel,
                            ' and the amount is shown as zero or negative.
                            If Not tmpsalesman1 = 0 Then
                                CenterStr(0) = ""
                                ' The trimmed voucher number goes into Ref. No., and the Account
                                ' cell stays blank.
                                CenterStr(1) = Trim(rstAdjTran2.Fields("vchno").Value)
                                CenterStr(2) = MasterData.Vchtype2ShortName(rstAdjTran2.Fields("vchtype").Value)
                                If AppGlobals.Comp_CompanyDateType = ConvertDateType Then
                                    CenterStr(3) = ConvertDisplayDate(rstAdjTran2.Fields("dated").Value)
                                Else
                                    CenterStr(3) = Format(rstAdjTran2.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                If tmpsalesman1 > 0 Then
                                    CenterStr(4) = MulCurrSymbol & " " & FormatAmt(tmpsalesman1 * (-1), 2)
                                Else
                                    CenterStr(4) = MulCurrSymbol & " " & FormatAmt(tmpsalesman1, 2)
                                End If

                                itmX = New System.Windows.Forms.ListViewItem(CenterStr)
                                itmX.ForeColor = Color.Chocolate
                                itmX.Tag = "tempvalue" & ";" & rstAdjTran2.Fields("vchcode").Value & ";" & rstAdjTran2.Fields("vchtype").Value & ";" & rstAdjTran2.Fields("seriescode").Value & ";"
                                MastList.Items.Add(itmX)
                            End If
                            rstAdjTran2.MoveNext()
                        Loop

                    End If

                    ' The loop moves to the next account, and every per-account section above
                    ' repeats for it.
                    rstres.MoveNext()
                Loop
            End If

        End If

        ' At the normal end, the flag updates and the hidden progress bar match the early exit.
        ' DoEvents then lets pending UI messages run.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
