' Builds a two-sided day book in a ListView for the dates in ReportFilters(0) to ReportFilters(1).
' For each distinct tran2 date in that range it adds a date banner, an opening amount row, paired
' entry rows (v2 amounts in the left block, v1 amounts in the right block), optional
' voucher-number or narration rows, totals, a closing balance and a grand total. A call made while
' RefreshReport is checked and ReportReload is already True only raises ReportState.reportAbort
' and hides the progress bar. The build tests that flag at the start of each date, so such a call
' stops a running build between dates. A single 16-slot string buffer is refilled for each row,
' with a running column index placing the cells, and each date's closing cash balance becomes the
' next date's opening amount.
Imports ADODB
Imports System.Data.OleDb
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by index: 0 and 1 are the inclusive start and end dates, and 2 is
    ''' spliced into the SQL as the master1 column shown under Particular. 3 = "Y" adds the Vch
    ''' No/Bill No. column and voucher-number rows, and 4 = "Y" adds narration rows. The header and
    ''' footer labels and Throw_Total_Footer go to ClearReportLabels, Lbl_Header4 then gets the date
    ''' range, and LableHading gets the title.
    ''' </summary>
    Public Sub loadDayBookprofeshional(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Toggle path: once a build has set ReportReload, a call with RefreshReport checked runs
        ' no queries. It only raises reportAbort, which the date loop below tests at the top of
        ' each pass, and DoEvents lets the form repaint the hidden progress bar at once.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ' Set before any work, so a later call made with RefreshReport checked takes the abort
            ' branch above instead of starting another build.
            ReportReload = True
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            LableHading.Text = "DayBook Professional"
            Dim tmpgrpcode As String
            Dim tmpdate, tmpdate1 As String
            Dim PrevDate, PrevDate1 As Object
            Dim MainVchno, MainVchno1 As Object
            Dim MainNarr, MainNarr1 As String
            Dim MainVchcode, MainVchcode1 As Long
            Dim ArrVchtypeCredit As Integer
            Dim TotOpnBal, tmpRunBal As Double
            Dim tmpCredit, tmpDebit, tmpAmt, tmpAmt2 As Double
            Dim tmpcnt1, tmpcnt2 As Double
            Dim lvi As ListViewItem
            Dim rs As Recordset
            Dim cursql As String
            Dim Sql As String

            ' The returned string is spliced into every query below as parentgrp in (<codes>-1),
            ' so it must form a valid list prefix in front of the literal -1. It is fetched once
            ' and reused for every date.
            tmpgrpcode = GetSubGroupCodes(111)
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Resets the header and footer labels before Lbl_Header4 is refilled with the date
            ' range below.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The same switch appears at every date banner: when the company date type equals
            ' DateFormatTag, Format_Date is used, otherwise the fixed dd-MM-yyyy pattern.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header4.Text = "From : " & Format_Date(CDate(ReportFilters(0))) & " To : " & Format_Date(CDate(ReportFilters(1)))
            Else
                Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            ' Every row below follows this layout. Indexes 0-3 are the left block (Particular,
            ' Type, Cash Amt, General Amt). With ReportFilters(3) = "Y", index 4 is the voucher
            ' number and the right block sits at 5-8; otherwise the right block sits at 4-7. This
            ' is why the code switches the right-side start between 5 and 4.
            MastList.Columns.Add("Particular", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Cash Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("General Amt", 100, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Vch No/Bill No.", 120, HorizontalAlignment.Center)
            MastList.Columns.Add("Particular", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Cash Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("General Amt", 100, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Reused row buffer of 16 strings (indexes 0 to 15). Each row is built by writing
            ' cells into it and passing it to a new ListViewItem, so slots must be blanked between
            ' rows or text from the previous row would show again.
            Dim ArrColHead(15) As String
            Call GridHeaderInitialise("DayBookprofeshional", MastList)
            rs = New ADODB.Recordset
            Dim rsTemp As Recordset
            Dim SqlTemp As String

            ' Outer driver: one pass per distinct date between the two filter dates, both ends
            ' inclusive, with SqlFormatter producing the date literal.
            cursql = "select distinct dated from tran2 where "
            cursql = cursql & " dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters(0)), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(1)), 0, False) & ""

            ' The progress bar and every loop bound below use RecordCount, so the recordset
            ' returned here must report a real count.
            rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(cursql, 1)

            ' Starts at 1 and is bumped after each update, so with 4 dates the bar reads 25, 50,
            ' 75 and 100.
            ProgressCounter = 1
            ' TotColl1 and TotColl2 hold the opening amount placed in the left or right cash
            ' column for the current date, so it can be folded into that side's total.
            Dim TotColl1 As Double = 0
            Dim TotColl2 As Double = 0
            ' Carries one date's closing cash balance into the next date's opening amount. A value
            ' of 0 means nothing is carried, and the database opening query is used instead.
            Dim openingamt As Double = 0

            While rs.EOF = False
                ' Abort is honoured only between dates; rows already added for earlier dates stay
                ' in the list.
                If ReportState.reportAbort = True Then
                    Exit Sub
                End If
                PrgressBar.Value = ((ProgressCounter / rs.RecordCount) * 100)
                ProgressCounter = ProgressCounter + 1
                ' Blank every slot before the date banner is built.
                ArrColHead(0) = ""
                ArrColHead(1) = ""
                ArrColHead(2) = ""
                ArrColHead(3) = ""
                ArrColHead(4) = ""
                ArrColHead(5) = ""
                ArrColHead(6) = ""
                ArrColHead(7) = ""
                ArrColHead(8) = ""
                ArrColHead(9) = ""
                ArrColHead(10) = ""
                ArrColHead(11) = ""
                ArrColHead(12) = ""
                ArrColHead(13) = ""
                ArrColHead(14) = ""

                ' Left-side probe for this date: trantype=0 rows with v2>0 from two sets. The
                ' first is vouchers that touch a master whose parentgrp is in the group list,
                ' leaving out the group's own mastertype=2 masters; the second is vouchers that
                ' touch none of those masters. Grouping by dated on a single date gives at most
                ' one row, so this only answers whether the left side has entries and needs a
                ' banner.
                SqlTemp = "select dated from(select * from (select dated,vchcode "
                SqlTemp = SqlTemp & " from tran2 where trantype=0 " & _
                    " and v2>0" & _
                    " and  vchcode in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1)))" & _
                    " and mastercode1 not in (select distinct code from master1 where mastertype=2 and parentgrp in (" & tmpgrpcode & "-1))" & _
                    " and dated = " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & ""

                SqlTemp = SqlTemp & " union all"
                SqlTemp = SqlTemp & " select dated,vchcode "
                SqlTemp = SqlTemp & " from tran2 where trantype=0 " & _
                     " and v2>0" & _
                     " and  vchcode not in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1))) "
                SqlTemp = SqlTemp & " and dated = " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & ""
                SqlTemp = SqlTemp & " ) as mm ) as v group by dated order by dated"

                ' Same probe for the right side using v1>0; its row, if any, puts the banner in
                ' the right block.
                Sql = "select dated from(select * from (select dated,vchcode "
                Sql = Sql & " from tran2 where trantype=0 " & _
                    " and v1>0" & _
                    " and  vchcode in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1)))" & _
                    " and mastercode1 not in (select distinct code from master1 where mastertype=2 and parentgrp in (" & tmpgrpcode & "-1))" & _
                    " and dated = " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & ""

                Sql = Sql & " union all"
                Sql = Sql & " select dated,vchcode "
                Sql = Sql & " from tran2 where trantype=0 " & _
                     " and v1>0" & _
                     " and  vchcode not in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1))) "
                Sql = Sql & " and dated = " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & ""
                Sql = Sql & " ) as mm  ) as v group by dated order by dated"

                rsTemp = New Recordset()
                rsTemp = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlTemp, 1)
                Dim rs4 As New Recordset()
                rs4 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sql, 1)

                Dim i1 As Integer = 0
                Dim TotRecoResultLen As Long = 0
                Dim TotRecoResultLen2 As Integer = 0
                Dim TotRecoResultLen3 As Integer = 0

                TotRecoResultLen2 = rsTemp.RecordCount
                TotRecoResultLen3 = rs4.RecordCount
                ' The larger count bounds the banner loop. Since each probe returns 0 or 1 rows,
                ' the loop runs once when either side has entries for the date and not at all when
                ' neither does.
                If rsTemp.RecordCount > rs4.RecordCount Then
                    TotRecoResultLen = rsTemp.RecordCount
                Else
                    TotRecoResultLen = rs4.RecordCount
                End If
                ' The left banner goes in column 0.
                ArrVchtypeCredit = 0
                ' Each pass clears the buffer and produces at most one green banner item.
                For i1 = 1 To TotRecoResultLen
                    ArrColHead(0) = ""
                    ArrColHead(1) = ""
                    ArrColHead(2) = ""
                    ArrColHead(3) = ""
                    ArrColHead(4) = ""
                    ArrColHead(5) = ""
                    ArrColHead(6) = ""
                    ArrColHead(7) = ""
                    ArrColHead(8) = ""
                    ArrColHead(9) = ""
                    ArrColHead(10) = ""
                    ArrColHead(11) = ""
                    ArrColHead(12) = ""
                    ArrColHead(13) = ""
                    ArrColHead(14) = ""
                    ' Both sides have entries: the left banner goes in column 0 and the right
                    ' banner in the right block's first column of the same item.
                    If rsTemp.RecordCount > 0 And rs4.RecordCount > 0 Then
                        If ((rsTemp.RecordCount <= TotRecoResultLen) And (i1 <= TotRecoResultLen2)) Then
                            ' PrevDate remembers the last left banner date, so the same date is
                            ' not bannered twice on the left.
                            If PrevDate <> rsTemp.Fields("dated").Value Then
                                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                    tmpdate = "*****<  " & Format_Date(CDate(rsTemp.Fields("dated").Value)) & "  >*****"
                                Else
                                    tmpdate = "*****<  " & Format(rsTemp.Fields("dated").Value, "dd-MM-yyyy") & "  >*****"
                                End If
                                ArrColHead(ArrVchtypeCredit) = tmpdate
                            End If
                            PrevDate = rsTemp.Fields("dated").Value
                            lvi = New ListViewItem(ArrColHead)
                            rsTemp.MoveNext()
                        End If
                        If ((rs4.RecordCount <= TotRecoResultLen) And (i1 <= TotRecoResultLen3)) Then
                            ' PrevDate1 does the same job for the right side, independently of
                            ' PrevDate.
                            If PrevDate1 <> rs4.Fields("dated").Value Then
                                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                    tmpdate1 = "*****<  " & Format_Date(CDate(rs4.Fields("dated").Value)) & "  >*****"
                                Else
                                    tmpdate1 = "*****<  " & Format(rs4.Fields("dated").Value, "dd-MM-yyyy") & "  >*****"
                                End If
                                If ReportFilters(3) = "Y" Then
                                    ArrColHead(5) = tmpdate1
                                Else
                                    ArrColHead(4) = tmpdate1
                                End If
                            End If
                            PrevDate1 = rs4.Fields("dated").Value
                            ' Recreated after the right cell is written, so the single item
                            ' carries both banners taken from the buffer at this point.
                            lvi = New ListViewItem(ArrColHead)
                            rs4.MoveNext()
                        End If

                        lvi.ForeColor = Color.Green
                        MastList.Items.Add(lvi)
                    Else
                        ' Only the left side has entries for this date, so the banner appears in
                        ' column 0 alone.
                        If rsTemp.RecordCount > 0 And rs4.RecordCount = 0 Then
                            If ((rsTemp.RecordCount <= TotRecoResultLen) And (i1 <= TotRecoResultLen2)) Then
                                If PrevDate <> rsTemp.Fields("dated").Value Then
                                    If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                        ArrColHead(ArrVchtypeCredit) = "*****<  " & Format_Date(CDate(rsTemp.Fields("dated").Value)) & "  >*****"
                                    Else
                                        ArrColHead(ArrVchtypeCredit) = "*****<  " & Format(rsTemp.Fields("dated").Value, "dd-MM-yyyy") & "  >*****"
                                    End If
                                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                                End If
                                PrevDate = rsTemp.Fields("dated").Value
                                rsTemp.MoveNext()
                            End If
                            lvi = New ListViewItem(ArrColHead)
                            lvi.ForeColor = Color.Green
                            MastList.Items.Add(lvi)

                        Else
                            ' Only the right side has entries. The column cursor jumps to the
                            ' right block start (5 with the voucher column, 4 without) before the
                            ' banner is written.
                            If rsTemp.RecordCount = 0 And rs4.RecordCount > 0 Then
                                If ((rs4.RecordCount <= TotRecoResultLen) And (i1 <= TotRecoResultLen3)) Then
                                    If ReportFilters(3) = "Y" Then
                                        ArrVchtypeCredit = 5
                                    Else
                                        ArrVchtypeCredit = 4
                                    End If
                                    If PrevDate1 <> rs4.Fields("dated").Value Then
                                        If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                            ArrColHead(ArrVchtypeCredit) = "*****<  " & Format_Date(CDate(rs4.Fields("dated").Value)) & "  >*****"
                                        Else
                                            ArrColHead(ArrVchtypeCredit) = "*****<  " & Format(rs4.Fields("dated").Value, "dd-MM-yyyy") & "  >*****"
                                        End If
                                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                                    End If
                                    PrevDate1 = rs4.Fields("dated").Value
                                    rs4.MoveNext()
                                End If
                                lvi = New ListViewItem(ArrColHead)
                                lvi.ForeColor = Color.Green

                                MastList.Items.Add(lvi)

                            End If
                        End If
                    End If
                Next

                ArrVchtypeCredit = 0
                TotOpnBal = 0
                tmpRunBal = 0

                Dim rs6 As New ADODB.Recordset

                ' Opening amount for this date has two parts. The first is the sum of v3 on
                ' trantype=0 rows dated before this date, from vouchers touching the group's
                ' masters but not posted to its mastertype=2 masters. The second is the sum of v12
                ' held on those mastertype=2 masters. The outer select adds them into opnamt.
                Sql = "select sum(opn) as opnamt from (select sum(v3) as opn  from tran2 where trantype=0 and vchcode in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1))) and mastercode1 not in (select distinct code from master1 where mastertype=2 and parentgrp in (" & tmpgrpcode & "-1)) "
                Sql = Sql & " and dated < " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & " "
                Sql = Sql & " union all select sum(v12) from master1 where code in (select distinct code from master1 where mastertype=2 and parentgrp in (" & tmpgrpcode & "-1))) as v "
                rs6 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sql, 1)
                If rs6.RecordCount > 0 Then
                    ' The sign is flipped, so a positive TotOpnBal lands in the left block and
                    ' anything else in the right, as chosen below.
                    TotOpnBal = rs6.Fields("opnamt").Value * -1
                End If
                ' From the second date on, the previous date's closing value (right cash total
                ' minus left cash total) replaces the database figure. Example: a closing of -700
                ' gives TotOpnBal 700, shown on the left; a closing of 300 gives -300, shown as
                ' 300 on the right. A carried value of exactly 0 falls back to the query result.
                If openingamt <> 0 Then
                    TotOpnBal = openingamt * -1
                End If
                ArrVchtypeCredit = 0

                ' A positive opening goes into the left block's Cash Amt column (index 2) and into
                ' TotColl1. Every visible slot of the row is written, so it needs no separate
                ' clearing.
                If TotOpnBal > 0 Then
                    ArrColHead(ArrVchtypeCredit) = "Opening Amount"
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(TotOpnBal, 2)
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    If ReportFilters(3) = "Y" Then
                        ArrColHead(ArrVchtypeCredit) = ""
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                    End If

                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    lvi = New ListViewItem(ArrColHead)
                    MastList.Items.Add(lvi)
                    TotColl1 = TotOpnBal
                    TotColl2 = 0
                Else
                    ' A zero or negative opening goes to the right block: the label at the right
                    ' start column and the negated amount at start+2, with TotColl2 set to that
                    ' figure. Example: TotOpnBal -500 shows 500 on the right; TotOpnBal 0 shows 0
                    ' there.
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    If ReportFilters(3) = "Y" Then
                        ArrColHead(ArrVchtypeCredit) = ""
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                    End If
                    ArrColHead(ArrVchtypeCredit) = "Opening Amount"
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(TotOpnBal * -1, 2)
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    lvi = New ListViewItem(ArrColHead)
                    MastList.Items.Add(lvi)
                    TotColl1 = 0
                    TotColl2 = TotOpnBal * -1
                End If

                ' Per-date accumulators: tmpCredit and tmpDebit sum the left block's cash and
                ' general amounts, and tmpAmt and tmpAmt2 sum the right block's. openingamt is
                ' cleared here because its carried value has already been used above.
                tmpCredit = 0
                tmpDebit = 0
                tmpAmt = 0
                tmpAmt2 = 0
                openingamt = 0

                Dim vchfield_dr, vchfield_cr As String
                Dim resultgen As Recordset
                ' Left-side detail rows for the date, all trantype=0 with v2>0. Rows from vouchers
                ' touching a master in the group list (excluding the group's mastertype=2 masters)
                ' put v2 in cash; rows from vouchers touching none of them put v2 in gen. nme
                ' reads the master1 column named by ReportFilters(2), and rows are ordered by
                ' vchtype, vchcode, srno.
                vchfield_cr = "select * from (select dated,vchcode,vchtype,seriescode,srno,vchno,t1,(select " & ReportFilters(2) & " from master1 where code = tran2.mastercode1) as nme,v2 as cash,0 as gen "
                vchfield_cr = vchfield_cr & " from tran2 where trantype=0 " & _
                    " and v2>0" & _
                    " and  vchcode in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1)))" & _
                    " and mastercode1 not in (select distinct code from master1 where mastertype=2 and parentgrp in (" & tmpgrpcode & "-1))" & _
                    " and dated = " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & ""

                vchfield_cr = vchfield_cr & " union all"
                vchfield_cr = vchfield_cr & " select dated,vchcode,vchtype,seriescode,srno,vchno,t1,(select " & ReportFilters(2) & " from master1 where code = tran2.mastercode1) as nme,0 as cash,v2 as gen "
                vchfield_cr = vchfield_cr & " from tran2 where trantype=0 " & _
                     " and v2>0" & _
                     " and  vchcode not in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1))) "
                vchfield_cr = vchfield_cr & " and dated = " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & ""
                vchfield_cr = vchfield_cr & " ) as mm order by dated,vchtype,vchcode,srno"

                ' Right-side detail rows, built the same way from v1 instead of v2.
                vchfield_dr = "select * from (select dated,vchcode,vchtype,seriescode,srno,vchno,t1,(select " & ReportFilters(2) & " from master1 where code = tran2.mastercode1) as nme,v1 as cash,0 as gen "
                vchfield_dr = vchfield_dr & " from tran2 where trantype=0 " & _
                    " and v1>0" & _
                    " and  vchcode in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1)))" & _
                    " and mastercode1 not in (select distinct code from master1 where mastertype=2 and parentgrp in (" & tmpgrpcode & "-1))" & _
                    " and dated = " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & ""

                vchfield_dr = vchfield_dr & " union all"
                vchfield_dr = vchfield_dr & " select dated,vchcode,vchtype,seriescode,srno,vchno,t1,(select " & ReportFilters(2) & " from master1 where code = tran2.mastercode1) as nme,0 as cash,v1 as gen "
                vchfield_dr = vchfield_dr & " from tran2 where trantype=0 " & _
                     " and v1>0" & _
                     " and  vchcode not in (select distinct vchcode from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & tmpgrpcode & "-1))) "
                vchfield_dr = vchfield_dr & " and dated = " & SqlFormatter.FormatDate(CDate(rs.Fields("dated").Value), 0, False) & ""
                vchfield_dr = vchfield_dr & " ) as mm order by dated,vchtype,vchcode,srno"

                rsTemp = New Recordset()
                rsTemp = AppGlobals.QueryExecutor.RunSqlQueryReturn(vchfield_cr, 1)
                resultgen = New Recordset()
                resultgen = AppGlobals.QueryExecutor.RunSqlQueryReturn(vchfield_dr, 1)


                Dim i2 As Integer = 0

                ' Counters reset per date. MainVchcode and MainVchcode1 stay 0 when their side has
                ' no rows, which later suppresses that side's voucher or narration text.
                TotRecoResultLen = 0
                TotRecoResultLen2 = 0
                TotRecoResultLen3 = 0
                tmpcnt1 = 0
                tmpcnt2 = 0
                MainVchcode = 0
                MainVchcode1 = 0
                TotRecoResultLen2 = rsTemp.RecordCount
                TotRecoResultLen3 = resultgen.RecordCount
                ' Rows are paired by position: pass i shows the i-th left row and the i-th right
                ' row on one line, and the shorter side leaves its block blank. Example: 3 left
                ' rows and 1 right row give 3 lines, with the right block filled only on the
                ' first.
                If rsTemp.RecordCount > resultgen.RecordCount Then
                    TotRecoResultLen = rsTemp.RecordCount
                Else
                    TotRecoResultLen = resultgen.RecordCount
                End If
                For i2 = 1 To TotRecoResultLen
                    ArrColHead(0) = ""
                    ArrColHead(1) = ""
                    ArrColHead(2) = ""
                    ArrColHead(3) = ""
                    ArrColHead(4) = ""
                    ArrColHead(5) = ""
                    ArrColHead(6) = ""
                    ArrColHead(7) = ""
                    ArrColHead(8) = ""
                    ArrColHead(9) = ""
                    ArrColHead(10) = ""
                    ArrColHead(11) = ""
                    ArrColHead(12) = ""
                    ArrColHead(13) = ""
                    ArrColHead(14) = ""
                    ' TotRecoResultLen is the larger count, so the first test always holds;
                    ' comparing i2 with the left count decides whether a left row is consumed.
                    If ((rsTemp.RecordCount <= TotRecoResultLen) And (i2 <= TotRecoResultLen2)) Then
                        ArrVchtypeCredit = 0
                        ' Overwritten on every left row, so after the loop it holds the last left
                        ' row's voucher number; MainNarr below works the same way.
                        MainVchno = Trim(rsTemp.Fields("vchno").Value)
                        tmpcnt1 = tmpcnt1 + 1
                        ' The voucher code is captured only on the last left row, which marks that
                        ' the left side produced rows for the footer row.
                        If tmpcnt1 = TotRecoResultLen2 Then
                            MainVchcode = rsTemp.Fields("vchcode").Value
                        End If

                        If Not IsDBNull(rsTemp.Fields("nme").Value) Then
                            ArrColHead(ArrVchtypeCredit) = rsTemp.Fields("nme").Value
                        Else
                            ArrColHead(ArrVchtypeCredit) = ""
                        End If
                        ArrVchtypeCredit = ArrVchtypeCredit + 1

                        If Not IsDBNull(rsTemp.Fields("vchtype").Value) Then
                            ' Vchtype2ShortName turns the stored type code into the text shown in
                            ' the Type column.
                            ArrColHead(ArrVchtypeCredit) = AppGlobals.MasterData.Vchtype2ShortName(rsTemp.Fields("vchtype").Value)
                        Else
                            ArrColHead(ArrVchtypeCredit) = ""
                        End If
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                        ' Amounts are shown and summed only when positive; a zero leaves the slot
                        ' blank from the clearing at the top of the pass.
                        If Not IsDBNull(rsTemp.Fields("cash").Value) Then
                            If rsTemp.Fields("cash").Value > 0 Then
                                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(rsTemp.Fields("cash").Value, 2)
                                tmpCredit = tmpCredit + CDbl(rsTemp.Fields("cash").Value)
                            End If
                        Else
                            ArrColHead(ArrVchtypeCredit) = ""
                        End If
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                        If Not IsDBNull(rsTemp.Fields("gen").Value) Then
                            If rsTemp.Fields("gen").Value > 0 Then
                                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(rsTemp.Fields("gen").Value, 2)
                                tmpDebit = tmpDebit + NumberToWords.FormatAmount2(rsTemp.Fields("gen").Value, 2)
                            End If
                        Else
                            ArrColHead(ArrVchtypeCredit) = ""
                        End If
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                        ' The voucher number column exists only with ReportFilters(3) = "Y", and
                        ' its presence shifts the right block start to 5.
                        If ReportFilters(3) = "Y" Then
                            ArrColHead(ArrVchtypeCredit) = Trim(rsTemp.Fields("vchno").Value)
                            ArrVchtypeCredit = ArrVchtypeCredit + 1
                        End If
                        If Not IsDBNull(rsTemp.Fields("t1").Value) Then
                            MainNarr = rsTemp.Fields("t1").Value
                        Else
                            MainNarr = ""
                        End If

                        lvi = New ListViewItem(ArrColHead)
                        ' Tag packs vchcode, VchType and seriescode separated by semicolons, with
                        ' a space before the final semicolon.
                        lvi.Tag = rsTemp.Fields("vchcode").Value & ";" & rsTemp.Fields("VchType").Value & ";" & rsTemp.Fields("seriescode").Value & " ;"
                        rsTemp.MoveNext()
                    End If

                    If ((resultgen.RecordCount <= TotRecoResultLen) And (i2 <= TotRecoResultLen3)) Then
                        ' Right block start: 5 with the voucher column, 4 without.
                        If ReportFilters(3) = "Y" Then
                            ArrVchtypeCredit = 5
                        Else
                            ArrVchtypeCredit = 4
                        End If
                        MainVchno1 = Trim(resultgen.Fields("vchno").Value)
                        ' tmpcnt2 mirrors tmpcnt1, so MainVchcode1 is set only from the last right
                        ' row.
                        tmpcnt2 = tmpcnt2 + 1

                        If tmpcnt2 = TotRecoResultLen3 Then
                            MainVchcode1 = resultgen.Fields("vchcode").Value
                        End If

                        If Not IsDBNull(resultgen.Fields("nme").Value) Then
                            ArrColHead(ArrVchtypeCredit) = resultgen.Fields("nme").Value
                        Else
                            ArrColHead(ArrVchtypeCredit) = ""
                        End If
                        ArrVchtypeCredit = ArrVchtypeCredit + 1

                        If Not IsDBNull(resultgen.Fields("vchtype").Value) Then
                            ArrColHead(ArrVchtypeCredit) = AppGlobals.MasterData.Vchtype2ShortName(resultgen.Fields("vchtype").Value)
                        Else
                            ArrColHead(ArrVchtypeCredit) = ""
                        End If
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                        If Not IsDBNull(resultgen.Fields("cash").Value) Then
                            If resultgen.Fields("cash").Value > 0 Then
                                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(resultgen.Fields("cash").Value, 2)
                                tmpAmt = tmpAmt + NumberToWords.FormatAmount2(resultgen.Fields("cash").Value, 2)
                            End If
                        Else
                            ArrColHead(ArrVchtypeCredit) = ""
                        End If
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                        If Not IsDBNull(resultgen.Fields("gen").Value) Then
                            If resultgen.Fields("gen").Value > 0 Then
                                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(resultgen.Fields("gen").Value, 2)
                                tmpAmt2 = tmpAmt2 + NumberToWords.FormatAmount2(resultgen.Fields("gen").Value, 2)
                            End If
                        Else
                            ArrColHead(ArrVchtypeCredit) = ""
                        End If
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                        If Not IsDBNull(resultgen.Fields("t1").Value) Then
                            MainNarr1 = resultgen.Fields("t1").Value
                        Else
                            MainNarr1 = ""
                        End If
                        lvi = New ListViewItem(ArrColHead)
                        ' When both sides have a row in this pass, this item replaces the left
                        ' one. The added line's Tag then identifies the right-side voucher, while
                        ' a left-only line keeps the left Tag.
                        lvi.Tag = resultgen.Fields("vchcode").Value & ";" & resultgen.Fields("VchType").Value & ";" & resultgen.Fields("seriescode").Value & " ;"
                        resultgen.MoveNext()
                    End If
                    ' Added once per pass, after both sides have written into the buffer, so a
                    ' paired line shows both blocks.
                    If ((rsTemp.RecordCount <= TotRecoResultLen) And (i2 <= TotRecoResultLen2)) Or ((resultgen.RecordCount <= TotRecoResultLen) And (i2 <= TotRecoResultLen3)) Then

                        MastList.Items.Add(lvi)

                    End If

                Next
                ' Blank the buffer before the optional voucher/narration row.
                ArrColHead(0) = ""
                ArrColHead(1) = ""
                ArrColHead(2) = ""
                ArrColHead(3) = ""
                ArrColHead(4) = ""
                ArrColHead(5) = ""
                ArrColHead(6) = ""
                ArrColHead(7) = ""
                ArrColHead(8) = ""
                ArrColHead(9) = ""
                ArrColHead(10) = ""
                ArrColHead(11) = ""
                ArrColHead(12) = ""
                ArrColHead(13) = ""
                ArrColHead(14) = ""

                ' Footer row for the date, chosen by ReportFilters(3) and (4): Y/N shows the last
                ' voucher number of each side, N/Y the last narration, Y/Y both, and N/N adds
                ' nothing. The left text goes in column 0 and the right text in the right block's
                ' first column.
                If ReportFilters(3) = "Y" And ReportFilters(4) = "N" Then
                    If MainVchcode <> 0 Then
                        ArrColHead(0) = "Vch. No. : " & Trim(MainVchno)
                        ArrColHead(1) = ""
                        ArrColHead(2) = ""
                        ArrColHead(3) = ""
                        ArrColHead(4) = ""

                        ' Rebuilt after each side, so the item carries whichever texts were set.
                        lvi = New ListViewItem(ArrColHead)
                    End If
                    If MainVchcode1 <> 0 Then
                        ArrColHead(5) = "Vch. No. : " & Trim(MainVchno1)
                        ArrColHead(6) = ""
                        ArrColHead(7) = ""
                        ArrColHead(8) = ""

                        lvi = New ListViewItem(ArrColHead)
                    End If
                    ' Added only when at least one side had rows for the date.
                    If MainVchcode <> 0 Or MainVchcode1 <> 0 Then
                        MastList.Items.Add(lvi)
                    End If
                ElseIf ReportFilters(4) = "Y" And ReportFilters(3) = "N" Then
                    If MainVchcode <> 0 Then
                        ArrColHead(0) = "Narr. " & Trim(MainNarr)
                        ArrColHead(1) = ""
                        ArrColHead(2) = ""
                        ArrColHead(3) = ""
                        ArrColHead(4) = ""

                        lvi = New ListViewItem(ArrColHead)
                    End If
                    If MainVchcode1 <> 0 Then
                        ' Without the voucher column the right block starts at index 4, so the
                        ' right narration goes there.
                        ArrColHead(4) = "Narr. " & Trim(MainNarr1)
                        ArrColHead(6) = ""
                        ArrColHead(7) = ""
                        ArrColHead(8) = ""

                        lvi = New ListViewItem(ArrColHead)
                    End If
                    If MainVchcode <> 0 Or MainVchcode1 <> 0 Then
                        MastList.Items.Add(lvi)
                    End If
                ElseIf ReportFilters(4) = "Y" And ReportFilters(3) = "Y" Then
                    If MainVchcode <> 0 Then
                        ArrColHead(0) = "Vch. No. : " & Trim(MainVchno) & ", Narr. " & Trim(MainNarr)
                        ArrColHead(1) = ""
                        ArrColHead(2) = ""
                        ArrColHead(3) = ""
                        ArrColHead(4) = ""

                        lvi = New ListViewItem(ArrColHead)
                    End If
                    If MainVchcode1 <> 0 Then
                        ArrColHead(5) = "Vch. No. : " & Trim(MainVchno1) & ", Narr. " & Trim(MainNarr1)
                        ArrColHead(6) = ""
                        ArrColHead(7) = ""
                        ArrColHead(8) = ""

                        lvi = New ListViewItem(ArrColHead)
                    End If
                    If MainVchcode <> 0 Or MainVchcode1 <> 0 Then
                        MastList.Items.Add(lvi)
                    End If
                End If

                ArrColHead(0) = ""
                ArrColHead(1) = ""
                ArrColHead(2) = ""
                ArrColHead(3) = ""
                ArrColHead(4) = ""
                ArrColHead(5) = ""
                ArrColHead(6) = ""
                ArrColHead(7) = ""
                ArrColHead(8) = ""
                ArrColHead(9) = ""
                ArrColHead(10) = ""
                ArrColHead(11) = ""
                ArrColHead(12) = ""
                ArrColHead(13) = ""
                ArrColHead(14) = ""
                ' Dashed rule under the Cash Amt and General Amt columns of both blocks, ahead of
                ' the totals.
                ArrVchtypeCredit = 0
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""

                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ' The left amounts are at indexes 2 and 3. The cursor then steps past the optional
                ' voucher slot, so the right dashes land at right start+2 and +3.
                ArrColHead(ArrVchtypeCredit) = "--------------"

                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"

                ArrVchtypeCredit = ArrVchtypeCredit + 1
                If ReportFilters(3) = "Y" Then
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                End If
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"

                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"

                ArrVchtypeCredit = ArrVchtypeCredit + 1

                lvi = New ListViewItem(ArrColHead)
                MastList.Items.Add(lvi)

                ' The opening amount is folded into the cash total of whichever side showed it,
                ' through TotColl1 or TotColl2; the general columns get no opening.
                tmpCredit = tmpCredit + TotColl1
                tmpAmt = tmpAmt + TotColl2
                ArrVchtypeCredit = 0
                ArrColHead(ArrVchtypeCredit) = "Total"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(tmpCredit, 2)
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(tmpDebit, 2)
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                If ReportFilters(3) = "Y" Then
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                End If
                ArrColHead(ArrVchtypeCredit) = "Total"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(tmpAmt, 2)
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(tmpAmt2, 2)
                ArrVchtypeCredit = ArrVchtypeCredit + 1

                lvi = New ListViewItem(ArrColHead)
                MastList.Items.Add(lvi)
                'closing bal for every from date to to date
                openingamt = (tmpAmt - tmpCredit)

                ' openingamt, just set to the right cash total minus the left cash total, is the
                ' closing value. A negative result is shown as a positive Closing Balance in the
                ' right block and becomes tmpRunBal; zero or positive is shown on the left and
                ' becomes TotOpnBal. It also becomes the next date's opening through the carry
                ' near the top of the loop.
                ArrVchtypeCredit = 0

                ' Example: left cash 1000 (including opening) and right cash 300 give -700. The
                ' right shows Closing Balance 700, so both cash grand totals below read 1000 (0 +
                ' 1000 on the left, 300 + 700 on the right).
                If openingamt < 0 Then
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1

                    If ReportFilters(3) = "Y" Then
                        ArrColHead(ArrVchtypeCredit) = ""
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                    End If

                    ArrColHead(ArrVchtypeCredit) = "Closing Balance"
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(openingamt * -1, 2)
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    TotOpnBal = 0
                    tmpRunBal = openingamt * -1
                    lvi = New ListViewItem(ArrColHead)
                    MastList.Items.Add(lvi)
                Else
                    ' Example: left cash 200 and right cash 500 give 300. The left shows Closing
                    ' Balance 300 and TotOpnBal becomes 300, so both cash grand totals read 500
                    ' (300 + 200 and 500 + 0).
                    ArrColHead(ArrVchtypeCredit) = "Closing Balance"
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(openingamt, 2)
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    If ReportFilters(3) = "Y" Then
                        ArrColHead(ArrVchtypeCredit) = ""
                        ArrVchtypeCredit = ArrVchtypeCredit + 1
                    End If
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                    TotOpnBal = openingamt
                    tmpRunBal = 0
                    lvi = New ListViewItem(ArrColHead)
                    MastList.Items.Add(lvi)
                End If
                ' Rule under the totals, before the grand total row.
                ArrVchtypeCredit = 0
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                If ReportFilters(3) = "Y" Then
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                End If
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                lvi = New ListViewItem(ArrColHead)
                MastList.Items.Add(lvi)

                ' Grand totals add the closing balance to the cash total of the side it was shown
                ' on (TotOpnBal on the left, tmpRunBal on the right; the other is 0), which makes
                ' the two cash grand totals equal. The general totals are repeated unchanged.
                ArrVchtypeCredit = 0
                ArrColHead(ArrVchtypeCredit) = "Grand Total"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(TotOpnBal + tmpCredit, 2)
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(tmpDebit, 2)
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                If ReportFilters(3) = "Y" Then
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                End If
                ArrColHead(ArrVchtypeCredit) = "Grand Total"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(tmpAmt + tmpRunBal, 2)
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = NumberToWords.FormatAmount2(tmpAmt2, 2)
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                lvi = New ListViewItem(ArrColHead)
                MastList.Items.Add(lvi)

                ' Closing rule under the grand totals.
                ArrVchtypeCredit = 0
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1

                ArrColHead(ArrVchtypeCredit) = "--------------"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                If ReportFilters(3) = "Y" Then
                    ArrColHead(ArrVchtypeCredit) = ""
                    ArrVchtypeCredit = ArrVchtypeCredit + 1
                End If
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = ""
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"
                ArrVchtypeCredit = ArrVchtypeCredit + 1
                ArrColHead(ArrVchtypeCredit) = "--------------"
                ArrVchtypeCredit = ArrVchtypeCredit + 1

                lvi = New ListViewItem(ArrColHead)
                MastList.Items.Add(lvi)

                ' Blank spacer row separating this date's section from the next.
                ArrColHead(0) = ""
                ArrColHead(1) = ""
                ArrColHead(2) = ""
                ArrColHead(3) = ""
                ArrColHead(4) = ""
                ArrColHead(5) = ""
                ArrColHead(6) = ""
                ArrColHead(7) = ""
                ArrColHead(8) = ""
                ArrColHead(9) = ""
                ArrColHead(10) = ""
                ArrColHead(11) = ""
                ArrColHead(12) = ""
                ArrColHead(13) = ""
                ArrColHead(14) = ""

                lvi = New ListViewItem(ArrColHead)
                MastList.Items.Add(lvi)
                ' Advance to the next date; the carried openingamt stays set for it.
                rs.MoveNext()
            End While
            ' After the last date, the same flags as the abort branch are set. reportAbort is left
            ' True and this method never clears it, so it must be reset before the next build or
            ' the date loop stops at its first check.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
