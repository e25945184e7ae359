' Builds a pending-quantity report for one reference number of either sale quotations or indents,
' filling a ListView with one row per original or adjusting voucher line. The filter values come
' in by position in ReportFilters. The method lays out the columns, composes a two-branch UNION
' ALL query over vchitemref and walks the resulting ADODB recordset in date order. Original rows
' (method 1) show their quantity and rate, and adjusting rows (method 2) show the adjusted
' quantity and a pending balance carried from row to row in local variables. Column totals
' accumulate in the caller's Throw_Total_Footer array, and both exit paths set the AppGlobals
' tmpentercnt and reportAbort flags and hide the progress bar.
Partial Public Class MixReport3
    ''' <summary>
    ''' ReportFilters is read by index: 0 party name, 1 reference number, 2 item name, 3 and 4 the
    ''' from and to dates, 5 the date basis ("Due" or any other value), 6 the unit mode ("All",
    ''' "Main", "Alternate" or "Sub"), 7 the price switch ("Y"), 8 refcode, 9 rectype, 10 MC name
    ''' and 11 bin name. Throw_Total_Footer is indexed by list column position, so its slots line up
    ''' with MastList columns.
    ''' </summary>
    Sub loadSaleQuotationsItemWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim reccnt_I As Integer
        Dim VchCategory As Long
        Dim PartyCode As Long
        Dim ReportSettingsFilter As String
        Dim ColCounter As Integer
        Dim lst As ListViewItem
        ' The names ending in 1 (tlqty1, tlmqty1, tlaqty1, tlsqty1) act as first-adjusting-row
        ' flags, and tlqty, tlmqty, tlaqty and tlsqty carry the pending balance from one method 2
        ' row to the next. They are locals, separate from the recordset columns that share some of
        ' these names.
        Dim tlqty, tlqty1, tlrate, pqref As Double
        Dim p_Ref1, ref_amt As Double
        Dim tlmqty, tlmqty1, tlmrate, pref As Double
        Dim tlaqty, tlaqty1, tlarate, paref As Double
        Dim tlsqty, tlsqty1, tlsrate, psref As Double
        ' mprice, aprice, sprice and Refqty hold the per-row price cell for each unit group and
        ' are reset to zero at the start of every row.
        Dim mprice, aprice, sprice, Refqty As Double
        Dim costvch As Long
        Dim Vchtype As Long
        ' ReportReload is set True further down and passed ByRef, so once a load has run, a later
        ' call made with RefreshReport checked and the flag still True returns here without
        ' touching the list. It does the same end-of-report work as the normal exit: it sets both
        ' global flags, hides the bar and pumps messages.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded before any work starts, so the early-exit test above sees
        ' True on the next call.
        ReportReload = True
        ' The rectype in filter 9 picks the heading, the voucher category used in every "vchtype
        ' in(...)" clause, and the master type used to look up the party. Any value other than 10
        ' or 1 leaves VchCategory and PartyCode at their default of zero.
        If ReportFilters(9) = 10 Then
            LableHading.Text = "Pending Indent Details"
            VchCategory = 31
            ' The party name is turned into a code with master type 11 for indents and master type
            ' 2 for quotations. The code goes into the outer WHERE of both query branches.
            PartyCode = MasterData.MasterName2Code(ReportFilters(0), 11, 0)
        ElseIf ReportFilters(9) = 1 Then
            LableHading.Text = "Pending Sale Quotation Details"
            VchCategory = 26
            PartyCode = MasterData.MasterName2Code(ReportFilters(0), 2, 0)
        End If
        ' The old rows and columns are removed before the new layout is built, because the column
        ' set changes with the unit mode and the configuration switches.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The footer array is handed over here before any totals are added. The loop then treats
        ' any blank slot as zero and adds to it, so a slot left over from an earlier run would
        ' carry into this one.
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The five fixed columns take indices 0 to 4, in the same order the loop fills
        ' ExeColumnData for both row kinds.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        ' In the "All" layout each enabled unit group takes four columns plus an optional Price.
        ' With alternate and sub units on and prices shown, Main takes columns 5 to 9, Alt takes
        ' 10 to 14, and Sub takes 15 to 20, including its Amount. That makes 21 columns in all.
        If ReportFilters(6) = "All" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
            End If
            ' The same AltQtyDecimal = -1 test guards the alternate cells in both loop branches,
            ' which keeps headers and cells at the same positions.
            If objConfig.AltQtyDecimal = -1 Then
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
            End If
            ' In the "All" layout the Amount column is added only here, inside the sub-unit group
            ' and only when prices are shown.
            If objConfig.SubUnitDecimal = -1 Then
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
        Else
            ' Every mode except "All" uses one unit group: Units 5, Qty 6, Adj. Qty 7, Pending Qty
            ' 8, then Price 9 and Amount 10 when filter 7 is "Y".
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If
        ' When the company uses the alternate date type, the range is shown through
        ' ShowDateAsperDateType; otherwise it is shown as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = AltDateType Then
            Lbl_Header2.Text = "From : " & ShowDateAsperDateType(CDate(ReportFilters(3))) & " To : " & ShowDateAsperDateType(CDate(ReportFilters(4)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The headers show the filter names as entered, not the codes looked up from them.
        Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
        Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
        Dim AddedDateCondition As String
        ' AddedDateCondition is written against alias ip and appended inside every correlated
        ' subquery. This keeps each sum on the same date field (duedate for "Due", dated
        ' otherwise) and the same from and to range as the outer rows.
        If ReportFilters(5) = "Due" Then
            AddedDateCondition = " and ip.duedate>=" & CodeDate(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & CodeDate(CDate(ReportFilters(4)), 0, False) & ""
        Else
            AddedDateCondition = " and ip.dated>=" & CodeDate(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & CodeDate(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' One 41-slot array is reused for every row and becomes the cells of each ListViewItem.
        Dim ExeColumnData(40) As String
        Dim RefCode As Long = -1
        ' The first branch returns the original lines (method 1) of the chosen category. Each row
        ' carries its key columns, the voucher series from tran1, and the item and party names
        ' from master1.
        ReportSettingsFilter = "select " & _
        "dated," & _
        "itemsrno," & _
         "srno," & _
        "refcode," & _
        "refno," & _
        "duedate," & _
        "itemcode," & _
        "bincode," & _
        "mccode," & _
        "method," & _
        "partycode," & _
        "vchcode," & _
        "vchno," & _
        "vchtype," & _
        "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
        "(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        ReportSettingsFilter += "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

        ' The "0 as tlmqty1, 0 as pmqty1" placeholders exist because UNION ALL pairs columns by
        ' position. The first branch has to produce the same count and order of columns as the
        ' second branch, which computes real values there.
        If ReportFilters(6) = "All" Then
            ' mqty1 sums Mainqty over every method 1 line of the category that matches the item,
            ' MC, bin, refcode, rectype and date range. It is not limited to the current row's
            ' voucher, so every original row with the same item shows the same total.
            ReportSettingsFilter += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' The unit name comes from the item's master row (mastertype 6): its v1 field is the
            ' code of the main unit's master record. The alternate and sub units below use v4 and
            ' v8.
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            ReportSettingsFilter += " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as aqty1,0 as tlaqty1,0 as paqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            ReportSettingsFilter += " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as sqty1,0 as tlsqty1,0 as psqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' The single-unit modes alias their sum and unit name as qty1 and unit. The loop then
            ' reads the same field names whichever of Main, Alternate or Sub was chosen.
            ReportSettingsFilter += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as qty1,0 as tlqty1,0 as pqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            ReportSettingsFilter += " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as qty1,0 as tlqty1,0 as pqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            ReportSettingsFilter += " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as qty1,0 as tlqty1,0 as pqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt is the total amount of the matching original lines, with the same criteria as the
        ' quantity sums. tlamt is a zero placeholder for the second branch.
        ReportSettingsFilter += " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as amt,0 as tlamt"
        ' The outer date filter uses the same field and range as AddedDateCondition, so the rows
        ' listed and the sums beside them cover one period.
        If ReportFilters(5) = "Due" Then
            ReportSettingsFilter += "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(" & VchCategory & ") and  duedate>=" & CodeDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CodeDate(CDate(ReportFilters(4)), 0, False) & ""
        Else
            ReportSettingsFilter += "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(" & VchCategory & ") and  dated>=" & CodeDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CodeDate(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' The item, MC and bin names are turned into codes with master types 6, 11 and 130. The
        ' same MC and bin lookups are repeated inside every subquery.
        ReportSettingsFilter += " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        ReportSettingsFilter += " and partycode = " & PartyCode & ""
        ' Apostrophes in the reference number are doubled so the value stays inside its SQL string
        ' literal. For example, A'1 becomes 'A''1'.
        ReportSettingsFilter += " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
        ' The grouping collapses lines that share every key column into one result row, and the
        ' subqueries then total across them.
        ReportSettingsFilter += " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype "
        ' UNION ALL keeps both branches' rows without removing duplicates, so an original line and
        ' an adjustment with equal values both appear.
        ReportSettingsFilter += " union all "
        ' The second branch returns the adjusting lines (method 2). Its outer WHERE has no vchtype
        ' category test, so adjustments made from any voucher type against this reference are
        ' listed.
        ReportSettingsFilter += " select " & _
        "dated," & _
        "itemsrno," & _
         "srno," & _
        "refcode," & _
        "refno," & _
        "duedate," & _
        "itemcode," & _
        "bincode," & _
        "mccode," & _
        "method," & _
        "partycode," & _
        "vchcode," & _
        "vchno," & _
        "vchtype," & _
        "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
        "(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        ReportSettingsFilter += "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "All" Then
            ' mqty1 here is the negated Mainqty sum of the method 2 lines of this row's own
            ' voucher (ip.vchcode = vchitemref.vchcode). The loop shows it made positive in the
            ' Adj. Qty column.
            ReportSettingsFilter += " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & AddedDateCondition & " ) as mqty1,"
            ' tlmqty1 repeats the first branch's total of original lines. The loop uses it as the
            ' starting pending balance and as the divisor for the average rate.
            ReportSettingsFilter += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as tlmqty1,"
            ' pmqty1 sums this voucher's lines with no method test, so both original and adjusting
            ' lines of the same vchcode are counted.
            ReportSettingsFilter += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "" & AddedDateCondition & ") as pmqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            ReportSettingsFilter += " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & AddedDateCondition & " ) as aqty1,"
            ReportSettingsFilter += " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as tlaqty1,"
            ReportSettingsFilter += " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "" & AddedDateCondition & ") as paqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            ReportSettingsFilter += " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & AddedDateCondition & " ) as sqty1,"
            ReportSettingsFilter += " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as tlsqty1,"
            ReportSettingsFilter += " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "" & AddedDateCondition & ") as psqty1,"
            ' The alternate and sub blocks above follow the main block exactly, but read AltQty or
            ' SubQty and take their unit names from v4 or v8.
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' For a single unit mode, qty1, tlqty1 and pqty1 play the roles that mqty1, tlmqty1
            ' and pmqty1 play in the "All" layout.
            ReportSettingsFilter += " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & AddedDateCondition & " ) as qty1,"
            ReportSettingsFilter += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as tlqty1,"
            ReportSettingsFilter += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "" & AddedDateCondition & ") as pqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            ReportSettingsFilter += " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & AddedDateCondition & " ) as qty1,"
            ReportSettingsFilter += " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as tlqty1,"
            ReportSettingsFilter += " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "" & AddedDateCondition & ") as pqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            ReportSettingsFilter += " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & AddedDateCondition & " ) as qty1,"
            ReportSettingsFilter += " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as tlqty1,"
            ReportSettingsFilter += " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "" & AddedDateCondition & ") as pqty1,"
            ReportSettingsFilter += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt is this voucher's adjusted amount, negated. tlamt is the total amount of all
        ' original lines, and the loop reads it as p_Ref1 to work out the average rate.
        ReportSettingsFilter += " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & AddedDateCondition & " ) as amt,"
        ReportSettingsFilter += " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchCategory & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & AddedDateCondition & " ) as tlamt"
        ' Method 2 rows face the same date basis and range as method 1 rows, but no category test.
        If ReportFilters(5) = "Due" Then
            ReportSettingsFilter += "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and  duedate>=" & CodeDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CodeDate(CDate(ReportFilters(4)), 0, False) & ""
        Else
            ReportSettingsFilter += "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & CodeDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CodeDate(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ReportSettingsFilter += " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        ReportSettingsFilter += " and partycode = " & PartyCode & ""
        ReportSettingsFilter += " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
        ' The ORDER BY applies to the combined result, so original and adjusting rows interleave
        ' by date, then voucher code. The running pending balance therefore follows that order.
        ReportSettingsFilter += " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"

        ' All running values start at zero. The four first-row flags must be zero so that the
        ' first adjusting row seeds its balance from the original total.
        tlqty = 0
        tlqty1 = 0
        tlrate = 0
        pqref = 0
        p_Ref1 = 0
        ref_amt = 0
        tlmqty = 0
        tlmqty1 = 0
        tlmrate = 0
        pref = 0
        tlaqty = 0
        tlaqty1 = 0
        tlarate = 0
        paref = 0
        tlsqty = 0
        tlsqty1 = 0
        tlsrate = 0
        psref = 0
        mprice = 0
        aprice = 0
        sprice = 0
        Refqty = 0

        Dim aprec As New ADODB.Recordset
        ' The recordset holds both branches' rows in the order set above and is walked once, front
        ' to back.
        aprec = AppGlobals.RunSqlQueryReturn(ReportSettingsFilter, 1)
        ' The counter starts at 1 and is raised after each bar update. With 4 records the bar
        ' reads 25, 50, 75 and then 100.
        reccnt_I = 1
        Do While aprec.EOF = False
            PrgressBar.Value = (reccnt_I / aprec.RecordCount) * 100
            reccnt_I += 1
            ' Slots 0 to 37 are blanked each row so that cells a row leaves unwritten, such as the
            ' Adj. and Pending cells on original rows, do not keep the previous row's text.
            ExeColumnData(0) = ""
            ExeColumnData(1) = ""
            ExeColumnData(2) = ""
            ExeColumnData(3) = ""
            ExeColumnData(4) = ""
            ExeColumnData(5) = ""
            ExeColumnData(6) = ""
            ExeColumnData(7) = ""
            ExeColumnData(8) = ""
            ExeColumnData(9) = ""
            ExeColumnData(10) = ""
            ExeColumnData(11) = ""
            ExeColumnData(12) = ""
            ExeColumnData(13) = ""
            ExeColumnData(14) = ""
            ExeColumnData(15) = ""
            ExeColumnData(16) = ""
            ExeColumnData(17) = ""
            ExeColumnData(18) = ""
            ExeColumnData(19) = ""
            ExeColumnData(20) = ""
            ExeColumnData(21) = ""
            ExeColumnData(22) = ""
            ExeColumnData(23) = ""
            ExeColumnData(24) = ""
            ExeColumnData(25) = ""
            ExeColumnData(26) = ""
            ExeColumnData(27) = ""
            ExeColumnData(28) = ""
            ExeColumnData(29) = ""
            ExeColumnData(30) = ""
            ExeColumnData(31) = ""
            ExeColumnData(32) = ""
            ExeColumnData(33) = ""
            ExeColumnData(34) = ""
            ExeColumnData(35) = ""
            ExeColumnData(36) = ""
            ExeColumnData(37) = ""
            ' The price holders and the column counter are reset per row. ColCounter always
            ' restarts at 0, so each cell lands at the same index as its header.
            mprice = 0
            aprice = 0
            sprice = 0
            Refqty = 0
            ColCounter = 0
            ' Method 1 rows are original lines and take the first display path. Every other row,
            ' which here means method 2 adjusting lines, takes the Else path.
            If aprec.Fields("method").Value = 1 Then
                ' ref_amt is the absolute original amount, or 0 when the sum is NULL because no
                ' lines matched.
                If IsDBNull(aprec.Fields("amt").Value) Then
                    ref_amt = 0
                Else
                    If aprec.Fields("amt").Value < 0 Then
                        ref_amt = aprec.Fields("amt").Value * -1
                    Else
                        ref_amt = aprec.Fields("amt").Value
                    End If
                End If
                ExeColumnData(ColCounter) = aprec.Fields("refno").Value
                ColCounter = ColCounter + 1
                ExeColumnData(ColCounter) = Format(aprec.Fields("dated").Value, "dd-MM-yyyy")
                ColCounter = ColCounter + 1
                ' A negative voucher code makes the reference number appear in the Vch. No. column
                ' instead of vchno.
                If aprec.Fields("vchcode").Value < 0 Then
                    ExeColumnData(ColCounter) = Trim(aprec.Fields("refno").Value)
                    ColCounter = ColCounter + 1
                Else
                    ExeColumnData(ColCounter) = Trim(aprec.Fields("vchno").Value)
                    ColCounter = ColCounter + 1
                End If
                ' The voucher type code is shown through its short name from MasterData.
                ExeColumnData(ColCounter) = MasterData.Vchtype2ShortName(aprec.Fields("vchtype").Value)
                ColCounter = ColCounter + 1
                ExeColumnData(ColCounter) = aprec.Fields("pname").Value
                ColCounter = ColCounter + 1
                If ReportFilters(6) = "All" Then
                    ExeColumnData(ColCounter) = aprec.Fields("munit").Value
                    ColCounter = ColCounter + 1
                    ' Footer totals are kept as strings. A blank slot is first set to 0, then the
                    ' string plus the Double is added numerically and stored back through
                    ' FormatDecimal with 2. For example, rows of 12.5 and 3 in the same column add
                    ' up to 15.5 before formatting.
                    ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("mqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("mqty1").Value), 2)
                    ColCounter = ColCounter + 1
                    ' Original rows leave Adj. Qty and Pending Qty blank. Only adjusting rows fill
                    ' those two columns.
                    ExeColumnData(ColCounter) = ""
                    ColCounter = ColCounter + 1
                    ExeColumnData(ColCounter) = ""
                    ColCounter = ColCounter + 1
                    If ReportFilters(7) = "Y" Then
                        ' The price is the original amount over the total main quantity, made
                        ' positive. For example, 500 over 10 gives 50.
                        mprice = ref_amt / aprec.Fields("mqty1").Value
                        If mprice < 0 Then
                            mprice = mprice * -1
                        End If
                        ExeColumnData(ColCounter) = FormatDecimal(mprice, 2)
                        ColCounter = ColCounter + 1
                    End If

                    ' The alternate cells are written under the same configuration test that added
                    ' their headers, so the positions stay matched.
                    If objConfig.AltQtyDecimal = -1 Then
                        ExeColumnData(ColCounter) = aprec.Fields("aunit").Value
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("aqty1").Value), 2)
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = ""
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = ""
                        ColCounter = ColCounter + 1
                        If ReportFilters(7) = "Y" Then
                            aprice = ref_amt / aprec.Fields("aqty1").Value
                            If aprice < 0 Then
                                aprice = aprice * -1
                            End If
                            ExeColumnData(ColCounter) = FormatDecimal(aprice, 2)
                            ColCounter = ColCounter + 1
                        End If
                    End If

                    ' The sub-unit cells follow the same pattern. They end with the Amount cell,
                    ' which is the one amount column of the "All" layout.
                    If objConfig.SubUnitDecimal = -1 Then
                        ExeColumnData(ColCounter) = aprec.Fields("sunit").Value
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("sqty1").Value), 2)
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = ""
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = ""
                        ColCounter = ColCounter + 1
                        If ReportFilters(7) = "Y" Then
                            sprice = ref_amt / aprec.Fields("sqty1").Value
                            If sprice < 0 Then
                                sprice = sprice * -1
                            End If
                            ExeColumnData(ColCounter) = FormatDecimal(sprice, 2)
                            ColCounter = ColCounter + 1
                            ' The original row's Amount is its absolute total amount, and it is
                            ' added into the footer at this column.
                            ExeColumnData(ColCounter) = FormatDecimal(ref_amt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + (ref_amt), 2)

                            ColCounter = ColCounter + 1
                        End If
                    End If
                Else
                    ' The single-unit path fills Units, Qty, two blanks, and then Price and Amount
                    ' when filter 7 is "Y".
                    ExeColumnData(ColCounter) = aprec.Fields("unit").Value
                    ColCounter = ColCounter + 1
                    ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("qty1").Value), 2)
                    ColCounter = ColCounter + 1
                    ExeColumnData(ColCounter) = ""
                    ColCounter = ColCounter + 1
                    ExeColumnData(ColCounter) = ""
                    ColCounter = ColCounter + 1
                    If ReportFilters(7) = "Y" Then
                        ' Refqty holds the price here: the original amount over qty1, made
                        ' positive.
                        Refqty = ref_amt / aprec.Fields("qty1").Value
                        If Refqty < 0 Then
                            Refqty = Refqty * -1
                        End If
                        ExeColumnData(ColCounter) = FormatDecimal(Refqty, 2)
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = FormatDecimal(ref_amt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + (ref_amt), 2)
                        ColCounter = ColCounter + 1
                    End If
                End If
                ' The whole 41-slot array becomes the item. The first slot is the item text and
                ' the rest become subitems.
                lst = New ListViewItem(ExeColumnData)
                ' The tag packs the voucher code, series and voucher type as
                ' "vchcode;series;vchtype;", with a trailing semicolon.
                lst.Tag = aprec.Fields("vchcode").Value & ";" & aprec.Fields("series").Value & ";" & aprec.Fields("vchtype").Value & ";"
                MastList.Items.Add(lst)
            Else
                ' For adjusting rows the rate comes from p_Ref1, the absolute total amount of the
                ' original lines (tlamt), not from this voucher's own amount.
                If IsDBNull(aprec.Fields("tlamt").Value) Then
                    p_Ref1 = 0
                Else
                    If aprec.Fields("tlamt").Value < 0 Then
                        p_Ref1 = aprec.Fields("tlamt").Value * -1
                    Else
                        p_Ref1 = aprec.Fields("tlamt").Value
                    End If
                End If

                ' The fixed five columns are filled the same way as for original rows.
                ExeColumnData(ColCounter) = aprec.Fields("refno").Value
                ColCounter = ColCounter + 1
                ExeColumnData(ColCounter) = Format(aprec.Fields("dated").Value, "dd-MM-yyyy")
                ColCounter = ColCounter + 1
                If aprec.Fields("vchcode").Value < 0 Then
                    ExeColumnData(ColCounter) = Trim(aprec.Fields("refno").Value)
                    ColCounter = ColCounter + 1
                Else
                    ExeColumnData(ColCounter) = Trim(aprec.Fields("vchno").Value)
                    ColCounter = ColCounter + 1
                End If
                ExeColumnData(ColCounter) = MasterData.Vchtype2ShortName(aprec.Fields("vchtype").Value)
                ColCounter = ColCounter + 1
                ExeColumnData(ColCounter) = aprec.Fields("pname").Value
                ColCounter = ColCounter + 1
                If ReportFilters(6) = "All" Then
                    ExeColumnData(ColCounter) = aprec.Fields("munit").Value
                    ColCounter = ColCounter + 1
                    ' Adjusting rows leave Main Qty blank and put their quantity in the Adj. Qty
                    ' column.
                    ExeColumnData(ColCounter) = ""
                    ColCounter = ColCounter + 1
                    ' mqty1 is shown and totalled as a positive number whatever its sign.
                    If aprec.Fields("mqty1").Value < 0 Then
                        ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("mqty1").Value * -1), 2)
                        ColCounter = ColCounter + 1
                    Else
                        ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("mqty1").Value), 2)
                        ColCounter = ColCounter + 1
                    End If
                    ' pref is the total original main quantity, or 0 when no original line
                    ' matched.
                    If IsDBNull(aprec.Fields("tlmqty1").Value) Then
                        pref = 0
                    Else
                        pref = aprec.Fields("tlmqty1").Value
                    End If
                    ' The field is negated in place, turning it back into the raw Mainqty sum of
                    ' this voucher's method 2 lines. That flipped value feeds the balance below.
                    aprec.Fields("mqty1").Value = aprec.Fields("mqty1").Value * -1
                    ' The first adjusting row seeds the balance from the original total, and later
                    ' rows add to the carried figure. For example, if the raw sum is -4, mqty1
                    ' arrives as 4, shows as 4.00 in Adj., flips back to -4, and an original total
                    ' of 10 leaves a balance of 6.
                    If tlmqty1 = 0 Then
                        tlmqty = pref + aprec.Fields("mqty1").Value
                        tlmqty1 = 1
                    Else
                        tlmrate = tlmqty + aprec.Fields("mqty1").Value
                        tlmqty = tlmrate
                    End If
                    ' The pending balance is shown positive, but tlmqty itself keeps its sign for
                    ' the next row.
                    If tlmqty < 0 Then
                        ExeColumnData(ColCounter) = FormatDecimal(tlmqty * -1, 2)
                        ColCounter = ColCounter + 1
                    Else
                        ExeColumnData(ColCounter) = FormatDecimal(tlmqty, 2)
                        ColCounter = ColCounter + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ' The adjusting row's price is the average original rate: total original
                        ' amount over total original main quantity, made positive.
                        mprice = p_Ref1 / aprec.Fields("tlmqty1").Value
                        If mprice < 0 Then mprice = mprice * -1
                        ExeColumnData(ColCounter) = FormatDecimal(mprice, 2)
                        ColCounter = ColCounter + 1

                    End If
                    If objConfig.AltQtyDecimal = -1 Then
                        ExeColumnData(ColCounter) = aprec.Fields("aunit").Value
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = ""
                        ColCounter = ColCounter + 1
                        If aprec.Fields("aqty1").Value < 0 Then
                            ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("aqty1").Value * -1), 2)
                            ColCounter = ColCounter + 1
                        Else
                            ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("aqty1").Value), 2)
                            ColCounter = ColCounter + 1
                        End If
                        ' paref is the total original alternate quantity, or 0 when NULL. It seeds
                        ' tlaqty on the first adjusting row.
                        If IsDBNull(aprec.Fields("tlaqty1").Value) Then
                            paref = 0
                        Else
                            paref = aprec.Fields("tlaqty1").Value
                        End If
                        ' As with the main group, the alternate field is flipped back to the raw
                        ' sum before it is added to the balance.
                        aprec.Fields("aqty1").Value = aprec.Fields("aqty1").Value * -1
                        ' The alternate balance uses its own first-row flag, tlaqty1, separate
                        ' from the main group's flag.
                        If tlaqty1 = 0 Then
                            tlaqty = paref + aprec.Fields("aqty1").Value
                            tlaqty1 = 1
                        Else
                            tlarate = tlaqty + aprec.Fields("aqty1").Value
                            tlaqty = tlarate
                        End If
                        If tlaqty < 0 Then
                            tlaqty = tlaqty * -1
                            ExeColumnData(ColCounter) = FormatDecimal(tlaqty, 2)
                            ColCounter = ColCounter + 1
                        Else
                            ExeColumnData(ColCounter) = FormatDecimal(tlaqty, 2)
                            ColCounter = ColCounter + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The alternate price is the total original amount over the total
                            ' original alternate quantity, made positive.
                            aprice = p_Ref1 / aprec.Fields("tlaqty1").Value
                            If aprice < 0 Then aprice = aprice * -1
                            ExeColumnData(ColCounter) = FormatDecimal(aprice, 2)
                            ColCounter = ColCounter + 1
                        End If
                    End If
                    If objConfig.SubUnitDecimal = -1 Then
                        ExeColumnData(ColCounter) = aprec.Fields("sunit").Value
                        ColCounter = ColCounter + 1
                        ExeColumnData(ColCounter) = ""
                        ColCounter = ColCounter + 1
                        If aprec.Fields("sqty1").Value < 0 Then
                            ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("sqty1").Value * -1), 2)
                            ColCounter = ColCounter + 1
                        Else
                            ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("sqty1").Value), 2)
                            ColCounter = ColCounter + 1
                        End If
                        ' psref is the total original sub quantity, or 0 when NULL. It seeds
                        ' tlsqty on the first adjusting row.
                        If IsDBNull(aprec.Fields("tlsqty1").Value) Then
                            psref = 0
                        Else
                            psref = aprec.Fields("tlsqty1").Value
                        End If
                        ' The sub-unit field is flipped back to its raw sum before it is used in
                        ' the balance.
                        aprec.Fields("sqty1").Value = aprec.Fields("sqty1").Value * -1
                        ' The sub-unit balance runs on its own flag, tlsqty1, and its own carried
                        ' value, tlsqty.
                        If tlsqty1 = 0 Then
                            tlsqty = psref + aprec.Fields("sqty1").Value
                            tlsqty1 = 1
                        Else
                            tlsrate = tlsqty + aprec.Fields("sqty1").Value
                            tlsqty = tlsrate
                        End If
                        If tlsqty < 0 Then
                            tlsqty = tlsqty * -1
                            ExeColumnData(ColCounter) = FormatDecimal(tlsqty, 2)
                            ColCounter = ColCounter + 1
                        Else
                            ExeColumnData(ColCounter) = FormatDecimal(tlsqty, 2)
                            ColCounter = ColCounter + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The sub price is the total original amount over the total original
                            ' sub quantity, made positive.
                            sprice = p_Ref1 / aprec.Fields("tlsqty1").Value
                            If sprice < 0 Then sprice = sprice * -1
                            ExeColumnData(ColCounter) = FormatDecimal(sprice, 2)
                            ColCounter = ColCounter + 1
                        End If
                    End If
                    ' The pending amount is the average main rate times the pending main balance.
                    ' For example, 500 over 10 times 6 gives 300. It is added into the footer at
                    ' this column.
                    ExeColumnData(ColCounter) = FormatDecimal((p_Ref1 / aprec.Fields("tlmqty1").Value) * tlmqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl((p_Ref1 / aprec.Fields("tlmqty1").Value) * tlmqty), 2)
                    ColCounter = ColCounter + 1
                Else
                    ' The single-unit adjusting path shows the unit, a blank Qty, and the adjusted
                    ' quantity in Adj. Qty.
                    ExeColumnData(ColCounter) = aprec.Fields("unit").Value
                    ColCounter = ColCounter + 1
                    ExeColumnData(ColCounter) = ""
                    ColCounter = ColCounter + 1
                    ' qty1 is displayed and totalled as a positive number. Unlike the "All" path,
                    ' the field is not flipped back before the balance step.
                    If aprec.Fields("qty1").Value < 0 Then
                        ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("qty1").Value * -1), 2)
                        ColCounter = ColCounter + 1
                    Else
                        ExeColumnData(ColCounter) = FormatDecimal(aprec.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl(aprec.Fields("qty1").Value), 2)
                        ColCounter = ColCounter + 1
                    End If

                    ' pqref is the total original quantity for the chosen unit, or 0 when NULL.
                    If IsDBNull(aprec.Fields("tlqty1").Value) Then
                        pqref = 0
                    Else
                        pqref = aprec.Fields("tlqty1").Value
                    End If
                    ' tlqty1 is the local first-row flag, not the recordset column. The first
                    ' adjusting row seeds the balance from the original total pqref, and each
                    ' later adjusting row takes its adjusted quantity (shown positive) off the
                    ' carried balance, as the All layout does.
                    If tlqty1 = 0 Then
                        ' With an original total of 10 and adjusting rows of 4 and then 3, the
                        ' balance goes from 10 - 4 = 6 to 6 - 3 = 3.
                        tlqty = pqref - aprec.Fields("qty1").Value
                        tlqty1 = 1
                    Else
                        tlrate = tlqty - aprec.Fields("qty1").Value
                        tlqty = tlrate
                    End If
                    ' A negative balance is made positive before it is displayed.
                    If tlqty < 0 Then
                        tlqty = tlqty * -1
                        ExeColumnData(ColCounter) = FormatDecimal(tlqty, 2)
                        ColCounter = ColCounter + 1
                    Else
                        ExeColumnData(ColCounter) = FormatDecimal(tlqty, 2)
                        ColCounter = ColCounter + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ' The price is the total original amount over the total original quantity,
                        ' made positive.
                        Refqty = p_Ref1 / aprec.Fields("tlqty1").Value
                        If Refqty < 0 Then Refqty = Refqty * -1
                        ExeColumnData(ColCounter) = FormatDecimal(Refqty, 2)
                        ColCounter = ColCounter + 1
                        ' The pending amount is the average rate times the pending balance. With
                        ' 500 over 10 and a balance of 3, it shows 150 and is added into the
                        ' footer.
                        ExeColumnData(ColCounter) = FormatDecimal((p_Ref1 / aprec.Fields("tlqty1").Value) * tlqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = FormatDecimal((Throw_Total_Footer(ColCounter)) + CDbl((p_Ref1 / aprec.Fields("tlqty1").Value) * tlqty), 2)
                        ColCounter = ColCounter + 1
                    End If
                End If
                ' The adjusting row is added with the same tag format as an original row.
                lst = New ListViewItem(ExeColumnData)
                lst.Tag = aprec.Fields("vchcode").Value & ";" & aprec.Fields("series").Value & ";" & aprec.Fields("vchtype").Value & ";"
                MastList.Items.Add(lst)
            End If
            ' Moving to the next record is what lets the loop reach EOF and stop.
            aprec.MoveNext()
        Loop

        ' Display settings are applied after all rows are added, giving a details view with grid
        ' lines and whole-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The normal exit sets the same global flags and hides the bar, just as the early return
        ' does.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
