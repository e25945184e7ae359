' Builds a details-view ListView report of vouchers whose vchtype is 39 for a date range and
' series. It runs a count query for the number of vouchers, then a voucher query that joins active
' vouchers from tran2 with cancelled ones from tran1. For each active voucher it runs an item
' query and adds item rows, and it can also add serial, batch, parameter and MRP sub-rows from
' further per-item queries. Quantity and amount totals build up in the caller's Throw_Total_Footer
' array, indexed by list column. The ReportReload flag and the AppGlobals reportAbort flag link
' successive calls, so a refresh request stops the run that is in progress.
Imports System.Data.Odbc
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices.Marshal
Imports System.Math

Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, 3 is the master1 column used as the item name, 4 is "Y" for amounts, 5 to
    ''' 8 are "Y" for serial, batch, parameter and MRP details, 9 is "Y" to list cancelled vouchers,
    ''' and 10 is "N" to apply the tran1 v40/approvalstatus condition. Throw_Total_Footer must reach
    ''' index 6, because item rows add their quantity at index 5 and their amount at index 6. Its
    ''' entries are numeric strings, and this method only adds to them.
    ''' </summary>
    Public Sub loadJobWrkTranList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim myMasters As GALRAZO.MasterService = AppGlobals.MasterData
        Dim EmpReportCntrl As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim myMasterConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim myCompanyDetails As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim myCurrDBInfo As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Every date in the output is formatted by comparing AppGlobals.Comp_CompanyDateType with
        ' this constant. When they match, LocalDate is used. Otherwise the fixed dd-MM-yyyy
        ' pattern is used.
        Const LetCompFormat As String = CompanyDateTypeAD
        ' Counts the voucher rows processed so far, and the progress bar is computed from it.
        Dim entercnt As Long
        ' A call made while ReportReload is already True and RefreshReport is checked builds
        ' nothing. It raises both global flags, hides the progress bar and pumps messages. The
        ' voucher loop of a run in progress checks reportAbort at the top of each pass and leaves
        ' the loop when it sees the flag.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' CInt(-1) converted to String gives "-1", so the series IN list falls back to a single
        ' code of -1 when no tag group row is found. When tagging is enabled, the p1 text of the
        ' master1 row is pasted directly into "seriescode in (...)". That text must therefore
        ' already be a valid comma-separated list of codes.
        Dim strAllGroups As String = CInt(-1)
        If myCompanyDetails.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim tmprs As New ADODB.Recordset
            tmprs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Looks up a master1 row by mastertype 51 and the company's TagSeriesGroup code, and
            ' takes only its p1 column.
            Dim Qry As String = "select top 1 p1 from master1  where mastertype=" & 51 & " and code =" & myCompanyDetails.GeneralDetails.TagSeriesGroup & " "
            tmprs = EmpReportCntrl.RunSqlQueryReturn(Qry, 1)
            ' With no matching row, strAllGroups stays "-1".
            If tmprs.RecordCount > 0 Then
                strAllGroups = tmprs.Fields("p1").Value
            End If
        End If

        ' Setting ReportReload here makes the next call with RefreshReport checked take the abort
        ' path above, not start a second build.
        ReportReload = True
        LableHading.Text = "List of Job Work Transfer Vouchers"
        ' Items and columns are both rebuilt on every call, because the Amount column appears or
        ' disappears depending on filter 4.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Hide_Unwanted_List_Controls(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim mastpointer As Integer = 0
        Dim SrNo As Integer = 0
        ' The column order fixes the slot order of arrList. Slot 0 is the date, 1 the voucher
        ' number, 2 From (the gmc name), 3 To (the cmc name), 4 the item name or a detail text,
        ' and 5 the quantity. Slot 6 is the amount when filter 4 is "Y", and the narration follows
        ' in the next slot.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("From", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("To", 150, HorizontalAlignment.Left)

        If ReportFilters.Item(5) = "N" And ReportFilters.Item(6) = "N" And ReportFilters.Item(7) = "N" And ReportFilters.Item(8) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        ' With the Amount column present, Short Narration moves from column 6 to column 7. The
        ' slot arithmetic below keeps the same conditional layout.
        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)

        ' One buffer is reused for every row. A slot keeps its old value unless the current row
        ' writes it, so each kind of row first blanks the slots it shows. The ListViewItem
        ' constructor turns each array element into a subitem. Slots past the defined columns are
        ' therefore carried along but have no column to display in.
        Dim arrList(200) As String
        SetDefaultCompanyFont("JobWrkTranList", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        Dim RecordCntr As Long = 0

        ' SrNo_Entry is the number of vouchers in the report, and it is written into every item
        ' row's Tag. Each union arm groups by vchcode, and the outer count sums the rows of both
        ' arms. Example: 3 active vouchers with 4 lines each plus 1 cancelled voucher give 3 + 1 =
        ' 4 rows, so entryno is 4.
        Dim SrNo_Entry As Long = 0
        Dim mQry As String = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 39 & " "
        ' Filter 10 set to "N" keeps only vouchers whose tran1 row has v40 non-zero or
        ' approvalstatus 0.
        If ReportFilters.Item(10) = "N" Then
            mQry &= " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 39 & " )  "
        End If
        ' The series rule repeated in every query is as follows. For "--All Series--", an IN list
        ' from the tag group is used when tagging is enabled, and otherwise there is no series
        ' condition at all. Any other name is converted by MasterSeriesName2Code to one code for
        ' vchtype 39.
        If ReportFilters.Item(0) = "--All Series--" Then
            If myCompanyDetails.GeneralDetails.EnableTagSeriesGroup = True Then
                mQry &= " and seriescode in (" & strAllGroups & ") "
            End If
        Else
            mQry &= " and seriescode = " & myMasters.MasterSeriesName2Code(ReportFilters.Item(0), 39) & "  "
        End If

        ' DateToString output is pasted without quotes, and both bounds are inclusive. The same
        ' from/to pair is applied to every query in this method, including the detail lookups.
        mQry &= " and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " "
        mQry &= "  group by vchcode "

        mQry &= " union all "

        ' The second arm counts cancelled vouchers from tran1. Under filter 10 "N" it requires
        ' only v40 non-zero, without the approvalstatus alternative used for active vouchers.
        mQry &= " select vchcode from tran1 where vchtype=" & 39 & " and cancelled<>0"
        If ReportFilters.Item(10) = "N" Then
            mQry &= " and  v40 <>0 "
        End If
        If ReportFilters.Item(0) = "--All Series--" Then
            If myCompanyDetails.GeneralDetails.EnableTagSeriesGroup = True Then
                mQry &= " and seriescode in (" & strAllGroups & ") "
            End If
        Else
            mQry &= " and seriescode = " & myMasters.MasterSeriesName2Code(ReportFilters.Item(0), 39) & "  "
        End If

        mQry &= " and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " "
        ' The union is wrapped as derived table v, so that count(vchcode) covers both arms at
        ' once.
        mQry &= "  group by vchcode ) as v  "

        Dim mrs As New ADODB.Recordset
        mrs = EmpReportCntrl.RunSqlQueryReturn(mQry, 1)
        ' An aggregate count returns one row, so in practice this branch always sets SrNo_Entry,
        ' and the result can be 0.
        If mrs.RecordCount > 0 Then
            SrNo_Entry = mrs.Fields("entryno").Value
        End If

        ' One row per voucher. cmc is the mastercode2 of a line with srno below 1001, and gmc is
        ' the mastercode2 of a line with srno of 1001 or more. No series filter is applied to active
        ' vouchers here; the item query below applies it, so a voucher of another series yields no item rows.
        Dim Query As String = "select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno<1001) as cmc,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno>=1001) as gmc from tran2 where vchtype=" & 39 & ""
        ' Active vouchers get the same v40/approvalstatus restriction as in the count query. Their
        ' series is checked later by the item query.
        If ReportFilters.Item(10) = "N" Then
            Query &= " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 39 & " ) "
        End If
        ' Grouping by dated, vchcode, vchno and seriescode collapses the trantype 1 lines of a
        ' voucher into one row. Its cancel, cmc and gmc values come from the correlated
        ' subqueries.
        Query &= " and trantype=1 and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " group by dated,vchcode,vchno,seriescode "
        Query &= " union all "
        ' Cancelled vouchers return 0 for cmc and gmc, so the two arms of the union have matching
        ' columns. Those zeros are never used, because cancelled rows skip the item query.
        Query &= " select dated,vchcode,vchno,seriescode,cancelled as cancel,0 as cmc,0 as gmc from tran1 where vchtype=" & 39 & ""
        If ReportFilters.Item(10) = "N" Then
            Query &= " and (v40 <> 0 or approvalstatus=0) "
        End If
        If ReportFilters.Item(0) = "--All Series--" Then
            If myCompanyDetails.GeneralDetails.EnableTagSeriesGroup = True Then
                Query &= " and seriescode in (" & strAllGroups & ") "
            End If
        Else
            Query &= " and seriescode = " & myMasters.MasterSeriesName2Code(ReportFilters.Item(0), 39) & "  "
        End If
        ' cancelled<>0 limits this arm to cancelled vouchers, and the active branch below is taken
        ' only when cancel is 0.
        Query &= " and cancelled<>0 and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " group by dated,vchcode,vchno,seriescode,cancelled"
        Dim TrnRs As New ADODB.Recordset
        TrnRs = EmpReportCntrl.RunSqlQueryReturn(Query, 1)
        ' entercnt starts at 1, so the bar reads entercnt/RecordCount*100 before the increment.
        ' With 4 voucher rows the bar shows 25, 50, 75 and 100.
        entercnt = 1
        While Not TrnRs.EOF
            ' Returning here leaves the rows already added in place, skips the closing steps at
            ' the end and leaves the progress bar as it is.
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = entercnt / TrnRs.RecordCount * 100
            entercnt = entercnt + 1
            ' A cancel value of 0 means an active voucher with item rows. Any other value means a
            ' cancelled voucher, handled in the Else branch.
            If TrnRs.Fields("cancel").Value = 0 Then

                ' The item query returns one row per mastercode1 of this voucher. ReportFilters
                ' item 3 is used as a column name of master1 for itemName. gqty is the top v145
                ' value and gamt the sum of v151, both taken from lines of the same item and
                ' voucher whose mastercode2 equals the voucher's cmc.
                Dim TItemQuery As String = " select SeriesCode ,dated ,vchcode , vchno , mastercode1,"
                TItemQuery &= " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
                ' The voucher's gmc and cmc codes are pasted as literals, so GMC and CMC hold the
                ' master1 names for those codes.
                TItemQuery &= " (select name from master1 where code in (" & TrnRs.Fields("gmc").Value & ")) as GMC,(select name from master1 where code in (" & TrnRs.Fields("cmc").Value & ")) as CMC,"
                TItemQuery &= " (select Top 1 v145 from tran2 as t  where t.mastercode2=" & TrnRs.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and t.trantype=1 and t.vchtype=" & 39 & " "
                TItemQuery &= " and t.dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "   and t.dated <=  " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " ) as gqty, "
                TItemQuery &= " (select sum(v151) from tran2 as t  where t.mastercode2=" & TrnRs.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and t.trantype=1 and t.vchtype=" & 39 & " "
                TItemQuery &= " and t.dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "   and t.dated <=  " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " ) as gamt "
                TItemQuery &= " from tran2 "
                TItemQuery &= " where trantype=1  and vchcode = " & TrnRs.Fields("vchcode").Value & " and vchtype=" & 39 & ""
                If ReportFilters.Item(0) = "--All Series--" Then
                    If myCompanyDetails.GeneralDetails.EnableTagSeriesGroup = True Then
                        TItemQuery &= " and seriescode in (" & strAllGroups & ") "
                    End If
                Else
                    TItemQuery &= " and seriescode = " & myMasters.MasterSeriesName2Code(ReportFilters.Item(0), 39) & "  "
                End If

                TItemQuery &= " and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " "
                ' Rows are ordered by date, voucher number and vchcode. Since vchcode is fixed by
                ' the WHERE clause, this in effect lists one row per item of the voucher.
                TItemQuery &= "  group by vchcode ,SeriesCode ,dated ,vchcode , vchno,mastercode1 order by dated,vchno,vchcode "
                Dim TrnItemRS As New ADODB.Recordset
                TrnItemRS = EmpReportCntrl.RunSqlQueryReturn(TItemQuery, 1)
                Dim LastCode As String = ""
                ' LastVchCode is declared without an initializer, so in VB it keeps its value
                ' across passes of the enclosing loop. Only the comparison with the current
                ' vchcode matters.
                Dim LastVchCode As Double
                ' The header labels are filled again for every active voucher, with the same
                ' filter values each time.
                Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
                If AppGlobals.Comp_CompanyDateType = LetCompFormat Then
                    Lbl_Header5.Text = "From : " & LocalDate(ReportFilters(1)) & " To : " & LocalDate(ReportFilters(2))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
                End If
                While Not TrnItemRS.EOF
                    ' Slots 0 to 16 are blanked before each item row, so no text from a previous
                    ' row or sub-row leaks into it.
                    arrList(0) = ""
                    arrList(1) = ""
                    arrList(2) = ""
                    arrList(3) = ""
                    arrList(4) = ""
                    arrList(5) = ""
                    arrList(6) = ""
                    arrList(7) = ""
                    arrList(8) = ""
                    arrList(9) = ""
                    arrList(10) = ""
                    arrList(11) = ""
                    arrList(12) = ""
                    arrList(13) = ""
                    arrList(14) = ""
                    arrList(15) = ""
                    arrList(16) = ""
                    Dim ColCntr As Double = 0
                    ' Only a row whose vchcode differs from the previous row fills the date,
                    ' number, From, To, item, quantity and amount slots and adds to the totals.
                    ' Any further item row of the same voucher is added with the blanked slots.
                    ' SrNo counts vouchers, not items.
                    If LastVchCode <> TrnItemRS.Fields("vchcode").Value Then
                        SrNo += 1
                        If AppGlobals.Comp_CompanyDateType = LetCompFormat Then
                            arrList(0) = LocalDate(TrnItemRS.Fields("dated").Value)
                        Else
                            arrList(0) = Format(TrnItemRS.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        arrList(1) = Trim(TrnItemRS.Fields("vchno").Value)
                        ColCntr = 2
                        ' From shows the name looked up from gmc, and To shows the name looked up
                        ' from cmc.
                        arrList(ColCntr) = TrnItemRS.Fields("gmc").Value
                        ColCntr = ColCntr + 1
                        arrList(ColCntr) = TrnItemRS.Fields("cmc").Value
                        ColCntr = ColCntr + 1
                        arrList(ColCntr) = TrnItemRS.Fields("itemName").Value
                        ColCntr = ColCntr + 1
                        ' The quantity is shown and totalled as a magnitude. For example, a gqty
                        ' of -5 appears as 5 and adds 5 to Throw_Total_Footer(5). The display uses
                        ' InventorySettings.QtyDecimal places, while the running total is rounded
                        ' to 2 places.
                        If TrnItemRS.Fields("gqty").Value >= 0 Then
                            arrList(ColCntr) = LocalFormat(TrnItemRS.Fields("gqty").Value, InventorySettings.QtyDecimal)
                            ' A blank footer entry is set to 0 first, because CDbl on an empty
                            ' string raises an error rather than returning zero.
                            If VB.Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then
                                Throw_Total_Footer(ColCntr) = 0
                            End If
                            Throw_Total_Footer(ColCntr) = RoundCurr(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(TrnItemRS.Fields("gqty").Value), 2)
                            ColCntr = ColCntr + 1
                        Else
                            arrList(ColCntr) = LocalFormat(TrnItemRS.Fields("gqty").Value * -1, InventorySettings.QtyDecimal)
                            If VB.Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then
                                Throw_Total_Footer(ColCntr) = 0
                            End If
                            Throw_Total_Footer(ColCntr) = RoundCurr(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(TrnItemRS.Fields("gqty").Value * -1), 2)
                            ColCntr = ColCntr + 1
                        End If
                        ' The amount goes to slot 6 only when filter 4 is "Y". It is shown rounded
                        ' to CurrencyDecimalPlace, but it is accumulated at 2 places, the same as
                        ' the quantity.
                        If ReportFilters.Item(4) = "Y" Then
                            If TrnItemRS.Fields("gamt").Value >= 0 Then
                                arrList(ColCntr) = RoundCurr(TrnItemRS.Fields("gamt").Value, myCurrDBInfo.CurrencyDecimalPlace)
                                If VB.Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then
                                    Throw_Total_Footer(ColCntr) = 0
                                End If
                                Throw_Total_Footer(ColCntr) = RoundCurr(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(TrnItemRS.Fields("gamt").Value), 2)
                                ColCntr = ColCntr + 1
                            Else
                                arrList(ColCntr) = RoundCurr(TrnItemRS.Fields("gamt").Value * -1, myCurrDBInfo.CurrencyDecimalPlace)
                                If VB.Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then
                                    Throw_Total_Footer(ColCntr) = 0
                                End If
                                Throw_Total_Footer(ColCntr) = RoundCurr(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(TrnItemRS.Fields("gamt").Value * -1), 2)
                                ColCntr = ColCntr + 1
                            End If
                        End If
                        ' The narration slot is left blank, and ColCntr then points past the last
                        ' column.
                        arrList(ColCntr) = ""
                        ColCntr = ColCntr + 1
                    End If
                    LastVchCode = TrnItemRS.Fields("vchcode").Value
                    Dim lvtran As New ListViewItem(arrList)
                    ' The Tag has the form "vchcode;seriescode;39;SrNo;SrNo_Entry;" with a
                    ' trailing semicolon. For example, vchcode 120 in series 3, as the 2nd of 10
                    ' vouchers, gives "120;3;39;2;10;". Sub-rows and cancelled rows get no Tag.
                    lvtran.Tag = TrnItemRS.Fields("vchcode").Value & ";" & TrnItemRS.Fields("seriescode").Value & ";" & 39 & ";" & SrNo & ";" & SrNo_Entry & ";"
                    MastList.Items.Add(lvtran)
                    ' Filter 5 adds serial sub-rows under the item. If any record matches, a green
                    ' banner row comes first, followed by one chocolate row for each record whose
                    ' vchtype is not 0. The banner appears even when every record fails that
                    ' vchtype test.
                    If ReportFilters.Item(5) = "Y" Then
                        ' Serial records are matched on the item code, vchtype 39, this vchcode
                        ' and the same date range.
                        Dim SerialQry As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & TrnItemRS.Fields("mastercode1").Value & " and vchtype=" & 39 & " and vchcode=" & TrnItemRS.Fields("vchcode").Value & " "
                        SerialQry &= " and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " "
                        Dim TrnSerillRs As New ADODB.Recordset
                        TrnSerillRs = EmpReportCntrl.RunSqlQueryReturn(SerialQry, 1)
                        If TrnSerillRs.RecordCount > 0 Then
                            arrList(0) = ""
                            arrList(1) = ""
                            ColCntr = 2
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            ' The banner and detail texts go in slot 4 so that they line up under
                            ' the Item Name column.
                            arrList(ColCntr) = "***** serial no. wise details *****"
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            Dim lvamount As New ListViewItem(arrList)
                            lvamount.ForeColor = Color.Green
                            MastList.Items.Add(lvamount)
                        End If
                        While Not TrnSerillRs.EOF
                            If TrnSerillRs.Fields("vchtype").Value <> 0 Then
                                arrList(0) = ""
                                arrList(1) = ""
                                ColCntr = 2
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                ' The serial number, the quantity and, when amounts are on, v3 are
                                ' packed into one string separated by runs of spaces. Negative
                                ' quantities and v3 values are negated, so both are shown as
                                ' magnitudes rounded to 2 places.
                                If TrnSerillRs.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters.Item(4) = "Y" Then
                                        arrList(ColCntr) = TrnSerillRs.Fields("serialno").Value & " " & Space(5) & " " & RoundCurr(TrnSerillRs.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundCurr(TrnSerillRs.Fields("v3").Value, 2)
                                        ColCntr = ColCntr + 1
                                    Else
                                        arrList(ColCntr) = TrnSerillRs.Fields("serialno").Value & " " & Space(5) & " " & RoundCurr(TrnSerillRs.Fields("mainqty").Value, 2)
                                        ColCntr = ColCntr + 1
                                    End If
                                Else
                                    If ReportFilters.Item(4) = "Y" Then
                                        arrList(ColCntr) = TrnSerillRs.Fields("serialno").Value & " " & Space(5) & " " & RoundCurr(TrnSerillRs.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundCurr(TrnSerillRs.Fields("v3").Value * -1, 2)
                                        ColCntr = ColCntr + 1
                                    Else
                                        arrList(ColCntr) = TrnSerillRs.Fields("serialno").Value & " " & Space(5) & " " & RoundCurr(TrnSerillRs.Fields("mainqty").Value * -1, 2)
                                        ColCntr = ColCntr + 1
                                    End If
                                End If
                                ' The three slots after the detail text are blanked so that
                                ' nothing from the item row shows beside the sub-row. They cover
                                ' quantity, amount or narration, and narration in turn.
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                Dim lvamount As New ListViewItem(arrList)
                                lvamount.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvamount)
                            End If
                            TrnSerillRs.MoveNext()
                        End While
                    End If

                    ' Filter 6 adds batch sub-rows with the same banner, vchtype test and sign
                    ' handling as serial rows. Here the item code is matched against
                    ' batchdetails.mastercode2.
                    If ReportFilters.Item(6) = "Y" Then

                        Dim BatchQry As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & TrnItemRS.Fields("mastercode1").Value & " and vchtype=" & 39 & " and vchcode=" & TrnItemRS.Fields("vchcode").Value & ""
                        BatchQry &= " and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " "
                        Dim TrnBatchRs As New ADODB.Recordset
                        TrnBatchRs = EmpReportCntrl.RunSqlQueryReturn(BatchQry, 1)
                        If TrnBatchRs.RecordCount > 0 Then
                            arrList(0) = ""
                            arrList(1) = ""
                            ColCntr = 2
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = "***** Batch wise details *****"
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            Dim lvamount As New ListViewItem(arrList)
                            lvamount.ForeColor = Color.Green
                            MastList.Items.Add(lvamount)
                        End If


                        While Not TrnBatchRs.EOF
                            If TrnBatchRs.Fields("vchtype").Value <> 0 Then
                                arrList(0) = ""
                                arrList(1) = ""
                                ColCntr = 2
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                If TrnBatchRs.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters.Item(4) = "Y" Then
                                        arrList(ColCntr) = TrnBatchRs.Fields("batchno").Value & " " & Space(5) & " " & RoundCurr(TrnBatchRs.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundCurr(TrnBatchRs.Fields("v3").Value, 2)
                                        ColCntr = ColCntr + 1
                                    Else
                                        arrList(ColCntr) = TrnBatchRs.Fields("batchno").Value & " " & Space(5) & " " & RoundCurr(TrnBatchRs.Fields("mainqty").Value, 2)
                                        ColCntr = ColCntr + 1
                                    End If
                                Else
                                    If ReportFilters.Item(4) = "Y" Then
                                        arrList(ColCntr) = TrnBatchRs.Fields("batchno").Value & " " & Space(5) & " " & RoundCurr(TrnBatchRs.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundCurr(TrnBatchRs.Fields("v3").Value * -1, 2)
                                        ColCntr = ColCntr + 1
                                    Else
                                        arrList(ColCntr) = TrnBatchRs.Fields("batchno").Value & " " & Space(5) & " " & RoundCurr(TrnBatchRs.Fields("mainqty").Value * -1, 2)
                                        ColCntr = ColCntr + 1
                                    End If
                                End If
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                Dim lvamount As New ListViewItem(arrList)
                                lvamount.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvamount)
                            End If
                            TrnBatchRs.MoveNext()
                        End While
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        ' The item's parent group code feeds LoadItemGrpMaster. A
                        ' ParameterConfigType of 0 reads the parameterconfig row stored under item
                        ' group -1, and any other value reads the row of the item's own parent
                        ' group.
                        Dim isparavalue As MasterConfig.udtMasterItemGrp = myMasterConfig.LoadItemGrpMaster(myMasters.MasterCode2ParGrpCode(TrnItemRS.Fields("mastercode1").Value))
                        Dim PQRY As String
                        Dim Valpoint As Object
                        If isparavalue.ParameterConfigType = 0 Then
                            PQRY = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            PQRY = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & TrnItemRS.Fields("mastercode1").Value & ")"
                        End If

                        Dim TrnParameterRs As New ADODB.Recordset
                        TrnParameterRs = EmpReportCntrl.RunSqlQueryReturn(PQRY, 1)
                        ' Each parameterconfig row repeats the detail query and, when there are
                        ' results, its own banner. Several config rows for one group therefore
                        ' list the same details several times.
                        While Not TrnParameterRs.EOF
                            ' Slots 0 to 8 are blanked for parameter rows. Slot 5 keeps this empty
                            ' value, because the slot counter steps past it below.
                            arrList(0) = ""
                            arrList(1) = ""
                            arrList(2) = ""
                            arrList(3) = ""
                            arrList(4) = ""
                            arrList(5) = ""
                            arrList(6) = ""
                            arrList(7) = ""
                            arrList(8) = ""
                            ' numberofparameter decides how many of p1 to p5 and para1 to para5
                            ' are printed. A value outside 1 to 5 leaves slot 4 empty on the
                            ' detail row.
                            Valpoint = TrnParameterRs.Fields("numberofparameter").Value
                            ' munit is the master1 name of the code stored in the item's own v1
                            ' field. It is printed in brackets after the quantity.
                            Dim ParaQuery As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & TrnItemRS.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & TrnItemRS.Fields("mastercode1").Value & ""
                            ParaQuery &= " and vchcode=" & TrnItemRS.Fields("Vchcode").Value & " and vchtype=" & 39 & ""
                            ParaQuery &= " and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " "
                            Dim trnparaRs As New ADODB.Recordset
                            trnparaRs = EmpReportCntrl.RunSqlQueryReturn(ParaQuery, 1)
                            ' Unlike serial, batch and MRP, parameter detail rows are not filtered
                            ' on vchtype, and the banner is added only inside this check.
                            If trnparaRs.RecordCount > 0 Then
                                arrList(0) = ""
                                arrList(1) = ""
                                ColCntr = 2
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = "***** Parameters wise details *****"
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                Dim lvamount As New ListViewItem(arrList)
                                lvamount.ForeColor = Color.Green
                                MastList.Items.Add(lvamount)
                                While Not trnparaRs.EOF
                                    arrList(0) = ""
                                    arrList(1) = ""
                                    ColCntr = 2
                                    arrList(ColCntr) = ""
                                    ColCntr = ColCntr + 1
                                    arrList(ColCntr) = ""
                                    ColCntr = ColCntr + 1
                                    If trnparaRs.Fields("mainqty").Value >= 0 Then
                                        If Valpoint = 1 Then
                                            ' With two parameters labelled Size and Colour, for
                                            ' example, the text reads "P1(Size) : <para1 name> ,
                                            ' P2(Colour) : <para2 name> , Qty : 3(<unit>)". Each
                                            ' para code is turned into a name by
                                            ' MasterParameterCode2Name.
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        ElseIf Valpoint = 2 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , P2(" & TrnParameterRs.Fields("p2").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para2").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        ElseIf Valpoint = 3 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , P2(" & TrnParameterRs.Fields("p2").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para2").Value) & " , P3(" & TrnParameterRs.Fields("p3").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para3").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        ElseIf Valpoint = 4 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , P2(" & TrnParameterRs.Fields("p2").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para2").Value) & " , P3(" & TrnParameterRs.Fields("p3").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para3").Value) & " , P4(" & TrnParameterRs.Fields("p4").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para4").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        ElseIf Valpoint = 5 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , P2(" & TrnParameterRs.Fields("p2").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para2").Value) & " , P3(" & TrnParameterRs.Fields("p3").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para3").Value) & " , P4(" & TrnParameterRs.Fields("p4").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para4").Value) & " , P5(" & TrnParameterRs.Fields("p5").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para5").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        End If
                                    Else
                                        ' A negative mainqty is negated, so the quantity shows as
                                        ' a magnitude. The parameter names are formatted the same
                                        ' way as above.
                                        If Valpoint = 1 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value * -1, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        ElseIf Valpoint = 2 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , P2(" & TrnParameterRs.Fields("p2").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para2").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value * -1, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        ElseIf Valpoint = 3 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , P2(" & TrnParameterRs.Fields("p2").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para2").Value) & " , P3(" & TrnParameterRs.Fields("p3").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para3").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value * -1, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        ElseIf Valpoint = 4 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , P2(" & TrnParameterRs.Fields("p2").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para2").Value) & " , P3(" & TrnParameterRs.Fields("p3").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para3").Value) & " , P4(" & TrnParameterRs.Fields("p4").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para4").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value * -1, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        ElseIf Valpoint = 5 Then
                                            arrList(ColCntr) = "P1(" & TrnParameterRs.Fields("p1").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para1").Value) & " , P2(" & TrnParameterRs.Fields("p2").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para2").Value) & " , P3(" & TrnParameterRs.Fields("p3").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para3").Value) & " , P4(" & TrnParameterRs.Fields("p4").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para4").Value) & " , P5(" & TrnParameterRs.Fields("p5").Value & ")" & " : " & myMasters.MasterParameterCode2Name(trnparaRs.Fields("para5").Value) & " , Qty : " & RoundCurr(trnparaRs.Fields("mainqty").Value * -1, 2) & "(" & trnparaRs.Fields("munit").Value & ")"
                                            ColCntr = ColCntr + 1
                                        End If
                                    End If
                                    ColCntr = ColCntr + 1
                                    arrList(ColCntr) = ""
                                    ColCntr = ColCntr + 1
                                    arrList(ColCntr) = ""
                                    ColCntr = ColCntr + 1
                                    arrList(ColCntr) = ""
                                    ColCntr = ColCntr + 1
                                    Dim lvamount2 As New ListViewItem(arrList)
                                    lvamount2.ForeColor = Color.Chocolate
                                    MastList.Items.Add(lvamount2)
                                    trnparaRs.MoveNext()
                                End While
                            End If
                            TrnParameterRs.MoveNext()
                        End While
                    End If
                    ' Filter 8 adds MRP sub-rows with the same banner, vchtype test and sign
                    ' handling as serial rows. The text is prefixed with "MRP:" and the item code
                    ' is matched in itemmrpwisedetails.
                    If ReportFilters.Item(8) = "Y" Then
                        Dim MrpQry As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & TrnItemRS.Fields("mastercode1").Value & " and vchtype=" & 39 & " and vchcode=" & TrnItemRS.Fields("vchcode").Value & ""
                        MrpQry &= " and dated >= " & (DateToString(CDate(ReportFilters.Item(1)), 0, False)) & "  and dated <= " & (DateToString(CDate(ReportFilters.Item(2)), 0, False)) & " "
                        Dim TrnMrpRs As New ADODB.Recordset
                        TrnMrpRs = EmpReportCntrl.RunSqlQueryReturn(MrpQry, 1)
                        If TrnMrpRs.RecordCount > 0 Then
                            arrList(0) = ""
                            arrList(1) = ""
                            ColCntr = 2
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = "***** MRP wise details *****"
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            arrList(ColCntr) = ""
                            ColCntr = ColCntr + 1
                            Dim lvamount As New ListViewItem(arrList)
                            lvamount.ForeColor = Color.Green
                            MastList.Items.Add(lvamount)
                        End If
                        While Not TrnMrpRs.EOF
                            If TrnMrpRs.Fields("vchtype").Value <> 0 Then
                                arrList(0) = ""
                                arrList(1) = ""
                                ColCntr = 2
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                If TrnMrpRs.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters.Item(4) = "Y" Then
                                        ' When amounts are on, v3 is appended after the quantity.
                                        ' Both are rounded to 2 places.
                                        arrList(ColCntr) = "MRP:" & TrnMrpRs.Fields("mrp").Value & " " & Space(5) & " " & RoundCurr(TrnMrpRs.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundCurr(TrnMrpRs.Fields("v3").Value, 2)
                                        ColCntr = ColCntr + 1
                                    Else
                                        arrList(ColCntr) = "MRP:" & TrnMrpRs.Fields("mrp").Value & " " & Space(5) & " " & RoundCurr(TrnMrpRs.Fields("mainqty").Value, 2)
                                        ColCntr = ColCntr + 1
                                    End If
                                Else
                                    If ReportFilters.Item(4) = "Y" Then
                                        arrList(ColCntr) = "MRP:" & TrnMrpRs.Fields("mrp").Value & " " & Space(5) & " " & RoundCurr(TrnMrpRs.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundCurr(TrnMrpRs.Fields("v3").Value * -1, 2)
                                        ColCntr = ColCntr + 1
                                    Else
                                        arrList(ColCntr) = "MRP:" & TrnMrpRs.Fields("mrp").Value & " " & Space(5) & " " & RoundCurr(TrnMrpRs.Fields("mainqty").Value * -1, 2)
                                        ColCntr = ColCntr + 1
                                    End If
                                End If
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                arrList(ColCntr) = ""
                                ColCntr = ColCntr + 1
                                Dim lvamount As New ListViewItem(arrList)
                                lvamount.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvamount)
                            End If
                            TrnMrpRs.MoveNext()
                        End While
                    End If

                    ' After the item row and all of its enabled sub-rows are added, the next item
                    ' of the voucher follows. Each item's detail sections therefore sit directly
                    ' beneath it.
                    TrnItemRS.MoveNext()
                End While
            Else
                ' Cancelled vouchers appear only when filter 9 is "Y". The row shows the date, the
                ' voucher number and "Cancelled" in the From column, and it adds nothing to SrNo
                ' or to the footer totals.
                If ReportFilters.Item(9) = "Y" Then
                    If AppGlobals.Comp_CompanyDateType = LetCompFormat Then
                        arrList(0) = LocalDate(TrnRs.Fields("dated").Value)
                    Else
                        arrList(0) = Format(TrnRs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    arrList(1) = Trim(TrnRs.Fields("vchno").Value)
                    ' Slots 2 to 7 are written here, and any slot beyond them keeps whatever the
                    ' previous row left in the shared buffer.
                    Dim ColCntr As Double = 2
                    arrList(ColCntr) = "Cancelled"
                    ColCntr = ColCntr + 1
                    arrList(ColCntr) = ""
                    ColCntr = ColCntr + 1
                    arrList(ColCntr) = ""
                    ColCntr = ColCntr + 1
                    arrList(ColCntr) = ""
                    ColCntr = ColCntr + 1
                    arrList(ColCntr) = ""
                    ColCntr = ColCntr + 1
                    arrList(ColCntr) = ""
                    ColCntr = ColCntr + 1
                    Dim lvtran As New ListViewItem(arrList)
                    MastList.Items.Add(lvtran)
                End If
            End If
            ' The row is advanced for both active and cancelled vouchers. A voucher with no item
            ' rows still moves the progress bar.
            TrnRs.MoveNext()
        End While
        ' The run ends with reportAbort left True, and nothing in this method sets it back to
        ' False. The caller must clear it before the next build, or the voucher loop will exit on
        ' its first pass.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
