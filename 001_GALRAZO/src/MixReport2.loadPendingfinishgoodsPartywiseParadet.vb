' Builds a list-view report of one party's finish-goods orders and their adjustments for a single
' item and job, filtered by a date range and by up to five parameter values. The one public method
' composes a two-part UNION ALL query over trackfinishgoods: order rows (method 1) carry
' per-voucher sums, and adjustment rows (method 2) also carry whole-range order totals. Rows come
' back ordered by date, job and method, and the loop walks them once, carrying running pending
' balances from one adjustment row to the next in local variables. Footer totals build up in the
' caller's Throw_Total_Footer array at the same indexes as the list columns, and the private
' helper picks the date display format.
Partial Public Class MixReport2

    ''' <summary>
    ''' Reads its settings from ReportFilters by position: 0 party name, 1 job id, 2 item name, 3
    ''' and 4 the from and to dates, 5 the date basis ("Due" uses due dates), 6 the unit mode
    ''' ("All", "Main", "Alternate" or "Sub"), 7 "Y" to add price and amount columns, 8 the record
    ''' type, and 9 to 13 the five parameter filters, where a blank entry adds no condition.
    ''' ReportReload and Throw_Total_Footer are ByRef, so after return the caller sees the reload
    ''' flag and the summed footers.
    ''' </summary>
    Public Sub loadPendingfinishgoodsPartywiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim reccount As Integer
        Dim VchHead As String
        Dim MstRec As MasterConfig.udtMasterItemGrp
        Dim ColIndex As Integer
        ' Holds one row's cell texts, indexed like the list columns. Entries 0 to 37 are blanked
        ' before each row so no text carries over from the previous row. The widest layout (All
        ' with prices) fills 21 cells, indexes 0 to 20.
        Dim Ditem(40) As String
        Dim Lvitem As ListViewItem
        ' Result of a parameter name lookup. A value of 0 means the name had no code, and the raw
        ' filter text is matched instead.
        Dim ParaSrchValue As Integer = 0
        Dim RecSet As ADODB.Recordset = Nothing
        Dim ParaSearch As String
        Dim RefParaSearch As String
        Dim QryCmd As String
        ' Running pending balances carried from one adjustment row to the next. WholeOrd_Qty1
        ' serves the single-unit modes, and WholePend_Qty1 to 3 serve the main, alternate and sub
        ' units in All mode.
        Dim WholeOrd_Qty1 As Double = 0
        Dim WholePend_Qty1 As Double = 0
        Dim WholePend_Qty2 As Double = 0
        Dim WholePend_Qty3 As Double = 0
        ' The First* variables act as flags. Each is 0 until the first adjustment row seeds its
        ' balance from the whole-range order total, then 1, after which each row adds to the
        ' carried balance instead. TotalAdjQty1 to 3 and TotalOrdQty1 are scratch for that step.
        Dim FirstTotalOrdQty1 As Double = 0
        Dim TotalOrdQty1 As Double = 0
        Dim FirstTotalAdjQty1 As Double = 0
        Dim TotalAdjQty1 As Double = 0
        Dim FirstTotalAdjQty2 As Double = 0
        Dim TotalAdjQty2 As Double = 0
        Dim FirstTotalAdjQty3 As Double = 0
        Dim TotalAdjQty3 As Double = 0
        ' TotalQty1 to 3 hold the row's whole-range order totals for the three units in All mode.
        ' TotalAmt is the whole-range order amount made positive, and Amount is one order row's
        ' amount made positive.
        Dim TotalQty1 As Double = 0
        Dim TotalQty2 As Double = 0
        Dim TotalQty3 As Double = 0
        Dim TotalAmt As Double = 0
        Dim Amount As Double = 0
        ' Parameter group of the selected item. It is passed to the name lookups only when the
        ' item's master record uses group-specific parameters; otherwise -1 is passed.
        Dim MstParaGrpCode As Long

        ' A call made while the refresh box is checked, after an earlier build has set
        ' ReportReload, skips the whole rebuild. The list keeps its current contents, and the
        ' method only raises the abort flags and hides the progress bar. DoEvents lets the form
        ' process pending window messages before the shared tail below runs.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before the build starts, so the next call with the refresh box checked takes the
            ' skip branch above. This method never sets it back to False.
            ReportReload = True
            ' Voucher types that the first half of the query and every total-order subquery are
            ' limited to. The string is inserted as an SQL IN list.
            VchHead = "11,4"
            LableHading.Text = "Pending Finish Goods Party wise parameters details"

            ' Columns are cleared along with the rows because the column set depends on this run's
            ' unit mode and price flag.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before the header labels are written and before any value is summed into
            ' Throw_Total_Footer. The summing steps below then treat a blank footer entry as 0.
            Call dispClear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Call dispClear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The item's master record is loaded only to read ParameterConfigType. That value
            ' decides below whether parameter names are resolved with the item's parameter group
            ' or with -1.
            MstRec = MasterSettings.LoadItemGrpMaster(MasterService.MasterCode2ParGrpCode(MasterService.MasterName2Code(ReportFilters.Item(2), 6, 0)))   'item code

            ' The first five columns are the same in every mode and match cells 0 to 4 written in
            ' the loop.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' All mode shows three blocks of four columns each: unit, ordered, adjusted and
            ' pending. With prices on, each block gets a Price column and the last block also gets
            ' an Amount, giving 21 columns. The loop must write cells in exactly this order,
            ' because it advances ColIndex once per column.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)

                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)

                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any other unit mode shows one unit block. Main, Alternate and Sub differ only in
                ' which quantity the query selects into qty1 and unit, so the headers are generic.
                ' With prices on, this layout has 11 columns.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Lists Para 1 to Para 5 on one line, passing each filter entry through the name
            ' lookup whether or not it is blank.
            Lbl_Header3.Text = "Para 1 : " & MasterService.MasterParameterCode2Name(ReportFilters.Item(9)) & ",Para 2 : " & MasterService.MasterParameterCode2Name(ReportFilters.Item(10)) & ",Para 3 : " & MasterService.MasterParameterCode2Name(ReportFilters.Item(11)) & ",Para 4 : " & MasterService.MasterParameterCode2Name(ReportFilters.Item(12)) & ",Para 5 : " & MasterService.MasterParameterCode2Name(ReportFilters.Item(13))

            ' The same test picks the format for every date cell in the loop, so the headers and
            ' rows share one style. When the setting matches, the company's entry format is used;
            ' otherwise dates show as day-month-year.
            If Comp_CompanyDateTypeMatches() Then

                Lbl_Header2.Text = "From : " & GetEntryDate(CDate(ReportFilters.Item(3))) & " To : " & GetEntryDate(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' Shows the party name exactly as given in the filter, not as stored in the master.
            Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)
            ' Reset before the filters are built. Only the grouped-parameter branch below replaces
            ' -1 with the item's group.
            MstParaGrpCode = -1
            ParaSearch = ""
            ' RefParaSearch is appended inside each correlated subquery. It limits the inner rows
            ' (alias ip) to the same date window on the chosen date column and to the outer row's
            ' five parameter values, so every sum stays within one parameter combination. For
            ' example, with the Due basis, an order due inside the window counts even if it was
            ' entered before the window.
            If ReportFilters.Item(5) = "Due" Then
                RefParaSearch = " and ip.duedated>=" & Cdate2SqlDateString(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedated<=" & Cdate2SqlDateString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
            Else
                RefParaSearch = " and ip.dated>=" & Cdate2SqlDateString(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & Cdate2SqlDateString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
            End If

            ' Both halves of the UNION ALL start with the same thirteen raw columns. These are
            ' followed by the series, item name and party name, which are looked up per row from
            ' tran1 and master1.
            QryCmd = "select dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname," & _
                     "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"

            If ReportFilters.Item(6) = "All" Then

                ' On order rows the quantity is for this voucher alone. It sums v1 over the method 1
                ' rows of the item, voucher, party and job within the date window and with the
                ' same five parameter values. The constant columns
                ' `tlmqty1` and `pmqty1` (0) keep the column list aligned with the adjustment
                ' half, because UNION ALL matches columns by position and count.
                QryCmd = QryCmd & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The main unit name is read through v1 of the item's master row, the alternate
                ' through v4 and the sub through v8. They pair with the v1, v2 and v3 quantities
                ' summed beside them.
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                QryCmd = QryCmd & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                ' Each quantity sum matches the outer row on item, voucher, party and job, so it
                ' covers only the lines of this one order voucher.
                QryCmd = QryCmd & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then

                ' In a single-unit mode, the chosen quantity goes out as qty1, along with generic
                ' tlqty1, pqty1 and unit names. The loop therefore reads the same fields whichever
                ' unit was picked.
                QryCmd = QryCmd & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Alternate" Then

                QryCmd = QryCmd & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then

                QryCmd = QryCmd & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' Order value of this voucher (the sum of v10). The constant 0 tlamt keeps the column
            ' count equal to the adjustment half, where tlamt carries the whole-range order value.
            QryCmd = QryCmd & " (select sum(v10) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as amt,0 as tlamt"
            ' Outer filter for order rows: method 1, the record type and the order voucher types.
            ' The window applies to the due date or the entry date, matching RefParaSearch.
            If ReportFilters.Item(5) = "Due" Then
                QryCmd = QryCmd & "  from trackfinishgoods where  method=1 and rectype = " & Val(ReportFilters.Item(8)) & "  and vchtype in(" & VchHead & ")  and duedated>=" & Cdate2SqlDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & Cdate2SqlDateString(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                QryCmd = QryCmd & "  from trackfinishgoods where  method=1 and rectype = " & Val(ReportFilters.Item(8)) & "  and vchtype in(" & VchHead & ")  and dated>=" & Cdate2SqlDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & Cdate2SqlDateString(CDate(ReportFilters.Item(4)), 0, False) & ""

            End If

            ' Limits rows to one item, party and job. The job id has its single quotes doubled for
            ' the SQL literal, and the name-to-code lookups pass 6 for the item and 2 for the
            ' party.
            QryCmd = QryCmd & " and itemcode = " & MasterService.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  " & " and partycode = " & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & "" & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and rectype = " & Val(ReportFilters.Item(8)) & ""

            ' Builds ParaSearch for the outer rows, where each non-blank parameter filter adds an
            ' equality on par1 to par5. When ParameterConfigType is Unchecked, names are looked up
            ' with group -1; otherwise with the item's parameter group.
            If MstRec.ParameterConfigType = CheckState.Unchecked Then
                If ReportFilters.Item(9) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(9), 1, 0, -1)
                    ' A looked-up code is compared as the fixed marker prefix followed by the
                    ' code. When the lookup returns 0, the filter text itself, with quotes
                    ' doubled, is compared instead. Each of the five blocks repeats this with its
                    ' own par column and parameter number.
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par1 = '" & Replace(CStr(ReportFilters.Item(9)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par1 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(10) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(10), 2, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par2 = '" & Replace(CStr(ReportFilters.Item(10)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par2 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(11) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(11), 3, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par3 = '" & Replace(CStr(ReportFilters.Item(11)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par3 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(12) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(12), 4, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par4 = '" & Replace(CStr(ReportFilters.Item(12)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par4 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(13) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(13), 5, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par5 = '" & Replace(CStr(ReportFilters.Item(13)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par5 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If
            Else
                ' The group is derived from the item code the same way as for MstRec at the top.
                MstParaGrpCode = MasterService.MasterCode2ParGrpCode(MasterService.MasterName2Code(ReportFilters.Item(2), 6, 0))

                If ReportFilters.Item(9) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(9), 1, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par1 = '" & Replace(CStr(ReportFilters.Item(9)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par1 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(10) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(10), 2, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par2 = '" & Replace(CStr(ReportFilters.Item(10)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par2 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(11) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(11), 3, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par3 = '" & Replace(CStr(ReportFilters.Item(11)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par3 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(12) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(12), 4, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par4 = '" & Replace(CStr(ReportFilters.Item(12)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par4 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(13) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(13), 5, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par5 = '" & Replace(CStr(ReportFilters.Item(13)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par5 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If
            End If

            ' Grouping on all the raw columns folds repeated lines of one voucher and parameter
            ' set into a single output row. The subquery sums already cover every matching line.
            QryCmd = QryCmd & ParaSearch & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchcode,vchtype"

            ' UNION ALL keeps every row from both halves and pairs columns by position. Each
            ' branch above must therefore emit its columns in the same order and number as its
            ' counterpart below.
            QryCmd = QryCmd & " union all "
            ' The adjustment half repeats the same leading columns, so the loop reads method,
            ' dates, names and tag fields the same way for both kinds of row.
            QryCmd = QryCmd & " select dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname," & _
                     "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"

            ' In the adjustment half, each quantity column is the negated sum for this voucher
            ' only (`ip.vchcode` correlated, method 2). The `tl` columns are the whole-range order
            ' total of the party and job, which becomes the starting point for the pending balance
            ' and the divisor for the price.
            If ReportFilters.Item(6) = "All" Then
                'Qty1
                QryCmd = QryCmd & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as mqty1,"
                'Total Qty1
                QryCmd = QryCmd & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as tlmqty1,"
                'Pend qty1
                QryCmd = QryCmd & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pmqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "

                QryCmd = QryCmd & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as aqty1,"

                QryCmd = QryCmd & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as tlaqty1,"

                QryCmd = QryCmd & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as paqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "

                QryCmd = QryCmd & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as sqty1,"

                ' The tl sums drop the voucher match and cover all order lines of the item, party
                ' and job in the window. Every adjustment row therefore carries the same order
                ' totals.
                QryCmd = QryCmd & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as tlsqty1,"

                QryCmd = QryCmd & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as psqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                QryCmd = QryCmd & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as qty1,"
                QryCmd = QryCmd & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as tlqty1,"

                QryCmd = QryCmd & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Alternate" Then
                QryCmd = QryCmd & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as qty1,"
                QryCmd = QryCmd & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as tlqty1,"

                QryCmd = QryCmd & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then
                QryCmd = QryCmd & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as qty1,"
                QryCmd = QryCmd & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as tlqty1,"

                QryCmd = QryCmd & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
                QryCmd = QryCmd & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' Adjusted value of this voucher, negated like the quantities. It is followed by
            ' tlamt, the whole-range order value for the party and job, which is used for prices
            ' and pending amounts.
            QryCmd = QryCmd & " (select sum(v10)*-1 from trackfinishgoods as ip where ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode " & RefParaSearch & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as amt,"
            QryCmd = QryCmd & " (select sum(v10) from trackfinishgoods as ip where ip.vchtype in(" & VchHead & ")  and ip.rectype = " & Val(ReportFilters.Item(8)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & RefParaSearch & "  and ip.vchtype<>0  and ip.method=1) as tlamt"
            ' Outer filter for adjustment rows: method 2 and the same date window. The order
            ' voucher-type list is not applied here, so adjustments of any voucher type for this
            ' item, party and job are listed.
            If ReportFilters.Item(5) = "Due" Then
                QryCmd = QryCmd & "  from trackfinishgoods where method=2 and rectype = " & Val(ReportFilters.Item(8)) & "  and duedated>=" & Cdate2SqlDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & Cdate2SqlDateString(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                QryCmd = QryCmd & "  from trackfinishgoods where method=2 and rectype = " & Val(ReportFilters.Item(8)) & " and dated>=" & Cdate2SqlDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & Cdate2SqlDateString(CDate(ReportFilters.Item(4)), 0, False) & ""

            End If

            QryCmd = QryCmd & " and itemcode = " & MasterService.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  " & " and partycode = " & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & "" & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and rectype = " & Val(ReportFilters.Item(8)) & ""

            ' ParaSearch is not cleared after the first half, so the same conditions are appended
            ' a second time here. The repeated equalities select the same rows one copy would.
            If MstRec.ParameterConfigType = CheckState.Unchecked Then
                If ReportFilters.Item(9) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(9), 1, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par1 = '" & Replace(CStr(ReportFilters.Item(9)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par1 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(10) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(10), 2, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par2 = '" & Replace(CStr(ReportFilters.Item(10)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par2 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(11) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(11), 3, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par3 = '" & Replace(CStr(ReportFilters.Item(11)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par3 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(12) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(12), 4, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par4 = '" & Replace(CStr(ReportFilters.Item(12)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par4 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(13) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(13), 5, 0, -1)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par5 = '" & Replace(CStr(ReportFilters.Item(13)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par5 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If
            Else
                MstParaGrpCode = MasterService.MasterCode2ParGrpCode(MasterService.MasterName2Code(ReportFilters.Item(2), 6, 0))

                If ReportFilters.Item(9) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(9), 1, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par1 = '" & Replace(CStr(ReportFilters.Item(9)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par1 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(10) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(10), 2, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par2 = '" & Replace(CStr(ReportFilters.Item(10)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par2 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(11) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(11), 3, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par3 = '" & Replace(CStr(ReportFilters.Item(11)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par3 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(12) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(12), 4, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par4 = '" & Replace(CStr(ReportFilters.Item(12)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par4 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If

                If ReportFilters.Item(13) <> "" Then
                    ParaSrchValue = MasterService.MasterParaName2Code(ReportFilters.Item(13), 5, 0, MstParaGrpCode)
                    If ParaSrchValue = 0 Then ParaSearch = ParaSearch & " and par5 = '" & Replace(CStr(ReportFilters.Item(13)), "'", "''") & "'" Else ParaSearch = ParaSearch & " and par5 = '" & "@#@#@#" & ParaSrchValue & "'"
                End If
            End If
            ' Ordering by date, job and method keeps the listing chronological. On the same date,
            ' order rows come before adjustment rows, and the running balances update in date
            ' order.
            QryCmd = QryCmd & ParaSearch & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchcode,vchtype order by dated,jobid,method"

            ' Balances and seed flags start at 0 before the first row, so the first adjustment row
            ' of this build seeds from the order total.
            WholeOrd_Qty1 = 0
            FirstTotalOrdQty1 = 0
            TotalOrdQty1 = 0
            WholePend_Qty1 = 0
            WholePend_Qty2 = 0
            WholePend_Qty3 = 0
            FirstTotalAdjQty1 = 0
            TotalAdjQty1 = 0
            FirstTotalAdjQty2 = 0
            TotalAdjQty2 = 0
            FirstTotalAdjQty3 = 0
            TotalAdjQty3 = 0
            TotalQty1 = 0
            TotalQty2 = 0
            TotalQty3 = 0
            TotalAmt = 0
            Amount = 0

            RecSet = New ADODB.Recordset
            ' The recordset returned by ExecuteQuery.RunSqlQueryReturn replaces the one created on
            ' the line above.
            RecSet = ExecuteQuery.RunSqlQueryReturn(QryCmd, 1)
            reccount = 1
            While RecSet.EOF = False
                ' When AppGlobals.reportAbort is set, the loop stops early. Rows already added
                ' stay in the list, and the recordset is still closed after the loop.
                If AppGlobals.reportAbort Then Exit While
                ' Percent done uses the 1-based row number. With 4 records the bar shows 25, 50,
                ' 75 and then 100, because reccount starts at 1.
                PrgressBar.Value = (reccount / RecSet.RecordCount) * 100
                reccount = reccount + 1
                Ditem(0) = ""
                Ditem(1) = ""
                Ditem(2) = ""
                Ditem(3) = ""
                Ditem(4) = ""
                Ditem(5) = ""
                Ditem(6) = ""
                Ditem(7) = ""
                Ditem(8) = ""
                Ditem(9) = ""
                Ditem(10) = ""
                Ditem(11) = ""
                Ditem(12) = ""
                Ditem(13) = ""
                Ditem(14) = ""
                Ditem(15) = ""
                Ditem(16) = ""
                Ditem(17) = ""
                Ditem(18) = ""
                Ditem(19) = ""
                Ditem(20) = ""
                Ditem(21) = ""
                Ditem(22) = ""
                Ditem(23) = ""
                Ditem(24) = ""
                Ditem(25) = ""
                Ditem(26) = ""

                Ditem(27) = ""
                Ditem(28) = ""
                Ditem(29) = ""
                Ditem(30) = ""
                Ditem(31) = ""
                Ditem(32) = ""
                Ditem(33) = ""
                Ditem(34) = ""
                Ditem(35) = ""
                Ditem(36) = ""
                Ditem(37) = ""

                ' ColIndex is the write cursor into both Ditem and Throw_Total_Footer. Every
                ' branch advances it once per column it fills, so cells and footers line up with
                ' the headers built above.
                ColIndex = 0

                ' Method 1 rows are orders: they show ordered quantities, with blank adjusted and
                ' pending cells. Any other method (the query yields only 2) is an adjustment row,
                ' which shows adjusted and pending quantities.
                If RecSet.Fields("method").Value = 1 Then

                    ' Amount is the voucher's order value made positive, so amt -500 gives 500. A
                    ' null sum, as when no line matched, counts as 0.
                    If IsDBNull(RecSet.Fields("amt").Value) Then
                        Amount = 0
                    Else
                        If RecSet.Fields("amt").Value < 0 Then
                            Amount = RecSet.Fields("amt").Value * -1
                        Else
                            Amount = RecSet.Fields("amt").Value
                        End If
                    End If

                    ' Column 0 holds the job id under the Ref. No. header.
                    Ditem(ColIndex) = RecSet.Fields("jobid").Value
                    ColIndex = ColIndex + 1
                    If Comp_CompanyDateTypeMatches() Then
                        ' The due date cell below uses the same format choice as this entry date
                        ' cell.
                        Ditem(ColIndex) = GetEntryDate(CDate(RecSet.Fields("dated").Value))
                    Else
                        Ditem(ColIndex) = Format(RecSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    ColIndex = ColIndex + 1

                    If Comp_CompanyDateTypeMatches() Then
                        Ditem(ColIndex) = GetEntryDate(CDate(RecSet.Fields("duedated").Value))
                    Else
                        Ditem(ColIndex) = Format(RecSet.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    ColIndex = ColIndex + 1
                    ' The voucher type code is shown as its short name.
                    Ditem(ColIndex) = MasterService.Vchtype2ShortName(CLng(RecSet.Fields("vchtype").Value))
                    ColIndex = ColIndex + 1
                    Ditem(ColIndex) = RecSet.Fields("Iname").Value

                    ColIndex = ColIndex + 1
                    If ReportFilters.Item(6) = "All" Then
                        ' A null unit name leaves the cell blank, as it was cleared at the start
                        ' of the row.
                        If Not IsDBNull(RecSet.Fields("munit").Value) Then Ditem(ColIndex) = RecSet.Fields("munit").Value
                        ColIndex = ColIndex + 1


                        ' Each quantity cell also adds to the footer at the same index. A blank
                        ' footer slot is set to 0 first, so CDbl is never handed an empty string.
                        Ditem(ColIndex) = g(RecSet.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0

                        Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("mqty1").Value), 2)
                        ColIndex = ColIndex + 1
                        ' Adjusted and pending cells stay blank on order rows, because the pending
                        ' balance appears only on adjustment rows.
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' Price per unit is the order value divided by this voucher's ordered
                            ' quantity, so 500 / 50 gives 10. Each unit block divides the same
                            ' Amount by its own quantity.
                            Ditem(ColIndex) = g(Amount / RecSet.Fields("mqty1").Value, 2)
                            ColIndex = ColIndex + 1
                        End If

                        If Not IsDBNull(RecSet.Fields("aunit").Value) Then Ditem(ColIndex) = RecSet.Fields("aunit").Value
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = g(RecSet.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0

                        Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("aqty1").Value), 2)
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Ditem(ColIndex) = g(Amount / RecSet.Fields("aqty1").Value, 2)
                            ColIndex = ColIndex + 1
                        End If

                        If Not IsDBNull(RecSet.Fields("sunit").Value) Then Ditem(ColIndex) = RecSet.Fields("sunit").Value
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = g(RecSet.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0

                        Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("sqty1").Value), 2)
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Ditem(ColIndex) = g(Amount / RecSet.Fields("sqty1").Value, 2)
                            ColIndex = ColIndex + 1
                            ' Only the last block in All mode carries Amount. Its footer slot is
                            ' shared with the pending amounts added by adjustment rows, so that
                            ' footer combines both.
                            Ditem(ColIndex) = g(Amount, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + Amount, 2)
                            ColIndex = ColIndex + 1
                        End If

                    Else
                        ' Single-unit modes read the generic qty1 and unit fields that the query
                        ' produced for the chosen unit.
                        If Not IsDBNull(RecSet.Fields("unit").Value) Then Ditem(ColIndex) = RecSet.Fields("unit").Value
                        ColIndex = ColIndex + 1

                        Ditem(ColIndex) = g(RecSet.Fields("qty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0

                        Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("qty1").Value), 2)
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Ditem(ColIndex) = g(Amount / RecSet.Fields("qty1").Value, 2)
                            ColIndex = ColIndex + 1
                            Ditem(ColIndex) = g(Amount, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0

                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + Amount, 2)
                            ColIndex = ColIndex + 1
                        End If

                    End If

                    ' Tag holds vchcode, series and vchtype, each followed by a semicolon, for
                    ' example 123;4;11;.
                    Lvitem = New ListViewItem(Ditem)
                    Lvitem.Tag = RecSet.Fields("vchcode").Value & ";" & RecSet.Fields("series").Value & ";" & RecSet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lvitem)

                Else

                    ' TotalAmt is the whole-range order value made positive, or 0 when null. It is
                    ' the base for the adjustment rows' price and pending amount.
                    If IsDBNull(RecSet.Fields("tlamt").Value) Then
                        TotalAmt = 0
                    Else
                        If RecSet.Fields("tlamt").Value < 0 Then
                            TotalAmt = RecSet.Fields("tlamt").Value * -1
                        Else
                            TotalAmt = RecSet.Fields("tlamt").Value
                        End If
                    End If

                    Ditem(ColIndex) = RecSet.Fields("jobid").Value
                    ColIndex = ColIndex + 1

                    If Comp_CompanyDateTypeMatches() Then
                        Ditem(ColIndex) = GetEntryDate(CDate(RecSet.Fields("dated").Value))
                    Else
                        Ditem(ColIndex) = Format(RecSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColIndex = ColIndex + 1
                    If Comp_CompanyDateTypeMatches() Then
                        Ditem(ColIndex) = GetEntryDate(CDate(RecSet.Fields("duedated").Value))
                    Else
                        Ditem(ColIndex) = Format(RecSet.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    ColIndex = ColIndex + 1
                    Ditem(ColIndex) = MasterService.Vchtype2ShortName(CLng(RecSet.Fields("vchtype").Value))
                    ColIndex = ColIndex + 1
                    Ditem(ColIndex) = RecSet.Fields("Iname").Value

                    ColIndex = ColIndex + 1
                    ' In All mode, each unit block shows the adjusted quantity as a positive
                    ' number, then updates and shows that unit's running pending balance.
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(RecSet.Fields("munit").Value) Then Ditem(ColIndex) = RecSet.Fields("munit").Value
                        ColIndex = ColIndex + 1
                        'ord qty
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        'Adj
                        If RecSet.Fields("mqty1").Value < 0 Then
                            Ditem(ColIndex) = g(RecSet.Fields("mqty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("mqty1").Value * -1), 2)
                            ColIndex = ColIndex + 1
                        Else
                            Ditem(ColIndex) = g(RecSet.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("mqty1").Value), 2)
                            ColIndex = ColIndex + 1
                        End If

                        'Pend
                        If IsDBNull(RecSet.Fields("tlmqty1").Value) Then
                            TotalQty1 = 0
                        Else
                            ' The main-unit order total across the whole window, which is the
                            ' starting point of the main pending balance.
                            TotalQty1 = RecSet.Fields("tlmqty1").Value
                        End If

                        ' Flipping the field's sign in place turns the query's negated sum back
                        ' into the raw method 2 sum of v1, which is added to the balance next.
                        RecSet.Fields("mqty1").Value = RecSet.Fields("mqty1").Value * -1

                        ' On the first adjustment row, balance = order total + raw adjustment sum;
                        ' later rows add their raw sum to the carried balance. For example, with
                        ' an order total of 100 and raw sums of -30 and then -20, the rows show 70
                        ' and then 50.
                        If FirstTotalAdjQty1 = 0 Then
                            WholePend_Qty1 = CDbl(TotalQty1 + RecSet.Fields("mqty1").Value)
                            FirstTotalAdjQty1 = 1
                        Else
                            TotalAdjQty1 = CDbl(WholePend_Qty1 + RecSet.Fields("mqty1").Value)
                            WholePend_Qty1 = TotalAdjQty1
                        End If

                        ' Only the shown value is made positive. WholePend_Qty1 keeps its sign for
                        ' the next row and for the amount column at the end of the row.
                        If WholePend_Qty1 < 0 Then

                            Ditem(ColIndex) = g(WholePend_Qty1 * -1, 2)
                            ColIndex = ColIndex + 1
                        Else

                            Ditem(ColIndex) = g(WholePend_Qty1, 2)
                            ColIndex = ColIndex + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' On adjustment rows, price is the whole order value divided by the
                            ' whole ordered quantity, so 1000 / 100 gives 10. The cell stays blank
                            ' when there is no order total.
                            If Not IsDBNull(RecSet.Fields("tlmqty1").Value) Then Ditem(ColIndex) = g(TotalAmt / RecSet.Fields("tlmqty1").Value, 2)
                            ColIndex = ColIndex + 1
                        End If

                        ' unit
                        If Not IsDBNull(RecSet.Fields("aunit").Value) Then Ditem(ColIndex) = RecSet.Fields("aunit").Value
                        ColIndex = ColIndex + 1
                        'ord
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        ' adj
                        If RecSet.Fields("aqty1").Value < 0 Then
                            Ditem(ColIndex) = g(RecSet.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("aqty1").Value * -1), 2)
                            ColIndex = ColIndex + 1
                        Else
                            Ditem(ColIndex) = g(RecSet.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("aqty1").Value), 2)
                            ColIndex = ColIndex + 1
                        End If


                        ' The alternate unit repeats the main unit's steps with aqty1, tlaqty1,
                        ' FirstTotalAdjQty2 and WholePend_Qty2, including the in-place sign flip
                        ' before the balance update.
                        If IsDBNull(RecSet.Fields("tlaqty1").Value) Then
                            TotalQty2 = 0
                        Else
                            TotalQty2 = RecSet.Fields("tlaqty1").Value
                        End If

                        RecSet.Fields("aqty1").Value = RecSet.Fields("aqty1").Value * -1

                        If FirstTotalAdjQty2 = 0 Then
                            WholePend_Qty2 = CDbl(TotalQty2 + RecSet.Fields("aqty1").Value)
                            FirstTotalAdjQty2 = 1
                        Else
                            TotalAdjQty2 = CDbl(WholePend_Qty2 + RecSet.Fields("aqty1").Value)
                            WholePend_Qty2 = TotalAdjQty2
                        End If

                        If WholePend_Qty2 < 0 Then
                            Ditem(ColIndex) = g(WholePend_Qty2 * -1, 2)
                            ColIndex = ColIndex + 1
                        Else
                            Ditem(ColIndex) = g(WholePend_Qty2, 2)
                            ColIndex = ColIndex + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(RecSet.Fields("tlaqty1").Value) Then Ditem(ColIndex) = g(TotalAmt / RecSet.Fields("tlaqty1").Value, 2)
                            ColIndex = ColIndex + 1
                        End If

                        ' The sub unit block follows the same steps with sqty1, tlsqty1,
                        ' FirstTotalAdjQty3 and WholePend_Qty3.
                        If Not IsDBNull(RecSet.Fields("sunit").Value) Then Ditem(ColIndex) = RecSet.Fields("sunit").Value
                        ColIndex = ColIndex + 1
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1


                        If RecSet.Fields("sqty1").Value < 0 Then
                            Ditem(ColIndex) = g(RecSet.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("sqty1").Value * -1), 2)
                            ColIndex = ColIndex + 1
                        Else
                            Ditem(ColIndex) = g(RecSet.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0

                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("sqty1").Value), 2)
                            ColIndex = ColIndex + 1
                        End If
                        If IsDBNull(RecSet.Fields("tlsqty1").Value) Then
                            TotalQty3 = 0
                        Else
                            TotalQty3 = RecSet.Fields("tlsqty1").Value
                        End If
                        RecSet.Fields("sqty1").Value = RecSet.Fields("sqty1").Value * -1

                        If FirstTotalAdjQty3 = 0 Then
                            WholePend_Qty3 = CDbl(TotalQty3 + RecSet.Fields("sqty1").Value)
                            FirstTotalAdjQty3 = 1
                        Else
                            TotalAdjQty3 = CDbl(WholePend_Qty3 + RecSet.Fields("sqty1").Value)
                            WholePend_Qty3 = TotalAdjQty3
                        End If

                        ' As with the main balance, only the displayed sub balance is made
                        ' positive. WholePend_Qty3 keeps its sign for the next row.
                        If WholePend_Qty3 < 0 Then
                            Ditem(ColIndex) = g(WholePend_Qty3 * -1, 2)
                            ColIndex = ColIndex + 1
                        Else
                            Ditem(ColIndex) = g(WholePend_Qty3, 2)
                            ColIndex = ColIndex + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' The sub price also divides the whole order value, this time by the
                            ' sub unit's order total.
                            If Not IsDBNull(RecSet.Fields("tlsqty1").Value) Then Ditem(ColIndex) = g(TotalAmt / RecSet.Fields("tlsqty1").Value, 2)
                            ColIndex = ColIndex + 1

                        End If

                        ' The pending amount values the main pending balance at the average order
                        ' price. With an order value of 1000, an order total of 100 and a balance
                        ' of 70, it is 10 times 70, or 700. It goes into the footer slot that
                        ' order rows also add to.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(RecSet.Fields("tlmqty1").Value) Then Ditem(ColIndex) = g(TotalAmt / RecSet.Fields("tlmqty1").Value * WholePend_Qty1, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            If Not IsDBNull(RecSet.Fields("tlmqty1").Value) Then Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(TotalAmt / RecSet.Fields("tlmqty1").Value * WholePend_Qty1), 2)
                            ColIndex = ColIndex + 1
                        End If
                    Else

                        ' Single-unit adjustment rows follow the All mode steps once, using qty1,
                        ' tlqty1 and WholeOrd_Qty1.
                        If Not IsDBNull(RecSet.Fields("unit").Value) Then Ditem(ColIndex) = RecSet.Fields("unit").Value
                        ColIndex = ColIndex + 1
                        'ord
                        Ditem(ColIndex) = ""
                        ColIndex = ColIndex + 1

                        ' adj
                        If RecSet.Fields("qty1").Value < 0 Then
                            Ditem(ColIndex) = g(RecSet.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                            ColIndex = ColIndex + 1
                        Else
                            Ditem(ColIndex) = g(RecSet.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(RecSet.Fields("qty1").Value), 2)
                            ColIndex = ColIndex + 1
                        End If

                        ' TotalOrdQty1 first takes the whole-range order total. On later rows it
                        ' is reused as scratch for the new balance.
                        If IsDBNull(RecSet.Fields("tlqty1").Value) Then
                            TotalOrdQty1 = 0
                        Else
                            TotalOrdQty1 = RecSet.Fields("tlqty1").Value
                        End If

                        ' pend
                        RecSet.Fields("qty1").Value = RecSet.Fields("qty1").Value * -1

                        ' The sign of qty1 has just been flipped, so the balance adds the raw
                        ' method 2 sum. The first adjustment row seeds from the order total, and
                        ' later rows add to the carried balance.
                        If FirstTotalOrdQty1 = 0 Then
                            WholeOrd_Qty1 = CDbl(TotalOrdQty1 + RecSet.Fields("qty1").Value)
                            FirstTotalOrdQty1 = 1
                        Else
                            TotalOrdQty1 = CDbl(WholeOrd_Qty1 + RecSet.Fields("qty1").Value)
                            WholeOrd_Qty1 = TotalOrdQty1
                        End If

                        ' As with the sub balance, only the displayed value is made positive.
                        ' WholeOrd_Qty1 keeps its sign for the next row and the amount.
                        If WholeOrd_Qty1 < 0 Then
                            Ditem(ColIndex) = g(WholeOrd_Qty1 * -1, 2)
                            ColIndex = ColIndex + 1
                        Else
                            Ditem(ColIndex) = g(WholeOrd_Qty1, 2)
                            ColIndex = ColIndex + 1
                        End If
                        ' Price is the whole order value divided by the order total. Amount is
                        ' that price times the pending balance, and it is summed into the last
                        ' footer slot.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(RecSet.Fields("tlqty1").Value) Then Ditem(ColIndex) = g(TotalAmt / RecSet.Fields("tlqty1").Value, 2)
                            ColIndex = ColIndex + 1
                            If Not IsDBNull(RecSet.Fields("tlqty1").Value) Then Ditem(ColIndex) = g(TotalAmt / RecSet.Fields("tlqty1").Value * WholeOrd_Qty1, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = 0
                            If Not IsDBNull(RecSet.Fields("tlqty1").Value) Then Throw_Total_Footer(ColIndex) = g(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(TotalAmt / RecSet.Fields("tlqty1").Value * WholeOrd_Qty1), 2)
                            ColIndex = ColIndex + 1

                        End If

                    End If

                    ' Both kinds of row are added as they are read, so the list keeps the query's
                    ' date order.
                    Lvitem = New ListViewItem(Ditem)
                    Lvitem.Tag = RecSet.Fields("vchcode").Value & ";" & RecSet.Fields("series").Value & ";" & RecSet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lvitem)
                End If

                ' Advances only after the row is added. The loop ends at EOF or on abort.
                RecSet.MoveNext()
            End While
            ' The recordset is closed once after the loop, whether it ran to the end or was
            ' aborted.
            RecSet.Close()
        End If

        ' Runs on both paths, including the skip branch, so the list always ends in details view
        ' with grid lines and whole-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags are left True after every call. Because this method never clears reportAbort,
        ' a later build's loop exits on its first row unless reportAbort is set back to False
        ' before that call.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns True when the company date type setting equals viewdatetype. The report then formats
    ''' dates with GetEntryDate instead of day-month-year.
    ''' </summary>
    Private Function Comp_CompanyDateTypeMatches() As Boolean
        Return AppGlobals.Comp_CompanyDateType = viewdatetype
    End Function

End Class
