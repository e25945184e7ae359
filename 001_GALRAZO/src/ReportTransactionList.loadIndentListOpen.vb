' Builds an on-screen report of open indent vouchers in a ListView for the date range held in
' ReportFilters. After an early-exit check and column setup, it counts the matching vouchers and
' then walks them one at a time. For each voucher a second query returns one row per item with
' summed quantity and amount. An item row shows the voucher's date, number, From and To only on
' that voucher's first item, adds to the totals in Throw_Total_Footer, and carries a
' semicolon-separated Tag. Flags 4 to 7 in ReportFilters add serial, batch, parameter and MRP
' detail rows under each item, and AppGlobals.reportAbort both stops the walk and is set true when
' it ends.
Imports ADODB
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates passed through CDate, 2
    ''' is pasted into the item query as the master1 column that supplies the item name, 3 set to
    ''' "Y" adds the Amount column, and 4 to 7 set to "Y" switch on serial, batch, parameter and MRP
    ''' detail rows. Throw_Total_Footer is indexed by list column position, so it needs a slot for
    ''' every column that gets a total (5 for Quantity, and 6 for Amount when shown).
    ''' </summary>
    Public Sub loadIndentListOpen(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Local handles to the shared query runner, user rights and inventory settings held in
        ' AppGlobals; every query below goes through Master1.RunSqlQueryReturn.
        Dim Master1 As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim systeminfo As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim DecimalConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Compared with AppGlobals.Comp_CompanyDateType further down to choose between
        ' FormatBackDate and a plain dd-MM-yyyy layout for both the header range and each row's
        ' date.
        Const FomatII_BackDate As String = CompanyDateTypeAD
        Dim CurIndex As Long
        Dim TotalFetchEntries As Integer, i As Integer, LoadFlag As Boolean
        Dim MasterGroup As String, CurMasterName As String, RecCnt As Double, TotalCnt As Double
        Dim cmd As ADODB.Command, rsTrans As ADODB.Recordset, rsItem As ADODB.Recordset, rsTax As ADODB.Recordset
        ' NewVchCode starts at 0 and then holds the voucher code of the last item row written; the
        ' item loop compares against it to decide whether a row opens a new voucher block.
        Dim TGogle As Boolean, TaxRate As Double, NewVchCode As Double, OldVchCode As Double, OpBal As Double, tmpBalDrCR As String
        Dim tmpBal1DrCr As String, tmpBal2DrCr As String, LdgBal1 As Double, LdgBal2 As Double, TotalLine As Boolean, CurLvlCaption As String
        Dim rsTmp1 As ADODB.Recordset, rsTmp2 As ADODB.Recordset, rsTmp As ADODB.Recordset, TmpSql As String, rsTmp3 As ADODB.Recordset
        Dim FirstLine As Boolean, rsOpStk As ADODB.Recordset, CurBalQty As Double, CurBalValue As Double, CurDate As Date, NxtDate As Date
        Dim AlterNativeFlg As Boolean, rsStkPos As ADODB.Recordset, rsALoc As ADODB.Recordset, CmbRptGrp1 As String, CmbRptGrp2 As String
        Dim CurBalQty1 As Double, CurBalQty2 As Double, CurBalQty3 As Double, CurBalQty4 As Double, CurBalValue1 As Double, CurBalValue2 As Double
        Dim CurBalValue3 As Double, CurBalValue4 As Double, CmbRptGrp3 As String, CmbRptGrp4 As String, OpRate As Double, CloseValue As Double
        Dim rsCOGS As ADODB.Recordset, CurPurValue1 As Double, CurPurValue2 As Double, CurPurValue3 As Double, CurPurValue4 As Double
        Dim CurSalValue1 As Double, CurSalValue2 As Double, CurSalValue3 As Double, CurSalValue4 As Double, CurProQty As Double
        Dim CurSalQty As Double, CurPurQty1 As Double, CurPurQty2 As Double, CurPurQty3 As Double, CurPurQty4 As Double, CurSalQty1 As Double
        Dim CurSalQty2 As Double, CurSalQty3 As Double, CurSalQty4 As Double, CurProQty1 As Double, CurProQty2 As Double, CurProQty3 As Double
        Dim CurProQty4 As Double, CurConsQty As Double, CurConsQty1 As Double, CurConsQty2 As Double, CurConsQty3 As Double, CurConsQty4 As Double
        Dim CurQtyDiff As Double, CurQtyDiff1 As Double, CurQtyDiff2 As Double, CurQtyDiff3 As Double, CurQtyDiff4 As Double, CurSalRVQty As Double
        Dim CurSalRVQty1 As Double, CurSalRVQty2 As Double, CurSalRVQty3 As Double, CurSalRVQty4 As Double, CurPurRVQty As Double, CurPurRVQty1 As Double
        Dim CurPurRVQty2 As Double, CurPurRVQty3 As Double, CurPurRVQty4 As Double, GroupSummary As Boolean, Rsmaster As ADODB.Recordset
        Dim RsTemp As ADODB.Recordset, TmpMasterType As Integer, CurGotoCode3 As Double, rsItemUnderGroup As ADODB.Recordset, ItemUnderGroup As String
        Dim TotalItem As Boolean, StkAdjInv As Boolean, CmbRptGrp5 As String, CurBalQty5 As Double, CurBalValue5 As Double, CurPurValue5 As Double
        Dim CurSalValue5 As Double, CurSalQty5 As Double, CurPurQty5 As Double, CurSalQty6 As Double, CurProQty5 As Double, CurConsQty5 As Double
        Dim CurQtyDiff5 As Double, CurSalRVQty5 As Double, CurPurRVQty5 As Double, RecCnt2 As Double, rsItemTemp As ADODB.Recordset
        Dim ClosingBalance As Double, OpBalue As Double, CurOpValue2 As Double, ClBalValue As Double, CurClBalValue2 As Double
        Dim CurOpValue3 As Double, CurClBalValue3 As Double, CurOpValue4 As Double, TotalItemAmount As Double, Detailed As Boolean
        Dim CurClBalValue4 As Double, CurOpValue5 As Double, CurClBalValue5 As Double, ClickOnce As Boolean, DummyDate As String, cmd_OK As Boolean
        Dim ColumnCount As Double
        Dim cmd1 As ADODB.Command, prm1 As ADODB.Parameter, prm2 As ADODB.Parameter
        Dim TotalEntry As Recordset, TotalEntryCount As Long, TotalEntryExitCount As Long, LastVchType As Double

        ' ReportReload is set true further down, so when the refresh box is ticked a second call
        ' with the same flag returns here. It raises the same two global flags as a normal finish
        ' and hides the progress bar, and it leaves the list and its columns untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages so the hidden progress bar is repainted
            ' before control goes back to the caller.
            Application.DoEvents()
            Exit Sub
        End If

        ' ExtraTitleText stays the text "-1" unless tag series grouping is enabled and the lookup
        ' below finds a row, in which case it takes that row's p1 value.
        Dim ExtraTitleText As String = CStr(-1), Throw_Col As Integer, Throw_Col_Series As Integer

        If systeminfo.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rsTemp1 As New ADODB.Recordset
            rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' The configured TagSeriesGroup code is pasted straight into the SQL; top 1 limits the
            ' lookup to a single master1 row.
            Dim TmpSql1 As String = "select top 1 p1 from master1  where mastertype=51 and code =" & systeminfo.GeneralDetails.TagSeriesGroup & " "
            rsTemp1 = Master1.RunSqlQueryReturn(TmpSql1, 1)
            ' The value is replaced only when the query returns at least one row, so an empty
            ' result keeps the "-1" default.
            If rsTemp1.RecordCount > 0 Then ExtraTitleText = rsTemp1.Fields("p1").Value
        End If

        ' Setting the flag here arms the early exit at the top of the method for the next call
        ' made while the refresh box is ticked.
        ReportReload = True
        LableHading.Text = "List of Indent Vouchers Open"

        ' Items and columns are both cleared before the rebuild, so running the report again does
        ' not stack a second set of columns onto the first.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call ShowReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim ColumnNo As Integer = 0
        Throw_Col = 0
        ' Column order is fixed and must match the order in which cells are written below: Date 0,
        ' Vch No 1, From 2, To 3, Item Name 4, Quantity 5, then Amount 6 when flag 3 is "Y", and
        ' Short Narration last (index 6 or 7).
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("From", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("To", 150, HorizontalAlignment.Left)

        ' Both branches add the same Item Name column, so it is always at index 4 whatever the
        ' detail flags are.
        If ReportFilters.Item(4) = "N" And ReportFilters.Item(5) = "N" And ReportFilters.Item(6) = "N" And ReportFilters.Item(7) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        ' The item loop tests the same flag before writing an amount cell, which keeps the
        ' narration cell under the Short Narration header in both layouts.
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)
        ' A single reusable row buffer with 201 slots; each ListViewItem is built from the whole
        ' array, so any slot not overwritten keeps whatever the previous row left in it.
        Dim Something(200) As String
        ' Called only after all columns exist, passing the report key "IndentListOpen" together
        ' with the list.
        Call ShowReportColumnHeader("IndentListOpen", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' vchCom holds the total number of matching vouchers, and vchcntr counts the vouchers that
        ' have produced an item row so far; both end up in each item row's Tag.
        Dim vchCom As Long = 0
        Dim vchcntr As Long = 0

        ' The count query groups tran2 lines with vchtype 31 and trantype 1 in the date range by
        ' vchcode and seriescode, then counts the groups. A voucher spread across two series codes
        ' is therefore counted twice.
        TmpSql = "select count(vchcode) as entryno from(select vchcode,seriescode,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno<1001) as cmc,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno>=1001) as gmc from tran2 where vchtype=" & 31 & " and trantype=1 "
        TmpSql = TmpSql & " and dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " "
        TmpSql = TmpSql + " group by vchcode,seriescode ) as v"
        rsTmp = New ADODB.Recordset
        rsTmp = Master1.RunSqlQueryReturn(TmpSql, 1)
        ' vchCom stays 0 when the count query returns no row.
        If rsTmp.RecordCount > 0 Then vchCom = rsTmp.Fields("entryno").Value

        ' The driving list has one row per vchcode and seriescode pair, ordered by vchcode. cmc is
        ' the mastercode2 of a line with srno below 1001 and gmc that of a line with srno 1001 or
        ' above; top 1 without ORDER BY takes whichever matching line the database returns first.
        TmpSql = "select vchcode,seriescode,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode  and v.trantype=1 and v.srno<1001) as cmc,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.trantype=1 and v.srno>=1001) as gmc from tran2 where vchtype=" & 31 & " and trantype=1 "
        TmpSql = TmpSql & " and dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " "
        TmpSql = TmpSql + " group by vchcode,seriescode order by vchcode"
        rsTrans = New ADODB.Recordset
        rsTrans = Master1.RunSqlQueryReturn(TmpSql, 1)
        ' CurIndex starts at 1 and is used for the progress value before it is incremented, so
        ' with 4 vouchers the bar reads 25, 50, 75 and then 100.
        CurIndex = 1
        ' The header labels are filled a second time after both queries have run, and then
        ' Lbl_Header5 is overwritten with the date range.
        Call ShowReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The range shown in the header uses the same date style chosen for the rows, so the two
        ' always agree.
        If AppGlobals.Comp_CompanyDateType = FomatII_BackDate Then
            Lbl_Header5.Text = "From : " & FormatBackDate(ReportFilters.Item(0)) & " To : " & FormatBackDate(ReportFilters.Item(1))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If

        Dim ChequeNo As String = ""
        ' Outer loop, one pass per voucher and series pair from rsTrans. Each pass runs its own
        ' item query and writes that voucher's rows before moving on.
        While rsTrans.EOF = False
            ' Nothing in this method sets reportAbort to false, so callers must clear it before a
            ' run. If it is true here, the method returns at once and leaves the progress bar
            ' visible and the list partly filled.
            If AppGlobals.reportAbort = True Then Exit Sub
            ' For example, the third of 12 vouchers gives 3 / 12 * 100 = 25.
            PrgressBar.Value = (CurIndex / rsTrans.RecordCount) * 100
            CurIndex = CurIndex + 1
            ' The per-voucher item query selects the voucher's lines and adds correlated
            ' subqueries for item name, unit, the From and To names, and the summed quantity and
            ' amount.
            TmpSql = " select SeriesCode ,dated ,vchcode , vchno , mastercode1,"
            ' ReportFilters(2) becomes the selected column name, so the item-name column can be
            ' switched without changing this query.
            TmpSql = TmpSql & " (select " & ReportFilters(2) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
            'GMC
            Dim GmcCode As String = If(IsDBNull(rsTrans.Fields("gmc").Value), "null", CStr(rsTrans.Fields("gmc").Value))
            ' A NULL gmc or cmc code becomes the literal text null, so "code in (null)" matches
            ' nothing and the name comes back NULL instead of the SQL failing to parse.
            Dim CmcCode As String = If(IsDBNull(rsTrans.Fields("cmc").Value), "null", CStr(rsTrans.Fields("cmc").Value))
            ' GMC, taken from the high-srno line, is later written to the From column, and CMC,
            ' taken from the low-srno line, to the To column.
            TmpSql = TmpSql & " (select name from master1 where code in (" & GmcCode & ")) as GMC,(select name from master1 where code in (" & CmcCode & ")) as CMC,"
            ' gqty sums v145 over lines of the same item and voucher whose mastercode2 equals the
            ' cmc code. When CmcCode is null, "t.mastercode2=null" is never true, so gqty is NULL
            ' and the quantity cell stays blank.
            TmpSql = TmpSql & " (select sum(v145) from tran2 as t  where t.mastercode2=" & CmcCode & " and t.srno<1000 and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and t.trantype=1 and t.vchtype=" & 31 & ""
            TmpSql = TmpSql & " and t.dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "   and t.dated <=  " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " ) as gqty, "

            ' gamt sums v151 under exactly the same conditions as gqty, so quantity and amount
            ' always cover the same lines.
            TmpSql = TmpSql & " (select sum(v151) from tran2 as t  where t.mastercode2=" & CmcCode & " and t.srno<1000 and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and t.trantype=1 and t.vchtype=" & 31 & ""
            TmpSql = TmpSql & " and t.dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "   and t.dated <=  " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " ) as gamt "
            TmpSql = TmpSql + " from tran2 "
            TmpSql = TmpSql & " where trantype=1  and vchcode = " & rsTrans.Fields("vchcode").Value & " and vchtype=" & 31 & ""
            ' Only lines with series code 1488 are listed. A voucher with no such lines produces
            ' no item rows, but it still moves the progress bar and is still counted in vchCom.
            TmpSql = TmpSql & " and seriescode = 1488 "
            TmpSql = TmpSql & " and dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " and srno < 1000 "

            ' Only item lines below srno 1000 become rows. Grouping by mastercode1 gives one row per
            ' item per voucher, ordered by date and voucher number.
            TmpSql = TmpSql + "  group by vchcode ,SeriesCode ,dated ,vchcode , vchno,mastercode1 order by dated,vchno,vchcode "
            ' Each call replaces rsItemTemp, so the item loop below always reads the current
            ' voucher's rows.
            rsItemTemp = New ADODB.Recordset
            rsItemTemp = Master1.RunSqlQueryReturn(TmpSql, 1)

            ' Inner loop, one pass per item row of the current voucher. It writes the item row and
            ' then any detail rows that are switched on.
            While rsItemTemp.EOF = False
                ' Slots 0 to 16 are cleared before each item row. At most 8 columns are written,
                ' so no text from the previous row or its detail rows shows through.
                Something(0) = ""
                Something(1) = ""
                Something(2) = ""
                Something(3) = ""
                Something(4) = ""
                Something(5) = ""
                Something(6) = ""
                Something(7) = ""
                Something(8) = ""
                Something(9) = ""
                Something(10) = ""
                Something(11) = ""
                Something(12) = ""
                Something(13) = ""
                Something(14) = ""
                Something(15) = ""
                Something(16) = ""

                ' ColumnCount is a Double used as the array index; it rises by one for each cell
                ' written and is converted to an integer index on every access.
                ColumnCount = 0.0

                ' Only the first item row of a voucher shows date, number, From and To. For
                ' voucher 501 with items A and B, row A carries all four and row B shows only the
                ' item and its figures.
                If NewVchCode <> rsItemTemp.Fields("vchcode").Value Then
                    ' Counted only when a new voucher actually yields an item row, so vchcntr can
                    ' end below vchCom.
                    vchcntr = vchcntr + 1
                    If AppGlobals.Comp_CompanyDateType = FomatII_BackDate Then
                        Something(ColumnCount) = FormatBackDate(rsItemTemp.Fields("dated").Value)
                    Else
                        Something(ColumnCount) = Format(rsItemTemp.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColumnCount = ColumnCount + 1
                    If Not IsDBNull(rsItemTemp.Fields("vchno").Value) Then Something(ColumnCount) = Trim(rsItemTemp.Fields("vchno").Value)
                    ColumnCount = ColumnCount + 1

                    If Not IsDBNull(rsItemTemp.Fields("gmc").Value) Then Something(ColumnCount) = rsItemTemp.Fields("gmc").Value
                    ColumnCount = ColumnCount + 1
                    If Not IsDBNull(rsItemTemp.Fields("cmc").Value) Then Something(ColumnCount) = rsItemTemp.Fields("cmc").Value
                    ColumnCount = ColumnCount + 1

                Else
                    ' Later items of the same voucher keep the four voucher cells blank, which
                    ' preserves the column positions used below.
                    Something(ColumnCount) = ""
                    ColumnCount = ColumnCount + 1
                    Something(ColumnCount) = ""
                    ColumnCount = ColumnCount + 1
                    Something(ColumnCount) = ""
                    ColumnCount = ColumnCount + 1
                    Something(ColumnCount) = ""
                    ColumnCount = ColumnCount + 1
                End If
                ' Remembered after the comparison, and kept across outer-loop passes, so the first
                ' item of the next voucher is again detected as a new voucher.
                NewVchCode = rsItemTemp.Fields("vchcode").Value
                ' A NULL item name leaves the Item Name cell as the blank set at the top of the
                ' loop.
                If Not IsDBNull(rsItemTemp.Fields("itemName").Value) Then Something(ColumnCount) = rsItemTemp.Fields("itemName").Value
                ColumnCount = ColumnCount + 1
                'Qty & Amt
                If IsDBNull(rsItemTemp.Fields("gqty").Value) Then
                    ' A NULL quantity leaves cell 5 blank and adds nothing to the quantity total,
                    ' but the index still advances so Amount stays at 6.
                    ColumnCount = ColumnCount + 1
                ElseIf rsItemTemp.Fields("gqty").Value >= 0 Then
                    ' Non-negative quantities are shown as they are, while negative ones are
                    ' negated below. Cells and the footer total are therefore always non-negative:
                    ' quantities -3 and 5 show as 3 and 5 and add 8 to the footer.
                    Something(ColumnCount) = RetStr(rsItemTemp.Fields("gqty").Value, DecimalConfig.QtyDecimal)
                    ' An empty footer slot is first set to 0 so that CDbl can read it; the footer
                    ' index equals the column index, so quantity totals go into slot 5.
                    If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                    ' The running total is read back with CDbl, increased by the row's quantity,
                    ' passed through F2 with 2, and stored as text again.
                    Throw_Total_Footer(ColumnCount) = F2(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(rsItemTemp.Fields("gqty").Value), 2)
                    ColumnCount = ColumnCount + 1
                Else
                    ' Same as the branch above, but the value is multiplied by -1 both for display
                    ' and for the total.
                    Something(ColumnCount) = RetStr(rsItemTemp.Fields("gqty").Value * (-1), DecimalConfig.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                    Throw_Total_Footer(ColumnCount) = F2(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(rsItemTemp.Fields("gqty").Value * (-1)), 2)
                    ColumnCount = ColumnCount + 1
                End If

                ' Written only when the Amount column exists. Display uses the currency decimal
                ' setting, while the footer total is always passed through F2 with 2.
                If ReportFilters.Item(3) = "Y" Then
                    If IsDBNull(rsItemTemp.Fields("gamt").Value) Then
                        ColumnCount = ColumnCount + 1
                    ElseIf rsItemTemp.Fields("gamt").Value >= 0 Then
                        ' For amounts the footer total goes into slot 6, right after the quantity
                        ' slot.
                        Something(ColumnCount) = F2(rsItemTemp.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                        Throw_Total_Footer(ColumnCount) = F2(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(rsItemTemp.Fields("gamt").Value), 2)
                        ColumnCount = ColumnCount + 1
                    Else
                        Something(ColumnCount) = F2(rsItemTemp.Fields("gamt").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                        Throw_Total_Footer(ColumnCount) = F2(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(rsItemTemp.Fields("gamt").Value * (-1)), 2)
                        ColumnCount = ColumnCount + 1
                    End If
                End If
                ' Short Narration is always left blank for item rows.
                Something(ColumnCount) = ""
                ColumnCount = ColumnCount + 1
                ' The ListViewItem takes the whole buffer; slots past the last column are not
                ' shown in Details view.
                Dim lvl1 As New System.Windows.Forms.ListViewItem(Something)
                ' The Tag is "vchcode;seriescode;31;vchcntr;vchCom;", for example
                ' "501;1488;31;3;10;" for the third of ten vouchers. Only item rows get a Tag;
                ' detail rows below are added without one.
                lvl1.Tag = rsItemTemp.Fields("vchcode").Value & ";" & rsItemTemp.Fields("seriescode").Value & ";" & 31 & ";" & vchcntr & ";" & vchCom & ";"
                MastList.Items.Add(lvl1)

                ' When flag 4 is "Y", the item's serial numbers are listed under it: a green
                ' header row and then one chocolate-coloured row per serial line.
                If ReportFilters.Item(4) = "Y" Then
                    ' Serial lines are matched by item, voucher code, vchtype 31 and the same date
                    ' range.
                    TmpSql = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsItemTemp.Fields("mastercode1").Value & " and vchtype=" & 31
                    TmpSql = TmpSql & " and vchcode=" & rsItemTemp.Fields("vchcode").Value & " "
                    TmpSql = TmpSql & " and dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " "
                    rsItemUnderGroup = New ADODB.Recordset
                    rsItemUnderGroup = Master1.RunSqlQueryReturn(TmpSql, 1)
                    ' The header is added only when serial rows exist. It places its label in the
                    ' Item Name column and blanks slots 0 to 3 and 5 to 7.
                    If rsItemUnderGroup.RecordCount > 0 Then
                        Something(0) = ""
                        Something(1) = ""
                        ColumnCount = 2.0
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = "***** serial no. wise details *****"
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        lvl1 = New System.Windows.Forms.ListViewItem(Something)
                        lvl1.ForeColor = Color.Green
                        MastList.Items.Add(lvl1)
                    End If
                    While rsItemUnderGroup.EOF = False
                        ' Rows whose vchtype is 0 are skipped, but the cursor still moves on at
                        ' the end of the pass.
                        If rsItemUnderGroup.Fields("vchtype").Value <> 0 Then
                            Something(0) = ""
                            Something(1) = ""
                            ColumnCount = 2.0
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            ' Negative quantities and amounts are multiplied by -1 before
                            ' formatting. When the Amount flag is on, v3 is appended after the
                            ' quantity, separated by runs of spaces.
                            If rsItemUnderGroup.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(3) = "Y" Then
                                    Something(ColumnCount) = rsItemUnderGroup.Fields("serialno").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value, 2) & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("v3").Value, 2)
                                    ColumnCount = ColumnCount + 1
                                Else
                                    Something(ColumnCount) = rsItemUnderGroup.Fields("serialno").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value, 2)
                                    ColumnCount = ColumnCount + 1
                                End If
                            Else
                                If ReportFilters.Item(3) = "Y" Then
                                    Something(ColumnCount) = rsItemUnderGroup.Fields("serialno").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("v3").Value * (-1), 2)
                                    ColumnCount = ColumnCount + 1
                                Else
                                    Something(ColumnCount) = rsItemUnderGroup.Fields("serialno").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value * (-1), 2)
                                    ColumnCount = ColumnCount + 1
                                End If
                            End If
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            ' A new ListViewItem is built from the buffer for every detail row, so
                            ' later changes to Something do not alter rows already added.
                            lvl1 = New System.Windows.Forms.ListViewItem(Something)
                            lvl1.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvl1)
                        End If
                        rsItemUnderGroup.MoveNext()
                    End While
                End If
                ' When flag 5 is "Y", batch rows follow the same header-then-detail layout and
                ' sign handling as the serial rows.
                If ReportFilters.Item(5) = "Y" Then
                    ' Batch lines are matched on mastercode2 in batchdetails, not on itemcode,
                    ' with the same voucher code, vchtype 31 and date range.
                    TmpSql = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsItemTemp.Fields("mastercode1").Value & " and vchtype=" & 31
                    TmpSql = TmpSql & " and vchcode=" & rsItemTemp.Fields("vchcode").Value & ""
                    TmpSql = TmpSql & " and dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " "
                    rsItemUnderGroup = New ADODB.Recordset
                    rsItemUnderGroup = Master1.RunSqlQueryReturn(TmpSql, 1)
                    ' The green "Batch wise details" header appears only when at least one batch
                    ' row matched.
                    If rsItemUnderGroup.RecordCount > 0 Then
                        Something(0) = ""
                        Something(1) = ""
                        ColumnCount = 2.0
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = "***** Batch wise details *****"
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        lvl1 = New System.Windows.Forms.ListViewItem(Something)
                        lvl1.ForeColor = Color.Green
                        MastList.Items.Add(lvl1)
                    End If
                    While rsItemUnderGroup.EOF = False
                        ' As with serial rows, vchtype 0 rows are skipped, and batchno takes the
                        ' place of the serial number in the detail text.
                        If rsItemUnderGroup.Fields("vchtype").Value <> 0 Then
                            Something(0) = ""
                            Something(1) = ""
                            ColumnCount = 2.0
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            If rsItemUnderGroup.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(3) = "Y" Then
                                    Something(ColumnCount) = rsItemUnderGroup.Fields("batchno").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value, 2) & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("v3").Value, 2)
                                    ColumnCount = ColumnCount + 1
                                Else
                                    Something(ColumnCount) = rsItemUnderGroup.Fields("batchno").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value, 2)
                                    ColumnCount = ColumnCount + 1
                                End If
                            Else
                                If ReportFilters.Item(3) = "Y" Then
                                    Something(ColumnCount) = rsItemUnderGroup.Fields("batchno").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("v3").Value * (-1), 2)
                                    ColumnCount = ColumnCount + 1
                                Else
                                    Something(ColumnCount) = rsItemUnderGroup.Fields("batchno").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value * (-1), 2)
                                    ColumnCount = ColumnCount + 1
                                End If
                            End If
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            lvl1 = New System.Windows.Forms.ListViewItem(Something)
                            lvl1.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvl1)
                        End If
                        rsItemUnderGroup.MoveNext()
                    End While
                End If

                ' When flag 6 is "Y", parameter details are listed using the captions held in
                ' parameterconfig for the item's group.
                If ReportFilters.Item(6) = "Y" Then
                    Dim CnSql As String
                    ' The item's parent group decides the source of the captions.
                    ' ParameterConfigType 0 uses the parameterconfig rows stored under group code
                    ' -1; any other value uses the rows for the item's own parent group.
                    Dim ItemGrpInfo As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsItemTemp.Fields("mastercode1").Value))
                    If ItemGrpInfo.ParameterConfigType = 0 Then
                        CnSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        CnSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & _
                        rsItemTemp.Fields("mastercode1").Value & ")"
                    End If
                    Dim Rsset As New ADODB.Recordset
                    Rsset = Master1.RunSqlQueryReturn(CnSql, 1)
                    ' The detail query runs once for each config row returned. If a group has two
                    ' config rows, the item's parameter block is listed twice, each time with that
                    ' row's captions.
                    While Rsset.EOF = False

                        ' Slots 0 to 8 are cleared once per config row; later parameter rows only
                        ' reset slots 0 to 3 before writing their text.
                        Something(0) = ""
                        Something(1) = ""
                        Something(2) = ""
                        Something(3) = ""
                        Something(4) = ""
                        Something(5) = ""
                        Something(6) = ""
                        Something(7) = ""
                        Something(8) = ""

                        ' numberofparameter, 1 to 5, decides how many P labels each detail line
                        ' shows; any other value matches none of the branches below.
                        Dim numberofparameter As Object = Rsset.Fields("numberofparameter").Value
                        ' munit is the name of the master whose code is stored in the item's v1
                        ' field, and it is shown in brackets after the quantity.
                        TmpSql = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsItemTemp.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsItemTemp.Fields("mastercode1").Value & ""
                        TmpSql = TmpSql + " and vchcode=" & rsItemTemp.Fields("Vchcode").Value & " and vchtype=" & 31 & " "
                        TmpSql = TmpSql + " and dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " "
                        Dim RsParaDetail As New ADODB.Recordset

                        RsParaDetail = Master1.RunSqlQueryReturn(TmpSql, 1)

                        ' The header and detail rows for parameters are written only when at least
                        ' one itemparameterdetails row matches.
                        If RsParaDetail.RecordCount > 0 Then
                            Something(0) = ""
                            Something(1) = ""
                            ColumnCount = 2.0
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = "***** Parameters wise details *****"
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            lvl1 = New System.Windows.Forms.ListViewItem(Something)
                            lvl1.ForeColor = Color.Green
                            MastList.Items.Add(lvl1)

                            While RsParaDetail.EOF = False
                                Something(0) = ""
                                Something(1) = ""
                                ColumnCount = 2.0
                                Something(ColumnCount) = ""
                                ColumnCount = ColumnCount + 1
                                Something(ColumnCount) = ""
                                ColumnCount = ColumnCount + 1
                                ' Each line reads "P1(caption) : name , ... , Qty :
                                ' quantity(unit)". Parameter codes are turned into names through
                                ' MasterData.MasterParameterCode2Name, and negative quantities are
                                ' negated first.
                                If RsParaDetail.Fields("mainqty").Value >= 0 Then
                                    If numberofparameter = 1 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value, 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    ElseIf numberofparameter = 2 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , P2(" & Rsset.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para2").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value, 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    ElseIf numberofparameter = 3 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , P2(" & Rsset.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para2").Value) & " , P3(" & Rsset.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para3").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value, 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    ElseIf numberofparameter = 4 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , P2(" & Rsset.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para2").Value) & " , P3(" & Rsset.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para3").Value) & " , P4(" & Rsset.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para4").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value, 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    ElseIf numberofparameter = 5 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , P2(" & Rsset.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para2").Value) & " , P3(" & Rsset.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para3").Value) & " , P4(" & Rsset.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para4").Value) & " , P5(" & Rsset.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para5").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value, 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    End If
                                Else
                                    If numberofparameter = 1 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value * (-1), 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    ElseIf numberofparameter = 2 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , P2(" & Rsset.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para2").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value * (-1), 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    ElseIf numberofparameter = 3 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , P2(" & Rsset.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para2").Value) & " , P3(" & Rsset.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para3").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value * (-1), 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    ElseIf numberofparameter = 4 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , P2(" & Rsset.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para2").Value) & " , P3(" & Rsset.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para3").Value) & " , P4(" & Rsset.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para4").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value * (-1), 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    ElseIf numberofparameter = 5 Then
                                        Something(ColumnCount) = "P1(" & Rsset.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para1").Value) & " , P2(" & Rsset.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para2").Value) & " , P3(" & Rsset.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para3").Value) & " , P4(" & Rsset.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para4").Value) & " , P5(" & Rsset.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsParaDetail.Fields("para5").Value) & " , Qty : " & F2(RsParaDetail.Fields("mainqty").Value * (-1), 2) & "(" & RsParaDetail.Fields("munit").Value & ")"
                                        ColumnCount = ColumnCount + 1
                                    End If
                                End If
                                ' The extra step skips slot 5, so the trailing blanks go to 6, 7
                                ' and 8; slot 5 still holds the "" left by the header row and the
                                ' reset above.
                                ColumnCount = ColumnCount + 1
                                Something(ColumnCount) = ""
                                ColumnCount = ColumnCount + 1
                                Something(ColumnCount) = ""
                                ColumnCount = ColumnCount + 1
                                Something(ColumnCount) = ""
                                ColumnCount = ColumnCount + 1
                                lvl1 = New System.Windows.Forms.ListViewItem(Something)
                                lvl1.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvl1)
                                ' The detail cursor moves on inside the loop; the config cursor
                                ' moves on only after all detail rows for that config row are
                                ' written.
                                RsParaDetail.MoveNext()
                            End While

                        End If
                        Rsset.MoveNext()
                    End While
                End If

                ' When flag 7 is "Y", MRP-wise rows follow the same layout as serial and batch
                ' rows, each prefixed with "MRP:".
                If ReportFilters.Item(7) = "Y" Then
                    TmpSql = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsItemTemp.Fields("mastercode1").Value & " and vchtype=" & 31
                    TmpSql = TmpSql & " and vchcode=" & rsItemTemp.Fields("vchcode").Value & " "
                    TmpSql = TmpSql & " and dated >= " & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & " "
                    rsItemUnderGroup = New ADODB.Recordset
                    rsItemUnderGroup = Master1.RunSqlQueryReturn(TmpSql, 1)
                    If rsItemUnderGroup.RecordCount > 0 Then
                        Something(0) = ""
                        Something(1) = ""
                        ColumnCount = 2.0
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = "***** MRP wise details *****"
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        Something(ColumnCount) = ""
                        ColumnCount = ColumnCount + 1
                        lvl1 = New System.Windows.Forms.ListViewItem(Something)
                        lvl1.ForeColor = Color.Green
                        MastList.Items.Add(lvl1)
                    End If
                    While rsItemUnderGroup.EOF = False
                        ' As with serial rows, vchtype 0 rows are skipped, and v3 is shown only
                        ' when the Amount flag is on.
                        If rsItemUnderGroup.Fields("vchtype").Value <> 0 Then
                            Something(0) = ""
                            Something(1) = ""
                            ColumnCount = 2.0
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            If rsItemUnderGroup.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(3) = "Y" Then
                                    Something(ColumnCount) = "MRP:" & rsItemUnderGroup.Fields("mrp").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value, 2) & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("v3").Value, 2)
                                    ColumnCount = ColumnCount + 1
                                Else
                                    Something(ColumnCount) = "MRP:" & rsItemUnderGroup.Fields("mrp").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value, 2)
                                    ColumnCount = ColumnCount + 1
                                End If
                            Else
                                If ReportFilters.Item(3) = "Y" Then
                                    Something(ColumnCount) = "MRP:" & rsItemUnderGroup.Fields("mrp").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("v3").Value * (-1), 2)
                                    ColumnCount = ColumnCount + 1
                                Else
                                    Something(ColumnCount) = "MRP:" & rsItemUnderGroup.Fields("mrp").Value & " " & Space(5) & " " & F2(rsItemUnderGroup.Fields("mainqty").Value * (-1), 2)
                                    ColumnCount = ColumnCount + 1
                                End If
                            End If
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            Something(ColumnCount) = ""
                            ColumnCount = ColumnCount + 1
                            lvl1 = New System.Windows.Forms.ListViewItem(Something)
                            lvl1.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvl1)
                        End If
                        rsItemUnderGroup.MoveNext()
                    End While
                End If
                ' The next item row of the same voucher may set NewVchCode again, but only a
                ' change in vchcode fills the voucher columns.
                rsItemTemp.MoveNext()
            End While
            ' The outer cursor moves on only after all item and detail rows for the voucher have
            ' been added.
            rsTrans.MoveNext()
        End While
        ' A normal finish raises the same two flags as the early exit and hides the progress bar.
        ' A later call therefore stops at its first voucher unless reportAbort is cleared before
        ' it.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
