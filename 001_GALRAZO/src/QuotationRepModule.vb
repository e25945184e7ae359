' Builds a purchase quotation statement in a ListView from a positional ReportFilters list. The
' method either hands the job to loadPurchaseQuotationpara, or adds columns chosen by the filters,
' runs one grouped query over VchItemRef and writes one row per quoted item with its quantity,
' cleared and pending figures, optionally followed by one row per clearing entry. Cells are
' written by position in PrnLine, so write order must mirror column order, and Throw_Total_Footer
' keeps a running total per cell index for the caller. AppGlobals.reportAbort is the stop flag
' that every row loop polls. The final region maps many helper and setting names onto AppGlobals
' instances and a few helpers.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Public Class QuotationRepModule

    ''' <summary>
    ''' Reads ReportFilters by index: 0 to 2 select accounts (mode, group name, account or category
    ''' name), 3 to 5 items, 6 to 8 MCs, 9 to 11 bins, 12 the series, 13 and 14 the date range, 16
    ''' the unit mode, 17 price and amount columns, 18 adjustment detail rows, 19 pending-only rows,
    ''' 20 the parameter-wise variant, 22 salesman columns and 23 marking of unapproved vouchers.
    ''' Filter 15 is only copied into row tags. Throw_Total_Footer must be long enough for the
    ''' highest cell index written.
    ''' </summary>
    Public Sub loadPurchaseQuotation(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType wherever a date is printed: on a match the
        ' date goes through ConvertDate, otherwise it is formatted as dd-MM-yyyy.
        Const conFinYearRev As String = CompanyDateTypeAD
        Dim cnt As Long
        Dim gCnfigParam As ConfigurationInfo.udtInvParameterSetting
        ' With the refresh box checked, a call made while ReportReload is already True is taken as
        ' a request to stop. It raises reportAbort, which every row loop polls, hides the progress
        ' bar and returns without touching the list, and DoEvents lets the hidden bar repaint at
        ' once. Otherwise ReportReload is set, so the next such call stops the load.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        ' The list loses all its rows and columns before either branch builds it, so nothing from
        ' an earlier report survives into this one.
        LableHading.Text = "Purchase Quotation Statements"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ResetLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ResetLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Filter 20 of Y hands the whole build to loadPurchaseQuotationpara with the same
        ' arguments. The finishing steps after the outer End If still run for that branch.
        If ReportFilters(20) = "Y" Then
            Call loadPurchaseQuotationpara(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        Else
            Dim pcg As Double = -1
            Dim AccPCG As Double = -1
            Dim tmpMatserItemGrp As MasterConfig.udtMasterItemGrp
            Dim tmpparcode As Long = -1
            ' tmpparcode starts at -1 and is narrowed by the account mode: for ONE it becomes the
            ' parent group of the master named in filter 2, and for GROUP it becomes the code of
            ' the group named in filter 1.
            If ReportFilters(0) = "ONE" Then tmpparcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6))
            If ReportFilters(0) = "GROUP" Then tmpparcode = MasterData.MasterName2Code(ReportFilters(1), 5)
            ' The item group master read for that code decides whether the group's own parameter
            ' setting is used. A ParameterConfigType of 0, or an account mode of ALL, SELECTED or
            ' CATEGORY, falls back to -1 before LoadConfigParameter is called.
            tmpMatserItemGrp = gItemGrpService.LoadItemGrpMaster(tmpparcode)
            If tmpMatserItemGrp.ParameterConfigType = 0 Then tmpparcode = -1
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then tmpparcode = -1
            gCnfigParam = gConfigService.LoadConfigParameter(tmpparcode)
            ' Columns are added in display order, and each row later writes its cells in that same
            ' order. Any column added or moved here therefore needs the matching PrnLine step in
            ' the main row loop and the matching padding in the detail loop. Filter 23 of Y puts a
            ' narrow marker column first, which shifts every other column right by one.
            If ReportFilters(23) = "Y" Then MastList.Columns.Add("", 15, HorizontalAlignment.Center)
            MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)

            ' Salesman columns follow NumberOfSaleman: a count of 1, 2 or 3 adds that many columns
            ' and any other count adds none. The row code checks the same counts, so cells stay
            ' aligned with the headers.
            If ReportFilters(22) = "Y" Then
                If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                    MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                End If

                If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                    MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
                End If
                If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                    MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Saleman 3", 100, HorizontalAlignment.Left)
                End If
            End If
            ' Unit mode All shows a quantity block for the main unit, plus blocks for the
            ' alternate and sub units when those are enabled, with one Amount column after them.
            ' Any other mode shows a single block headed Unit, still filled from the main-unit
            ' fields, with Price and Amount only when filter 17 is Y.
            If ReportFilters(16) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(17) = "Y" Then MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                If gItemConfig.AltUnit Then
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(17) = "Y" Then MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                End If
                If gItemConfig.SubUnit Then
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(17) = "Y" Then MastList.Columns.Add("Sub. Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add(" Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(17) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ReportFilters(17) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' The adjustment columns come last and stay blank on quoted-item rows. Only the detail
            ' rows added under filter 18 fill them, after stepping over every column before them.
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                If ReportFilters(16) = "All" Then
                    MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                    If gItemConfig.AltUnit Then MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                    If gItemConfig.SubUnit Then MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                Else

                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(17) = "Y" Then MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
            End If
            ' SetListView forwards to ApplyListViewStyle, so the list style is applied once all
            ' columns exist.
            SetListView(MastList)
            Lbl_Header2.Text = "Unit : " & ReportFilters(16) & ""

            ' An account mode of SELECTED matches none of these branches and leaves header 4 as it
            ' was. The MC and bin lines below show the single name from filter 8 or 11 for every
            ' mode other than ALL and GROUP or Under MC.
            If ReportFilters(0) = "ALL" Then Lbl_Header4.Text = "All Accounts" Else If ReportFilters(0) = "GROUP" Then Lbl_Header4.Text = "Group Name : " & ReportFilters(1) Else If ReportFilters(0) = "ONE" Then Lbl_Header4.Text = "Account Name : " & ReportFilters(2) Else If ReportFilters(0) = "CATEGORY" Then Lbl_Header4.Text = "Category Name : " & ReportFilters(2)

            If ReportFilters(6) = "ALL" Then Lbl_Header5.Text = "All MCs" Else If ReportFilters(6) = "GROUP" Then Lbl_Header5.Text = "MC Group Name : " & ReportFilters(7) Else : Lbl_Header5.Text = "MC Name : " & ReportFilters(8)
            If ReportFilters(9) = "ALL" Then Lbl_Header3.Text = "All Bin" Else If ReportFilters(9) = "Under MC" Then Lbl_Header3.Text = "Under MC Name : " & ReportFilters(10) Else : Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            ' Footer 3 explains the asterisk written into the marker column for vouchers whose
            ' PostApprovalStatus is 0.
            If ReportFilters(23) = "Y" Then Lbl_Footer3.Text = " * Unapproved Vouchers " : Lbl_Footer3.ForeColor = Color.Maroon

            ' PrnLine holds one row's cells by column index and is reused for every row, so it is
            ' cleared slot by slot before each row. PLine is the index of the next cell to write.
            Dim PrnLine(50) As String
            MastList.BeginUpdate()
            Dim PLine As Integer
            ' tmpvchno remembers the voucher number of the last row written, so that later lines
            ' of the same voucher can leave date, number and party blank.
            Dim tmpvchno As String = ""
            Dim tmpRefvchcode As String = ""
            Dim tmpRefno As String = ""
            Dim PendMainQty As Double = 0
            Dim mainAdjqty As Double = 0
            Dim tmpBreak As Boolean = False
            Dim RsReport As ADODB.Recordset
            Dim SqlStr As String

            ' The inner query takes each VchItemRef line, with names looked up by correlated
            ' subqueries. These give the party and item, the three salesman names from tran2
            ' columns v84 to v86 matched on serial number, item and voucher, the series from
            ' tran1, and unit names from the item's v1, v4 and v8 fields. For each of the main,
            ' alternate and sub quantities it adds two sums over rows sharing the line's RefCode
            ' inside the report dates. The Adj sum counts only method=2 rows; the Pend sum counts
            ' rows of every method.
            SqlStr = "   Select  dated,duedate,vchno,partyName,itemName,itemcode,saleman1, saleman2, saleman3,sum(mainqty) as mainqty1,sum(mainAdj) as mainAdj1,sum(mainPend) as mainPend1,mUnit ,partycode,PostApprovalStatus,"
            SqlStr = SqlStr & " sum(altqty) as altqty1,sum(altAdj) as altAdj1,sum(altPend) as altPend1,aUnit,sum(subqty) as subqty1,sum(subAdj) as subAdj1,sum(subPend) as subPend1,sUnit,sum(amount) as amount1,vchcode,vchtype,series,bincode,mccode,rectype   from ("
            SqlStr = SqlStr & " select dated,duedate,vchcode,vchtype,vchno,refcode,refno,amount,rectype,bincode,mccode,itemsrno, itemcode,method,partycode,PostApprovalStatus,"
            SqlStr = SqlStr & " (select  Name  from master1 as m where m.code=VchItemRef.partycode) as partyName,"
            SqlStr = SqlStr & " (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,  "
            SqlStr = SqlStr & " (select name from master1 as m where m.code=VchItemRef.itemcode) as itemName,"
            SqlStr = SqlStr & "  (select name from master1 where code in  (select v84 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman1,"
            SqlStr = SqlStr & " (select name from master1 where code in  (select v85 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman2,"
            SqlStr = SqlStr & " (select name from master1 where code in  (select v86 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman3,"
            ' Worked case: a quoted line of 10 shares its RefCode with one method=2 row of -4 in
            ' the date range. Then mainAdj is -4, shown later as 4 in Cleared Qty, and mainPend is
            ' 10 + (-4) = 6. Clearing rows dated outside filters 13 and 14 count in neither sum.
            SqlStr = SqlStr & " mainqty,(select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & cDateQ(ReportFilters(13)) & "  and dated<=" & cDateQ(ReportFilters(14)) & ") as mainAdj, "
            SqlStr = SqlStr & " (select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & cDateQ(ReportFilters(13)) & "  and dated<=" & cDateQ(ReportFilters(14)) & ") as mainPend,  "
            SqlStr = SqlStr & " (select name from master1 where code in(select v1 from master1 as m where m.Code=vchitemref.itemcode)) as mUnit,  "
            SqlStr = SqlStr & " altqty,(select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & cDateQ(ReportFilters(13)) & "  and dated<=" & cDateQ(ReportFilters(14)) & " ) as altAdj,   "
            SqlStr = SqlStr & " (select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode  and dated>=" & cDateQ(ReportFilters(13)) & "  and dated<=" & cDateQ(ReportFilters(14)) & " ) as altPend,  "
            SqlStr = SqlStr & " (select name from master1 where code in(select v4 from master1 as m where m.Code=vchitemref.itemcode)) as aUnit,  "
            SqlStr = SqlStr & " subqty,(select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2  and dated>=" & cDateQ(ReportFilters(13)) & "  and dated<=" & cDateQ(ReportFilters(14)) & " ) as subAdj,  "
            SqlStr = SqlStr & " (select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode  and dated>=" & cDateQ(ReportFilters(13)) & "  and dated<=" & cDateQ(ReportFilters(14)) & " ) as subPend, "
            SqlStr = SqlStr & " (select name from master1 where code in(select v8 from master1 as m where m.Code=vchitemref.itemcode)) as sUnit  "
            ' The WHERE keyword is written here with nothing after it yet. Every optional filter
            ' fragment below ends in and, and the vchtype and method condition always closes the
            ' clause, so the SQL stays valid whichever filters are set.
            SqlStr = SqlStr & "  from VchItemRef) as v where"

            ' A named series restricts vouchers to tran1 rows carrying that series code. --All
            ' Series-- adds no condition.
            If ReportFilters(12) = "--All Series--" Then SqlStr = SqlStr & "" Else SqlStr = SqlStr & " vchcode in (select vchcode from tran1 where seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(12), 26) & ") and "
            ' The group code lists are placed directly before -1 inside IN (...). The text
            ' returned by GetAccPcgString, GetLPGString and getMCString must therefore be empty or
            ' end in a separator, and -1 then closes the list. SELECTED modes insert
            ' AppGlobals.TempSelectedItem, TempSelectedAccount or TempSelectedMC as it stands.
            If ReportFilters(3) = "ALL" Then SqlStr = SqlStr & "" Else If ReportFilters(3) = "GROUP" Then SqlStr = SqlStr & " itemcode in (select code from master1 where parentgrp in (" & GetAccPcgString(ReportFilters(4)) & "-1)) and  " Else If ReportFilters(3) = "ONE" Then SqlStr = SqlStr & " itemcode = " & MasterData.MasterName2Code(ReportFilters(5), 6) & " and "
            If ReportFilters(3) = "SELECTED" Then SqlStr = SqlStr & " itemcode in ( " & AppGlobals.TempSelectedItem & ") and  "
            If ReportFilters(3) = "CATEGORY" Then SqlStr = SqlStr & " itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 121) & ")) and "
            ' A single account is matched by name or by alias among masters of type 2. Single
            ' quotes are doubled, so a name containing an apostrophe stays inside the SQL string
            ' literal.
            If ReportFilters(0) = "ALL" Then SqlStr = SqlStr & "" Else If ReportFilters(0) = "GROUP" Then SqlStr = SqlStr & " partycode in (select code from master1 where mastertype=2 and parentgrp in (" & GetLPGString(ReportFilters(1), False) & "-1)) and " Else If ReportFilters(0) = "ONE" Then SqlStr = SqlStr & " partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) and "
            If ReportFilters(0) = "SELECTED" Then SqlStr = SqlStr & " partycode in (" & AppGlobals.TempSelectedAccount & ") and "
            If ReportFilters(0) = "CATEGORY" Then SqlStr = SqlStr & " partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 101) & ")) and "
            ' The bin condition is added only when bins are enabled in the inventory settings.
            ' Under MC filters on the MC named in filter 10, and ONE filters on the bin named in
            ' filter 11.
            If gItemConfig.EnableBin Then If ReportFilters(9) = "ALL" Then SqlStr = SqlStr & "" Else If ReportFilters(9) = "Under MC" Then SqlStr = SqlStr & " mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11) & " and  " Else If ReportFilters(9) = "ONE" Then SqlStr = SqlStr & " Bincode = " & MasterData.MasterName2Code(ReportFilters(11), 130) & " and  "
            If ReportFilters(6) = "ALL" Then SqlStr = SqlStr & "" Else If ReportFilters(6) = "GROUP" Then SqlStr = SqlStr & " mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getMCString(ReportFilters(7)) & "-1)) and " Else If ReportFilters(6) = "ONE" Then SqlStr = SqlStr & " mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias= '" & Replace(ReportFilters(8), "'", "''") & "') ) and " Else If ReportFilters(6) = "SELECTED" Then SqlStr = SqlStr & " mccode in (" & AppGlobals.TempSelectedMC & ") and "
            ' Only method=1 lines of vouchers of type 27 become report rows. The method=2 rows
            ' reach the report only through the Adj and Pend sums and through the detail rows.
            SqlStr = SqlStr & " vchtype=27 and method =1"
            ' Filter 23 of N drops lines whose PostApprovalStatus is 0. With Y they are kept and
            ' marked in the row loop.
            If ReportFilters(23) = "N" Then SqlStr = SqlStr & " and PostApprovalStatus <> 0 "

            SqlStr = SqlStr & " and dated>=" & cDateQ(ReportFilters(13)) & "  and dated<=" & cDateQ(ReportFilters(14)) & "   "
            ' The grouping folds the inner rows that share one voucher, item and set of names into
            ' a single row with summed quantities and amount. Ordering by vchno and then itemcode
            ' keeps the lines of one voucher together, which the blanking of repeated voucher
            ' details relies on.
            SqlStr = SqlStr & "  group by dated,duedate,vchno,partyName,partycode,itemName,itemcode,saleman1, saleman2, saleman3,mUnit,aUnit,sUnit,vchcode,vchtype,series,bincode,mccode,rectype,PostApprovalStatus  order by vchno,itemcode"
            RsReport = New ADODB.Recordset
            RsReport = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            ' cnt counts the rows read, for the progress bar.
            cnt = 1
            While RsReport.EOF = False
                ' reportAbort is polled before each row, and EndUpdate runs before leaving so the
                ' list repaints with the rows added so far. For any row to appear, the flag must
                ' be False when the loop starts.
                If AppGlobals.reportAbort = True Then MastList.EndUpdate() : Exit Sub
                ' Progress is the share of rows read so far. With 8 rows, the first sets 1 / 8 *
                ' 100 = 12.5, stored in the Integer Value as 12, and the last sets 100.
                PrgressBar.Value = (cnt / RsReport.RecordCount) * 100
                cnt = cnt + 1
                PrnLine(0) = ""
                PrnLine(1) = ""
                PrnLine(2) = ""
                PrnLine(3) = ""
                PrnLine(4) = ""
                PrnLine(5) = ""
                PrnLine(6) = ""
                PrnLine(7) = ""
                PrnLine(8) = ""
                PrnLine(9) = ""
                PrnLine(10) = ""
                PrnLine(11) = ""
                PrnLine(12) = ""
                PrnLine(13) = ""
                PrnLine(14) = ""
                PrnLine(15) = ""
                PrnLine(16) = ""
                PrnLine(17) = ""
                PrnLine(18) = ""
                PrnLine(19) = ""
                PrnLine(20) = ""
                PrnLine(21) = ""
                PrnLine(22) = ""
                PrnLine(23) = ""
                PrnLine(24) = ""
                PrnLine(25) = ""
                PrnLine(26) = ""
                PrnLine(27) = ""
                PrnLine(28) = ""
                PrnLine(29) = ""
                PrnLine(30) = ""
                PrnLine(31) = ""
                PLine = 0
                PendMainQty = 0.0#
                mainAdjqty = 0.0#
                ' A null sum means no rows matched its subquery, so both figures default to 0.
                If IsDBNull(RsReport("mainAdj1").Value) = False Then mainAdjqty = RsReport("mainAdj1").Value
                If IsDBNull(RsReport("mainPend1").Value) = False Then PendMainQty = RsReport("mainPend1").Value
                tmpBreak = False
                ' Filter 19 of N shows every line. Any other value shows only lines with a
                ' positive main pending quantity, so a line of 10 fully cleared by -10, pending 0,
                ' is skipped.
                If ReportFilters(19) = "N" Then tmpBreak = True Else If PendMainQty > 0 Then tmpBreak = True
                If tmpBreak = True Then
                    ' When filter 23 is Y, the marker cell is always used up, with an asterisk
                    ' only for PostApprovalStatus 0, so later cells stay under their columns.
                    If ReportFilters(23) = "Y" Then
                        If RsReport("PostApprovalStatus").Value = 0 Then PrnLine(PLine) = "*"
                        PLine = PLine + 1
                    End If
                    ' Date, voucher number and party are written only for the first shown line of
                    ' a voucher. Later lines of the same voucher get three blank cells instead, so
                    ' the item name still lands in the Item column.
                    If tmpvchno <> RsReport("vchno").Value Then
                        If AppGlobals.Comp_CompanyDateType = conFinYearRev Then PrnLine(PLine) = ConvertDate(RsReport("dated").Value) Else PrnLine(PLine) = VB.Format(RsReport("dated").Value, "dd-MM-yyyy")
                        PLine = PLine + 1
                        PrnLine(PLine) = Trim(RsReport("vchno").Value)
                        PLine = PLine + 1
                        PrnLine(PLine) = RsReport("partyName").Value
                        PLine = PLine + 1
                    Else : PrnLine(PLine) = "" : PLine = PLine + 1 : PrnLine(PLine) = "" : PLine = PLine + 1 : PrnLine(PLine) = "" : PLine = PLine + 1
                    End If
                    ' Set only for lines that pass the pending test. If a voucher's first line is
                    ' skipped, its next shown line still prints the voucher details.
                    tmpvchno = RsReport("vchno").Value
                    PrnLine(PLine) = RsReport("itemName").Value
                    PLine = PLine + 1
                    ' A null salesman name leaves its cell blank but still advances PLine, keeping
                    ' the unit cells in place.
                    If ReportFilters(22) = "Y" Then
                        If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                            If IsDBNull(RsReport("saleman1").Value) = False Then PrnLine(PLine) = RsReport("saleman1").Value
                            PLine = PLine + 1
                        End If
                        If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                            If IsDBNull(RsReport("saleman1").Value) = False Then PrnLine(PLine) = RsReport("saleman1").Value
                            PLine = PLine + 1
                            If IsDBNull(RsReport("saleman2").Value) = False Then PrnLine(PLine) = RsReport("saleman2").Value
                            PLine = PLine + 1
                        End If
                        If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                            If IsDBNull(RsReport("saleman1").Value) = False Then PrnLine(PLine) = RsReport("saleman1").Value
                            PLine = PLine + 1
                            If IsDBNull(RsReport("saleman2").Value) = False Then PrnLine(PLine) = RsReport("saleman2").Value
                            PLine = PLine + 1
                            If IsDBNull(RsReport("saleman3").Value) = False Then PrnLine(PLine) = RsReport("saleman3").Value
                            PLine = PLine + 1
                        End If
                    End If
                    If ReportFilters(16) = "All" Then
                        PrnLine(PLine) = RsReport("mUnit").Value
                        PLine = PLine + 1
                        ' Each numeric cell also adds into Throw_Total_Footer at the same index. A
                        ' blank total is first set to 0, because adding an empty string to a
                        ' number fails. With Option Strict Off the stored text and the value are
                        ' then added as numbers: a stored 12.5 plus a row of 3 gives 15.5.
                        ' RoundToString then turns the result back into text with
                        ' CurrencyDecimalPlace decimals.
                        PrnLine(PLine) = RoundToString(RsReport("mainqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                        Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("mainqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        PLine = PLine + 1
                        If IsDBNull(RsReport("mainAdj1").Value) = False Then
                            ' Cleared quantities are shown and totalled with their sign flipped,
                            ' so a sum of -4 appears as 4. A null sum leaves the cell blank, but
                            ' the index still advances.
                            PrnLine(PLine) = RoundToString(RsReport("mainAdj1").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("mainAdj1").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        PLine = PLine + 1
                        If IsDBNull(RsReport("mainPend1").Value) = False Then
                            PrnLine(PLine) = RoundToString(RsReport("mainPend1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("mainPend1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        PLine = PLine + 1
                        If ReportFilters(17) = "Y" Then
                            ' Each unit's price divides the whole line amount by that unit's own
                            ' quantity. An amount of 500 over a main quantity of 10 gives 50; over
                            ' an alternate quantity of 2 it gives 250.
                            PrnLine(PLine) = RoundToString(RsReport("amount1").Value / RsReport("mainqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            PLine = PLine + 1
                        End If
                        ' The alternate and sub blocks repeat the main block's five-step pattern
                        ' with their own fields, matching the columns added for them.
                        If gItemConfig.AltUnit Then
                            PrnLine(PLine) = RsReport("aUnit").Value
                            PLine = PLine + 1
                            PrnLine(PLine) = RoundToString(RsReport("altqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("altqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            PLine = PLine + 1
                            If IsDBNull(RsReport("altAdj1").Value) = False Then
                                PrnLine(PLine) = RoundToString(RsReport("altAdj1").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("altAdj1").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            PLine = PLine + 1
                            If IsDBNull(RsReport("altPend1").Value) = False Then
                                PrnLine(PLine) = RoundToString(RsReport("altPend1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("altPend1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            PLine = PLine + 1
                            If ReportFilters(17) = "Y" Then
                                PrnLine(PLine) = RoundToString(RsReport("amount1").Value / RsReport("altqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                PLine = PLine + 1
                            End If
                        End If
                        If gItemConfig.SubUnit Then
                            PrnLine(PLine) = RsReport("sUnit").Value
                            PLine = PLine + 1
                            PrnLine(PLine) = RoundToString(RsReport("subqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("subqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            PLine = PLine + 1
                            If IsDBNull(RsReport("subAdj1").Value) = False Then
                                PrnLine(PLine) = RoundToString(RsReport("subAdj1").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("subAdj1").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            PLine = PLine + 1
                            If IsDBNull(RsReport("subPend1").Value) = False Then
                                PrnLine(PLine) = RoundToString(RsReport("subPend1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("subPend1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            PLine = PLine + 1
                            If ReportFilters(17) = "Y" Then
                                PrnLine(PLine) = RoundToString(RsReport("amount1").Value / RsReport("subqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                PLine = PLine + 1
                            End If
                        End If
                        ' The Amount cell takes the summed amount as it comes, while its total is
                        ' rounded. This cell is written whatever filter 17 says, matching the
                        ' unconditional Amount column in unit mode All.
                        PrnLine(PLine) = RsReport("amount1").Value
                        If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                        Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("amount1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        PLine = PLine + 1
                    Else

                        ' This single block follows the columns added for other unit modes: unit,
                        ' quantity, cleared and pending, then price and amount together only when
                        ' filter 17 is Y.
                        PrnLine(PLine) = RsReport("mUnit").Value
                        PLine = PLine + 1
                        PrnLine(PLine) = RoundToString(RsReport("mainqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                        Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("mainqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        PLine = PLine + 1
                        If IsDBNull(RsReport("mainAdj1").Value) = False Then
                            PrnLine(PLine) = RoundToString(RsReport("mainAdj1").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("mainAdj1").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        PLine = PLine + 1
                        If IsDBNull(RsReport("mainPend1").Value) = False Then
                            PrnLine(PLine) = RoundToString(RsReport("mainPend1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("mainPend1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        PLine = PLine + 1
                        If ReportFilters(17) = "Y" Then
                            PrnLine(PLine) = RoundToString(RsReport("amount1").Value / RsReport("mainqty1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            PLine = PLine + 1
                            PrnLine(PLine) = RoundToString(RsReport("amount1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport("amount1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            PLine = PLine + 1
                        End If
                    End If
                    ' EnterListViewValue passes only the list and the cell array to
                    ' FillListValues. The row itself is then built from the same array and added
                    ' here.
                    EnterListViewValue(MastList, PrnLine, RsReport("Vchcode").Value, 1, 1, 1, RsReport("PartyCode").Value)
                    Dim itmx As ListViewItem = New ListViewItem(PrnLine)
                    ' Lines with any cleared main quantity get a Tag beginning with
                    ' PurchaseQuotationdet. It carries the party, item, MC and bin names, the
                    ' voucher code, filters 13 to 17, the record type and filter 20, all separated
                    ' by semicolons. Other lines get only voucher code, series and voucher type,
                    ' and the leading field tells the two shapes apart.
                    If mainAdjqty <> 0 Then itmx.Tag = "PurchaseQuotationdet;" & RsReport("partyName").Value & ";" & RsReport("itemName").Value & ";" & MasterData.MasterCode2Name(RsReport("mccode").Value) & ";" & MasterData.MasterCode2Name(RsReport("bincode").Value) & ";" & RsReport("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & RsReport("rectype").Value & ";" & ReportFilters(20) & ";" Else : itmx.Tag = RsReport("vchcode").Value & ";" & RsReport("series").Value & ";" & RsReport("vchtype").Value & ";"
                    ' Unapproved vouchers are drawn in maroon only when filter 23 asked for them
                    ' to be included.
                    If ReportFilters(23) = "Y" And RsReport("PostApprovalStatus").Value = 0 Then itmx.ForeColor = Color.Maroon
                    MastList.Items.Add(itmx)
                    ' With filter 18, each method=1 reference line of this voucher and item is
                    ' looked up. Every row of another method that shares its refcode inside the
                    ' report dates is then written as its own row beneath the quoted item.
                    If ReportFilters(18) = "Y" Then
                        SqlStr = "    Select RefCode,vchcode,itemcode from VchItemRef where vchcode=" & RsReport("vchcode").Value & " and itemcode =" & RsReport("itemcode").Value & " and method=1"
                        Dim RsLineRef3 As ADODB.Recordset
                        RsLineRef3 = New ADODB.Recordset
                        RsLineRef3 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                        While RsLineRef3.EOF = False
                            If AppGlobals.reportAbort = True Then MastList.EndUpdate() : Exit Sub
                            SqlStr = "   select dated,vchtype,vchcode, mainqty,itemcode,"
                            SqlStr = SqlStr & " (select sum(mainqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as mainAdj,  altqty,"
                            SqlStr = SqlStr & "   (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                            SqlStr = SqlStr & " (select sum(altqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as altAdj, subqty,"
                            SqlStr = SqlStr & " (select sum(subqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as subAdj, amount,narration "
                            ' The detail rows are limited to the same date range as the main
                            ' query, so they agree with the Cleared Qty sum shown above them.
                            SqlStr = SqlStr & " from VchItemRef where   method <>1 and refcode=" & RsLineRef3("refcode").Value & " "
                            SqlStr = SqlStr & "  and dated>=" & cDateQ(ReportFilters(13)) & "  and dated<=" & cDateQ(ReportFilters(14)) & ""

                            Dim RsReport1 As ADODB.Recordset
                            RsReport1 = New ADODB.Recordset
                            RsReport1 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                            While RsReport1.EOF = False
                                If AppGlobals.reportAbort = True Then MastList.EndUpdate() : Exit Sub
                                ' The detail row reuses PrnLine and PLine, so both are cleared and
                                ' reset before its cells are written.
                                PrnLine(0) = ""
                                PrnLine(1) = ""
                                PrnLine(2) = ""
                                PrnLine(3) = ""
                                PrnLine(4) = ""
                                PrnLine(5) = ""
                                PrnLine(6) = ""
                                PrnLine(7) = ""
                                PrnLine(8) = ""
                                PrnLine(9) = ""
                                PrnLine(10) = ""
                                PrnLine(11) = ""
                                PrnLine(12) = ""
                                PrnLine(13) = ""
                                PrnLine(14) = ""
                                PrnLine(15) = ""
                                PrnLine(16) = ""
                                PrnLine(17) = ""
                                PrnLine(18) = ""
                                PrnLine(19) = ""
                                PrnLine(20) = ""
                                PrnLine(21) = ""
                                PrnLine(22) = ""
                                PrnLine(23) = ""
                                PrnLine(24) = ""
                                PrnLine(25) = ""
                                PrnLine(26) = ""
                                PrnLine(27) = ""
                                PrnLine(28) = ""
                                PrnLine(29) = ""
                                PrnLine(30) = ""
                                PLine = 0
                                ' Blank cells are stepped over for every column before the
                                ' adjustment block, following the same conditions and counts as
                                ' the column setup. This puts the clearing date under the second
                                ' Date column.
                                If ReportFilters(23) = "Y" Then PrnLine(PLine) = "" : PLine = PLine + 1
                                PrnLine(PLine) = "" : PLine = PLine + 1
                                PrnLine(PLine) = "" : PLine = PLine + 1
                                PrnLine(PLine) = "" : PLine = PLine + 1
                                PrnLine(PLine) = "" : PLine = PLine + 1
                                If ReportFilters(22) = "Y" Then
                                    If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                    End If
                                    If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                    End If
                                    If gAccountSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                    End If
                                End If
                                If ReportFilters(16) = "All" Then
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                    ' In unit mode All, the price cell of each unit block is
                                    ' skipped only when filter 17 added it, and the one trailing
                                    ' Amount cell is always skipped.
                                    If ReportFilters(17) = "Y" Then PrnLine(PLine) = "" : PLine = PLine + 1
                                    If gItemConfig.AltUnit Then
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        If ReportFilters(17) = "Y" Then PrnLine(PLine) = "" : PLine = PLine + 1
                                    End If
                                    If gItemConfig.SubUnit Then
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        PrnLine(PLine) = "" : PLine = PLine + 1
                                        If ReportFilters(17) = "Y" Then PrnLine(PLine) = "" : PLine = PLine + 1
                                    End If
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                Else
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                    PrnLine(PLine) = "" : PLine = PLine + 1
                                    ' In the single-block mode, prices add two cells, Price and
                                    ' Amount, and both are skipped together here.
                                    If ReportFilters(17) = "Y" Then PrnLine(PLine) = "" : PLine = PLine + 1 : PrnLine(PLine) = "" : PLine = PLine + 1
                                End If
                                ' The clearing date uses the same company date rule as the main
                                ' rows. Adj. By shows the short name of the clearing voucher's
                                ' type.
                                If AppGlobals.Comp_CompanyDateType = conFinYearRev Then PrnLine(PLine) = ConvertDate(RsReport1("dated").Value) Else PrnLine(PLine) = VB.Format(RsReport1("dated").Value, "dd-MM-yyyy")
                                PLine = PLine + 1
                                PrnLine(PLine) = MasterData.Vchtype2ShortName(RsReport1("vchtype").Value)
                                PLine = PLine + 1

                                ' Clearing quantities are negated and totalled into the Adj
                                ' columns in the same way as the cleared quantities on the
                                ' quoted-item rows. A null quantity leaves its cell blank while
                                ' PLine still moves on.
                                If ReportFilters(16) = "All" Then
                                    If IsDBNull(RsReport1("mainqty").Value) = False Then
                                        PrnLine(PLine) = RoundToString(RsReport1("mainqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                        Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport1("mainqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                    PLine = PLine + 1
                                    If gItemConfig.AltUnit Then
                                        If IsDBNull(RsReport1("altqty").Value) = False Then
                                            PrnLine(PLine) = RoundToString(RsReport1("altqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport1("altqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                        PLine = PLine + 1
                                    End If
                                    If gItemConfig.SubUnit Then
                                        If IsDBNull(RsReport1("subqty").Value) = False Then
                                            PrnLine(PLine) = RoundToString(RsReport1("subqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                            Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport1("subqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                        PLine = PLine + 1
                                    End If
                                Else
                                    If IsDBNull(RsReport1("mainqty").Value) = False Then
                                        PrnLine(PLine) = RoundToString(RsReport1("mainqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                        Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport1("mainqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                    PLine = PLine + 1
                                End If

                                ' The adjustment amount is negated and totalled only when prices
                                ' are shown, matching the optional Adj. Amt. column.
                                If ReportFilters(17) = "Y" Then
                                    PrnLine(PLine) = RoundToString(RsReport1("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If VB.Len(VB.Trim(Throw_Total_Footer(PLine))) = 0 Then Throw_Total_Footer(PLine) = 0
                                    Throw_Total_Footer(PLine) = RoundToString(Throw_Total_Footer(PLine) + RsReport1("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    PLine = PLine + 1
                                End If

                                ' The list helper gets the quoted line's voucher and party codes,
                                ' while the Tag points to the clearing voucher itself: its code,
                                ' series and type.
                                EnterListViewValue(MastList, PrnLine, RsReport("Vchcode").Value, 1, 1, 1, RsReport("PartyCode").Value)
                                itmx = New ListViewItem(PrnLine)
                                itmx.Tag = RsReport1("vchcode").Value & ";" & RsReport1("series").Value & ";" & RsReport1("vchtype").Value & ";"
                                MastList.Items.Add(itmx)
                                RsReport1.MoveNext()
                            End While
                            ' Each inner recordset is closed once read, before moving on to the
                            ' next reference line, and the reference recordset is closed after its
                            ' last line.
                            RsReport1.Close()

                            RsLineRef3.MoveNext()
                        End While
                        RsLineRef3.Close()
                    End If
                End If
                RsReport.MoveNext()
            End While
        End If
        ' Runs for both branches: it ends the batched update, then switches to detail view with
        ' grid lines and whole-row selection.
        MastList.EndUpdate()
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' CalculateListTotal forwards to LoadColumnWidths, so this step applies the column widths
        ' stored under the report name SalesQuotation.
        CalculateListTotal("SalesQuotation", MastList)
        ' Leaving reportAbort True marks the load as finished. The progress bar is hidden, and
        ' DoEvents lets the form repaint before returning.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

#Region "Helpers under the names this report class calls them"
    ' Each hands on to the one helper or instance that does the step: the MasterService, query,
    ' master and configuration instances and the settings of AppGlobals, its ClearReportLabels,
    ' ApplyListViewStyle, LoadColumnWidths, FillListValues, ShowListTotal, GetGroupMemberCodes and
    ' GetBranchSeriesCodes, NumberToWords.FormatAmount, SqlFormatter's FormatDateLiteral,
    ' FormatCompanyDate, GetMonthNo and GetMonthName, or StockValuationReport.GroupCodeWithUnderGroup.
    Private ReadOnly cGlobalReports As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' These ReadOnly fields are filled once, when the instance is created. Each keeps the
    ''' AppGlobals instance present at that moment even if AppGlobals later points elsewhere, and
    ''' several names refer to the same shared instance.
    ''' </summary>
    Private ReadOnly ThisDrCr As MasterService = AppGlobals.MasterData
    Private ReadOnly myquery As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly ThisExecuteQuery As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly gItemGrpService As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MCFG As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly mGlobalReports As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly mymasterconfig As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly cVoucherSeries As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly gConfigService As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly mychk2 As ConfigurationInfo = AppGlobals.Configuration
    ''' <summary>
    ''' Unlike the fields, the configuration properties read AppGlobals on every access, so a
    ''' settings change made after construction is seen by the next read.
    ''' </summary>
    Private ReadOnly Property gItemConfig As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property myCompInv As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property ApplationDefault As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property myCompBasic As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property ThisCompany As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    ''' <summary>
    ''' Supplies the NumberOfSaleman count that decides how many salesman columns and cells the
    ''' report writes.
    ''' </summary>
    Private ReadOnly Property gAccountSalesManConfig As ConfigurationInfo.udtAccountConfiguration
        Get
            Return AppGlobals.AccountSettings
        End Get
    End Property
    Private ReadOnly Property MAXFN As ConfigurationInfo.udtAccountConfiguration
        Get
            Return AppGlobals.AccountSettings
        End Get
    End Property
    ''' <summary>
    ''' Every label-clearing name passes its whole argument list on to ClearReportLabels as one
    ''' array.
    ''' </summary>
    Private Sub blankLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearData(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFotter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearlbl(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DefineHeadersHeights(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Three names share ApplyListViewStyle; SetListView is the one the report calls after adding
    ''' its columns.
    ''' </summary>
    Private Sub FixColumnWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub IniMastList(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetListView(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' Each of these forwards to LoadColumnWidths with the report name and the list unchanged.
    ''' </summary>
    Private Sub ApplyListViewSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CalculateListTotal(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillRegionArray(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListviewSort(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SplitColumnName(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Only the list and the cell array reach FillListValues from any of these row helpers.
    ''' </summary>
    Private Sub AddListRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddLVItemTellerel(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub CreatMastListitem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub databaseToListview(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub EnterListViewValue(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' Each footer-total name returns whatever ShowListTotal gives for the list and the totals
    ''' array.
    ''' </summary>
    Private Function Calculate_Footer_Values(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function getDetailListReportTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function PrintTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function RicttextFooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function TotalLvtotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' Each number-formatting name passes the amount and decimal count straight to FormatAmount.
    ''' </summary>
    Private Function RndNumeric(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Rs2No(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RsrndF(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function StringConversion(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function StrRepDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function TwoDecimalPlaces(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' These three pass the date, style and time flag straight to FormatDateLiteral.
    ''' </summary>
    Private Function ConDateH(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function QueryDateAdd(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function RepDateFunctionLocal(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Builds the date text for the SQL above by calling FormatDateLiteral with the value alone.
    ''' The filters arrive as strings, and Option Strict Off converts them to Date on the way in, so
    ''' filters 13 and 14 must hold text that converts to a date.
    ''' </summary>
    Private Function cDateQ(ByVal value As Date) As String
        Return FormatDateLiteral(value)
    End Function
    ''' <summary>
    ''' These three format a date through FormatCompanyDate.
    ''' </summary>
    Private Function FormatTDateTran(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FromDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function getDateForReportHeading(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' Every group-list name passes only GroupNames to GroupCodeWithUnderGroup. The IsGroup flag
    ''' never reaches it, so GetLPGString with False gives the same text as a call without the flag.
    ''' </summary>
    Private Function BuildMasterFilter(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function convertToString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function convertToStringAcc(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function convertToStringMC(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAccPcgString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetLPGString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getMCString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function mReportAccountGroupReading(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function mReportDataReading(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function mReportMCGroupReading(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function SelectedAccountGroupList(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function SelectedGroupList(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function SelectedMachineGroup(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' Both branch names pass the branch name and group flag to GetBranchSeriesCodes.
    ''' </summary>
    Private Function BranchSeriesCodes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function ToBranchCode(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ' The connections, settings and loaders the quotation reports reach through AgL or by name.
    Private ReadOnly Property AgL As QuotationRepModule
        Get
            ' AgL returns this same instance, so any member reached through AgL is this class's
            ' own member.
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Like the fields above, these capture the AppGlobals instances once, when the report object
    ''' is created.
    ''' </summary>
    Private ReadOnly PubMasterDescConn As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly PubConn As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly PubItemGrpConn As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly PubParameterConn As ConfigurationInfo = AppGlobals.Configuration
    ''' <summary>
    ''' Reads AppGlobals.AccountSettings on each access.
    ''' </summary>
    Private ReadOnly Property PubSalesManConfig As ConfigurationInfo.udtAccountConfiguration
        Get
            Return AppGlobals.AccountSettings
        End Get
    End Property
    Private ReadOnly Property PubBaseCurrency As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' Goes one step further than PubSalesManConfig and returns the salesman details member of the
    ''' account settings itself.
    ''' </summary>
    Private ReadOnly Property udtAccountSalesManConfigDet As ConfigurationInfo.udtAccountSalesManConfig
        Get
            Return AppGlobals.AccountSettings.udtAccountSalesManConfigDet
        End Get
    End Property
    ''' <summary>
    ''' Each of these flags reads one field of the current inventory settings on every access.
    ''' </summary>
    Private ReadOnly Property EnableBin As Boolean
        Get
            Return AppGlobals.InventorySettings.EnableBin
        End Get
    End Property
    Private ReadOnly Property EnableMultiBranch As Boolean
        Get
            Return AppGlobals.InventorySettings.EnableMultiBranch
        End Get
    End Property
    Private ReadOnly Property AltUnit As Boolean
        Get
            Return AppGlobals.InventorySettings.AltUnit
        End Get
    End Property
    Private ReadOnly Property SubUnit As Boolean
        Get
            Return AppGlobals.InventorySettings.SubUnit
        End Get
    End Property
    ''' <summary>
    ''' These three call AppGlobals directly rather than through the fields above, so they always
    ''' use the current instances.
    ''' </summary>
    Private Function MasterCode2ParGrpCode(ByVal Master_Code As Long) As Long
        Return AppGlobals.MasterData.MasterCode2ParGrpCode(Master_Code)
    End Function
    Private Function LoadItemGrpMaster(ByVal Master_Code As Long) As MasterConfig.udtMasterItemGrp
        Return AppGlobals.MasterSettings.LoadItemGrpMaster(Master_Code)
    End Function
    Private Function LoadConfigParameter(ByVal ItemGrpCode As Long) As ConfigurationInfo.udtInvParameterSetting
        Return AppGlobals.Configuration.LoadConfigParameter(ItemGrpCode)
    End Function
#End Region
End Class
