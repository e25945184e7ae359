' Fills a ListView with a pending job-work report for one party, item and job reference, split by
' the five parameter columns. The method clears the list and sets up columns for the unit mode in
' ReportFilters(6). It then builds one union all query of order rows (method 1) and adjustment
' rows (method 2), read from vchjobdetails when ReportFilters(15) is "Raw Material" and from
' vchitemref otherwise, with aliases that give both sources the same field names. The row loop
' writes ordered quantities for order rows, and adjusted quantities with a running pending balance
' for adjustment rows. It adds each printed quantity and amount into Throw_Total_Footer at that
' column's index.
Partial Public Class MixReport2
    ''' <summary>
    ''' Every argument is passed ByRef, but only ReportReload is reassigned; the controls and arrays
    ''' are changed through their members. ReportFilters is read by index: 0 party name, 1 job
    ''' reference, 2 item name, 3 and 4 the inclusive date range, 5 "Due" to filter on due date, 6
    ''' the unit mode, 7 "Y" for price and amount columns, 8 the refcode value, 10 to 14 the para1
    ''' to para5 filters, and 15 the source switch. Throw_Total_Footer needs at least 22 slots,
    ''' because the widest layout writes up to index 21.
    ''' </summary>
    Public Sub loadPendingJobWorkInPartywiseOrderParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim VchtypeStr As String
        Dim ParameterCode1 As Integer
        Dim Vow1 As ListViewItem
        Dim Colcnt As Integer
        Dim ItemCnt As Integer
        Dim ParaSpecificGrpCode As Long
        ' Loaded once per rebuild. Its ParameterConfigType field decides whether the parameter
        ' filter names are resolved without a group or with the item's parameter group code.
        Dim ParameterConfigType As MasterConfig.udtMasterItemGrp

        Dim ParaID1 As String
        Dim ChildQryStr As String
        Dim BifurcatedQryStr As String
        ' These Doubles hold per-run state for adjustment rows. MainTotal, AlterFinTotal and
        ' SubFinTotal carry the running pending balances in All mode, and AlterFinTotal8 carries
        ' it in single-unit mode. MainTotal1, AlterTotal1, SubTotal1 and MainFinTotal1 serve only
        ' as 0/1 flags that mark a balance as already seeded. TotalAmount2 and TotalAmount3 hold
        ' the non-negative amount of the current order or adjustment row.
        Dim MainTotal As Double
        Dim AlterTotal As Double
        Dim SubTotal As Double
        Dim TotalAmount As Double
        Dim TotalAmount1 As Double
        Dim MainTotal1 As Double
        Dim AlterTotal1 As Double
        Dim SubTotal1 As Double
        Dim MainFinTotal As Double
        Dim AlterFinTotal As Double
        Dim SubFinTotal As Double
        Dim MainFinTotal1 As Double
        Dim AlterFinTotal1 As Double
        Dim SubFinTotal1 As Double
        Dim TotalAmount2 As Double
        Dim TotalAmount3 As Double
        Dim AlterFinTotal8 As Double
        Dim AlterFinTotal9 As Double

        Dim Counter As Long

        ' When the refresh box is checked and a report has already been loaded, no query runs. The
        ' call raises the abort and done flags, hides the progress bar and leaves the list as it
        ' is. A call made while ReportReload is False always rebuilds.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload here makes the next call with RefreshReport checked take the
            ' stop-only branch above instead of rebuilding.
            ReportReload = True
            ' This list is pasted into every "vchtype in(...)" clause below, both in the outer
            ' order-row filters and in the order and total subqueries. Changing it changes which
            ' vouchers count as orders and how large the tl totals are.
            VchtypeStr = "11,4,12"
            LableHading.Text = "Pending Job Work In Party wise Order Parameter details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            BlankHeaderandFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            BlankHeaderandFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The item is resolved from ReportFilters(2) the same way the SQL filters resolve it
            ' later, so the parameter configuration always belongs to the item being reported.
            ParameterConfigType = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6)))
            ' The order of columns here fixes the index of every cell written in the row loop and
            ' of every Throw_Total_Footer slot. The loop advances Colcnt in the same sequence, so
            ' a column added or moved here must be mirrored in both the order-row and
            ' adjustment-row branches.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' All mode shows main, alternate and sub units side by side, with four columns each.
            ' When ReportFilters(7) is "Y" it adds a Price column after each unit and one final
            ' Amount. That gives 18 columns without prices and 22 with them.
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
                ' Main, Alternate and Sub all share this single block of four columns. The SQL
                ' decides which quantity and unit fill it, under the aliases unit and qty1. With
                ' prices on, this layout has 12 columns.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

            End If


            ' Header 3 always lists all five parameter filters by the names
            ' MasterParameterCode2Name returns, including filters left empty.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(14))
            ' Dates use ConvertDate2Str when the company date type equals DatedDateType, and a
            ' fixed dd-MM-yyyy pattern otherwise. The same test is repeated for every date cell in
            ' the row loop. CDate throws here if either date filter is not a date string, before
            ' any SQL is built.
            If AppGlobals.Comp_CompanyDateType = DatedDateType Then
                Lbl_Header2.Text = "From : " & ConvertDate2Str(ReportFilters(3)) & " To : " & ConvertDate2Str(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")

            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            ' Itemvat is the reusable cell buffer for one list row. Dim (40) gives indexes 0 to
            ' 40; the loop blanks 0 to 37 before each row and writes at most index 21.
            Dim Itemvat(40) As String
            ' ParaID1 collects the " and paraN = ..." clauses. It starts empty here, is only ever
            ' appended to afterwards, and is not cleared between the two halves of a query.
            ParameterCode1 = -1
            ParaID1 = ""

            ' ChildQryStr is appended to each correlated subquery. It limits the inner rows to the
            ' same inclusive date range, on the same date column the outer query uses. It also
            ' matches their para1 to para5 values against the outer row, so each total is
            ' per parameter combination.
            If ReportFilters(5) = "Due" Then
                ChildQryStr = " and ip.duedated>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            Else
                ChildQryStr = " and ip.dated>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            End If

            ' Two sources share one output shape. "Raw Material" reads vchjobdetails, with
            ' quantities in v3, v8 and v13 and the amount in v15. Any other value reads
            ' vchitemref, with mainqty, altqty, subqty and amount, and renames its columns to
            ' jobid, duedated, mastercode1 and mastercode2, so the loop reads either result by the
            ' same field names.
            If ReportFilters(15) = "Raw Material" Then
                ' Each output row carries its voucher keys plus three correlated lookups: series
                ' from tran1 for the row Tag, and the item and party names from master1. The item
                ' name fills the Item Details cell.
                BifurcatedQryStr = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"

                BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                ' All mode selects every quantity three times, under the m, a and s prefixes, each
                ' followed by its unit name. The other modes select one quantity as qty1 and one
                ' name as unit, which is what the loop's single-unit branch reads.
                If ReportFilters(6) = "All" Then
                    ' This subquery is limited by ip.vchcode, so each order row shows its own
                    ' voucher's quantity of the method=1 rows for this item in the date range with
                    ' the same para1 to para5 values. The trailing "0 as
                    ' tlmqty1, 0 as pmqty1" give this half the same columns, in the same order, as
                    ' the adjustment half, which union all lines up by position.
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    ' The unit name is found in two steps. The item's own master1 row with
                    ' mastertype 6 holds a code in v1, and that code is looked up again in master1
                    ' for its name. The alternate unit uses v4 and the sub unit uses v8 in the
                    ' same way.
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "


                End If
                ' The order amount is the voucher's sum of v15 over order rows, and tlamt is 0 in
                ' this half. The loop takes the absolute value of amt for the Amount cell and for
                ' each price division.
                BifurcatedQryStr = BifurcatedQryStr & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as amt,0 as tlamt"
                ' Outer rows of this half are method 1 rows only, limited by the same voucher type
                ' list and by the date column chosen through ReportFilters(5).
                If ReportFilters(5) = "Due" Then
                    BifurcatedQryStr = BifurcatedQryStr & "  from vchjobdetails where  method=1 and rectype in(802)  and vchtype in(" & VchtypeStr & ")  and duedated>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    BifurcatedQryStr = BifurcatedQryStr & "  from vchjobdetails where  method=1 and rectype in(802)  and vchtype in(" & VchtypeStr & ")  and dated>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & ""
                End If
                ' MasterData.MasterName2Code turns the item and party names into codes, which are
                ' concatenated as numbers. The result is limited to one item and one party.
                BifurcatedQryStr = BifurcatedQryStr & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6) & "  "
                BifurcatedQryStr = BifurcatedQryStr & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
                ' The job reference is quoted with its single quotes doubled, and Val turns a
                ' non-numeric refcode filter into 0. The extra rectype in(803,802) is combined by
                ' "and" with the earlier rectype in(802), so only 802 rows remain.
                BifurcatedQryStr = BifurcatedQryStr & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & Val(ReportFilters(8)) & "  and rectype in(803,802)"
                ' Only vouchers whose tran1 row has matissrectype 4, or matissrectype 12 together
                ' with type 11, can supply order rows.
                BifurcatedQryStr = BifurcatedQryStr & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4) or (t.matissrectype=12 and t.type=11))"
                If ParameterConfigType.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        ' A returned code of 0 means no parameter master matched, so the clause
                        ' compares the column to the typed text. Otherwise it compares to the
                        ' fixed prefix @#@#@# followed by the code. For example, a code of 17
                        ' yields " and para1 = '@#@#@#17'", and an unmatched text A'B yields " and
                        ' para1 = 'A''B'". An empty filter adds no clause, so any value passes.
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(10), 1)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para1 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(11), 2)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para2 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(12), 3)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para3 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(13), 4)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para4 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(14), 5)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para5 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                Else
                    ' With a parameter-specific configuration, the item's parameter group code is
                    ' passed as the fourth argument while the third is left at its default. The
                    ' same name can therefore resolve to a different code for each group.
                    ParaSpecificGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6))
                    If ReportFilters(10) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(10), 1, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para1 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(11), 2, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para2 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(12), 3, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para3 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(13), 4, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para4 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(14), 5, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para5 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                End If


                ' Grouping on every key column folds duplicate order rows of one voucher, item and
                ' parameter set into one line. The quantities come from the correlated subqueries,
                ' not from aggregates over the group.
                BifurcatedQryStr = BifurcatedQryStr & ParaID1 & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
                ' union all matches the two halves by position. Each alias list in the adjustment
                ' half must therefore keep exactly the same order and count as the one above.
                BifurcatedQryStr = BifurcatedQryStr & " union all "
                BifurcatedQryStr = BifurcatedQryStr & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters(6) = "All" Then
                    ' In the adjustment half, the per-voucher quantity is the method 2 sum
                    ' negated. Unlike the order half, this subquery has no vchtype list, so
                    ' adjustments from any voucher type for this item and refcode are counted.
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as mqty1,"
                    ' tlmqty1 drops the ip.vchcode condition. It therefore totals the ordered main
                    ' quantity over every voucher in the date range with the same item, refcode
                    ' and parameter values. The loop uses it to seed the pending balance and to
                    ' average the price.
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlmqty1,"
                    ' pmqty1 sums v3 in the same voucher with no method condition, so order and
                    ' adjustment rows are added together.
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pmqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as aqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlaqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as paqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as sqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlsqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as psqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    ' The Main, Alternate and Sub variants repeat the All triplet for a single
                    ' quantity column (v3, v8 or v13) under the names qty1, tlqty1 and pqty1.
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "


                End If

                ' amt is the voucher's negated method 2 amount, and tlamt is the ordered amount
                ' over all vouchers. The loop divides the absolute tlamt by the matching tl
                ' quantity to get an average price per unit.
                BifurcatedQryStr = BifurcatedQryStr & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as amt,"
                BifurcatedQryStr = BifurcatedQryStr & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(802)  and ip.mastercode1=vchjobdetails.mastercode1  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlamt"
                ' The outer WHERE of this half keeps method 2 rows in the chosen date range
                ' without the voucher type list, and no tran1 voucher filter is appended further
                ' down.
                If ReportFilters(5) = "Due" Then
                    BifurcatedQryStr = BifurcatedQryStr & "  from vchjobdetails where method=2 and rectype in(802)  and duedated>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    BifurcatedQryStr = BifurcatedQryStr & "  from vchjobdetails where method=2 and rectype in(802) and dated>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & ""
                End If
                BifurcatedQryStr = BifurcatedQryStr & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6) & "  "
                BifurcatedQryStr = BifurcatedQryStr & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
                BifurcatedQryStr = BifurcatedQryStr & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & Val(ReportFilters(8)) & "  and rectype in(803,802)"
                ' ParaID1 still holds the clauses from the order half. This half therefore
                ' receives those clauses followed by a second copy built from the same filters.
                If ParameterConfigType.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(10), 1)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para1 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(11), 2)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para2 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(12), 3)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para3 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(13), 4)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para4 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(14), 5)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para5 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                Else
                    ParaSpecificGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6))
                    If ReportFilters(10) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(10), 1, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para1 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(11), 2, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para2 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(12), 3, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para3 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(13), 4, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para4 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(14), 5, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para5 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                End If

                ' The order by applies to the whole union, so order and adjustment rows are
                ' interleaved by date and job, with method 1 before method 2 on the same date and
                ' job. The running pending balance in the loop depends on this sequence.
                BifurcatedQryStr = BifurcatedQryStr & ParaID1 & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"
            Else
                ' The shared child filter was written for vchjobdetails. These replacements point
                ' its outer references at vchitemref and rename ip.duedated to ip.duedate. For
                ' example, " and ip.duedated>=" becomes " and ip.duedate>=", while the ip.dated
                ' variant passes through unchanged.
                ChildQryStr = Replace(Replace(ChildQryStr, "vchjobdetails.", "vchitemref."), "ip.duedated", "ip.duedate")
                ' Aliases rename refno, duedate, itemcode and partycode to the vchjobdetails names
                ' that the row loop reads. The group by and order by below still use the base
                ' names.
                BifurcatedQryStr = "select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"

                BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters(6) = "All" Then
                    ' In this source, order rows have rectype 803 or 4 and keep their quantity in
                    ' mainqty, with altqty and subqty for the other units. Otherwise the subquery
                    ' mirrors its Raw Material counterpart, including the per-voucher limit.
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                ' amount plays the role that v15 plays in the other source, summed per voucher
                ' over order rows.
                BifurcatedQryStr = BifurcatedQryStr & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as amt,0 as tlamt"
                If ReportFilters(5) = "Due" Then
                    BifurcatedQryStr = BifurcatedQryStr & "  from vchitemref where  method=1 and rectype in(803,4)  and vchtype in(" & VchtypeStr & ")  and duedate>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    BifurcatedQryStr = BifurcatedQryStr & "  from vchitemref where  method=1 and rectype in(803,4)  and vchtype in(" & VchtypeStr & ")  and dated>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & ""
                End If
                BifurcatedQryStr = BifurcatedQryStr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & "  "
                BifurcatedQryStr = BifurcatedQryStr & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
                BifurcatedQryStr = BifurcatedQryStr & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & Val(ReportFilters(8)) & "  and rectype in(803,4)"
                ' The same tran1 voucher restriction limits which vouchers can supply order rows
                ' from vchitemref.
                BifurcatedQryStr = BifurcatedQryStr & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4) or (t.matissrectype=12 and t.type=11))"
                If ParameterConfigType.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(10), 1)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para1 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(11), 2)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para2 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(12), 3)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para3 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(13), 4)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para4 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(14), 5)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para5 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                Else
                    ParaSpecificGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6))
                    If ReportFilters(10) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(10), 1, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para1 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(11), 2, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para2 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(12), 3, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para3 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(13), 4, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para4 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(14), 5, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para5 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                End If

                ' Group keys mirror the Raw Material half, with refno, duedate, itemcode and
                ' partycode in place of jobid, duedated, mastercode1 and mastercode2.
                BifurcatedQryStr = BifurcatedQryStr & ParaID1 & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
                BifurcatedQryStr = BifurcatedQryStr & " union all "
                BifurcatedQryStr = BifurcatedQryStr & " select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters(6) = "All" Then
                    ' As in the other source, the adjustment half negates the per-voucher method 2
                    ' sums and adds tl totals taken across all vouchers. Every subquery still
                    ' requires refcode and rectype in(803,4).
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as mqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlmqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pmqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as aqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlaqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(altqty) from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as paqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as sqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlsqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(subqty) from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as psqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(altqty) from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as qty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & " (select sum(subqty) from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & ") as pqty1,"
                    BifurcatedQryStr = BifurcatedQryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "


                End If
                BifurcatedQryStr = BifurcatedQryStr & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=2) as amt,"
                BifurcatedQryStr = BifurcatedQryStr & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchtypeStr & ")  and ip.rectype in(803,4)  and ip.itemcode=vchitemref.itemcode  " & ChildQryStr & "  and ip.vchtype<>0     and ip.refcode=" & Val(ReportFilters(8)) & "  and ip.method=1) as tlamt"
                If ReportFilters(5) = "Due" Then
                    ' Adjustment rows from vchitemref are limited by method, rectype and date, but
                    ' not by voucher type or by tran1.
                    BifurcatedQryStr = BifurcatedQryStr & "  from vchitemref where method=2 and rectype in(803,4)  and duedate>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    BifurcatedQryStr = BifurcatedQryStr & "  from vchitemref where method=2 and rectype in(803,4) and dated>=" & ConvertDate2SqlStr(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ConvertDate2SqlStr(CDate(ReportFilters(4)), 0, False) & ""
                End If
                BifurcatedQryStr = BifurcatedQryStr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & "  "
                BifurcatedQryStr = BifurcatedQryStr & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
                BifurcatedQryStr = BifurcatedQryStr & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & Val(ReportFilters(8)) & "  and rectype in(803,4)"


                ' ParaID1 already contains the clauses added for the order half of this source, so
                ' they appear twice in this half's WHERE.
                If ParameterConfigType.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(10), 1)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para1 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(11), 2)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para2 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(12), 3)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para3 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(13), 4)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para4 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(14), 5)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para5 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                Else
                    ParaSpecificGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6))
                    If ReportFilters(10) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(10), 1, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para1 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para1 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(11), 2, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para2 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para2 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(12), 3, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para3 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para3 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(13), 4, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para4 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para4 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParameterCode1 = MasterData.MasterParaName2Code(ReportFilters(14), 5, , ParaSpecificGrpCode)
                        If ParameterCode1 = 0 Then
                            ParaID1 = ParaID1 & " and para5 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "'"
                        Else
                            ParaID1 = ParaID1 & " and para5 = '@#@#@#" & ParameterCode1 & "'"
                        End If
                    End If
                End If

                ' The final order is date, then job reference, then method, the same sequence the
                ' Raw Material query uses.
                BifurcatedQryStr = BifurcatedQryStr & ParaID1 & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,refno,method"
            End If
            ' All totals and seed flags are reset once per rebuild, not per job or per parameter
            ' set. The running pending balance therefore carries across every adjustment row of
            ' the result.
            MainTotal = 0
            AlterTotal = 0
            SubTotal = 0
            TotalAmount = 0
            TotalAmount1 = 0
            MainTotal1 = 0
            AlterTotal1 = 0
            SubTotal1 = 0
            MainFinTotal = 0
            AlterFinTotal = 0
            SubFinTotal = 0
            MainFinTotal1 = 0
            AlterFinTotal1 = 0
            SubFinTotal1 = 0
            TotalAmount2 = 0
            TotalAmount3 = 0
            AlterFinTotal8 = 0
            AlterFinTotal9 = 0

            ' The whole query runs once through QueryExecutor.RunSqlQueryReturn. The recordset it
            ' returns replaces the empty one created by New.
            Dim rs1 As New ADODB.Recordset
            rs1 = QueryExecutor.RunSqlQueryReturn(BifurcatedQryStr, 1)
            Dim tmprow As Integer
            tmprow = 1
            ' Each pass turns exactly one recordset row into one ListView row; rows are neither
            ' skipped nor merged.
            While rs1.EOF = False
                ' The loop stops at the first row where AppGlobals.reportAbort is True. This
                ' method sets that flag to True at its end and never sets it to False, so rows are
                ' read only if the flag is False when the loop starts.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' tmprow counts rows from 1. With 4 rows, the bar shows 25, 50, 75 and 100 as each
                ' row begins.
                PrgressBar.Value = (tmprow / rs1.RecordCount) * 100
                tmprow = tmprow + 1
                ' Every cell index used by any layout is blanked first because Itemvat is reused.
                ' Without this, a null unit name or a null tl quantity would leave the previous
                ' row's text in that cell.
                Itemvat(0) = ""
                Itemvat(1) = ""
                Itemvat(2) = ""
                Itemvat(3) = ""
                Itemvat(4) = ""
                Itemvat(5) = ""
                Itemvat(6) = ""
                Itemvat(7) = ""
                Itemvat(8) = ""
                Itemvat(9) = ""
                Itemvat(10) = ""
                Itemvat(11) = ""
                Itemvat(12) = ""
                Itemvat(13) = ""
                Itemvat(14) = ""
                Itemvat(15) = ""
                Itemvat(16) = ""
                Itemvat(17) = ""
                Itemvat(18) = ""
                Itemvat(19) = ""
                Itemvat(20) = ""
                Itemvat(21) = ""
                Itemvat(22) = ""
                Itemvat(23) = ""
                Itemvat(24) = ""
                Itemvat(25) = ""
                Itemvat(26) = ""
                Itemvat(27) = ""
                Itemvat(28) = ""
                Itemvat(29) = ""
                Itemvat(30) = ""
                Itemvat(31) = ""
                Itemvat(32) = ""
                Itemvat(33) = ""
                Itemvat(34) = ""
                Itemvat(35) = ""
                Itemvat(36) = ""
                Itemvat(37) = ""
                ' Colcnt is both the cell index in Itemvat and the slot in Throw_Total_Footer, so
                ' each increment must match one column added at the top.
                Colcnt = 0
                ' Method 1 rows fill the Ord. Qty cells and leave Adj. and Pending blank. Any
                ' other method value is handled as an adjustment row.
                If rs1.Fields("method").Value = 1 Then
                    ' A null amt gives 0, and a negative one is made positive, so TotalAmount2 is
                    ' never below zero. For example, amt -5000 gives 5000.
                    If IsDBNull(rs1.Fields("amt").Value) Then
                        TotalAmount2 = 0
                    Else
                        If rs1.Fields("amt").Value < 0 Then
                            TotalAmount2 = rs1.Fields("amt").Value * -1
                        Else
                            TotalAmount2 = rs1.Fields("amt").Value
                        End If
                    End If
                    ' The first six cells, indexes 0 to 5, are built the same way for both row
                    ' kinds. They are the job reference, date, due date, trimmed voucher number,
                    ' short voucher type name and item name.
                    Itemvat(Colcnt) = rs1.Fields("jobid").Value
                    Colcnt = Colcnt + 1

                    If AppGlobals.Comp_CompanyDateType = DatedDateType Then
                        Itemvat(Colcnt) = ConvertDate2Str(rs1.Fields("dated").Value)
                    Else
                        Itemvat(Colcnt) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")

                    End If
                    Colcnt = Colcnt + 1
                    If AppGlobals.Comp_CompanyDateType = DatedDateType Then
                        Itemvat(Colcnt) = ConvertDate2Str(rs1.Fields("duedated").Value)
                    Else
                        Itemvat(Colcnt) = Format(rs1.Fields("duedated").Value, "dd-MM-yyyy")

                    End If

                    Colcnt = Colcnt + 1
                    Itemvat(Colcnt) = Trim(rs1.Fields("vchno").Value)
                    Colcnt = Colcnt + 1
                    Itemvat(Colcnt) = MasterData.Vchtype2ShortName(rs1.Fields("vchtype").Value)
                    Colcnt = Colcnt + 1
                    Itemvat(Colcnt) = rs1.Fields("Iname").Value

                    Colcnt = Colcnt + 1
                    If ReportFilters(6) = "All" Then
                        ' A null unit name leaves the cell blank, because Itemvat was cleared at
                        ' the start of the row.
                        If Not IsDBNull(rs1.Fields("munit").Value) Then
                            Itemvat(Colcnt) = rs1.Fields("munit").Value
                        End If
                        Colcnt = Colcnt + 1
                        ' Index 7 is Main Ord. Qty. A blank footer slot is first set to 0 so CDbl
                        ' can read it; then the row quantity is added and the sum stored back
                        ' formatted. Two order rows of 100 and 40 leave 140 in slot 7.
                        Itemvat(Colcnt) = CurrenyFormat(rs1.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                            Throw_Total_Footer(Colcnt) = 0
                        End If
                        Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + CDbl(rs1.Fields("mqty1").Value), 2)
                        Colcnt = Colcnt + 1
                        ' Adj. and Pending stay blank on order rows. Colcnt still moves past them,
                        ' so the next cell lands in the Price or Alt Unit column.
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the absolute order amount divided by this unit's quantity;
                            ' amt 5000 with mqty1 100 shows 50. The alternate and sub prices
                            ' divide the same amount by their own quantities.
                            Itemvat(Colcnt) = CurrenyFormat(TotalAmount2 / rs1.Fields("mqty1").Value, 2)
                            Colcnt = Colcnt + 1
                        End If
                        If Not IsDBNull(rs1.Fields("aunit").Value) Then
                            Itemvat(Colcnt) = rs1.Fields("aunit").Value
                        End If
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = CurrenyFormat(rs1.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                            Throw_Total_Footer(Colcnt) = 0
                        End If
                        Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + CDbl(rs1.Fields("aqty1").Value), 2)
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        If ReportFilters(7) = "Y" Then
                            Itemvat(Colcnt) = CurrenyFormat(TotalAmount2 / rs1.Fields("aqty1").Value, 2)
                            Colcnt = Colcnt + 1
                        End If
                        If Not IsDBNull(rs1.Fields("sunit").Value) Then
                            Itemvat(Colcnt) = rs1.Fields("sunit").Value
                        End If
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = CurrenyFormat(rs1.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                            Throw_Total_Footer(Colcnt) = 0
                        End If
                        Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + CDbl(rs1.Fields("sqty1").Value), 2)
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        If ReportFilters(7) = "Y" Then
                            Itemvat(Colcnt) = CurrenyFormat(TotalAmount2 / rs1.Fields("sqty1").Value, 2)
                            Colcnt = Colcnt + 1
                            ' Amount shows TotalAmount2 and adds it to the footer slot of the last
                            ' column, index 21 in All mode.
                            Itemvat(Colcnt) = CurrenyFormat(TotalAmount2, 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + TotalAmount2, 2)
                            '=======Amount End=======
                            Colcnt = Colcnt + 1
                        End If
                    Else
                        ' In the single-unit layout, the unit goes at index 6, Ord. Qty at 7 and
                        ' blanks at 8 and 9. Price follows at 10 and Amount at 11 when prices are
                        ' on, and Amount is summed into footer slot 11.
                        If Not IsDBNull(rs1.Fields("unit").Value) Then
                            Itemvat(Colcnt) = rs1.Fields("unit").Value
                        End If
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = CurrenyFormat(rs1.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                            Throw_Total_Footer(Colcnt) = 0
                        End If
                        Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + CDbl(rs1.Fields("qty1").Value), 2)
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        If ReportFilters(7) = "Y" Then
                            Itemvat(Colcnt) = CurrenyFormat(TotalAmount2 / rs1.Fields("qty1").Value, 2)
                            Colcnt = Colcnt + 1
                            Itemvat(Colcnt) = CurrenyFormat(TotalAmount2, 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + TotalAmount2, 2)
                            '=======Amount End=======
                            Colcnt = Colcnt + 1
                        End If
                    End If

                    ' The ListViewItem takes the whole 41-slot array. The first string becomes the
                    ' item text and the rest become subitems in column order.
                    Vow1 = New ListViewItem(Itemvat)
                    ' Tag packs vchcode, series and vchtype, each followed by a semicolon, for
                    ' example "1025;3;11;".
                    Vow1.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("series").Value & ";" & rs1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Vow1)
                Else
                    ' Adjustment rows take their amount from tlamt, the ordered amount over all
                    ' vouchers, made non-negative in TotalAmount3; a null tlamt gives 0.
                    If IsDBNull(rs1.Fields("tlamt").Value) Then
                        TotalAmount3 = 0
                    Else
                        If rs1.Fields("tlamt").Value < 0 Then
                            TotalAmount3 = rs1.Fields("tlamt").Value * -1
                        Else
                            TotalAmount3 = rs1.Fields("tlamt").Value
                        End If

                    End If

                    Itemvat(Colcnt) = rs1.Fields("jobid").Value
                    Colcnt = Colcnt + 1

                    If AppGlobals.Comp_CompanyDateType = DatedDateType Then
                        Itemvat(Colcnt) = ConvertDate2Str(rs1.Fields("dated").Value)
                    Else
                        Itemvat(Colcnt) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")

                    End If
                    Colcnt = Colcnt + 1
                    If AppGlobals.Comp_CompanyDateType = DatedDateType Then
                        Itemvat(Colcnt) = ConvertDate2Str(rs1.Fields("duedated").Value)
                    Else
                        Itemvat(Colcnt) = Format(rs1.Fields("duedated").Value, "dd-MM-yyyy")

                    End If

                    Colcnt = Colcnt + 1
                    Itemvat(Colcnt) = Trim(rs1.Fields("vchno").Value)
                    Colcnt = Colcnt + 1
                    Itemvat(Colcnt) = MasterData.Vchtype2ShortName(rs1.Fields("vchtype").Value)
                    Colcnt = Colcnt + 1
                    Itemvat(Colcnt) = rs1.Fields("Iname").Value

                    Colcnt = Colcnt + 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rs1.Fields("munit").Value) Then
                            Itemvat(Colcnt) = rs1.Fields("munit").Value
                        End If
                        Colcnt = Colcnt + 1
                        ' On adjustment rows, the Ord. Qty cell is blank and the Adj. Qty cell
                        ' shows the absolute mqty1. The same absolute value is added to footer
                        ' slot 8.
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        If rs1.Fields("mqty1").Value < 0 Then
                            Itemvat(Colcnt) = CurrenyFormat((rs1.Fields("mqty1").Value) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + ((rs1.Fields("mqty1").Value) * (-1)), 2)

                            Colcnt = Colcnt + 1
                        Else

                            Itemvat(Colcnt) = CurrenyFormat(rs1.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + CDbl(rs1.Fields("mqty1").Value), 2)

                            Colcnt = Colcnt + 1
                        End If
                        ' TotalAmount takes the ordered total tlmqty1, or 0 when it is null. It is
                        ' only used when this row seeds the main pending balance.
                        If IsDBNull(rs1.Fields("tlmqty1").Value) Then
                            TotalAmount = 0
                        Else
                            TotalAmount = rs1.Fields("tlmqty1").Value

                        End If
                        ' The field is negated in place, so the balance steps below add the
                        ' adjusted quantity with the opposite sign to the value the query
                        ' returned.
                        rs1.Fields("mqty1").Value = rs1.Fields("mqty1").Value * -1
                        ' Only the first adjustment row of the run seeds the balance from tlmqty1;
                        ' every later row adds to the carried MainTotal. With tlmqty1 100, a first
                        ' row with mqty1 30 gives 100 + (-30) = 70, and a second row with mqty1 20
                        ' gives 50.
                        If MainTotal1 = 0 Then
                            MainTotal = TotalAmount + rs1.Fields("mqty1").Value
                            MainTotal1 = 1
                        Else
                            MainFinTotal = MainTotal + rs1.Fields("mqty1").Value
                            MainTotal = MainFinTotal
                        End If
                        ' Pending is shown without its sign, so a balance of -15 appears as 15.
                        ' MainTotal itself keeps the sign for later rows and for the Amount cell.
                        If MainTotal < 0 Then

                            Itemvat(Colcnt) = CurrenyFormat(MainTotal * (-1.0#), 2)
                            Colcnt = Colcnt + 1
                        Else
                            Itemvat(Colcnt) = CurrenyFormat(MainTotal, 2)
                            Colcnt = Colcnt + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Adjustment rows show the average order price, TotalAmount3 divided
                            ' by tlmqty1. With tlamt 5000 and tlmqty1 100, it is 50. A null
                            ' tlmqty1 leaves the cell blank but still advances Colcnt.
                            If Not IsDBNull(rs1.Fields("tlmqty1").Value) Then Itemvat(Colcnt) = CurrenyFormat(TotalAmount3 / rs1.Fields("tlmqty1").Value, 2)
                            Colcnt = Colcnt + 1
                        End If

                        If Not IsDBNull(rs1.Fields("aunit").Value) Then
                            Itemvat(Colcnt) = rs1.Fields("aunit").Value
                        End If
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        ' The alternate unit repeats the main pattern with aqty1, tlaqty1 and
                        ' AlterFinTotal, seeded once through the AlterTotal1 flag. With prices on,
                        ' Adj. Qty is index 13 and Pending is 14.
                        If rs1.Fields("aqty1").Value < 0 Then
                            Itemvat(Colcnt) = CurrenyFormat((rs1.Fields("aqty1").Value) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + ((rs1.Fields("aqty1").Value) * (-1)), 2)

                            Colcnt = Colcnt + 1
                        Else

                            Itemvat(Colcnt) = CurrenyFormat(rs1.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + CDbl(rs1.Fields("aqty1").Value), 2)

                            Colcnt = Colcnt + 1
                        End If
                        If IsDBNull(rs1.Fields("tlaqty1").Value) Then
                            TotalAmount1 = 0
                        Else
                            TotalAmount1 = rs1.Fields("tlaqty1").Value

                        End If
                        ' As with the main unit, negating aqty1 turns the displayed adjustment
                        ' into the step added to AlterFinTotal. With tlaqty1 10 and aqty1 3, the
                        ' first balance is 7.
                        rs1.Fields("aqty1").Value = rs1.Fields("aqty1").Value * -1
                        If AlterTotal1 = 0 Then
                            AlterFinTotal = TotalAmount1 + rs1.Fields("aqty1").Value
                            AlterTotal1 = 1
                        Else
                            AlterFinTotal1 = AlterFinTotal + rs1.Fields("aqty1").Value
                            AlterFinTotal = AlterFinTotal1
                        End If
                        If AlterFinTotal < 0 Then
                            Itemvat(Colcnt) = CurrenyFormat(AlterFinTotal * (-1.0#), 2)
                            Colcnt = Colcnt + 1
                        Else
                            Itemvat(Colcnt) = CurrenyFormat(AlterFinTotal, 2)
                            Colcnt = Colcnt + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs1.Fields("tlaqty1").Value) Then Itemvat(Colcnt) = CurrenyFormat(TotalAmount3 / rs1.Fields("tlaqty1").Value, 2)
                            Colcnt = Colcnt + 1
                        End If
                        If Not IsDBNull(rs1.Fields("sunit").Value) Then
                            Itemvat(Colcnt) = rs1.Fields("sunit").Value
                        End If
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        ' Sub units repeat the pattern once more with sqty1, tlsqty1 and
                        ' SubFinTotal under the SubTotal1 flag. With prices on, their Adj. Qty is
                        ' index 18 and Pending is 19.
                        If rs1.Fields("sqty1").Value < 0 Then
                            Itemvat(Colcnt) = CurrenyFormat((rs1.Fields("sqty1").Value) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If

                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + ((rs1.Fields("sqty1").Value) * (-1)), 2)

                            Colcnt = Colcnt + 1
                        Else

                            Itemvat(Colcnt) = CurrenyFormat(rs1.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + CDbl(rs1.Fields("sqty1").Value), 2)

                            Colcnt = Colcnt + 1
                        End If

                        If IsDBNull(rs1.Fields("tlsqty1").Value) Then
                            SubTotal = 0
                        Else
                            SubTotal = rs1.Fields("tlsqty1").Value

                        End If
                        rs1.Fields("sqty1").Value = rs1.Fields("sqty1").Value * -1
                        If SubTotal1 = 0 Then
                            SubFinTotal = SubTotal + rs1.Fields("sqty1").Value
                            SubTotal1 = 1
                        Else
                            SubFinTotal1 = SubFinTotal + rs1.Fields("sqty1").Value
                            SubFinTotal = SubFinTotal1
                        End If



                        If SubFinTotal < 0 Then
                            Itemvat(Colcnt) = CurrenyFormat(SubFinTotal * (-1.0#), 2)
                            Colcnt = Colcnt + 1
                        Else
                            Itemvat(Colcnt) = CurrenyFormat(SubFinTotal, 2)
                            Colcnt = Colcnt + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs1.Fields("tlsqty1").Value) Then Itemvat(Colcnt) = CurrenyFormat(TotalAmount3 / rs1.Fields("tlsqty1").Value, 2)
                            Colcnt = Colcnt + 1
                            ' Amount on an adjustment row is the average main price times the main
                            ' pending balance. For example, tlamt 5000, tlmqty1 100 and MainTotal
                            ' 70 give 3500. It uses MainTotal with its sign and adds the same
                            ' value to footer slot 21.
                            If Not IsDBNull(rs1.Fields("tlmqty1").Value) Then Itemvat(Colcnt) = CurrenyFormat(TotalAmount3 / rs1.Fields("tlmqty1").Value * MainTotal, 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            If Not IsDBNull(rs1.Fields("tlmqty1").Value) Then Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + (TotalAmount3 / rs1.Fields("tlmqty1").Value * MainTotal), 2)
                            Colcnt = Colcnt + 1
                        End If
                    Else
                        ' Single-unit adjustment rows read unit, qty1 and tlqty1. The balance is
                        ' kept in AlterFinTotal8 with MainFinTotal1 as its seed flag, separate
                        ' from the All-mode totals.
                        If Not IsDBNull(rs1.Fields("unit").Value) Then
                            Itemvat(Colcnt) = rs1.Fields("unit").Value
                        End If
                        Colcnt = Colcnt + 1
                        Itemvat(Colcnt) = ""
                        Colcnt = Colcnt + 1
                        If rs1.Fields("qty1").Value < 0 Then
                            Itemvat(Colcnt) = CurrenyFormat((rs1.Fields("qty1").Value) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + ((rs1.Fields("qty1").Value) * (-1)), 2)

                            Colcnt = Colcnt + 1
                        Else

                            Itemvat(Colcnt) = CurrenyFormat(rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + CDbl(rs1.Fields("qty1").Value), 2)

                            Colcnt = Colcnt + 1
                        End If
                        ' AlterTotal takes tlqty1, or 0 when it is null, as the starting ordered
                        ' quantity for the single-unit balance.
                        If IsDBNull(rs1.Fields("tlqty1").Value) Then
                            AlterTotal = 0
                        Else
                            AlterTotal = rs1.Fields("tlqty1").Value

                        End If
                        rs1.Fields("qty1").Value = rs1.Fields("qty1").Value * -1
                        ' Seeding and stepping work as in All mode. tlqty1 80 with qty1 30 gives
                        ' 50, and qty1 10 on the next adjustment row then gives 40.
                        If MainFinTotal1 = 0 Then
                            AlterFinTotal8 = AlterTotal + rs1.Fields("qty1").Value
                            MainFinTotal1 = 1
                        Else
                            AlterFinTotal9 = AlterFinTotal8 + rs1.Fields("qty1").Value
                            AlterFinTotal8 = AlterFinTotal9
                        End If
                        If AlterFinTotal8 < 0 Then
                            Itemvat(Colcnt) = CurrenyFormat(AlterFinTotal8 * (-1.0#), 2)
                            Colcnt = Colcnt + 1
                        Else
                            Itemvat(Colcnt) = CurrenyFormat(AlterFinTotal8, 2)
                            Colcnt = Colcnt + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price is TotalAmount3 divided by tlqty1, and Amount is that price
                            ' times AlterFinTotal8, added to footer slot 11. Both cells stay blank
                            ' when tlqty1 is null.
                            If Not IsDBNull(rs1.Fields("tlqty1").Value) Then Itemvat(Colcnt) = CurrenyFormat(TotalAmount3 / rs1.Fields("tlqty1").Value, 2)
                            Colcnt = Colcnt + 1
                            If Not IsDBNull(rs1.Fields("tlqty1").Value) Then Itemvat(Colcnt) = CurrenyFormat(TotalAmount3 / rs1.Fields("tlqty1").Value * AlterFinTotal8, 2)
                            If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then
                                Throw_Total_Footer(Colcnt) = 0
                            End If
                            If Not IsDBNull(rs1.Fields("tlqty1").Value) Then Throw_Total_Footer(Colcnt) = CurrenyFormat(CDbl(Throw_Total_Footer(Colcnt)) + (TotalAmount3 / rs1.Fields("tlqty1").Value * AlterFinTotal8), 2)
                            Colcnt = Colcnt + 1
                        End If
                    End If

                    ' Adjustment rows are added with the same Tag layout as order rows.
                    Vow1 = New ListViewItem(Itemvat)
                    Vow1.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("series").Value & ";" & rs1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Vow1)

                End If
                ' MoveNext runs after the row is added. An exit on abort leaves the remaining rows
                ' unread.
                rs1.MoveNext()
            End While
            ' The recordset is closed after the loop, including when the loop ended through the
            ' abort check.
            rs1.Close()
        End If
        ' These settings apply on both branches, so the stop-only path also leaves the list in
        ' detail view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags are raised and the bar hidden on every path. DoEvents lets the window process
        ' pending messages so these changes show before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
