' Builds a pending job-work-out report for one party, one item and one job id in a ListView, with
' optional price and amount columns. The columns are laid out first, and then a single union query
' runs: its first half returns the issue rows (method 1) and its second half the return rows
' (method 2), each grouped per voucher, date and five parameter values. The row loop writes each
' record into a fixed-position cell array. It adds quantity and amount cells into
' Throw_Total_Footer at the same index as the column, and carries running pending quantities
' across the return rows. AppGlobals.reportAbort and the ReportReload flag are shared with the
' caller and decide whether rows are built or the call only tidies up.
Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by index: 0 is the party name, 1 the job id, 2 the item name, 3 and 4
    ''' the from and to dates, 5 picks due date or voucher date, 6 is the unit mode (All, Main,
    ''' Alternate or Sub), 7 is "Y" for price and amount columns, 8 the ref code, 9 the rec type,
    ''' and 10 to 14 are the names of parameters 1 to 5. The same names are sent into the SQL text,
    ''' so the unit-mode and date-basis choices must match between the column layout, the query and
    ''' the row loop.
    ''' </summary>
    Public Sub loadPendingJobWorkOutPartywiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim nocnt As Integer
        Dim SQLPlus As String
        Dim SQLquery As String
        Dim tmpWhere As String
        Dim prtcode As String
        Dim tmpMasterCode As Long
        Dim MasterCode As Long
        Dim CodePosition As Integer
        Dim pos As Integer
        Dim Rs As ADODB.Recordset
        ' Holds one ListView row. Each cell index matches a column index, and the same index is
        ' used into Throw_Total_Footer, so the cell filled for a column and the footer total for
        ' that column stay aligned only while the pos increments follow the column layout exactly.
        Dim ColoumArray(40) As String
        Dim duqty1 As Double, dmqty1 As Double, ptmamt As Double, ptsamt As Double, totalq As Double, Totala As Double, pmamt As Double, paqty As Double, duaqty1 As Double, Daaqty1 As Double, ptsqty1 As Double, dusqty1 As Double, Dasqty1 As Double, totals As Double, ptqty As Double, duqty As Double, Daqty As Double
        Dim MastListView As ListViewItem
        ' With the refresh box checked, a second call skips the whole rebuild: ReportReload is set
        ' True further down on every rebuild, so only the first call after the caller clears it
        ' runs the query. The skip path still ends by setting the abort flags and hiding the
        ' progress bar, as the shared tail after End If does again.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' From here on, a failing statement is skipped and execution continues with the next
            ' one. This reaches the row loop, the recordset calls and the closing lines, so a
            ' failed lookup or conversion leaves a cell or total unset rather than stopping the
            ' report.
            On Error Resume Next
            ' Marks the report as built, so a later call with RefreshReport checked takes the skip
            ' branch above instead of querying again.
            ReportReload = True
            Dim vchtyp As String
            ' Comma-separated voucher type list, placed as is inside the SQL IN(...) clauses. It
            ' filters the issue half and every issue-total subquery, but not the return half's
            ' outer where clause.
            vchtyp = "11,4,39"
            LableHading.Text = "Pending Job Work Out Party wise Parameters details"
            ' Items and columns are both cleared because the column set differs by unit mode and
            ' price flag. Leftover columns from an earlier layout would shift every cell index.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer totals array are handed to clearlbl
            ' before any new text or totals are written. The row loop then adds into
            ' Throw_Total_Footer by column index and treats a blank entry as zero.
            Call clearlbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call clearlbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim MasterParGrpData As MasterConfig.udtMasterItemGrp
            ' The item name in filter 2 is turned into a master code, then into its parameter
            ' group code, and that group's configuration is loaded. Only its ParameterConfigType
            ' is read later, to choose how parameter names become filter values.
            MasterParGrpData = AppMasterConfig.LoadItemGrpMaster(AppMasterService.MasterCode2ParGrpCode(AppMasterService.MasterName2Code(ReportFilters(2), 6, 0)))
            ' Columns 0 to 5 are the same in every mode: the job id shown as Ref. No., voucher
            ' date, due date, voucher number, short voucher type and item name. Both row branches
            ' fill cells 0 to 5 in this order before the unit-specific cells.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' With "All" and price "Y" the layout has 22 columns: cells 6 to 9 hold the main unit,
            ' ordered, adjusted and pending quantities, cell 10 the price, 11 to 15 the alternate
            ' unit and its price, 16 to 20 the sub unit and its price, and cell 21 the amount.
            ' Without price it has 18 columns: 6 to 9, 10 to 13 and 14 to 17.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any mode other than "All" gets one unit group: unit at 6, ordered at 7, adjusted
                ' at 8 and pending at 9, plus price at 10 and amount at 11 when filter 7 is "Y".
                ' That makes 10 or 12 columns.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Each of the five parameter filters is passed through MasterParameterCode2Name for
            ' the header, whether or not it was filled in. The query below matches the raw filter
            ' text or its looked-up code instead.
            Lbl_Header3.Text = "Para 1 : " & AppMasterService.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & AppMasterService.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & AppMasterService.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & AppMasterService.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & AppMasterService.MasterParameterCode2Name(ReportFilters(14))
            ' The date range header uses the company date formatter when the company date type is
            ' dd-MM-yyyy, and a fixed dd-MM-yyyy pattern otherwise. The row loop uses the same
            ' split for its date cells.
            If AppGlobals.Comp_CompanyDateType = DateTypedd_MM_yyyy Then
                Lbl_Header2.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(3))) & " To : " & FormatCompanyDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            SQLPlus = ""
            tmpWhere = ""
            prtcode = ""
            tmpMasterCode = -1
            SQLPlus = ""
            ' SQLPlus limits every correlated sum to the same date window as the outer rows, on
            ' due date or on voucher date. It also requires all five parameter values to equal the
            ' outer row's, so each sum stays within one parameter combination.
            If ReportFilters(5) = "Due" Then
                SQLPlus = " and ip.duedated>=" & universalDateFun(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & universalDateFun(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            Else
                SQLPlus = " and ip.dated>=" & universalDateFun(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & universalDateFun(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            End If
            ' Both halves of the union must select the same columns in the same order. The issue
            ' half pads with literal zeros where the return half computes tl* and p* values, and
            ' both use the same aliases (series, Iname, pname, the unit names, amt, tlamt) that
            ' the row loop reads by name.
            SQLquery = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SQLquery = SQLquery & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters(6) = "All" Then
                ' In the issue half, each quantity total sums this voucher's method 1 rows for the
                ' item, job id, party and the matching parameters in the date range. The literal
                ' zero columns pad this half so its column count and order match the return half
                ' of the union all.
                SQLquery = SQLquery & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Each unit name is found in two steps: a code is read from the item's own master
                ' row (v1 for main, v4 for alternate, v8 for sub, limited to mastertype 6), and
                ' that code's name is then read from master1.
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                SQLquery = SQLquery & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                SQLquery = SQLquery & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes alias their quantity as qty1/tlqty1/pqty1 and their unit
                ' as unit. The row loop reads the same field names whichever of Main, Alternate or
                ' Sub was chosen, and only the summed v column (v3, v8 or v13) differs.
                SQLquery = SQLquery & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SQLquery = SQLquery & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SQLquery = SQLquery & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If
            ' The amount sum over v15 uses the same correlation as the quantity sums, so amt is
            ' this voucher's issued value for the same item, job id, party and parameter set. The
            ' issue row divides it by quantity to get its price.
            SQLquery = SQLquery & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as amt,0 as tlamt"

            If ReportFilters(5) = "Due" Then
                ' The issue half keeps only method 1 rows of the listed voucher types whose due
                ' date or voucher date lies in the range. The chosen basis matches SQLPlus, so the
                ' outer rows and their sums use the same window.
                SQLquery = SQLquery & "  from vchjobdetails where  method=1 and rectype = " & Val(ReportFilters(9)) & "  and vchtype in(" & vchtyp & ")  and duedated>=" & universalDateFun(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & universalDateFun(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SQLquery = SQLquery & "  from vchjobdetails where  method=1 and rectype = " & Val(ReportFilters(9)) & "  and vchtype in(" & vchtyp & ")  and dated>=" & universalDateFun(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & universalDateFun(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' The item and party names are turned into codes here with master types 6 and 2. Both
            ' halves repeat the lookups, so the issue and return rows always refer to the same
            ' item and party.
            SQLquery = SQLquery & " and mastercode1 = " & AppMasterService.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            SQLquery = SQLquery & " and mastercode2 = " & AppMasterService.MasterName2Code(ReportFilters(0), 2, 0) & "" & ""
            ' The job id is quoted with apostrophes doubled so that a name containing one stays
            ' inside the string literal. The ref code and rec type go through Val, so non-numeric
            ' filter text becomes 0.
            SQLquery = SQLquery & " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode = " & Val(ReportFilters(8)) & "  and rectype = " & Val(ReportFilters(9)) & ""
            ' Only the issue half is limited to vouchers whose tran1 row has matissrectype 3 or 4.
            ' The return half has no such check.
            SQLquery = SQLquery & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3))"
            tmpWhere = ""
            ' With ParameterConfigType 0, parameter names are looked up with group -1. Otherwise
            ' they are looked up inside the item's own parameter group. In both cases a result of
            ' 0 means no code was found, and the typed text is compared as is.
            If MasterParGrpData.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                    Else
                        ' When a code is found, the stored value is compared to the fixed prefix
                        ' shown followed by the code number. For example, code 12 compares para1
                        ' against that prefix with 12 appended, not against the name.
                        tmpWhere = tmpWhere & " and para1 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para2 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para3 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para4 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para5 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
            Else
                Dim tmpParGrpcode As Long
                tmpParGrpcode = AppMasterService.MasterCode2ParGrpCode(AppMasterService.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(10), 1, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para1 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(11), 2, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para2 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(12), 3, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para3 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(13), 4, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para4 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(14), 5, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para5 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
            End If
            SQLquery = SQLquery & tmpWhere
            ' Grouping on voucher, dates, job id, codes, method and all five parameters gives one
            ' output row per voucher and parameter combination. The correlated sums then supply
            ' the quantities for that row.
            SQLquery = SQLquery & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
            ' UNION ALL keeps every row from both halves. The ORDER BY at the end of the return
            ' half applies to the combined result.
            SQLquery = SQLquery & " union all "
            SQLquery = SQLquery & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SQLquery = SQLquery & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters(6) = "All" Then
                ' In the return half, the adjusted quantity sums only this voucher's method 2 rows
                ' and is negated. The tl* column repeats this party and job id's whole-range
                ' issue total so each return row can work out pending without looking back at the
                ' issue rows.
                SQLquery = SQLquery & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as mqty1,"
                ' Unlike the method 2 sums above it, this total is not tied to the current
                ' voucher, so every return row for the same job id, item, party and parameter set
                ' carries the same issued total.
                SQLquery = SQLquery & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlmqty1,"
                SQLquery = SQLquery & " (select sum(v3) from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pmqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                SQLquery = SQLquery & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as aqty1,"
                SQLquery = SQLquery & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlaqty1,"
                SQLquery = SQLquery & " (select sum(v8) from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as paqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                SQLquery = SQLquery & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as sqty1,"
                SQLquery = SQLquery & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlsqty1,"
                SQLquery = SQLquery & " (select sum(v13) from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as psqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Main mode returns follow the same pattern as the main part of All mode: qty1 is
                ' the negated method 2 sum for this voucher and tlqty1 is the issued total across
                ' vouchers. The row loop reads only these two, the unit name and the amounts.
                SQLquery = SQLquery & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                SQLquery = SQLquery & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                SQLquery = SQLquery & " (select sum(v3) from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SQLquery = SQLquery & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                SQLquery = SQLquery & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                SQLquery = SQLquery & " (select sum(v8) from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SQLquery = SQLquery & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                SQLquery = SQLquery & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                SQLquery = SQLquery & " (select sum(v13) from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                SQLquery = SQLquery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated return value for the voucher. tlamt is the issued value across
            ' vouchers for the same job id and party. The return row uses tlamt, not amt, to price
            ' its pending quantity.
            SQLquery = SQLquery & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as amt,"
            SQLquery = SQLquery & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & vchtyp & ")  and ip.rectype = " & Val(ReportFilters(9)) & "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLPlus & " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlamt"
            If ReportFilters(5) = "Due" Then
                ' The return half has method 2 in place of method 1 and no voucher type or tran1
                ' limit. It keeps the same date, item, party, job id, ref code and rec type
                ' filters.
                SQLquery = SQLquery & "  from vchjobdetails where method=2 and rectype = " & Val(ReportFilters(9)) & "  and duedated>=" & universalDateFun(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & universalDateFun(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SQLquery = SQLquery & "  from vchjobdetails where method=2 and rectype = " & Val(ReportFilters(9)) & " and dated>=" & universalDateFun(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & universalDateFun(CDate(ReportFilters(4)), 0, False) & ""
            End If
            SQLquery = SQLquery & " and mastercode1 = " & AppMasterService.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            SQLquery = SQLquery & " and mastercode2 = " & AppMasterService.MasterName2Code(ReportFilters(0), 2, 0) & "" & ""
            SQLquery = SQLquery & " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode = " & Val(ReportFilters(8)) & "  and rectype = " & Val(ReportFilters(9)) & ""
            ' The parameter conditions are built again by the same rules and added to tmpWhere,
            ' which is then appended to the return half's where clause.
            If MasterParGrpData.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para1 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para2 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para3 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para4 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para5 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
            Else
                Dim tmpParGrpcode As Long
                tmpParGrpcode = AppMasterService.MasterCode2ParGrpCode(AppMasterService.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(10), 1, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para1 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(11), 2, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para2 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(12), 3, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para3 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(13), 4, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para4 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    CodePosition = AppMasterService.MasterParaName2Code(ReportFilters(14), 5, 0, tmpParGrpcode)
                    If CodePosition = 0 Then
                        tmpWhere = tmpWhere & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                    Else
                        tmpWhere = tmpWhere & " and para5 = '@#@#@#" & CodePosition & "'"
                    End If
                End If
            End If
            SQLquery = SQLquery & tmpWhere
            ' Ordering by date, job id and method puts an issue row before a return row on the
            ' same date. The running pending values in the loop build up in this order.
            SQLquery = SQLquery & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"
            ' All accumulators and first-row flags start at zero for each rebuild, so the running
            ' pending values do not carry over from an earlier report.
            ptmamt = 0
            ptsamt = 0
            duqty1 = 0
            dmqty1 = 0
            totalq = 0
            Totala = 0
            pmamt = 0
            paqty = 0
            duaqty1 = 0
            Daaqty1 = 0
            ptsqty1 = 0
            dusqty1 = 0
            Dasqty1 = 0
            totals = 0
            ptqty = 0
            duqty = 0
            Daqty = 0
            Rs = New ADODB.Recordset
            ' The recordset created on the line above is replaced by the one RunSqlQueryReturn
            ' gives back for the built SQL.
            Rs = AppExecuteQuery.RunSqlQueryReturn(SQLquery, 1)
            nocnt = 1
            ' Clears any error left from building the query, so the check at the top of the loop
            ' does not end it before the first row.
            Err.Clear()
            ' The loop exits as soon as AppGlobals.reportAbort is True. This method only ever sets
            ' it to True, so the caller must clear it before calling, or no rows are listed.
            ' It also exits when evaluating the loop condition raised an error.
            Do While Not Rs.EOF
                If Err.Number <> 0 Then Exit Do
                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress is the 1-based position over the record count as a percentage. For
                ' example, the 2nd of 8 records sets the bar to 25.
                PrgressBar.Value = nocnt / Rs.RecordCount * 100
                nocnt = nocnt + 1
                ' Cells 0 to 37 are blanked for every record, so cells this row leaves empty, such
                ' as the ordered quantity on a return row, do not keep the previous row's text.
                ColoumArray(0) = ""
                ColoumArray(1) = ""
                ColoumArray(2) = ""
                ColoumArray(3) = ""
                ColoumArray(4) = ""
                ColoumArray(5) = ""
                ColoumArray(6) = ""
                ColoumArray(7) = ""
                ColoumArray(8) = ""
                ColoumArray(9) = ""
                ColoumArray(10) = ""
                ColoumArray(11) = ""
                ColoumArray(12) = ""
                ColoumArray(13) = ""
                ColoumArray(14) = ""
                ColoumArray(15) = ""
                ColoumArray(16) = ""
                ColoumArray(17) = ""
                ColoumArray(18) = ""
                ColoumArray(19) = ""
                ColoumArray(20) = ""
                ColoumArray(21) = ""
                ColoumArray(22) = ""
                ColoumArray(23) = ""
                ColoumArray(24) = ""
                ColoumArray(25) = ""
                ColoumArray(26) = ""
                ColoumArray(27) = ""
                ColoumArray(28) = ""
                ColoumArray(29) = ""
                ColoumArray(30) = ""
                ColoumArray(31) = ""
                ColoumArray(32) = ""
                ColoumArray(33) = ""
                ColoumArray(34) = ""
                ColoumArray(35) = ""
                ColoumArray(36) = ""
                ColoumArray(37) = ""
                pos = 0
                ' Method 1 records come from the issue half and fill the ordered-quantity cells.
                ' All other records come from the return half and fill the adjusted and pending
                ' cells, so the two branches write different cells at the same positions.
                If Rs.fields("method").value = 1 Then


                    ' A null amount counts as zero, and a negative one is made positive. For
                    ' example, amt -500 gives ptmamt 500, and the price cells then divide that by
                    ' each unit's quantity.
                    If IsDBNull(Rs.fields("amt").value) Then
                        ptmamt = 0
                    Else
                        If Rs.fields("amt").value < 0 Then
                            ptmamt = Rs.fields("amt").value * -1
                        Else
                            ptmamt = Rs.fields("amt").value
                        End If
                    End If

                    ' The Ref. No. column shows the job id, which is the same on every row because
                    ' the query filters on one job id.
                    ColoumArray(pos) = Rs.fields("jobid").value
                    pos = pos + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypedd_MM_yyyy Then
                        ColoumArray(pos) = FormatCompanyDate(CDate(Rs.fields("dated").value))
                    Else
                        ColoumArray(pos) = Format(Rs.fields("dated").value, "dd-MM-yyyy")
                    End If

                    pos = pos + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypedd_MM_yyyy Then
                        ColoumArray(pos) = FormatCompanyDate(CDate(Rs.fields("duedated").value))
                    Else
                        ColoumArray(pos) = Format(Rs.fields("duedated").value, "dd-MM-yyyy")
                    End If

                    pos = pos + 1
                    ColoumArray(pos) = Trim(Rs.fields("vchno").value)
                    pos = pos + 1
                    ' The numeric voucher type is turned into its short display name for the Type
                    ' column.
                    ColoumArray(pos) = AppMasterService.Vchtype2ShortName(Rs.fields("vchtype").value)
                    pos = pos + 1
                    ColoumArray(pos) = Rs.fields("Iname").value
                    pos = pos + 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(Rs.fields("munit").value) Then
                            ColoumArray(pos) = Rs.fields("munit").value
                        End If

                        pos = pos + 1
                        ' The ordered quantity is also added into the footer total at the same
                        ' index, cell 7 in this mode. A blank footer entry is first set to 0,
                        ' because an empty string cannot be converted to a number for the
                        ' addition.
                        ColoumArray(pos) = Math5(Rs.fields("mqty1").value, 2)
                        If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                            Throw_Total_Footer(pos) = 0
                        End If
                        Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("mqty1").value, 2)
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        If ReportFilters(7) = "Y" Then
                            ' The issue price per main unit is the absolute issue amount over the
                            ' main quantity. For example, amount 500 over 100 units gives 5.00 in
                            ' cell 10.
                            ColoumArray(pos) = Math5(ptmamt / Rs.fields("mqty1").value, 2)
                            pos = pos + 1
                        End If

                        If Not IsDBNull(Rs.fields("aunit").value) Then
                            ColoumArray(pos) = Rs.fields("aunit").value
                        End If
                        pos = pos + 1
                        ColoumArray(pos) = Math5(Rs.fields("aqty1").value, 2)
                        If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                            Throw_Total_Footer(pos) = 0
                        End If
                        Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("aqty1").value, 2)
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        If ReportFilters(7) = "Y" Then
                            ' The same issue amount is divided by the alternate quantity. For
                            ' example, 500 over 20 alternate units gives 25.00, so each unit group
                            ' shows its own rate for the same value.
                            ColoumArray(pos) = Math5(ptmamt / Rs.fields("aqty1").value, 2)
                            pos = pos + 1
                        End If

                        If Not IsDBNull(Rs.fields("sunit").value) Then
                            ColoumArray(pos) = Rs.fields("sunit").value
                        End If
                        pos = pos + 1
                        ColoumArray(pos) = Math5(Rs.fields("sqty1").value, 2)
                        If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                            Throw_Total_Footer(pos) = 0
                        End If
                        Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("sqty1").value, 2)
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        If ReportFilters(7) = "Y" Then
                            ColoumArray(pos) = Math5(ptmamt / Rs.fields("sqty1").value, 2)
                            pos = pos + 1
                            ' The amount column, cell 21 with price on, shows the absolute issue
                            ' amount and adds it into that column's footer total.
                            ColoumArray(pos) = Math5(ptmamt, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + ptmamt, 2)
                            pos = pos + 1
                        End If
                    Else

                        If Not IsDBNull(Rs.fields("unit").value) Then
                            ColoumArray(pos) = Rs.fields("unit").value
                        End If
                        pos = pos + 1

                        ' In single-unit modes the quantity goes in cell 7 and its footer total.
                        ' With price on, cells 10 and 11 take the rate and the amount, as in the
                        ' All layout but with one group.
                        ColoumArray(pos) = Math5(Rs.fields("qty1").value, 2)
                        If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                            Throw_Total_Footer(pos) = 0
                        End If
                        Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("qty1").value, 2)
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        If ReportFilters(7) = "Y" Then
                            ColoumArray(pos) = Math5(ptmamt / Rs.fields("qty1").value, 2)
                            pos = pos + 1

                            ColoumArray(pos) = Math5(ptmamt, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + ptmamt, 2)
                            pos = pos + 1
                        End If

                    End If

                    ' The finished cell array becomes one list item. Its tag joins voucher code,
                    ' series and voucher type with a trailing semicolon; for example 15, 2 and 4
                    ' give "15;2;4;".
                    MastListView = New ListViewItem(ColoumArray)
                    MastListView.Tag = Rs.fields("vchcode").value & ";" & Rs.fields("series").value & ";" & Rs.fields("vchtype").value & ";"
                    MastList.Items.Add(MastListView)
                Else
                    ' The return row's price and amount come from tlamt, the whole-range issued
                    ' value, made non-negative, not from this voucher's own returned amount.
                    If IsDBNull(Rs.fields("tlamt").value) Then
                        ptsamt = 0
                    Else
                        If Rs.fields("tlamt").value < 0 Then
                            ptsamt = Rs.fields("tlamt").value * -1
                        Else
                            ptsamt = Rs.fields("tlamt").value
                        End If
                    End If
                    ColoumArray(pos) = Rs.fields("jobid").value
                    pos = pos + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypedd_MM_yyyy Then
                        ColoumArray(pos) = FormatCompanyDate(CDate(Rs.fields("dated").value))
                    Else
                        ColoumArray(pos) = Format(Rs.fields("dated").value, "dd-MM-yyyy")
                    End If

                    pos = pos + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypedd_MM_yyyy Then
                        ColoumArray(pos) = FormatCompanyDate(CDate(Rs.fields("duedated").value))
                    Else
                        ColoumArray(pos) = Format(Rs.fields("duedated").value, "dd-MM-yyyy")
                    End If

                    pos = pos + 1
                    ColoumArray(pos) = Trim(Rs.fields("vchno").value)
                    pos = pos + 1
                    ColoumArray(pos) = AppMasterService.Vchtype2ShortName(Rs.fields("vchtype").value)
                    pos = pos + 1
                    ColoumArray(pos) = Rs.fields("Iname").value
                    pos = pos + 1
                    ' In All mode the return row leaves the ordered cell blank in each unit group.
                    ' It puts the adjusted quantity, as an absolute value, in the third cell and
                    ' the running pending value in the fourth.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(Rs.fields("munit").value) Then
                            ColoumArray(pos) = Rs.fields("munit").value
                        End If
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        ' The adjusted cell and its footer total always use the absolute value of
                        ' mqty1, so a return never lowers the Adj. Qty footer whatever sign the
                        ' stored quantities have.
                        If Rs.fields("mqty1").value < 0 Then
                            ColoumArray(pos) = Math5(Rs.fields("mqty1").value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("mqty1").value * -1, 2)
                            pos = pos + 1
                        Else
                            ColoumArray(pos) = Math5(Rs.fields("mqty1").value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("mqty1").value, 2)
                            pos = pos + 1
                        End If
                        If IsDBNull(Rs.fields("tlmqty1").value) Then
                            pmamt = 0
                        Else
                            pmamt = Rs.fields("tlmqty1").value
                        End If


                        ' The flipped value is written back into the field and read on the next
                        ' lines. It undoes the *-1 in the query, so the running value below adds
                        ' the raw method 2 v3 sum. For example, a stored sum of -30 makes mqty1 30
                        ' for display and -30 here.
                        Rs.fields("mqty1").value = Rs.fields("mqty1").value * -1
                        ' Only the first return row seeds the running value from the issued total.
                        ' Later rows add to what is carried. For example, issued 100 and a first
                        ' return of -30 give 70, and a next return of -20 gives 50.
                        If duqty1 = 0 Then

                            dmqty1 = pmamt + Rs.fields("mqty1").value
                            duqty1 = 1
                        Else

                            totalq = dmqty1 + Rs.fields("mqty1").value
                            dmqty1 = totalq
                        End If
                        ' Only the displayed pending is made positive. dmqty1 keeps its sign for
                        ' the next row and for the amount at the end of this row.
                        If dmqty1 < 0 Then
                            ColoumArray(pos) = Math5(dmqty1 * -1, 2)
                            pos = pos + 1
                        Else
                            ColoumArray(pos) = Math5(dmqty1, 2)
                            pos = pos + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The pending price is the whole-range issued value over the
                            ' whole-range issued main quantity. For example, tlamt 500 over
                            ' tlmqty1 100 gives 5.00.
                            ColoumArray(pos) = Math5(ptsamt / Rs.fields("tlmqty1").value, 2)
                            pos = pos + 1
                        End If

                        If Not IsDBNull(Rs.fields("aunit").value) Then
                            ColoumArray(pos) = Rs.fields("aunit").value
                        End If
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        If Rs.fields("aqty1").value < 0 Then
                            ColoumArray(pos) = Math5(Rs.fields("aqty1").value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("aqty1").value * -1, 2)
                            pos = pos + 1
                        Else
                            ColoumArray(pos) = Math5(Rs.fields("aqty1").value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("aqty1").value, 2)
                            pos = pos + 1
                        End If
                        If IsDBNull(Rs.fields("tlaqty1").value) Then
                            paqty = 0
                        Else
                            paqty = Rs.fields("tlaqty1").value
                        End If

                        ' Same double negation as the main unit: the running alternate pending
                        ' adds the raw method 2 v8 sum, seeded by the first return row with the
                        ' issued alternate total.
                        Rs.fields("aqty1").value = Rs.fields("aqty1").value * -1


                        If duaqty1 = 0 Then


                            Daaqty1 = paqty + Rs.fields("aqty1").value
                            duaqty1 = 1


                        Else


                            Totala = Daaqty1 + Rs.fields("aqty1").value
                            Daaqty1 = Totala
                        End If
                        ' As with the main-unit running value, only the shown value is made
                        ' positive. Daaqty1 keeps its sign for the next row.
                        If Daaqty1 < 0 Then

                            ColoumArray(pos) = Math5(Daaqty1 * -1, 2)
                            pos = pos + 1


                        Else

                            ColoumArray(pos) = Math5(Daaqty1, 2)
                            pos = pos + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The alternate price divides the same issued value by the issued
                            ' alternate total. For example, 500 over 20 gives 25.00.
                            ColoumArray(pos) = Math5(ptsamt / Rs.fields("tlaqty1").value, 2)
                            pos = pos + 1
                        End If
                        If Not IsDBNull(Rs.fields("sunit").value) Then
                            ColoumArray(pos) = Rs.fields("sunit").value
                        End If
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        If Rs.fields("sqty1").value < 0 Then
                            ColoumArray(pos) = Math5(Rs.fields("sqty1").value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("sqty1").value * -1, 2)
                            pos = pos + 1
                        Else
                            ColoumArray(pos) = Math5(Rs.fields("sqty1").value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("sqty1").value, 2)
                            pos = pos + 1
                        End If

                        If IsDBNull(Rs.fields("tlsqty1").value) Then
                            ptsqty1 = 0
                        Else
                            ptsqty1 = Rs.fields("tlsqty1").value
                        End If

                        ' Same double negation again: Dasqty1 starts at the issued sub total on
                        ' the first return row and then moves by each row's raw method 2 v13 sum.
                        Rs.fields("sqty1").value = Rs.fields("sqty1").value * -1

                        If dusqty1 = 0 Then
                            Dasqty1 = ptsqty1 + Rs.fields("sqty1").value
                            dusqty1 = 1
                        Else
                            totals = Dasqty1 + Rs.fields("sqty1").value
                            Dasqty1 = totals
                        End If
                        ' As with the alternate unit, only the shown value is made positive.
                        If Dasqty1 < 0 Then

                            ColoumArray(pos) = Math5(Dasqty1 * -1, 2)
                            pos = pos + 1


                        Else
                            ColoumArray(pos) = Math5(Dasqty1, 2)
                            pos = pos + 1

                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The sub-unit price divides the issued value by the issued sub total,
                            ' matching the issue row's rate when that voucher holds the whole
                            ' issue.
                            ColoumArray(pos) = Math5(ptsamt / Rs.fields("tlsqty1").value, 2)
                            pos = pos + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' In All mode the amount is priced from the main unit only: issued
                            ' value over issued main quantity, times the signed running main
                            ' pending. For example, 500 over 100 times 70 gives 350.00, which is
                            ' also added into the amount footer.
                            ColoumArray(pos) = Math5(ptsamt / Rs.fields("tlmqty1").value * dmqty1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + ptsamt / Rs.fields("tlmqty1").value * dmqty1, 2)
                            pos = pos + 1
                        End If
                    Else
                        ' Single-unit return rows use the same cell positions as single-unit issue
                        ' rows: unit at 6, ordered blank at 7, adjusted at 8 and pending at 9.
                        If Not IsDBNull(Rs.fields("unit").value) Then
                            ColoumArray(pos) = Rs.fields("unit").value
                        End If
                        pos = pos + 1
                        ColoumArray(pos) = ""
                        pos = pos + 1
                        If Rs.fields("qty1").value < 0 Then
                            ColoumArray(pos) = Math5(Rs.fields("qty1").value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("qty1").value * -1, 2)
                            pos = pos + 1
                        Else
                            ColoumArray(pos) = Math5(Rs.fields("qty1").value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + Rs.fields("qty1").value, 2)
                            pos = pos + 1
                        End If

                        If IsDBNull(Rs.fields("tlqty1").value) Then
                            ptqty = 0
                        Else
                            ptqty = Rs.fields("tlqty1").value
                        End If

                        ' After the flip, Daqty is seeded on the first return row from tlqty1 and
                        ' then adds each row's raw method 2 sum. totalq is shared with the All
                        ' branch, but only one branch runs within a call.
                        Rs.fields("qty1").value = Rs.fields("qty1").value * -1
                        If duqty = 0 Then

                            Daqty = ptqty + Rs.fields("qty1").value
                            duqty = 1
                        Else

                            totalq = Daqty + Rs.fields("qty1").value
                            Daqty = totalq
                        End If

                        If Daqty < 0 Then

                            ColoumArray(pos) = Math5(Daqty * -1, 2)
                            pos = pos + 1

                        Else
                            ColoumArray(pos) = Math5(Daqty, 2)
                            pos = pos + 1

                        End If

                        If ReportFilters(7) = "Y" Then
                            ' Price is issued value over issued quantity. The amount multiplies
                            ' that rate by the signed running pending. For example, 500 over 100
                            ' with Daqty 70 gives 5.00 and 350.00.
                            ColoumArray(pos) = Math5(ptsamt / Rs.fields("tlqty1").value, 2)
                            pos = pos + 1
                            ColoumArray(pos) = Math5(ptsamt / Rs.fields("tlqty1").value * Daqty, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then
                                Throw_Total_Footer(pos) = 0
                            End If
                            Throw_Total_Footer(pos) = Math5(Throw_Total_Footer(pos) + ptsamt / Rs.fields("tlqty1").value * Daqty, 2)
                            pos = pos + 1
                        End If

                    End If

                    MastListView = New ListViewItem(ColoumArray)
                    MastListView.Tag = Rs.fields("vchcode").value & ";" & Rs.fields("series").value & ";" & Rs.fields("vchtype").value & ";"
                    MastList.Items.Add(MastListView)
                End If

                ' Moves to the next record before clearing errors. The clear after it means an
                ' error raised while filling this row does not end the loop at the next check.
                Rs.MoveNext()
                Err.Clear()
            Loop
            ' The recordset is closed only on the rebuild path. The view settings that follow run
            ' on both paths.
            Rs.Close()
        End If
        ' Details view, grid lines and full-row selection are set after the rows are added, and
        ' they are set again even when the rebuild was skipped.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        ' The abort flag is left True at the end of every call. The caller must clear it before
        ' the next call, or the row loop ends before its first row.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
