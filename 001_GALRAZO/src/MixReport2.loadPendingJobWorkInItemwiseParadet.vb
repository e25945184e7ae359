' Fills a ListView with the pending job work of one item for one job id, master and parameter set.
' A single SQL string joins issue rows (method 1) and receipt rows (method 2) from vchjobdetails
' with UNION ALL, and each row carries totals from correlated subqueries. The loop turns each row
' it reads into a string array whose index equals the column index. Issue rows show issued
' quantities and an average rate; receipt rows show the received quantity and a running pending
' balance seeded from the total issued. Column totals accumulate in Throw_Total_Footer at the same
' indices.
Partial Public Class MixReport2
    ''' <summary>
    ''' All parameters are ByRef, so changes to ReportReload and Throw_Total_Footer reach the
    ''' caller. ReportFilters is read by position: 0 is a master name of type 2, 1 the job id, 2 the
    ''' item name of type 6, 3 and 4 the from and to dates, 5 "Due" to filter on due date instead of
    ''' voucher date, 6 the unit mode All, Main, Alternate or Sub, 7 "Y" to add price and amount
    ''' columns, 8 refcode, 9 rectype, and 10 to 14 the five parameter filters. Throw_Total_Footer
    ''' needs at least 22 slots for All mode with prices.
    ''' </summary>
    Public Sub loadPendingJobWorkInItemwiseParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim stkPostCode As String
        Dim udtMaster As MasterConfig.udtMasterItemGrp
        Dim cnt As Integer
        Dim fltrString As String
        Dim fltrPostCode As Long
        Dim fltrParaGrpCode As Long
        Dim pCode As Integer
        Dim rst As ADODB.Recordset
        Dim k2 As Integer
        Dim lst As ListViewItem
        ' Row buffer handed to ListViewItem. Its 41 slots cover the widest layout, All mode with
        ' prices, which uses indices 0 to 21, and k2 walks it in column order.
        Dim strMaster() As String = New String(40) {}
        Dim queryStr As String
        Dim paraFltrString As String
        Dim refCodeFltr As String
        Dim recTypeFltr As String

        ' amt holds the issue-row amount and amt1 the total issue amount on a receipt row, both
        ' made non-negative; totPrice1 takes the total issued quantity. The mWise, aWise and sWise
        ' values hold running pending balances for main, alternate and sub units, carried from one
        ' receipt row to the next.
        Dim amt, totPrice1, amt1, mWise_totPrice1, sWise_totPrice1, aWise_totPrice1, aWise_Amt1, sWise_Amt1 As Double
        Dim mWise_Amt1 As Double
        ' These act only as first-receipt flags: 0 until a unit's running balance has been seeded
        ' from the issued total, then 1. Nothing in the loop sets them back to 0, so one balance
        ' runs across all receipt rows of the result.
        Dim mWise_totpendQty1, aWise_totpendQty1, sWise_totpendQty1 As Double
        ' When the refresh box is checked and ReportReload is already True, the query is skipped
        ' and only the flags and progress bar are reset. A rebuild happens only once ReportReload
        ' is False again, and this method never sets it False itself.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as built. Because the flag is ByRef, the caller's copy changes too,
            ' so the next call with refresh checked takes the short path.
            ReportReload = True
            ' The vchtype values 11 and 4, spliced into every in( ) list. The receipt half's outer
            ' WHERE does not use them, but its issue-total subqueries do.
            stkPostCode = "11" & "," & "4"
            LableHading.Text = "Pending Job Work In Item wise Parameters details"
            ' Both items and columns are cleared, because the column set depends on the unit mode
            ' and the price flag of this run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            generatemasHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            generatemasHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' udtMaster comes from the parameter group of the item named in ReportFilters(2). Only
            ' its ParameterConfigType is read, to choose how parameter names are looked up.
            udtMaster = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0)))
            ' The first six columns are the same in every mode and match strMaster indices 0 to 5:
            ' job id, date, due date, voucher number, type short name and the name of mastercode2.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' All mode adds a block of unit, ordered, adjusted and pending quantity for each of
            ' main, alternate and sub units, each block followed by a price when ReportFilters(7)
            ' is Y, plus one Amount at the end. With prices that is 6 + 5 + 5 + 6 = 22 columns,
            ' without them 6 + 4 + 4 + 4 = 18. The loop must fill strMaster in exactly this order.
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
                ' Main, Alternate and Sub all share one four-column block, giving 10 columns in
                ' total, or 12 with Price and Amount. The query decides which unit the single qty1
                ' and unit fields carry.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Shows the display names of the five parameter filters, looked up through
            ' MasterParameterCode2Name from the same ReportFilters entries that the SQL filters
            ' use.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(14))
            ' The dates in ReportFilters(3) and (4) must convert with CDate. For CompanyDateTypeBS
            ' companies they are shown through BsToEn, otherwise as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeBS Then
                Lbl_Header2.Text = "From : " & BsToEn(CDate(ReportFilters(3))) & " To : " & BsToEn(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

            ' paraFltrString is appended inside the correlated subqueries, not the outer query. It
            ' limits each sum to the same date range, on duedated when ReportFilters(5) is Due and
            ' on dated otherwise, and to rows whose five para values equal those of the outer row.
            ' So each outer row's totals cover only its own parameter combination.
            If ReportFilters(5) = "Due" Then
                paraFltrString = " and ip.duedated>=" & funcToGetDateString(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<="
                paraFltrString &= funcToGetDateString(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            Else
                paraFltrString = " and ip.dated>=" & funcToGetDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<="
                paraFltrString &= funcToGetDateString(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            End If

            ' CLng followed by CStr turns the refcode and rectype filters into plain integer text
            ' before they are spliced into the SQL. Text that is not numeric makes CLng throw at
            ' this point.
            refCodeFltr = CStr(CLng(ReportFilters(8)))
            recTypeFltr = CStr(CLng(ReportFilters(9)))
            ' fltrString must start empty, because both halves of the union append to it and it is
            ' not cleared between them.
            fltrPostCode = -1
            fltrString = ""
            ' Issue half of the union. Besides the grouped key columns, it fetches the voucher's
            ' series code from tran1 and the names of mastercode1 and mastercode2 from master1.
            ' The loop reads series for the row tag and pname for Particulars.
            queryStr = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            queryStr = queryStr & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"


            ' UNION ALL needs the issue rows to have the same column list as the receipt rows, so
            ' the receipt-only totals are filled with literal zeros (tlmqty1, pmqty1 and so on).
            ' The quantity sums are not tied to the row's voucher: every issue row of the same
            ' item and parameter set gets the same total of v3, v8 or v13 over all matching issue
            ' rows.
            If ReportFilters(6) = "All" Then
                queryStr = queryStr & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Unit names come from a second master1 lookup. Field v1, v4 or v8 of the item's
                ' master row (mastertype 6) gives the code whose name becomes munit, aunit or
                ' sunit.
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                queryStr = queryStr & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                queryStr = queryStr & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                queryStr = queryStr & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as qty1,0 as tlqty1,0 as pqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                queryStr = queryStr & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as qty1,0 as tlqty1,0 as pqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                queryStr = queryStr & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as qty1,0 as tlqty1,0 as pqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If

            ' amt is the v15 total over the same issue rows as the quantity sums, so dividing it
            ' by a quantity total gives an average rate. tlamt is a zero placeholder in this half.
            queryStr = queryStr & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as amt,0 as tlamt"

            ' The outer filter uses the same date basis as paraFltrString, so the listed issue
            ' rows and the rows summed for them come from one date range.
            If ReportFilters(5) = "Due" Then
                queryStr = queryStr & "  from vchjobdetails where  method=1 and rectype = " & recTypeFltr & "  and vchtype in(" & stkPostCode & ")  and duedated>=" & funcToGetDateString(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & funcToGetDateString(CDate(ReportFilters(4)), 0, False) & ""
            Else
                queryStr = queryStr & "  from vchjobdetails where  method=1 and rectype = " & recTypeFltr & "  and vchtype in(" & stkPostCode & ")  and dated>=" & funcToGetDateString(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & funcToGetDateString(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Names are turned into codes with MasterName2Code: ReportFilters(2) as master type 6
            ' for mastercode1, and ReportFilters(0) as type 2 for mastercode2.
            queryStr = queryStr & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            queryStr = queryStr & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' Doubling single quotes keeps a job id that contains an apostrophe inside the SQL
            ' string literal. Appending an empty string turns a Nothing entry into an empty id.
            queryStr = queryStr & " and jobid = '" & Replace(ReportFilters(1) & "", "'", "''") & "'"
            queryStr = queryStr & " and refcode = " & refCodeFltr & ""
            queryStr = queryStr & "  and rectype = " & recTypeFltr & ""
            ' Only the issue half requires the voucher to exist in tran1 with matissrectype 11;
            ' the receipt half has no such condition.
            queryStr = queryStr & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(11))"
            ' Parameter filters: when ParameterConfigType is 0, names are resolved with group -1;
            ' otherwise they are resolved with the item's own parameter group code. An empty
            ' filter entry adds no condition.
            If udtMaster.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    ' The second argument is the parameter slot, 1 to 5. A returned code of 0
                    ' means the filter text is compared as literal text. Any other code is
                    ' compared as the fixed prefix followed by the code, as stored text.
                    pCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        fltrString = fltrString & " and para1 = '@#@#@#" & pCode & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        fltrString = fltrString & " and para2 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        fltrString = fltrString & " and para3 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        fltrString = fltrString & " and para4 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        fltrString = fltrString & " and para5 = '@#@#@#" & pCode & "'"
                    End If
                End If
            Else
                ' Looks up the same group code that udtMaster was loaded from and passes it, so
                ' each name resolves within the item's own parameter group.
                fltrParaGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        fltrString = fltrString & " and para1 = '@#@#@#" & pCode & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        fltrString = fltrString & " and para2 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        fltrString = fltrString & " and para3 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        fltrString = fltrString & " and para4 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        fltrString = fltrString & " and para5 = '@#@#@#" & pCode & "'"
                    End If
                End If
            End If
            ' Rows that share all these key columns become one output row, and the correlated
            ' subqueries are evaluated once per group.
            queryStr = queryStr & fltrString & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"

            ' UNION ALL keeps every row of both halves. The two halves must list the same number
            ' of columns in the same order, which the zero placeholders ensure.
            queryStr = queryStr & " union all "

            ' Receipt half: the same key, series and name columns, but the quantity fields now
            ' come from the row's own voucher.
            queryStr = queryStr & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            queryStr = queryStr & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"

            'method = 1 means issue and when job units and issue units are diffrent then i made a design in method field 1=issue,2=Receipt ,10=Billing  And in ref column current voucher code for remaining quantity show in 3rd measure as a reduce value Now we can make a condition for this three fild in join queries

            If ReportFilters(6) = "All" Then
                ' Here mqty1, aqty1 and sqty1 are the method 2 sums of v3, v8 or v13 for this
                ' voucher alone, multiplied by -1. The loop multiplies them by -1 again before
                ' adding them to the running balance. Example: a receipt voucher whose v3 lines
                ' sum to -30 returns mqty1 = 30.
                queryStr = queryStr & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=2 " & paraFltrString & ") as mqty1,"
                ' tlmqty1 repeats the issue-half quantity total, the quantity issued for this item
                ' and parameter set in the date range. The loop uses it to seed the pending
                ' balance and as the divisor of the rate.
                queryStr = queryStr & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as tlmqty1,"
                queryStr = queryStr & " (select sum(v3) from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & ") as pmqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                queryStr = queryStr & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=2 " & paraFltrString & ") as aqty1,"
                queryStr = queryStr & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as tlaqty1,"
                queryStr = queryStr & " (select sum(v8) from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & ") as paqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                queryStr = queryStr & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=2 " & paraFltrString & ") as sqty1,"
                queryStr = queryStr & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as tlsqty1,"
                queryStr = queryStr & " (select sum(v13) from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & ") as psqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit receipt columns follow the same pattern under the aliases qty1,
                ' tlqty1 and pqty1, using v3, v8 or v13 to match the unit chosen for the issue
                ' half.
                queryStr = queryStr & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=2 " & paraFltrString & ") as qty1,"
                queryStr = queryStr & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as tlqty1,"
                queryStr = queryStr & " (select sum(v3) from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & ") as pqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                queryStr = queryStr & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=2 " & paraFltrString & ") as qty1,"
                queryStr = queryStr & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as tlqty1,"
                queryStr = queryStr & " (select sum(v8) from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & ") as pqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                queryStr = queryStr & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=2 " & paraFltrString & ") as qty1,"
                queryStr = queryStr & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as tlqty1,"
                queryStr = queryStr & " (select sum(v13) from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & ") as pqty1,"
                queryStr = queryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If

            ' amt is the negated v15 sum of this receipt voucher. tlamt is the v15 total over the
            ' same issue rows that tlmqty1 counts, so tlamt / tlmqty1 is the average issue rate
            ' used for Price and Amount.
            queryStr = queryStr & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=2 " & paraFltrString & ") as amt,"
            queryStr = queryStr & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & stkPostCode & ")  and ip.rectype = " & recTypeFltr & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFltr & "  and ip.method=1 " & paraFltrString & ") as tlamt"


            ' Receipt rows are filtered on method 2 and the date range, but, unlike the issue
            ' half, not on vchtype.
            If ReportFilters(5) = "Due" Then
                queryStr = queryStr & "  from vchjobdetails where method=2 and rectype = " & recTypeFltr & "  and duedated>=" & funcToGetDateString(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & funcToGetDateString(CDate(ReportFilters(4)), 0, False) & ""
            Else
                queryStr = queryStr & "  from vchjobdetails where method=2 and rectype = " & recTypeFltr & " and dated>=" & funcToGetDateString(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & funcToGetDateString(CDate(ReportFilters(4)), 0, False) & ""
            End If
            queryStr = queryStr & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            queryStr = queryStr & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            queryStr = queryStr & " and jobid = '" & Replace(ReportFilters(1) & "", "'", "''") & "'"
            queryStr = queryStr & " and refcode = " & refCodeFltr & ""
            queryStr = queryStr & "  and rectype = " & recTypeFltr & ""

            ' fltrString is not cleared after the issue half, so the receipt half gets the
            ' issue-half conditions followed by these. A change made only here still leaves the
            ' earlier conditions in force.
            If udtMaster.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        fltrString = fltrString & " and para1 = '@#@#@#" & pCode & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        fltrString = fltrString & " and para2 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        fltrString = fltrString & " and para3 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        fltrString = fltrString & " and para4 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        fltrString = fltrString & " and para5 = '@#@#@#" & pCode & "'"
                    End If
                End If
            Else
                fltrParaGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        fltrString = fltrString & " and para1 = '@#@#@#" & pCode & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        fltrString = fltrString & " and para2 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        fltrString = fltrString & " and para3 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        fltrString = fltrString & " and para4 = '@#@#@#" & pCode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    pCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, fltrParaGrpCode)
                    If pCode = 0 Then
                        fltrString = fltrString & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        fltrString = fltrString & " and para5 = '@#@#@#" & pCode & "'"
                    End If
                End If
            End If
            ' ORDER BY applies to the whole union. Rows sort by date, then job id, then method, so
            ' on the same date and job the issue row (1) comes before its receipts (2). The
            ' running balance in the loop depends on this order.
            queryStr = queryStr & fltrString & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"

            ' Totals and running balances start at zero on each build. The first-receipt flags
            ' must be 0 so that the first receipt seeds from the issued total.
            amt = 0
            amt1 = 0
            totPrice1 = 0
            mWise_totPrice1 = 0
            mWise_totpendQty1 = 0
            sWise_totPrice1 = 0
            aWise_totPrice1 = 0
            aWise_Amt1 = 0
            sWise_Amt1 = 0
            mWise_Amt1 = 0
            aWise_totpendQty1 = 0
            sWise_totpendQty1 = 0
            rst = New ADODB.Recordset
            ' RecordCount of the returned recordset is the progress denominator, so it has to
            ' report the real row count for the bar to reach 100.
            rst = QueryExecutor.RunSqlQueryReturn(queryStr, 1)
            reccnt = 1
            While rst.EOF = False
                ' The loop leaves early when AppGlobals.reportAbort is True. This method sets it
                ' True on both exits and never sets it False, so it has to be False when the loop
                ' starts for any row to load.
                If AppGlobals.reportAbort = True Then Exit While
                ' The percentage of rows reached, rounded by CInt: with 3 rows the bar shows 33,
                ' 67 and 100.
                PrgressBar.Value = CInt((reccnt / rst.RecordCount) * 100)
                reccnt = reccnt + 1
                ' Slots 0 to 37 are blanked so that values from the previous row do not leak into
                ' cells this row leaves unset, such as a null unit name or a price whose divisor
                ' is null.
                strMaster(0) = ""
                strMaster(1) = ""
                strMaster(2) = ""
                strMaster(3) = ""
                strMaster(4) = ""
                strMaster(5) = ""
                strMaster(6) = ""
                strMaster(7) = ""
                strMaster(8) = ""
                strMaster(9) = ""
                strMaster(10) = ""
                strMaster(11) = ""
                strMaster(12) = ""
                strMaster(13) = ""
                strMaster(14) = ""
                strMaster(15) = ""
                strMaster(16) = ""
                strMaster(17) = ""
                strMaster(18) = ""
                strMaster(19) = ""
                strMaster(20) = ""
                strMaster(21) = ""
                strMaster(22) = ""
                strMaster(23) = ""
                strMaster(24) = ""
                strMaster(25) = ""
                strMaster(26) = ""
                strMaster(27) = ""
                strMaster(28) = ""
                strMaster(29) = ""
                strMaster(30) = ""
                strMaster(31) = ""
                strMaster(32) = ""
                strMaster(33) = ""
                strMaster(34) = ""
                strMaster(35) = ""
                strMaster(36) = ""
                strMaster(37) = ""

                ' k2 is both the write position and the column index. Every branch must advance it
                ' exactly once per column added to MastList, or cells and footer totals shift.
                k2 = 0
                ' Method 1 rows come from the issue half; any other row comes from the receipt
                ' half.
                If rst.Fields("method").Value = 1 Then
                    If True Then
                        ' amt is the item's total issue amount, taken as non-negative and 0 when
                        ' null. The same value appears on every issue row that shares the
                        ' parameter set.
                        If IsDBNull(rst.Fields("amt").Value) = True Then
                            amt = 0
                        Else
                            If rst.Fields("amt").Value < 0 Then amt = rst.Fields("amt").Value * -1 Else amt = rst.Fields("amt").Value
                        End If

                        ' The six fixed cells follow the column order set above: jobid under Ref.
                        ' No., then dated, duedated, the trimmed vchno, the short name of vchtype,
                        ' and pname under Particulars.
                        strMaster(k2) = rst.Fields("jobid").Value
                        k2 = k2 + 1
                        ' Same date rule as the headers: BsToEn for CompanyDateTypeBS, otherwise
                        ' dd-MM-yyyy.
                        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeBS Then
                            strMaster(k2) = BsToEn(CDate(rst.Fields("dated").Value))
                        Else
                            strMaster(k2) = Format(rst.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        k2 = k2 + 1
                        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeBS Then
                            strMaster(k2) = BsToEn(CDate(rst.Fields("duedated").Value))
                        Else
                            strMaster(k2) = Format(rst.Fields("duedated").Value, "dd-MM-yyyy")
                        End If
                        k2 = k2 + 1
                        strMaster(k2) = Trim(rst.Fields("vchno").Value)
                        k2 = k2 + 1
                        strMaster(k2) = MasterData.Vchtype2ShortName(rst.Fields("vchtype").Value)
                        k2 = k2 + 1
                        strMaster(k2) = rst.Fields("pname").Value
                        k2 = k2 + 1
                        ' All mode on an issue row: each unit block puts the issued total under
                        ' Ord. Qty and leaves Adj. and Pending empty, since pending is only worked
                        ' out on receipt rows.
                        If ReportFilters(6) = "All" Then
                            If IsDBNull(rst.Fields("munit").Value) = False Then
                                strMaster(k2) = rst.Fields("munit").Value
                            End If
                            k2 = k2 + 1
                            ' The footer slot with the same index as this cell gets the quantity
                            ' added, so totals line up under their columns.
                            strMaster(k2) = FF(rst.Fields("mqty1").Value, 2)
                            ' An empty footer slot is set to 0 first so the addition has a number
                            ' to start from. The slot then holds the running total as text.
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("mqty1").Value)), 2)
                            k2 = k2 + 1
                            strMaster(k2) = ""
                            k2 = k2 + 1
                            strMaster(k2) = ""
                            k2 = k2 + 1
                            ' Price is the average issue rate in main units, amt divided by mqty1;
                            ' issued 50 with an amount of 1000 gives 20. It takes a column only
                            ' when ReportFilters(7) is Y, matching the header layout.
                            If ReportFilters(7) = "Y" Then
                                strMaster(k2) = FF((amt / rst.Fields("mqty1").Value), 2)
                                k2 = k2 + 1
                            End If

                            ' Alternate block: the same four cells from aunit and aqty1, priced by
                            ' dividing the same amt by the alternate total.
                            If IsDBNull(rst.Fields("aunit").Value) = False Then
                                strMaster(k2) = rst.Fields("aunit").Value
                            End If
                            k2 = k2 + 1
                            strMaster(k2) = FF(rst.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("aqty1").Value)), 2)
                            k2 = k2 + 1
                            strMaster(k2) = ""
                            k2 = k2 + 1
                            strMaster(k2) = ""
                            k2 = k2 + 1
                            If ReportFilters(7) = "Y" Then
                                strMaster(k2) = FF((amt / rst.Fields("aqty1").Value), 2)
                                k2 = k2 + 1
                            End If


                            ' Sub block. When prices are shown, the single Amount cell closes the
                            ' row after it.
                            If IsDBNull(rst.Fields("sunit").Value) = False Then
                                strMaster(k2) = rst.Fields("sunit").Value
                            End If
                            k2 = k2 + 1
                            strMaster(k2) = FF(rst.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("sqty1").Value)), 2)
                            k2 = k2 + 1
                            strMaster(k2) = ""
                            k2 = k2 + 1
                            strMaster(k2) = ""
                            k2 = k2 + 1
                            If ReportFilters(7) = "Y" Then
                                strMaster(k2) = FF((amt / rst.Fields("sqty1").Value), 2)
                                k2 = k2 + 1


                                ' Amount is the whole issue amount amt, added to the footer at the
                                ' last column index (21 in All mode with prices).
                                strMaster(k2) = FF(amt, 2)
                                If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                                Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + amt), 2)
                                k2 = k2 + 1

                            End If
                        Else
                            ' Single-unit issue row: one block from unit and qty1, then Price as
                            ' amt / qty1 and Amount as amt, at indices 6 to 11.
                            If IsDBNull(rst.Fields("unit").Value) = False Then
                                strMaster(k2) = rst.Fields("unit").Value
                            End If
                            k2 = k2 + 1
                            strMaster(k2) = FF(rst.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("qty1").Value)), 2)
                            k2 = k2 + 1
                            strMaster(k2) = ""
                            k2 = k2 + 1
                            strMaster(k2) = ""
                            k2 = k2 + 1
                            If ReportFilters(7) = "Y" Then
                                strMaster(k2) = FF((amt / rst.Fields("qty1").Value), 2)
                                k2 = k2 + 1


                                strMaster(k2) = FF(amt, 2)
                                If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                                Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + amt), 2)
                                k2 = k2 + 1

                            End If
                        End If


                        ' ListViewItem takes strMaster as its text and subitems, so cell i appears
                        ' under column i; entries past the last column are not shown.
                        lst = New ListViewItem(strMaster)
                        ' The tag stores vchcode, series and vchtype separated by semicolons, with
                        ' a trailing semicolon, so it can be split on ';' to recover the voucher.
                        lst.Tag = rst.Fields("vchcode").Value & ";" & rst.Fields("series").Value & ";" & rst.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lst)
                    End If
                Else
                    ' On receipt rows, amt1 is tlamt, the total issue amount of the item and
                    ' parameter set, taken as non-negative and 0 when null.
                    If IsDBNull(rst.Fields("tlamt").Value) = True Then
                        amt1 = 0
                    Else
                        If rst.Fields("tlamt").Value < 0 Then amt1 = rst.Fields("tlamt").Value * -1 Else amt1 = rst.Fields("tlamt").Value
                    End If

                    ' The fixed cells are filled exactly as on issue rows.
                    strMaster(k2) = rst.Fields("jobid").Value
                    k2 = k2 + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeBS Then
                        strMaster(k2) = BsToEn(CDate(rst.Fields("dated").Value))
                    Else
                        strMaster(k2) = Format(rst.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    k2 = k2 + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeBS Then
                        strMaster(k2) = BsToEn(CDate(rst.Fields("duedated").Value))
                    Else
                        strMaster(k2) = Format(rst.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    k2 = k2 + 1
                    strMaster(k2) = Trim(rst.Fields("vchno").Value)
                    k2 = k2 + 1
                    strMaster(k2) = MasterData.Vchtype2ShortName(rst.Fields("vchtype").Value)
                    k2 = k2 + 1
                    strMaster(k2) = rst.Fields("pname").Value
                    k2 = k2 + 1
                    ' All mode on a receipt row: Ord. Qty stays empty, Adj. Qty shows this
                    ' voucher's quantity as a positive number, and Pending shows the running
                    ' balance.
                    If ReportFilters(6) = "All" Then
                        If IsDBNull(rst.Fields("munit").Value) = False Then
                            strMaster(k2) = rst.Fields("munit").Value
                        End If
                        k2 = k2 + 1
                        strMaster(k2) = ""
                        k2 = k2 + 1

                        ' Adj. Qty shows the magnitude of mqty1, and the footer adds the same
                        ' magnitude, whichever sign the sum had.
                        If rst.Fields("mqty1").Value < 0 Then
                            strMaster(k2) = FF(rst.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("mqty1").Value * -1)), 2)
                            k2 = k2 + 1
                        Else
                            strMaster(k2) = FF(rst.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("mqty1").Value)), 2)
                            k2 = k2 + 1
                        End If
                        ' totPrice1 takes the issued main-unit total, or 0 when no issue rows
                        ' matched. It matters only for the first receipt.
                        If IsDBNull(rst.Fields("tlmqty1").Value) = True Then
                            totPrice1 = 0
                        Else
                            totPrice1 = rst.Fields("tlmqty1").Value
                        End If
                        ' Writes the sign-flipped value back into the recordset field, undoing the
                        ' query's *-1 so that the balance receives the voucher's raw v3 sum. Later
                        ' reads of mqty1 on this row see the flipped value.
                        rst.Fields("mqty1").Value = rst.Fields("mqty1").Value * -1
                        ' The first receipt seeds the balance as the issued total plus the raw
                        ' receipt sum; later receipts add to the carried balance and ignore their
                        ' own tlmqty1. Example: issued 100 and a first receipt v3 sum of -30 give
                        ' 70, and a second receipt summing -20 gives 50.
                        If mWise_totpendQty1 = 0 Then
                            mWise_totPrice1 = totPrice1 + rst.Fields("mqty1").Value
                            mWise_totpendQty1 = 1
                        Else
                            mWise_Amt1 = mWise_totPrice1 + rst.Fields("mqty1").Value
                            mWise_totPrice1 = mWise_Amt1
                        End If
                        ' Pending shows the magnitude of the running main balance, so a balance of
                        ' -15 displays as 15.
                        If mWise_totPrice1 < 0 Then
                            strMaster(k2) = FF(mWise_totPrice1 * -1, 2)
                            k2 = k2 + 1
                        Else
                            strMaster(k2) = FF(mWise_totPrice1, 2)
                            k2 = k2 + 1
                        End If
                        ' Price on a receipt row is the average issue rate amt1 / tlmqty1. When
                        ' tlmqty1 is null the cell stays blank, but k2 still advances, keeping
                        ' later cells aligned.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rst.Fields("tlmqty1").Value) Then strMaster(k2) = FF((amt1 / rst.Fields("tlmqty1").Value), 2)
                            k2 = k2 + 1
                        End If

                        ' The alternate block repeats the main pattern with aqty1, tlaqty1 and its
                        ' own running balance, aWise_totPrice1.
                        If IsDBNull(rst.Fields("aunit").Value) = False Then
                            strMaster(k2) = rst.Fields("aunit").Value
                        End If
                        k2 = k2 + 1
                        strMaster(k2) = ""
                        k2 = k2 + 1
                        If rst.Fields("aqty1").Value < 0 Then
                            strMaster(k2) = FF(rst.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("aqty1").Value * -1)), 2)
                            k2 = k2 + 1
                        Else
                            strMaster(k2) = FF(rst.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("aqty1").Value)), 2)
                            k2 = k2 + 1
                        End If
                        If IsDBNull(rst.Fields("tlaqty1").Value) = True Then
                            totPrice1 = 0
                        Else
                            totPrice1 = rst.Fields("tlaqty1").Value
                        End If
                        rst.Fields("aqty1").Value = rst.Fields("aqty1").Value * -1
                        ' aWise_totpendQty1 seeds the alternate balance from tlaqty1 on the first
                        ' receipt only, as the main flag does.
                        If aWise_totpendQty1 = 0 Then
                            aWise_totPrice1 = totPrice1 + rst.Fields("aqty1").Value
                            aWise_totpendQty1 = 1
                        Else
                            aWise_Amt1 = aWise_totPrice1 + rst.Fields("aqty1").Value
                            aWise_totPrice1 = aWise_Amt1
                        End If
                        If aWise_totPrice1 < 0 Then
                            strMaster(k2) = FF(aWise_totPrice1 * -1, 2)
                            k2 = k2 + 1
                        Else
                            strMaster(k2) = FF(aWise_totPrice1, 2)
                            k2 = k2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rst.Fields("tlaqty1").Value) Then strMaster(k2) = FF((amt1 / rst.Fields("tlaqty1").Value), 2)
                            k2 = k2 + 1
                        End If

                        ' Sub block: the same pattern with sqty1, tlsqty1 and sWise_totPrice1.
                        If IsDBNull(rst.Fields("sunit").Value) = False Then
                            strMaster(k2) = rst.Fields("sunit").Value
                        End If
                        k2 = k2 + 1
                        strMaster(k2) = ""
                        k2 = k2 + 1

                        If rst.Fields("sqty1").Value < 0 Then
                            strMaster(k2) = FF(rst.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("sqty1").Value * -1)), 2)
                            k2 = k2 + 1
                        Else
                            strMaster(k2) = FF(rst.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("sqty1").Value)), 2)
                            k2 = k2 + 1
                        End If
                        If IsDBNull(rst.Fields("tlsqty1").Value) = True Then
                            totPrice1 = 0
                        Else
                            totPrice1 = rst.Fields("tlsqty1").Value
                        End If
                        rst.Fields("sqty1").Value = rst.Fields("sqty1").Value * -1
                        ' The sub balance is seeded from tlsqty1 on the first receipt and carried
                        ' forward afterwards.
                        If sWise_totpendQty1 = 0 Then
                            sWise_totPrice1 = totPrice1 + rst.Fields("sqty1").Value
                            sWise_totpendQty1 = 1
                        Else
                            sWise_Amt1 = sWise_totPrice1 + rst.Fields("sqty1").Value
                            sWise_totPrice1 = sWise_Amt1
                        End If
                        ' As with the main balance, only the displayed sub balance is made
                        ' positive. sWise_totPrice1 keeps its sign for the next receipt.
                        If sWise_totPrice1 < 0 Then
                            strMaster(k2) = FF(sWise_totPrice1 * -1, 2)
                            k2 = k2 + 1
                        Else
                            strMaster(k2) = FF(sWise_totPrice1, 2)
                            k2 = k2 + 1
                        End If
                        ' The sub price divides the same amt1 by the sub-unit issued total.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rst.Fields("tlsqty1").Value) Then strMaster(k2) = FF((amt1 / rst.Fields("tlsqty1").Value), 2)
                            k2 = k2 + 1
                        End If

                        ' Amount values the pending main-unit balance at the main-unit rate: amt1
                        ' / tlmqty1 times the signed mWise_totPrice1. With amt1 1000, tlmqty1 100
                        ' and a balance of 70 it shows 700 and adds 700 to the footer; the
                        ' alternate and sub balances play no part.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rst.Fields("tlmqty1").Value) Then strMaster(k2) = FF(((amt1 / rst.Fields("tlmqty1").Value) * mWise_totPrice1), 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            If Not IsDBNull(rst.Fields("tlmqty1").Value) Then Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl((amt1 / rst.Fields("tlmqty1").Value) * mWise_totPrice1)), 2)
                            k2 = k2 + 1
                        End If
                    Else
                        ' Single-unit receipt row: the unit, an empty Ord. Qty, the magnitude of
                        ' qty1 as Adj. Qty, then the running balance.
                        If IsDBNull(rst.Fields("unit").Value) = False Then
                            strMaster(k2) = rst.Fields("unit").Value
                        End If
                        k2 = k2 + 1
                        strMaster(k2) = ""
                        k2 = k2 + 1
                        If rst.Fields("qty1").Value < 0 Then
                            strMaster(k2) = FF(rst.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("qty1").Value * -1)), 2)
                            k2 = k2 + 1
                        Else
                            strMaster(k2) = FF(rst.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl(rst.Fields("qty1").Value)), 2)
                            k2 = k2 + 1
                        End If
                        If IsDBNull(rst.Fields("tlqty1").Value) = True Then
                            totPrice1 = 0
                        Else
                            totPrice1 = rst.Fields("tlqty1").Value
                        End If
                        ' Undoes the query's *-1 as in All mode, so qty1 now holds the voucher's
                        ' raw sum.
                        rst.Fields("qty1").Value = rst.Fields("qty1").Value * -1

                        ' The single-unit modes keep their balance in the mWise variables
                        ' whichever unit was chosen, so the first receipt seeds from tlqty1 and
                        ' later ones carry on from it.
                        If mWise_totpendQty1 = 0 Then

                            mWise_totPrice1 = totPrice1 + rst.Fields("qty1").Value
                            mWise_totpendQty1 = 1
                        Else
                            mWise_Amt1 = mWise_totPrice1 + rst.Fields("qty1").Value
                            mWise_totPrice1 = mWise_Amt1
                        End If
                        ' As in All mode, only the displayed balance is made positive.
                        ' mWise_totPrice1 keeps its sign for the next receipt and the amount.
                        If mWise_totPrice1 < 0 Then
                            strMaster(k2) = FF(mWise_totPrice1 * -1, 2)
                            k2 = k2 + 1
                        Else
                            strMaster(k2) = FF(mWise_totPrice1, 2)
                            k2 = k2 + 1
                        End If
                        ' Price is amt1 / tlqty1, and Amount is that rate times the signed
                        ' balance. Both cells stay blank when tlqty1 is null, and the footer slot
                        ' is then set to 0 with nothing added.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rst.Fields("tlqty1").Value) Then strMaster(k2) = FF((amt1 / rst.Fields("tlqty1").Value), 2)
                            k2 = k2 + 1
                            If Not IsDBNull(rst.Fields("tlqty1").Value) Then strMaster(k2) = FF(((amt1 / rst.Fields("tlqty1").Value) * mWise_totPrice1), 2)
                            If Len(Trim(Throw_Total_Footer(k2))) = 0 Then Throw_Total_Footer(k2) = 0
                            If Not IsDBNull(rst.Fields("tlqty1").Value) Then Throw_Total_Footer(k2) = FF((Throw_Total_Footer(k2) + CDbl((amt1 / rst.Fields("tlqty1").Value) * mWise_totPrice1)), 2)
                            k2 = k2 + 1

                        End If
                    End If
                    ' Receipt rows are added in the same way as issue rows, with the same tag
                    ' format.
                    lst = New ListViewItem(strMaster)
                    lst.Tag = rst.Fields("vchcode").Value & ";" & rst.Fields("series").Value & ";" & rst.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lst)
                End If
                ' MoveNext must run on every pass; the only other way out of the loop is the abort
                ' check at the top.
                rst.MoveNext()
            End While
            ' The recordset is closed only on the build path; the skip path never opens one.
            rst.Close()
        End If
        ' Runs on both paths, so the list is put in details view with grid lines and whole-row
        ' selection even when the rebuild was skipped.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both paths end with tmpentercnt and reportAbort True and the progress bar hidden, the
        ' same state the skip path sets at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
