' Fills a ListView with a register of voucher type 39 entries in a date range. Each voucher item
' gets one line showing quantity, price and amount on the Source Party side (rows with srno below
' 1001) and on the Target Party side (srno 1001 and above). An outer recordset lists each voucher
' with the first v80 code found on each side. For each voucher a second query is built from one of
' three templates, and its rows become list lines, with the date and voucher number only on the
' first line of each voucher. ReportFilters sets the series, dates, item-name column, the optional
' Location and Price/Amount columns, and four optional sub-detail sections (serial, batch,
' parameter, MRP) appended under each row. The buffer arrStr and the cursor ArgPos are shared by
' every row builder, and ArgPos must advance in the same order as the columns were added.
Imports System.Windows.Forms
Imports ADODB
Imports System.Math
Imports System.Data.OleDb
Imports GALRAZO.CLS
Partial Public Class InvRepModule

    ''' <summary>
    ''' Builds the whole report in one pass; results go into MastList, the header labels and the
    ''' ByRef flags. ReportFilters is read by index: 0 is the series name or "--All Series--", 1 and
    ''' 2 are the from and to dates, 3 is a column name spliced into the item-name subquery, and 4
    ''' to 9 are "Y" flags for Location, Price/Amount, serial, batch, parameter and MRP details.
    ''' Lbl_Header2, Lbl_Header3, the footer labels and Throw_Total_Footer are only handed to
    ''' FillColumnChoicePositionsHead.
    ''' </summary>
    Public Sub loadInvRegStdJobWorkTransferRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between ASDate and a plain
        ' dd-MM-yyyy format, both for the header range and for each voucher date.
        Const M_Date As String = CompanyDateTypeAD
        Dim RptProgressCount As Long
        ' Acts as a stop toggle. When the refresh box is ticked and an earlier call already set
        ' ReportReload, this call raises both abort flags, hides the bar and returns without
        ' touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Set here so that the next call made with the refresh box ticked takes the early exit
        ' above; the caller sees the change through the ByRef argument.
        ReportReload = True
        Dim rsTran2 As Recordset
        Dim rsTran1 As Recordset
        Dim ListItem As ListViewItem
        Dim strSqlQueryString As String
        Dim dblVchCode As Double
        Dim SqlQry As String
        Dim ArgPos As Double

        ' The list is emptied and its columns are dropped because the column set depends on
        ' filters 4 and 5 and can differ between runs.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()


        LableHading.Text = "Job Work Transfer Register"
        ' Seed for the previous-voucher comparison, so the first inner row read compares unequal
        ' to it and is shown with its date and voucher number.
        dblVchCode = CDbl("99999999999.99")

        ' Columns are added in the exact order in which every row builder below fills arrStr
        ' through ArgPos. Adding, removing or moving a column here means changing each builder the
        ' same way. The fixed columns 0 to 3 are Date, Vch No, Item Name and Unit.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        ' Location is inserted only when filter 4 is "Y", which shifts every later column one
        ' place to the right.
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Source Party", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty Generated", 100, HorizontalAlignment.Right)

        ' Price and Amount appear once per side when filter 5 is "Y". With both flags on, the
        ' layout has 13 columns: Date, Vch No, Item, Unit, Location, Source Party, Qty Generated,
        ' Price, Amount, Target Party, Qty Consumed, Price, Amount.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' The target block follows the source block and has the same shape, so the builders fill
        ' it after the source cells with the same optional Price and Amount pair.
        MastList.Columns.Add("Target Party", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty Consumed", 100, HorizontalAlignment.Right)

        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' Details view with grid lines and whole-row selection, set once the columns exist.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Given MastList only after the default columns are in place, so the user's column choices
        ' for this report key apply to the finished layout.
        FillUserColumnChoiceRep("InvRegStdJobWorkTransferRegister", MastList)

        ' Row buffer reused for every list line in this method, with 21 slots. Each main row
        ' clears slots 0 to 16 first. Sub-detail rows only overwrite the cells they step through,
        ' so any cell they skip keeps its earlier text.
        Dim arrStr(20) As String
        Dim rsTmpRecordset As Recordset
        Dim lngItem As Long
        ' Item code of the previous inner row. It is compared with mastercode1 to decide whether a
        ' later row in the same voucher gets its own line; -1 means no row has been read yet.
        lngItem = -1
        ' First v80 code on the source side and on the target side of the current voucher, read
        ' from the outer query. Zero stands for none and decides which inner query template is
        ' used.
        Dim dblGmc As Long, dblCmc As Long

        ' Outer query returns one row per vchcode and seriescode pair of voucher type 39 with
        ' trantype 1 or 1001. gmc is the first v80 among the voucher's rows with srno below 1001,
        ' and cmc the first among rows with srno 1001 or more. TOP 1 has no ORDER BY, so if one
        ' side holds several v80 values, the one the database returns first is used. The series
        ' filter is applied in the inner query, not here.
        SqlQry = "select vchcode,seriescode,(select top 1 v80 from tran2 as v where v.vchcode=tran2.vchcode and v.srno<1001) as gmc,(select top 1 v80 from tran2 as v where v.vchcode=tran2.vchcode and v.srno>=1001) as cmc from tran2 where vchtype=" & 39 & " and trantype in (1,1001)  "


        ' Both ends of the date range are inclusive. FormatDateForReports turns each filter date
        ' into the text that is spliced into the SQL.
        SqlQry = SqlQry + "  and dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateForReports(ReportFilters(2), 0, False) & "  "

        ' Grouping collapses the voucher's many tran2 rows into one outer row, so each voucher is
        ' visited once per series code.
        SqlQry = SqlQry & "  group by vchcode,seriescode"

        ' Positions the header and footer labels for the column choices before Lbl_Header4 and
        ' Lbl_Header5 are overwritten with the series and date range, so those two texts are the
        ' ones left showing.
        FillColumnChoicePositionsHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Shows the series name exactly as chosen, including the "--All Series--" text.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        ' Uses the same company date type test as the rows, so the header range and the row dates
        ' share one format.
        If AppGlobals.Comp_CompanyDateType = M_Date & "" Then
            Lbl_Header5.Text = "From : " & ASDate(ReportFilters(1)) & " To : " & ASDate(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' RunSqlQueryReturn returns its own recordset, so the New object assigned first is
        ' replaced at once. The same pattern repeats for every query below.
        rsTran2 = New ADODB.Recordset
        rsTran2 = QueryExecutor.RunSqlQueryReturn(SqlQry, 1)
        RptProgressCount = 1
        ' One pass per voucher. AppGlobals.reportAbort is tested only at the top of this loop, so
        ' a stop request takes effect between vouchers and never in the middle of one. Rows are
        ' read only while the flag is False; this method never clears it and sets it True on both
        ' of its exits.
        Do While Not rsTran2.EOF
            If AppGlobals.reportAbort Then
                Exit Do
            End If
            ' Percent done, counting from 1: with 4 vouchers the bar shows 25, 50, 75 and 100.
            ' This relies on RecordCount being known for the recordset that RunSqlQueryReturn
            ' opens.
            PrgressBar.Value = RptProgressCount / rsTran2.RecordCount * 100
            RptProgressCount = RptProgressCount + 1

            ' NULL means that side of the voucher has no rows. It becomes 0 so the branch test
            ' below can treat the side as absent.
            If IsDBNull(rsTran2.Fields("gmc").Value) Then
                dblGmc = 0
            Else
                dblGmc = rsTran2.Fields("gmc").Value
            End If

            If IsDBNull(rsTran2.Fields("cmc").Value) Then
                dblCmc = 0
            Else
                dblCmc = rsTran2.Fields("cmc").Value
            End If


            ' The three templates share the same select list and filters but differ in which sides
            ' are computed. No target code gives source-only figures with cqty and camt fixed at
            ' 0, no source code gives target-only figures, and both present computes all four.
            ' When both codes are zero, this first template is taken.
            If dblCmc = 0 Then
                strSqlQueryString = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,mastercode2,v80,srno, "
                ' ReportFilters(3) names the master1 column returned as itemName from the
                ' mastertype 6 row of mastercode1. mcname comes from the mastertype 11 row of
                ' mastercode2 and fills Location. unit is the name of the master1 row whose code
                ' is the item's v1.
                strSqlQueryString = strSqlQueryString & " (select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1 and mastertype=6) as itemName, (select name from master1 where code=tran2.mastercode2 and mastertype=11) as mcname ,(select name from master1 where code in (Select v1 from master1 where code=tran2.mastercode1)) as unit,"
                ' GMC is the name of the master1 row for the source code; the raw gmc value is
                ' spliced into the SQL as text. The name later fills the Source Party cell.
                strSqlQueryString = strSqlQueryString & " (select name from master1 where code in (" & rsTran2.Fields("gmc").Value & ")) as GMC,0 as CMC,"

                ' gqty adds v145 over this voucher's rows for the same item whose v80 is the
                ' source code, with positive v145 and srno below 1001, inside the date range. The
                ' sum is keyed on item and voucher rather than on the row, so every row of that
                ' item in the voucher carries the same total: two rows of 4 and 6 both show 10.
                strSqlQueryString = strSqlQueryString & " (select sum(v145) from tran2 as t  where t.v80=" & rsTran2.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001)  and t.vchtype=" & 39 & " and t.dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "   and t.dated <=  " & FormatDateForReports(ReportFilters(2), 0, False) & " ) as gqty, "
                strSqlQueryString = strSqlQueryString & " 0 as cqty, "

                ' gamt sums v151 under exactly the same conditions as gqty, so the price derived
                ' later is an average over those rows: gamt 250 over gqty 10 gives 25.
                strSqlQueryString = strSqlQueryString & " (select sum(v151) from tran2 as t  where t.v80=" & rsTran2.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001)  and t.vchtype=" & 39 & " and t.dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "   and t.dated <=  " & FormatDateForReports(ReportFilters(2), 0, False) & " ) as gamt, "
                strSqlQueryString = strSqlQueryString & " 0 as camt "

                strSqlQueryString = strSqlQueryString & " from tran2 "
                ' Limits rows to the current voucher of type 39 with trantype 1 or 1001. It drops
                ' any voucher whose code appears in tran1 with adjrectype 25 or 8 and vchtype 2 or
                ' 9; such a voucher yields no inner rows and no list lines.
                strSqlQueryString = strSqlQueryString & " where trantype in (1,1001)  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchcode = " & rsTran2.Fields("vchcode").Value & " and vchtype=" & 39 & ""
                ' "--All Series--" adds no condition. Any other name is turned into a series code
                ' for voucher type 39 by MasterData.MasterSeriesName2Code.
                If ReportFilters(0) = "--All Series--" Then
                    strSqlQueryString = strSqlQueryString & ""
                Else
                    strSqlQueryString = strSqlQueryString & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 39) & "  "
                End If

                ' Repeats the outer date range on the inner rows, so only rows dated inside the
                ' report period are listed.
                strSqlQueryString = strSqlQueryString & "  and dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateForReports(ReportFilters(2), 0, False) & "  "

                ' Ordering by date, voucher number, voucher code and srno keeps each voucher's
                ' rows together and in entry order. The previous-voucher and previous-item
                ' comparisons below depend on this order.
                strSqlQueryString = strSqlQueryString & "  group by vchcode ,SeriesCode ,dated ,vchcode ,mastercode2,v80,srno, vchno,mastercode1 order by dated,vchno,vchcode,srno "


            ElseIf dblGmc = 0 Then
                ' Target-only template, taken when the voucher has a target code but no source
                ' code.
                strSqlQueryString = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,mastercode2,v80,srno, "
                strSqlQueryString = strSqlQueryString & " (select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1 and mastertype=6) as itemName , (select name from master1 where code=tran2.mastercode2 and mastertype=11) as mcname,(select name from master1 where code in (Select v1 from master1 where code=tran2.mastercode1)) as unit,"
                ' GMC, gqty and gamt are literal 0 here, and CMC is the name of the master1 row
                ' for the target code.
                strSqlQueryString = strSqlQueryString & " 0 as GMC,(select name from master1 where code in (" & rsTran2.Fields("cmc").Value & ")) as CMC,"

                strSqlQueryString = strSqlQueryString & " 0 as gqty, "

                ' cqty adds v145 over the voucher's rows for the same item with v80 equal to the
                ' target code, negative v145 and srno 1001 or more. It then multiplies by -1 so
                ' the quantity shows as positive: rows of -3 and -2 give 5.
                strSqlQueryString = strSqlQueryString & " (select sum(v145)*-1 from tran2 as t  where t.v80=" & rsTran2.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145<0 and t.srno>=1001 and t.trantype in (1,1001)  and t.vchtype=" & 39 & " and t.dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "   and t.dated <=  " & FormatDateForReports(ReportFilters(2), 0, False) & " ) as cqty, "

                strSqlQueryString = strSqlQueryString & " 0 as gamt, "

                ' camt sums v151 under the same conditions as cqty but is not negated.
                strSqlQueryString = strSqlQueryString & " (select sum(v151) from tran2 as t  where t.v80=" & rsTran2.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145<0 and t.srno>=1001 and t.trantype in (1,1001)  and t.vchtype=" & 39 & " and t.dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "   and t.dated <=  " & FormatDateForReports(ReportFilters(2), 0, False) & " ) as camt "
                strSqlQueryString = strSqlQueryString & " from tran2 "
                strSqlQueryString = strSqlQueryString & " where trantype in (1,1001)  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchcode = " & rsTran2.Fields("vchcode").Value & " and vchtype=" & 39 & ""

                If ReportFilters(0) = "--All Series--" Then
                    strSqlQueryString = strSqlQueryString & ""
                Else
                    strSqlQueryString = strSqlQueryString & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 39) & "  "
                End If

                strSqlQueryString = strSqlQueryString & "  and dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateForReports(ReportFilters(2), 0, False) & "  "

                strSqlQueryString = strSqlQueryString & "  group by vchcode ,SeriesCode ,dated ,vchcode ,mastercode2,v80, vchno,srno,mastercode1 order by dated,vchno,vchcode,srno "


            Else
                ' Both sides present: all four subqueries are computed, each with its own v80
                ' code, sign of v145 and srno range.
                strSqlQueryString = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,mastercode2,v80,srno, "
                strSqlQueryString = strSqlQueryString & " (select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1 and mastertype=6) as itemName , (select name from master1 where code=tran2.mastercode2 and mastertype=11) as mcname,(select name from master1 where code in (Select v1 from master1 where code=tran2.mastercode1)) as unit,"
                ' Both party names are looked up from the raw gmc and cmc values spliced into the
                ' SQL.
                strSqlQueryString = strSqlQueryString & " (select name from master1 where code in (" & rsTran2.Fields("gmc").Value & ")) as GMC,(select name from master1 where code in (" & rsTran2.Fields("cmc").Value & ")) as CMC,"

                strSqlQueryString = strSqlQueryString & " (select sum(v145) from tran2 as t  where t.v80=" & rsTran2.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001)  and t.vchtype=" & 39 & " and t.dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "   and t.dated <=  " & FormatDateForReports(ReportFilters(2), 0, False) & " ) as gqty, "

                strSqlQueryString = strSqlQueryString & " (select sum(v145)*-1 from tran2 as t  where t.v80=" & rsTran2.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145<0 and t.srno>=1001 and t.trantype in (1,1001)  and t.vchtype=" & 39 & " and t.dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "   and t.dated <=  " & FormatDateForReports(ReportFilters(2), 0, False) & " ) as cqty, "
                strSqlQueryString = strSqlQueryString & " (select sum(v151) from tran2 as t  where t.v80=" & rsTran2.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001)  and t.vchtype=" & 39 & " and t.dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "   and t.dated <=  " & FormatDateForReports(ReportFilters(2), 0, False) & " ) as gamt, "

                strSqlQueryString = strSqlQueryString & " (select sum(v151) from tran2 as t  where t.v80=" & rsTran2.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145<0 and t.srno>=1001 and t.trantype in (1,1001)  and t.vchtype=" & 39 & " and t.dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "   and t.dated <=  " & FormatDateForReports(ReportFilters(2), 0, False) & " ) as camt "
                strSqlQueryString = strSqlQueryString & " from tran2 "
                strSqlQueryString = strSqlQueryString & " where trantype in (1,1001)  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchcode = " & rsTran2.Fields("vchcode").Value & " and vchtype=" & 39 & ""
                If ReportFilters(0) = "--All Series--" Then
                    strSqlQueryString = strSqlQueryString & ""
                Else
                    strSqlQueryString = strSqlQueryString & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 39) & "  "
                End If

                strSqlQueryString = strSqlQueryString & "  and dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateForReports(ReportFilters(2), 0, False) & "  "

                strSqlQueryString = strSqlQueryString & "  group by vchcode ,SeriesCode ,dated ,vchcode ,mastercode2,v80, vchno,srno,mastercode1 order by dated,vchno,vchcode,srno "

            End If


            ' Inner recordset: the rows of the current voucher, each carrying its per-item totals
            ' for both sides.
            rsTran1 = New ADODB.Recordset
            rsTran1 = QueryExecutor.RunSqlQueryReturn(strSqlQueryString, 1)

            Dim LastVchCode As String : LastVchCode = ""



            ' Each inner row produces at most one main line, followed by whichever of the serial,
            ' batch, parameter and MRP sections are switched on.
            Do While Not rsTran1.EOF
                ' Slots 0 to 16 are cleared so that text from the previous row, including its
                ' sub-detail rows, does not leak into this line.
                arrStr(0) = ""
                arrStr(1) = ""
                arrStr(2) = ""
                arrStr(3) = ""
                arrStr(4) = ""
                arrStr(5) = ""
                arrStr(6) = ""
                arrStr(7) = ""
                arrStr(8) = ""
                arrStr(9) = ""
                arrStr(10) = ""
                arrStr(11) = ""
                arrStr(12) = ""
                arrStr(13) = ""
                arrStr(14) = ""
                arrStr(15) = ""
                arrStr(16) = ""

                ' ArgPos is the next cell to fill. Each builder resets it and must end in step
                ' with the column layout.
                ArgPos = 0
                ' A row whose voucher code differs from the last row processed starts a new
                ' voucher and is shown with its date and voucher number. The test compares only
                ' with the immediately preceding row, so it depends on the inner query's ordering.
                If dblVchCode <> rsTran1.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = M_Date & "" Then
                        arrStr(0) = ASDate(rsTran1.Fields("dated").Value)


                    Else
                        arrStr(0) = Format(rsTran1.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    ' Trim strips padding from the stored voucher number before it is displayed.
                    arrStr(1) = Trim(rsTran1.Fields("vchno").Value)
                    arrStr(2) = rsTran1.Fields("itemName").Value
                    ' From here the position is tracked in ArgPos because Location and the price
                    ' columns are optional. For example, with filter 4 "Y" and filter 5 off,
                    ' Location lands in cell 4, Source Party in 5, Qty Generated in 6, Target
                    ' Party in 7 and Qty Consumed in 8.
                    ArgPos = 3
                    arrStr(ArgPos) = rsTran1.Fields("unit").Value
                    ArgPos = ArgPos + 1

                    If ReportFilters(4) = "Y" Then
                        arrStr(ArgPos) = rsTran1.Fields("mcname").Value
                        ArgPos = ArgPos + 1
                    End If

                    ' A NULL source quantity leaves the whole source block blank: two cells, plus
                    ' Price and Amount when filter 5 is on. This keeps the target block starting
                    ' at the right cell.
                    If IsDBNull(rsTran1.Fields("gqty").Value) Then
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1

                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1

                        If ReportFilters(5) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If

                    Else
                        ' Zero is treated like NULL, which also means the price division below
                        ' only runs with a non-zero gqty.
                        If rsTran1.Fields("gqty").Value = 0 Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                        Else

                            ' Party name goes first, then the quantity passed through
                            ' ArabicDigit2HindiString with InventorySettings.QtyDecimal decimals.
                            arrStr(ArgPos) = rsTran1.Fields("GMC").Value
                            ArgPos = ArgPos + 1
                            arrStr(ArgPos) = ArabicDigit2HindiString(rsTran1.Fields("gqty").Value, InventorySettings.QtyDecimal)
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                ' Unit price is gamt divided by gqty, rounded to 2 places. The
                                ' amount is rounded to DefaultInfoSettings.CurrencyDecimalPlace.
                                arrStr(ArgPos) = Round(rsTran1.Fields("gamt").Value / rsTran1.Fields("gqty").Value, 2)
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = Round(rsTran1.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ArgPos = ArgPos + 1
                            End If
                        End If

                    End If

                    ' The target block mirrors the source block using cqty, camt and CMC, and
                    ' fills the last two or four columns.
                    If IsDBNull(rsTran1.Fields("cqty").Value) Then
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1

                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1

                        If ReportFilters(5) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                    Else

                        If rsTran1.Fields("cqty").Value = 0 Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                        Else
                            ' Target party name and the already positive cqty, formatted the same
                            ' way as the source quantity.
                            arrStr(ArgPos) = rsTran1.Fields("CMC").Value
                            ArgPos = ArgPos + 1
                            arrStr(ArgPos) = ArabicDigit2HindiString(rsTran1.Fields("cqty").Value, InventorySettings.QtyDecimal)
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                ' Same price rule as the source side: camt 90 over cqty 5 gives
                                ' 18.
                                arrStr(ArgPos) = Round(rsTran1.Fields("camt").Value / rsTran1.Fields("cqty").Value, 2)
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = Round(rsTran1.Fields("camt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ArgPos = ArgPos + 1
                            End If
                        End If

                    End If


                    ' arrStr becomes the line's text and subitems; slots beyond the defined
                    ' columns are carried along but not displayed.
                    ListItem = New ListViewItem(arrStr)
                    ' Tag holds the voucher code and the series code, each followed by a
                    ' semicolon, for example "1204;3;". This ties the line back to its voucher.
                    ListItem.Tag = rsTran1.Fields("Vchcode").Value & ";" & rsTran1.Fields("SeriesCode").Value & ";"
                    MastList.Items.Add(ListItem)

                Else
                    ' A later row of the same voucher gets a line only when its item differs from
                    ' the previous row's item. Totals are per item and voucher, so consecutive
                    ' rows of one item are shown once. The date and voucher number cells stay
                    ' blank so the lines read as a group.
                    If lngItem <> rsTran1.Fields("mastercode1").Value Then

                        ' Builds the same cells as the first-row case from Item Name onward; only
                        ' Date and Vch No differ.
                        arrStr(0) = ""
                        arrStr(1) = ""
                        arrStr(2) = rsTran1.Fields("itemName").Value
                        ArgPos = 3
                        arrStr(ArgPos) = rsTran1.Fields("unit").Value
                        ArgPos = ArgPos + 1

                        If ReportFilters(4) = "Y" Then
                            arrStr(ArgPos) = rsTran1.Fields("mcname").Value
                            ArgPos = ArgPos + 1
                        End If

                        If IsDBNull(rsTran1.Fields("gqty").Value) Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If

                        Else
                            If rsTran1.Fields("gqty").Value = 0 Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                If ReportFilters(5) = "Y" Then
                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1

                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1
                                End If
                            Else

                                arrStr(ArgPos) = rsTran1.Fields("GMC").Value
                                ArgPos = ArgPos + 1
                                arrStr(ArgPos) = ArabicDigit2HindiString(rsTran1.Fields("gqty").Value, InventorySettings.QtyDecimal)
                                ArgPos = ArgPos + 1
                                If ReportFilters(5) = "Y" Then
                                    arrStr(ArgPos) = Round(rsTran1.Fields("gamt").Value / rsTran1.Fields("gqty").Value, 2)
                                    ArgPos = ArgPos + 1

                                    arrStr(ArgPos) = Round(rsTran1.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ArgPos = ArgPos + 1
                                End If
                            End If

                        End If


                        If IsDBNull(rsTran1.Fields("cqty").Value) Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1

                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                        Else
                            If rsTran1.Fields("cqty").Value = 0 Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                If ReportFilters(5) = "Y" Then
                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1

                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1
                                End If
                            Else

                                arrStr(ArgPos) = rsTran1.Fields("CMC").Value
                                ArgPos = ArgPos + 1
                                arrStr(ArgPos) = ArabicDigit2HindiString(rsTran1.Fields("cqty").Value, InventorySettings.QtyDecimal)
                                ArgPos = ArgPos + 1
                                If ReportFilters(5) = "Y" Then
                                    arrStr(ArgPos) = Round(rsTran1.Fields("camt").Value / rsTran1.Fields("cqty").Value, 2)
                                    ArgPos = ArgPos + 1

                                    arrStr(ArgPos) = Round(rsTran1.Fields("camt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ArgPos = ArgPos + 1
                                End If
                            End If
                        End If

                        ' Added with the same Tag format as the voucher's first line.
                        ListItem = New ListViewItem(arrStr)
                        ListItem.Tag = rsTran1.Fields("Vchcode").Value & ";" & rsTran1.Fields("SeriesCode").Value & ";"
                        MastList.Items.Add(ListItem)
                    End If
                End If

                ' Both trackers advance on every row, even when no line was added, so a run of
                ' rows for one item keeps folding into the line above.
                dblVchCode = rsTran1.Fields("vchcode").Value
                lngItem = rsTran1.Fields("mastercode1").Value

                ' The four optional sections below run for every inner row, whether or not it
                ' produced a main line. Each one queries by item and voucher, not by row.
                If ReportFilters(6) = "Y" Then
                    ' Serial numbers for this item in this voucher of type 39, within the report
                    ' dates.
                    SqlQry = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsTran1.Fields("mastercode1").Value & " and vchtype=" & 39 & " and vchcode=" & rsTran1.Fields("vchcode").Value & ""
                    SqlQry = SqlQry & "  and dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateForReports(ReportFilters(2), 0, False) & "  "

                    rsTmpRecordset = New ADODB.Recordset
                    rsTmpRecordset = QueryExecutor.RunSqlQueryReturn(SqlQry, 1)
                    ' A green heading row is added only when the query returns records. The cells
                    ' after Item Name are blanked by stepping ArgPos through the optional flags.
                    If rsTmpRecordset.RecordCount > 0 Then
                        arrStr(0) = ""
                        arrStr(1) = ""
                        ' Heading text sits in the Item Name cell; cells 0 and 1 stay blank.
                        arrStr(2) = "***** serial no. wise details *****"
                        ArgPos = 3
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(4) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(5) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(5) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        ' Heading lines carry no Tag, unlike main lines.
                        ListItem = New ListViewItem(arrStr)
                        ListItem.ForeColor = Color.Green
                        MastList.Items.Add(ListItem)
                    End If
                    ' One chocolate-coloured row per serial record. Records whose vchtype is 0 are
                    ' skipped but still advanced past.
                    Do While Not rsTmpRecordset.EOF
                        If Not (rsTmpRecordset.Fields("vchtype").Value = 0) Then

                            arrStr(0) = ""
                            arrStr(1) = ""
                            ' A negative mainqty is shown positive, and so is v3 when filter 5
                            ' adds it, so generated and consumed entries read alike: -2 with v3 of
                            ' -40 shows 2 and 40.
                            If rsTmpRecordset.Fields("mainqty").Value >= 0 Then

                                If ReportFilters(5) = "Y" Then
                                    arrStr(2) = rsTmpRecordset.Fields("serialno").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Round(rsTmpRecordset.Fields("v3").Value, 2)
                                Else
                                    arrStr(2) = rsTmpRecordset.Fields("serialno").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else

                                If ReportFilters(5) = "Y" Then
                                    arrStr(2) = rsTmpRecordset.Fields("serialno").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & " " & Space(5) & " " & Round(rsTmpRecordset.Fields("v3").Value * (-1), 2)

                                Else
                                    arrStr(2) = rsTmpRecordset.Fields("serialno").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal)
                                End If
                            End If
                            ' Remaining cells are blanked after the Item Name text, which joins
                            ' serial, quantity and value with runs of spaces.
                            ArgPos = 3
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(4) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If

                            ' Detail rows carry no Tag either.
                            ListItem = New ListViewItem(arrStr)
                            ListItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListItem)
                        End If
                        rsTmpRecordset.MoveNext()
                    Loop
                End If

                ' Batch section. It has the same shape as the serial section, but batchdetails
                ' matches the item code on its mastercode2 column.
                If ReportFilters(7) = "Y" Then
                    SqlQry = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsTran1.Fields("mastercode1").Value & " and vchtype=" & 39 & " and vchcode=" & rsTran1.Fields("vchcode").Value & " "
                    SqlQry = SqlQry & "  and dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateForReports(ReportFilters(2), 0, False) & "  "

                    rsTmpRecordset = New ADODB.Recordset
                    rsTmpRecordset = QueryExecutor.RunSqlQueryReturn(SqlQry, 1)
                    ' Heading appears only when batch records exist.
                    If rsTmpRecordset.RecordCount > 0 Then
                        arrStr(0) = ""
                        arrStr(1) = ""
                        arrStr(2) = "***** Batch wise details *****"
                        ArgPos = 3
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(4) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(5) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(5) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        ListItem = New ListViewItem(arrStr)
                        ListItem.ForeColor = Color.Green
                        MastList.Items.Add(ListItem)
                    End If
                    ' Skips vchtype 0 records and turns negative quantities and v3 positive, as in
                    ' the serial section.
                    Do While Not rsTmpRecordset.EOF
                        If Not (rsTmpRecordset.Fields("vchtype").Value = 0) Then

                            arrStr(0) = ""
                            arrStr(1) = ""
                            If rsTmpRecordset.Fields("mainqty").Value >= 0 Then

                                If ReportFilters(5) = "Y" Then
                                    arrStr(2) = rsTmpRecordset.Fields("batchno").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Round(rsTmpRecordset.Fields("v3").Value, 2)
                                Else
                                    arrStr(2) = rsTmpRecordset.Fields("batchno").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else

                                If ReportFilters(5) = "Y" Then
                                    arrStr(2) = rsTmpRecordset.Fields("batchno").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & " " & Space(5) & " " & Round(rsTmpRecordset.Fields("v3").Value * (-1), 2)

                                Else
                                    arrStr(2) = rsTmpRecordset.Fields("batchno").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal)
                                End If
                            End If
                            ArgPos = 3
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(4) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If

                            ListItem = New ListViewItem(arrStr)
                            ListItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListItem)
                        End If
                        rsTmpRecordset.MoveNext()
                    Loop
                End If

                ' Parameter section: the item's group decides which parameterconfig rows supply
                ' the labels and the number of parameters.
                If ReportFilters(8) = "Y" Then

                    Dim rsmast As ADODB.Recordset, strSql As String
                    Dim NO_OF_PARA As Object
                    SqlQry = ""
                    Dim masteritemgrp As MasterConfig.udtMasterItemGrp
                    ' Loads the settings of the item's parent group, found from the item code.
                    masteritemgrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsTran1.Fields("mastercode1").Value))
                    ' ParameterConfigType 0 uses the parameterconfig rows stored under group code
                    ' -1. Any other value uses the rows of the item's parent group.
                    If masteritemgrp.ParameterConfigType = 0 Then
                        strSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        ' The parent group is resolved again inside the SQL from the item's
                        ' parentgrp in master1.
                        strSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsTran1.Fields("mastercode1").Value & ")"
                    End If
                    rsmast = New ADODB.Recordset
                    rsmast = QueryExecutor.RunSqlQueryReturn(strSql, 1)
                    ' One pass per configuration row. Each pass re-queries the item's parameter
                    ' details and repeats the heading and rows, so several matching config rows
                    ' give several copies.
                    Do While Not rsmast.EOF
                        arrStr(0) = ""
                        arrStr(1) = ""
                        arrStr(2) = ""
                        arrStr(3) = ""
                        arrStr(4) = ""
                        arrStr(5) = ""
                        arrStr(6) = ""
                        arrStr(7) = ""
                        arrStr(8) = ""
                        arrStr(9) = ""
                        arrStr(10) = ""
                        arrStr(11) = ""
                        arrStr(12) = ""
                        arrStr(13) = ""
                        arrStr(14) = ""
                        arrStr(15) = ""
                        arrStr(16) = ""

                        ' numberofparameter is held as Object and compared with 1 to 5 below. It
                        ' sets how many of the labels p1 to p5 and values para1 to para5 are
                        ' printed.
                        NO_OF_PARA = rsmast.Fields("numberofparameter").Value

                        ' Parameter detail rows for this item and voucher within the report dates.
                        ' munit is the name of the item's unit, found through the item's v1.
                        strSql = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsTran1.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsTran1.Fields("mastercode1").Value & ""
                        strSql = strSql & " and vchcode=" & rsTran1.Fields("Vchcode").Value & " and vchtype=" & 39 & " "
                        strSql = strSql & "  and dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateForReports(ReportFilters(2), 0, False) & "  "

                        rsTmpRecordset = New ADODB.Recordset
                        rsTmpRecordset = QueryExecutor.RunSqlQueryReturn(strSql, 1)
                        ' Green heading only when details exist. The detail rows are read inside
                        ' this block, so nothing is read when there are none.
                        If rsTmpRecordset.RecordCount > 0 Then
                            arrStr(0) = ""
                            arrStr(1) = ""
                            arrStr(2) = "***** Parameter wise details *****"
                            ArgPos = 3
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(4) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            ListItem = New ListViewItem(arrStr)
                            ListItem.ForeColor = Color.Green
                            MastList.Items.Add(ListItem)

                            ' Unlike the serial, batch and MRP sections, there is no vchtype test
                            ' here, and the query selects no vchtype column.
                            Do While Not rsTmpRecordset.EOF
                                arrStr(0) = ""
                                arrStr(1) = ""
                                ' A negative mainqty is shown positive. The text reads like
                                ' "P1(label) : value , P2(label) : value , Qty : 3(unit)", with
                                ' each value turned into a name by
                                ' MasterData.MasterParameterCode2Name.
                                If rsTmpRecordset.Fields("mainqty").Value >= 0 Then

                                    ' Only counts 1 to 5 write arrStr(2); each higher count adds
                                    ' one more label and value pair before the quantity.
                                    If NO_OF_PARA = 1 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    ElseIf NO_OF_PARA = 2 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , P2(" & rsmast.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para2").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    ElseIf NO_OF_PARA = 3 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , P2(" & rsmast.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para2").Value) & " , P3(" & rsmast.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para3").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    ElseIf NO_OF_PARA = 4 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , P2(" & rsmast.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para2").Value) & " , P3(" & rsmast.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para3").Value) & " , P4(" & rsmast.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para4").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    ElseIf NO_OF_PARA = 5 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , P2(" & rsmast.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para2").Value) & " , P3(" & rsmast.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para3").Value) & " , P4(" & rsmast.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para4").Value) & " , P5(" & rsmast.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para5").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    End If
                                Else

                                    If NO_OF_PARA = 1 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    ElseIf NO_OF_PARA = 2 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , P2(" & rsmast.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para2").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    ElseIf NO_OF_PARA = 3 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , P2(" & rsmast.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para2").Value) & " , P3(" & rsmast.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para3").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    ElseIf NO_OF_PARA = 4 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , P2(" & rsmast.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para2").Value) & " , P3(" & rsmast.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para3").Value) & " , P4(" & rsmast.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para4").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    ElseIf NO_OF_PARA = 5 Then
                                        arrStr(2) = "P1(" & rsmast.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para1").Value) & " , P2(" & rsmast.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para2").Value) & " , P3(" & rsmast.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para3").Value) & " , P4(" & rsmast.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para4").Value) & " , P5(" & rsmast.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsTmpRecordset.Fields("para5").Value) & " , Qty : " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsTmpRecordset.Fields("munit").Value & ")"
                                    End If
                                End If
                                ' Blanks the cells after Item Name in the same order as the
                                ' columns.
                                ArgPos = 3
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                                If ReportFilters(4) = "Y" Then
                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1
                                End If
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                                If ReportFilters(5) = "Y" Then
                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1

                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1
                                End If
                                If ReportFilters(4) = "Y" Then
                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1
                                End If
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                                If ReportFilters(5) = "Y" Then
                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1

                                    arrStr(ArgPos) = ""
                                    ArgPos = ArgPos + 1
                                End If

                                ' Each parameter detail becomes one chocolate-coloured row without
                                ' a Tag.
                                ListItem = New ListViewItem(arrStr)
                                ListItem.ForeColor = Color.Chocolate
                                MastList.Items.Add(ListItem)
                                rsTmpRecordset.MoveNext()
                            Loop
                        End If
                        rsmast.MoveNext()
                    Loop
                End If

                ' MRP section. It has the same shape as the serial section, reads
                ' itemmrpwisedetails and prefixes each row's text with "MRP:".
                If ReportFilters(9) = "Y" Then


                    ' MRP records for this item and voucher of type 39 within the report dates.
                    SqlQry = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsTran1.Fields("mastercode1").Value & " and vchtype=" & 39 & " and vchcode=" & rsTran1.Fields("vchcode").Value & " "
                    SqlQry = SqlQry & "  and dated >= " & FormatDateForReports(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateForReports(ReportFilters(2), 0, False) & "  "

                    rsTmpRecordset = New ADODB.Recordset
                    rsTmpRecordset = QueryExecutor.RunSqlQueryReturn(SqlQry, 1)
                    If rsTmpRecordset.RecordCount > 0 Then
                        arrStr(0) = ""
                        arrStr(1) = ""
                        arrStr(2) = "***** MRP wise details *****"
                        ArgPos = 3
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(4) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(5) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        arrStr(ArgPos) = ""
                        ArgPos = ArgPos + 1
                        If ReportFilters(5) = "Y" Then
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                        End If
                        ListItem = New ListViewItem(arrStr)
                        ListItem.ForeColor = Color.Green
                        MastList.Items.Add(ListItem)
                    End If
                    Do While Not rsTmpRecordset.EOF
                        ' Records with vchtype 0 are skipped, as in the serial and batch sections.
                        If Not (rsTmpRecordset.Fields("vchtype").Value = 0) Then

                            arrStr(0) = ""
                            arrStr(1) = ""
                            ' Negative mainqty and v3 are shown positive, as in the other
                            ' sections.
                            If rsTmpRecordset.Fields("mainqty").Value >= 0 Then

                                If ReportFilters(5) = "Y" Then
                                    arrStr(2) = "MRP:" & rsTmpRecordset.Fields("mrp").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Round(rsTmpRecordset.Fields("v3").Value, 2)
                                Else
                                    arrStr(2) = "MRP:" & rsTmpRecordset.Fields("mrp").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else

                                If ReportFilters(5) = "Y" Then
                                    arrStr(2) = "MRP:" & rsTmpRecordset.Fields("mrp").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & " " & Space(5) & " " & Round(rsTmpRecordset.Fields("v3").Value * (-1), 2)

                                Else
                                    arrStr(2) = "MRP:" & rsTmpRecordset.Fields("mrp").Value & " " & Space(5) & " " & ArabicDigit2HindiString(rsTmpRecordset.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal)

                                End If
                            End If
                            ArgPos = 3
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(4) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If
                            arrStr(ArgPos) = ""
                            ArgPos = ArgPos + 1
                            If ReportFilters(5) = "Y" Then
                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1

                                arrStr(ArgPos) = ""
                                ArgPos = ArgPos + 1
                            End If

                            ListItem = New ListViewItem(arrStr)
                            ListItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListItem)
                        End If
                        rsTmpRecordset.MoveNext()
                    Loop
                End If

                ' Moves to the next row of the current voucher.
                rsTran1.MoveNext()
            Loop
            ' Moves to the next voucher; the abort flag is checked again at the top of the loop.
            rsTran2.MoveNext()
        Loop


        ' Finishing steps match the early exit: both flags are set True and the bar is hidden.
        ' DoEvents then lets pending UI messages run, so the hidden bar and the filled list
        ' repaint before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
