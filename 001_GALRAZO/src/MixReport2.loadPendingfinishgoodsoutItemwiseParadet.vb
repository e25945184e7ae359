' Builds the item-wise pending finished-goods-out report for one party, job and item into a
' ListView. Filters come from ReportFilters, which set the columns and header labels. One SQL
' statement then returns two kinds of row: the first half returns order rows (method 1) and the
' second half returns adjustment rows (method 2). Rows are sorted so that an order row comes
' before adjustments of the same date and job. Each row becomes one list line. Adjustment lines
' also carry a running pending balance that runs through the whole result, and every quantity
' column is added into Throw_Total_Footer at its column index.
Partial Public Class MixReport2

    ''' <summary>
    ''' Fills MastList with the report. When RefreshReport is checked and ReportReload is already
    ''' True, it only ends the run and runs no query. ReportFilters is read by position: 0 party
    ''' name, 1 job id, 2 item name, 3 and 4 the from and to dates, 5 "Due" to filter on due date
    ''' instead of voucher date, 6 the unit mode ("All", "Main", "Alternate" or "Sub"), 7 the record
    ''' type, and 8 to 12 the five parameter values. Throw_Total_Footer is indexed by list column.
    ''' Totals go to entries 6, 7, 10, 11, 14 and 15 in All mode, and to 6 and 7 otherwise.
    ''' </summary>
    Public Sub loadPendingfinishgoodsoutItemwiseParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Both conditions must hold to skip the build. The skip path only sets the shared flags
        ' and hides the progress bar, but the list styling after the End If still runs.
        ' ReportReload is set True on every build, so a later call with the box checked and the
        ' same variable skips the build.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' DoEvents lets the form process its pending messages, so the hidden progress bar and
            ' the list repaint at once.
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents()
        Else
            ' Records that a build has run, which the check above reads on the next call through
            ' this ByRef argument.
            ReportReload = True
        Dim vchtype As String
        Dim q As String
        Dim itemgrpd As MasterConfig.udtMasterItemGrp
        ' One row buffer with 41 entries, reused for every list line. Each index matches a list
        ' column.
        Dim tstring(0 To 40) As String
        Dim litem As System.Windows.Forms.ListViewItem
        Dim para, parano As Integer
        Dim ds, ds1 As Long
        Dim ParaFilter, Sql As String
        Dim RecType As String


        ' Balance state for the adjustment rows. In single-unit modes, TQty1 carries the pending
        ' balance, Qty1 is used only as a "seeded" flag, and Pendqty1 holds the step value. In All
        ' mode, each unit has its own set: Pend*qty1 is the balance, inus*qty1 is the flag and
        ' T*qty1 is the step value.
        Dim TQty1 As Double
        Dim Qty1 As Double
        Dim Pendqty1 As Double
        Dim EnterQty1 As Double
        Dim MQty1 As Double
        Dim Aqty1 As Double
        Dim Pendmqty1 As Double
        Dim inusmqty1 As Double
        Dim TMqty1 As Double
        Dim EnterMQty1 As Double
        Dim Pendaqty1 As Double
        Dim inusaqty1 As Double
        Dim TAqty1 As Double
        Dim EnterAQty1 As Double
        Dim Pendsqty1 As Double
        Dim inussqty1 As Double
        Dim TSqty1 As Double
        Dim EntersQty1 As Double

        ' Voucher types that count as orders. The outer order query and every ordered-quantity
        ' subquery use this list. The adjustment half does not filter its outer rows by voucher
        ' type.
        vchtype = "11,4"
        ' CLng forces the record type to a whole number before it is placed unquoted into the SQL.
        ' A non-numeric filter entry throws here, before the list is touched.
        RecType = CStr(CLng(ReportFilters(7)))

        LableHading.Text = "Pending FG Out (Item Wise)"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ResetReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' The item named in ReportFilters(2) is turned into its code and then into its parameter
        ' group. That group's ParameterConfigType later decides whether parameter names are looked
        ' up with -1 or with the group code.
        itemgrpd = master1.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0)))
        ' The five fixed columns take list indexes 0 to 4, and the loop fills tstring in this same
        ' order. A column added or moved here must be matched in the loop and in the footer
        ' indexes. The loop writes the item name into Particulars.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)

        ' All mode adds a block of four columns (unit, ordered, adjusted, pending) for each of the
        ' main, alternate and sub units, giving 17 columns. Any other mode adds one block, giving
        ' 9 columns.
        If ReportFilters.Item(6) = "All" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)

            MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)

            MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
        End If

        ' The second header line names the five parameter filters, each turned from its stored
        ' value by MasterParameterCode2Name.
        Lbl_Header3.Text = "Para 1 : " + MasterData.MasterParameterCode2Name(ReportFilters.Item(8)) + "," +
                         "Para 2 : " + MasterData.MasterParameterCode2Name(ReportFilters.Item(9)) + "," +
                         "Para 3 : " + MasterData.MasterParameterCode2Name(ReportFilters.Item(10)) + "," +
                         "Para 4 : " + MasterData.MasterParameterCode2Name(ReportFilters.Item(11)) + "," +
                         "Para 5 : " + MasterData.MasterParameterCode2Name(ReportFilters.Item(12))

        ' When the company uses the server date type, the range is shown through
        ' ConvServerDateTimeToDisplayDate. Otherwise the filter text is parsed with CDate and
        ' shown as day-month-year with dashes.
        If AppGlobals.Comp_CompanyDateType = ServerDateFormatType Then
            Lbl_Header2.Text = "From : " + ConvServerDateTimeToDisplayDate(ReportFilters.Item(3)) + _
                                 " To : " + ConvServerDateTimeToDisplayDate(ReportFilters.Item(4))
        Else
            Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") + _
                                 " To : " + Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If

        Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)

        ' ParaFilter is appended inside every correlated subquery that uses the alias ip. It keeps
        ' the summed rows within the same date range and date basis as the outer rows, and to rows
        ' whose five parameter values equal the outer row's. SQL equality with NULL is never true,
        ' so rows with NULL parameter columns add nothing to these sums.
        If ReportFilters.Item(5) = "Due" Then
            ParaFilter = " and ip.duedated>=" & ConvServerDateToBDEDate(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & ConvServerDateToBDEDate(CDate(ReportFilters(4)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
        Else
            ParaFilter = " and ip.dated>=" & ConvServerDateToBDEDate(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & ConvServerDateToBDEDate(CDate(ReportFilters(4)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
        End If

        ds1 = -1

        ' q gathers the parameter conditions for the outer WHERE clause of each half. It starts
        ' empty here and is only appended to.
        q = ""

        ' First half: one grouped row per order entry, with the voucher's series from tran1 and
        ' the item and party names from master1. Each of these sub-selects is correlated on the
        ' outer row's codes.
        Sql = "select dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
        Sql = Sql + "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"

        ' The unit mode decides which quantity columns exist. All mode produces three sets,
        ' prefixed m, a and s, from v1, v2 and v3. Other modes produce a single qty1 set from the
        ' chosen field. The loop reads fields by these names, so both halves and the loop must
        ' agree on them.
        If ReportFilters.Item(6) = "All" Then
            ' The ordered quantity is summed over the order rows of this item, voucher and
            ' parameter set in the range. The zero columns keep the column list the same as the
            ' second half, which UNION ALL requires.
            Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' Each unit name is found by reading a code from the item's own master1 row
            ' (mastertype 6), then looking up that code's name. The code comes from v1 for main,
            ' v4 for alternate and v8 for sub. A missing unit yields NULL, which the loop leaves
            ' blank.
            Sql = Sql + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
            Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as aqty1,0 as tlaqty1,0 as paqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
            Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as sqty1,0 as tlsqty1,0 as psqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit "
        ElseIf ReportFilters.Item(6) = "Main" Then
            ' Main mode sums v1, Alternate sums v2 and Sub sums v3. Each goes into qty1, with its
            ' unit name in unit.
            Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
        ElseIf ReportFilters.Item(6) = "Alternate" Then
            Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
        ElseIf ReportFilters.Item(6) = "Sub" Then
            Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
        End If

        ' The outer date filter uses the same basis as ParaFilter, so outer rows and their
        ' subquery sums come from one range.
        If ReportFilters.Item(5) = "Due" Then
            Sql = Sql + "  from trackfinishgoods where  method=1 and rectype = " & RecType & "  and vchtype in(" & vchtype & ")  and duedated>=" & ConvServerDateToBDEDate(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & ConvServerDateToBDEDate(CDate(ReportFilters(4)), 0, False) & ""
        Else
            Sql = Sql + "  from trackfinishgoods where  method=1 and rectype = " & RecType & "  and vchtype in(" & vchtype & ")  and dated>=" & ConvServerDateToBDEDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ConvServerDateToBDEDate(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' Item and party names become numeric codes placed unquoted. The job id is quoted with
        ' each single quote doubled, so a job id AB'1 is written as 'AB''1'.
        Sql = Sql + " and itemcode = " + CStr(MasterData.MasterName2Code(ReportFilters(2), 6, 0)) + "  "
        Sql = Sql + " and partycode = " + CStr(MasterData.MasterName2Code(ReportFilters(0), 2, 0)) + ""
        Sql = Sql + " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and rectype = " & RecType & ""

        ' An empty filter entry adds no condition. A value that resolves to a code is matched in
        ' its stored form: the marker '@#@#@#' followed by the code, so code 15 gives par1 =
        ' '@#@#@#15'. A value whose lookup returns 0 is matched as typed text. With
        ' ParameterConfigType 0 the lookup gets -1 as its last argument; otherwise it gets the
        ' item's group code.
        If itemgrpd.ParameterConfigType = 0 Then

            If ReportFilters(8) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(8), 1, 0, -1)
                If parano = 0 Then
                    q = q + " and par1 = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "'"
                Else
                    q = q + " and par1 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(9) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(9), 2, 0, -1)
                If parano = 0 Then
                    q = q + " and par2 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
                Else
                    q = q + " and par2 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(10) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(10), 3, 0, -1)
                If parano = 0 Then
                    q = q + " and par3 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                Else
                    q = q + " and par3 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(11) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(11), 4, 0, -1)
                If parano = 0 Then
                    q = q + " and par4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                Else
                    q = q + " and par4 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(12) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(12), 5, 0, -1)
                If parano = 0 Then
                    q = q + " and par5 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                Else
                    q = q + " and par5 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If
        Else
            ' ds is the same parameter group code used to load itemgrpd, passed so that each name
            ' is looked up within that group.
            ds = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))


            If ReportFilters(8) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(8), 1, 0, ds)
                If parano = 0 Then
                    q = q + " and par1 = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "'"
                Else
                    q = q + " and par1 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(9) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(9), 2, 0, ds)
                If parano = 0 Then
                    q = q + " and par2 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
                Else
                    q = q + " and par2 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(10) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(10), 3, 0, ds)
                If parano = 0 Then
                    q = q + " and par3 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                Else
                    q = q + " and par3 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(11) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(11), 4, 0, ds)
                If parano = 0 Then
                    q = q + " and par4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                Else
                    q = q + " and par4 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(12) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(12), 5, 0, ds)
                If parano = 0 Then
                    q = q + " and par5 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                Else
                    q = q + " and par5 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If
        End If

        ' Grouping by every key column collapses the trackfinishgoods rows of one voucher and
        ' parameter set into one list line. UNION ALL then adds the adjustment half without
        ' removing rows that look alike.
        Sql = Sql + q + " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype  "
        Sql = Sql + " union all "

        ' Second half: adjustment rows (method 2) of the same item, party, job and record type
        ' within the range.
        Sql = Sql + " select dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
        Sql = Sql + "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"

        ' In this half, mqty1, aqty1 and sqty1 are the negated sums of the voucher's own
        ' adjustment rows. The tl columns ignore vchcode and total the item's order rows over
        ' every order voucher in the range with matching parameters.
        If ReportFilters.Item(6) = "All" Then
            Sql = Sql + " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2 " & ParaFilter & ") as mqty1,"
            ' The item's ordered total over all its order vouchers. It seeds the running pending
            ' balance on the first adjustment row.
            Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as tlmqty1,"
            Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pmqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
            Sql = Sql + " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2 " & ParaFilter & ") as aqty1,"
            Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as tlaqty1,"
            Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as paqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
            Sql = Sql + " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2 " & ParaFilter & ") as sqty1,"
            Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as tlsqty1,"
            Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as psqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit "

        ElseIf ReportFilters.Item(6) = "Main" Then
            ' The single-unit modes use the same layout: qty1 is the negated adjustment sum,
            ' tlqty1 is the item's order total, and unit is the name of the chosen unit.
            Sql = Sql + " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2 " & ParaFilter & ") as qty1,"
            Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as tlqty1,"
            Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
        ElseIf ReportFilters.Item(6) = "Alternate" Then
            Sql = Sql + " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2 " & ParaFilter & ") as qty1,"
            Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as tlqty1,"
            Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
        ElseIf ReportFilters.Item(6) = "Sub" Then
            Sql = Sql + " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2 " & ParaFilter & ") as qty1,"
            Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0  and ip.method=1 " & ParaFilter & ") as tlqty1,"
            Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
            Sql = Sql + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
        End If

        If ReportFilters.Item(5) = "Due" Then
            Sql = Sql + "  from trackfinishgoods where method=2 and rectype = " & RecType & "  and duedated>=" & ConvServerDateToBDEDate(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & ConvServerDateToBDEDate(CDate(ReportFilters(4)), 0, False) & ""
        Else
            Sql = Sql + "  from trackfinishgoods where method=2 and rectype = " & RecType & " and dated>=" & ConvServerDateToBDEDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ConvServerDateToBDEDate(CDate(ReportFilters(4)), 0, False) & ""
        End If
        Sql = Sql + " and itemcode = " + CStr(MasterData.MasterName2Code(ReportFilters(2), 6, 0)) + "  "
        Sql = Sql + " and partycode = " + CStr(MasterData.MasterName2Code(ReportFilters(0), 2, 0)) + ""
        Sql = Sql + " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and rectype = " & RecType & ""

        ' q still holds the conditions added for the first half, and equal conditions are appended
        ' again. Repeating an equal condition leaves the selected rows unchanged.
        If itemgrpd.ParameterConfigType = 0 Then

            If ReportFilters(8) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(8), 1, 0, -1)
                If parano = 0 Then
                    q = q + " and par1 = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "'"
                Else
                    q = q + " and par1 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(9) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(9), 2, 0, -1)
                If parano = 0 Then
                    q = q + " and par2 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
                Else
                    q = q + " and par2 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(10) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(10), 3, 0, -1)
                If parano = 0 Then
                    q = q + " and par3 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                Else
                    q = q + " and par3 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(11) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(11), 4, 0, -1)
                If parano = 0 Then
                    q = q + " and par4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                Else
                    q = q + " and par4 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(12) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(12), 5, 0, -1)
                If parano = 0 Then
                    q = q + " and par5 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                Else
                    q = q + " and par5 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If
        Else
            ds = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
            If ReportFilters(8) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(8), 1, 0, ds)
                If parano = 0 Then
                    q = q + " and par1 = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "'"
                Else
                    q = q + " and par1 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(9) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(9), 2, 0, ds)
                If parano = 0 Then
                    q = q + " and par2 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
                Else
                    q = q + " and par2 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(10) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(10), 3, 0, ds)
                If parano = 0 Then
                    q = q + " and par3 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                Else
                    q = q + " and par3 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(11) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(11), 4, 0, ds)
                If parano = 0 Then
                    q = q + " and par4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                Else
                    q = q + " and par4 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If

            If ReportFilters(12) <> "" Then
                parano = MasterData.MasterParaName2Code(ReportFilters(12), 5, 0, ds)
                If parano = 0 Then
                    q = q + " and par5 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                Else
                    q = q + " and par5 = '@#@#@#" + CStr(parano) + "'"
                End If
            End If
        End If


        ' Ordering by dated, jobid, method puts an order row before the adjustment rows of the
        ' same date and job, because 1 sorts before 2. The pending balance depends on this order:
        ' the first adjustment row seeds it and each later one carries it on.
        Sql = Sql + q + " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype order by dated,jobid,method"

        ' The balances and their "seeded" flags start at zero once per call. They are not reset
        ' per voucher or per date, so one balance per unit runs through the whole result.
        TQty1 = 0
        Qty1 = 0
        Pendqty1 = 0
        EnterQty1 = 0
        MQty1 = 0
        Aqty1 = 0
        Pendmqty1 = 0
        inusmqty1 = 0
        TMqty1 = 0
        EnterMQty1 = 0
        Pendaqty1 = 0
        inusaqty1 = 0
        TAqty1 = 0
        EnterAQty1 = 0
        Pendsqty1 = 0
        inussqty1 = 0
        TSqty1 = 0
        EntersQty1 = 0

        Dim RS As New ADODB.Recordset
        RS = QueryExecutor.RunSqlQueryReturn(Sql, 1)
        ' ProgressCounter starts at 1, so the bar reaches 100 on the last row. With 4 rows the
        ' values are 25, 50, 75 and 100. The division uses RS.RecordCount.
        ProgressCounter = 1
        Do While RS.EOF = False

            ' The abort flag is read before each row. Once it is True the loop ends, the recordset
            ' is closed, and the rows added so far stay in the list.
            If AppGlobals.reportAbort = True Then
                Exit Do
            End If

            PrgressBar.Value = (ProgressCounter / RS.RecordCount) * 100 : ProgressCounter = ProgressCounter + 1

            ' The buffer is cleared up to index 37 so no value from the previous row leaks into a
            ' column this row leaves blank. In All mode the highest index written is 16.
            ' ListViewItem(tstring) makes a subitem for each of the 41 entries, and those beyond
            ' the column count are not shown.
            tstring(0) = "" : tstring(1) = "" : tstring(2) = "" : tstring(3) = "" : tstring(4) = "" : tstring(5) = "" : tstring(6) = ""
            tstring(7) = "" : tstring(8) = "" : tstring(9) = "" : tstring(10) = "" : tstring(11) = "" : tstring(12) = "" : tstring(13) = ""
            tstring(14) = "" : tstring(15) = "" : tstring(16) = "" : tstring(17) = "" : tstring(18) = "" : tstring(19) = ""
            tstring(20) = "" : tstring(21) = "" : tstring(22) = "" : tstring(23) = "" : tstring(24) = "" : tstring(25) = ""
            tstring(26) = "" : tstring(27) = "" : tstring(28) = "" : tstring(29) = "" : tstring(30) = "" : tstring(31) = ""
            tstring(32) = "" : tstring(33) = "" : tstring(34) = "" : tstring(35) = "" : tstring(36) = "" : tstring(37) = ""

            para = 0


            ' Order rows show their ordered quantity and leave the adjusted and pending columns
            ' empty. They never touch the running balances.
            If RS.Fields("method").Value = 1 Then

                ' The Ref. No. column holds the job id, not the voucher number.
                tstring(para) = RS.Fields("jobid").Value : para = para + 1
                If AppGlobals.Comp_CompanyDateType = ServerDateFormatType Then
                    tstring(para) = ConvServerDateTimeToDisplayDate(RS.Fields("dated").Value) : para = para + 1
                Else
                    tstring(para) = Format(RS.Fields("dated").Value, "dd-MM-yyyy") : para = para + 1
                End If
                If AppGlobals.Comp_CompanyDateType = ServerDateFormatType Then
                    tstring(para) = ConvServerDateTimeToDisplayDate(RS.Fields("duedated").Value) : para = para + 1
                Else
                    tstring(para) = Format(RS.Fields("duedated").Value, "dd-MM-yyyy") : para = para + 1
                End If

                ' Vchtype2ShortName turns the numeric voucher type into the text for the Type
                ' column.
                tstring(para) = MasterData.Vchtype2ShortName(RS.Fields("vchtype").Value) : para = para + 1
                tstring(para) = RS.Fields("Iname").Value : para = para + 1

                If ReportFilters.Item(6) = "All" Then

                    ' A NULL unit leaves the cleared empty string. para still advances, so the
                    ' next value lands in the right column.
                    If Not IsDBNull(RS.Fields("munit").Value) Then tstring(para) = RS.Fields("munit").Value
                    para = para + 1
                    ' Each shown quantity is also added into the footer entry with the same column
                    ' index. An empty entry is first set to "0" so CDbl can read it. The total is
                    ' stored back as mynumFormatter text and parsed again on the next row, so that
                    ' text must stay readable by CDbl.
                    tstring(para) = mynumFormatter(RS.Fields("mqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                    Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("mqty1").Value), 2)
                    para = para + 1
                    ' On an order row, the adjusted and pending columns of the block stay empty.
                    tstring(para) = "" : para = para + 1
                    tstring(para) = "" : para = para + 1

                    If Not IsDBNull(RS.Fields("aunit").Value) Then tstring(para) = RS.Fields("aunit").Value
                    para = para + 1
                    tstring(para) = mynumFormatter(RS.Fields("aqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                    Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("aqty1").Value), 2)
                    para = para + 1
                    tstring(para) = "" : para = para + 1
                    tstring(para) = "" : para = para + 1

                    If Not IsDBNull(RS.Fields("sunit").Value) Then tstring(para) = RS.Fields("sunit").Value
                    para = para + 1
                    tstring(para) = mynumFormatter(RS.Fields("sqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                    Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("sqty1").Value), 2)
                    para = para + 1
                    tstring(para) = "" : para = para + 1
                    tstring(para) = "" : para = para + 1
                Else


                    ' The single-unit order line puts the unit at index 5 and the ordered quantity
                    ' at 6, which is also footer entry 6. Indexes 7 and 8 stay empty.
                    If Not IsDBNull(RS.Fields("unit").Value) Then tstring(para) = RS.Fields("unit").Value
                    para = para + 1
                    tstring(para) = mynumFormatter(RS.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                    Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("qty1").Value), 2)
                    para = para + 1
                    tstring(para) = "" : para = para + 1
                    tstring(para) = "" : para = para + 1


                End If

                ' The Tag joins vchcode, series and vchtype, each followed by a semicolon. For
                ' voucher 501, series 3 and type 11 it reads "501;3;11;".
                litem = New ListViewItem(tstring)
                litem.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("series").Value & ";" & RS.Fields("vchtype").Value & ";"
                MastList.Items.Add(litem)


            Else

                ' Adjustment rows fill the same five leading columns. The ordered column stays
                ' empty, and the adjusted and pending columns are filled.
                tstring(para) = RS.Fields("jobid").Value : para = para + 1
                If AppGlobals.Comp_CompanyDateType = ServerDateFormatType Then
                    tstring(para) = ConvServerDateTimeToDisplayDate(RS.Fields("dated").Value) : para = para + 1
                Else
                    tstring(para) = Format(RS.Fields("dated").Value, "dd-MM-yyyy") : para = para + 1
                End If
                If AppGlobals.Comp_CompanyDateType = ServerDateFormatType Then
                    tstring(para) = ConvServerDateTimeToDisplayDate(RS.Fields("duedated").Value) : para = para + 1
                Else
                    tstring(para) = Format(RS.Fields("duedated").Value, "dd-MM-yyyy") : para = para + 1
                End If

                tstring(para) = MasterData.Vchtype2ShortName(RS.Fields("vchtype").Value) : para = para + 1
                tstring(para) = RS.Fields("Iname").Value : para = para + 1

                If ReportFilters.Item(6) = "All" Then

                    If Not IsDBNull(RS.Fields("munit").Value) Then tstring(para) = RS.Fields("munit").Value
                    para = para + 1

                    ' The adjusted quantity is shown and totalled as its absolute value, whatever
                    ' its sign, so this footer entry sums magnitudes.
                    tstring(para) = "" : para = para + 1
                    If RS.Fields("mqty1").Value < 0 Then
                        tstring(para) = mynumFormatter(RS.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("mqty1").Value * -1), 2)
                        para = para + 1
                    Else
                        tstring(para) = mynumFormatter(RS.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("mqty1").Value), 2)
                        para = para + 1
                    End If

                    ' tlmqty1 is read on every adjustment row but used only on the first, to seed
                    ' the balance. NULL, where no order rows matched, counts as 0.
                    If IsDBNull(RS.Fields("tlmqty1").Value) Then EnterMQty1 = 0 Else EnterMQty1 = RS.Fields("tlmqty1").Value
                    ' Flipping the field's sign in the current record gives the lines below the
                    ' voucher's raw adjustment sum. If the adjustment rows' v1 add up to -30,
                    ' mqty1 arrives as 30, is shown as 30, and becomes -30 here.
                    RS.Fields("mqty1").Value = RS.Fields("mqty1").Value * -1
                    ' The first adjustment row starts the balance from the item's ordered total,
                    ' and later rows add onto the carried balance. With an ordered total of 100
                    ' and adjustment sums of -30 then -50, the pending value goes to 70, then 20.
                    If inusmqty1 = 0 Then
                        Pendmqty1 = EnterMQty1 + RS.Fields("mqty1").Value
                        inusmqty1 = 1
                    Else
                        TMqty1 = Pendmqty1 + RS.Fields("mqty1").Value
                        Pendmqty1 = TMqty1
                    End If
                    ' Only the shown value is made positive. Pendmqty1 keeps its sign for the next
                    ' row.
                    If Pendmqty1 < 0 Then
                        tstring(para) = mynumFormatter(Pendmqty1 * -1, 2)
                        para = para + 1
                    Else
                        tstring(para) = mynumFormatter(Pendmqty1, 2)
                        para = para + 1
                    End If

                    ' The alternate block repeats the main-unit steps with aqty1, tlaqty1, its own
                    ' flag and its own balance. It fills columns 9 to 12, with the adjusted total
                    ' in footer entry 11.
                    If Not IsDBNull(RS.Fields("aunit").Value) Then tstring(para) = RS.Fields("aunit").Value
                    para = para + 1
                    tstring(para) = "" : para = para + 1
                    If RS.Fields("aqty1").Value < 0 Then
                        tstring(para) = mynumFormatter(RS.Fields("aqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("aqty1").Value * -1), 2)
                        para = para + 1
                    Else
                        tstring(para) = mynumFormatter(RS.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("aqty1").Value), 2)
                        para = para + 1
                    End If

                    If IsDBNull(RS.Fields("tlaqty1").Value) Then EnterAQty1 = 0 Else EnterAQty1 = RS.Fields("tlaqty1").Value
                    RS.Fields("aqty1").Value = RS.Fields("aqty1").Value * -1
                    If inusaqty1 = 0 Then
                        Pendaqty1 = EnterAQty1 + RS.Fields("aqty1").Value
                        inusaqty1 = 1
                    Else
                        TAqty1 = Pendaqty1 + RS.Fields("aqty1").Value
                        Pendaqty1 = TAqty1
                    End If
                    ' As with the main-unit balance, only the shown alternate balance is made
                    ' positive. Pendaqty1 keeps its sign for the next row.
                    If Pendaqty1 < 0 Then
                        tstring(para) = mynumFormatter(Pendaqty1 * -1, 2)
                        para = para + 1
                    Else
                        tstring(para) = mynumFormatter(Pendaqty1, 2)
                        para = para + 1
                    End If

                    ' The sub block repeats the same steps with sqty1 and tlsqty1. It fills
                    ' columns 13 to 16, with the adjusted total in footer entry 15.
                    If Not IsDBNull(RS.Fields("sunit").Value) Then tstring(para) = RS.Fields("sunit").Value
                    para = para + 1
                    tstring(para) = "" : para = para + 1

                    If RS.Fields("sqty1").Value < 0 Then
                        tstring(para) = mynumFormatter(RS.Fields("sqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("sqty1").Value * -1), 2)
                        para = para + 1
                    Else
                        tstring(para) = mynumFormatter(RS.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("sqty1").Value), 2)
                        para = para + 1
                    End If

                    If IsDBNull(RS.Fields("tlsqty1").Value) Then EntersQty1 = 0 Else EntersQty1 = RS.Fields("tlsqty1").Value
                    RS.Fields("sqty1").Value = RS.Fields("sqty1").Value * -1

                    If inussqty1 = 0 Then
                        Pendsqty1 = EntersQty1 + RS.Fields("sqty1").Value
                        inussqty1 = 1
                    Else
                        TSqty1 = Pendsqty1 + RS.Fields("sqty1").Value
                        Pendsqty1 = TSqty1
                    End If
                    ' As with the alternate unit, only the shown sub balance is made positive.
                    If Pendsqty1 < 0 Then
                        tstring(para) = mynumFormatter(Pendsqty1 * -1, 2)
                        para = para + 1
                    Else
                        tstring(para) = mynumFormatter(Pendsqty1, 2)
                        para = para + 1
                    End If


                    If para < MastList.Columns.Count AndAlso Not IsDBNull(RS.Fields("tlmqty1").Value) Then
                        tstring(para) = mynumFormatter((MQty1 / RS.Fields("tlmqty1").Value * Pendmqty1), 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(MQty1 / RS.Fields("tlmqty1").Value * Pendmqty1), 2)
                        para = para + 1
                    End If


                Else


                    ' The single-unit adjustment line fills the unit at 5, leaves the ordered
                    ' column at 6 empty, and puts the adjusted quantity at 7 (footer entry 7) and
                    ' the pending balance at 8.
                    If Not IsDBNull(RS.Fields("unit").Value) Then tstring(para) = RS.Fields("unit").Value
                    para = para + 1
                    tstring(para) = "" : para = para + 1
                    If RS.Fields("qty1").Value < 0 Then
                        tstring(para) = mynumFormatter(RS.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("qty1").Value * -1), 2)
                        para = para + 1
                    Else
                        tstring(para) = mynumFormatter(RS.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = CStr(0)
                        Throw_Total_Footer(para) = mynumFormatter(CDbl(Throw_Total_Footer(para)) + CDbl(RS.Fields("qty1").Value), 2)
                        para = para + 1
                    End If

                    ' As in All mode, a NULL total counts as 0, and only the first adjustment row
                    ' uses it.
                    If IsDBNull(RS.Fields("tlqty1").Value) Then EnterQty1 = 0 Else EnterQty1 = RS.Fields("tlqty1").Value

                    ' Here qty1 is not negated, so it is subtracted instead. With an ordered total
                    ' of 100 and qty1 values of 30 then 50, TQty1 becomes 70, then 20, which
                    ' matches the All-mode result for the same data.
                    If Qty1 = 0 Then
                        TQty1 = EnterQty1 - RS.Fields("qty1").Value
                        Qty1 = 1
                    Else
                        Pendqty1 = TQty1 - RS.Fields("qty1").Value
                        TQty1 = Pendqty1
                    End If
                    ' Only the shown balance is made positive. TQty1 keeps its sign for the next
                    ' row.
                    If TQty1 < 0 Then
                        tstring(para) = mynumFormatter(TQty1 * -1, 2)
                        para = para + 1
                    Else
                        tstring(para) = mynumFormatter(TQty1, 2)
                        para = para + 1
                    End If

                End If

                ' Adjustment lines carry the same Tag layout as order lines, so code reading the
                ' Tag can treat both kinds alike.
                litem = New ListViewItem(tstring)
                litem.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("series").Value & ";" & RS.Fields("vchtype").Value & ";"
                MastList.Items.Add(litem)


            End If

            ' MoveNext runs on every pass. The abort check is the only other way out of the loop.
            RS.MoveNext()
        Loop
        RS.Close()

        End If
        ' These list settings run on both paths, including when the build was skipped.
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both paths end here with the same flags set True and the progress bar hidden. DoEvents
        ' then lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
