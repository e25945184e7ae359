' Builds two read-only reports into a ListView: a per-day balance for one account and a list of
' pending post-dated cheque vouchers within a date range. Both methods follow the same path. They
' leave early when a refresh is requested after a load, and otherwise reset the list and header
' labels and add columns. They then run SQL through QueryExecutor and add one row per record,
' moving the progress bar and adding column totals into Throw_Total_Footer as formatted strings.
' Both finish by setting ReportState.tmpentercnt and ReportState.reportAbort to True and hiding
' the progress bar, and the shared ProgressCounter is reset at the start of each loop.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters holds the account name at index 0, the start date at index 1 and the end date
    ''' at index 2; the list gets one row per transaction date, showing that day's net v3 sum in
    ''' either the debit or the credit column.
    ''' </summary>
    Public Sub loadDailyBalance2(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is checked and a load has already run, nothing is rebuilt; the same
        ' closing steps as a normal finish still run, so the progress bar is hidden and the abort
        ' flag is left set.
        If ((RefreshReport.Checked) And (ReportReload = True)) Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Return
        End If

        ' ReportReload is ByRef, so the caller keeps this flag and the next call with the refresh
        ' box checked takes the early exit above.
        ReportReload = True
        Dim S As String
        Dim TmpStr() As String
        Dim tmpItm As System.Windows.Forms.ListViewItem
        LableHading.Text = "Daily Balance"
        MastList.Items.Clear()

        MastList.Columns.Clear()
        MastList.Refresh()

        ' The totals loop below starts from whatever Throw_Total_Footer holds after this call, and
        ' it treats any blank entry as zero.
        ClearReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add(("Date"), 150)
        MastList.Columns.Add(("Debit Balance "), 450, HorizontalAlignment.Right)
        MastList.Columns.Add(("Credit Balance "), 450, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Indexes 0 to 2 line up with the three columns added above.
        ReDim TmpStr(2)

        GetMasterHeader("DailyBalances", MastList)

        Dim RsOpen As ADODB.Recordset

        ' The outer query sums two inner values, the account master's v12 and the sum of tran2 v3
        ' strictly before the start date; for example, v12 of 1000 and earlier movements of -300
        ' give an opening balance of 700.
        S = "select sum(v12) as opn from(select v12 from master1 where code= " & _
                                                     MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " "

        S = S & " union all select sum(v3) from tran2 where mastercode1= " & _
                                                     MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " "
        S = S & " and dated < " & FormatDate(CDate(ReportFilters.Item(1)), 0, False) & " "
        S = S & " ) as v"
        RsOpen = New ADODB.Recordset
        RsOpen = QueryExecutor.RunSqlQueryReturn(S, 1)
        ' The aggregate has no GROUP BY, so this loop normally sees a single row and sets the
        ' label once.
        Do While Not RsOpen.EOF
            Lbl_Header5.Text = "Opening Balance   : " & Amount2StringDr_Cr(RsOpen.Fields("opn").Value, Label11)
            RsOpen.MoveNext()
        Loop

        Dim rsDailyClosing As ADODB.Recordset
        rsDailyClosing = New ADODB.Recordset
        Dim strClosingDate As String = "select stkupdatedated " _
                                      & "from tran2 as t " _
                                      & "where t.trantype=1 and t.vchtype not in(12,13,26,27,30,31,32) and t.mastercode1=" _
                                      & MasterData.MasterName2Code(ReportFilters.Item(0), 6, 0) & " "

        strClosingDate = strClosingDate & " and t.stkupdatedated >= " & FormatDate(CDate(ReportFilters.Item(1)), 0, False) & " and t.stkupdatedated <= " & FormatDate(CDate(ReportFilters.Item(2)), 0, False) & ""
        strClosingDate = strClosingDate & "  group by stkupdatedated order by stkupdatedated"

        rsDailyClosing = QueryExecutor.RunSqlQueryReturn(strClosingDate, 1)

        Dim rsDailybal As ADODB.Recordset

        ProgressCounter = 1
        Dim S88 As String
        ' Grouping by dated and mastercode1 for a single account yields one row per date, with bal
        ' as the net v3 for that day.
        S88 = " select dated,sum(v3) as bal , (select v12 from master1 where code = tran2.mastercode1) as opbal ,mastercode1 "
        S88 = S88 & " ,(select v6 from master1 where code=tran2.mastercode1) as DrCr "
        S88 = S88 & " from tran2 "
        S88 = S88 & " where mastercode1= " & _
                                                     MasterData.MasterName2Code( _
 ReportFilters.Item(0), 2, 0) & "  "
        ' Both ends of the range are inclusive, matching the from/to text shown in Lbl_Header3.
        S88 = S88 & " and dated >= " & FormatDate(CDate(ReportFilters.Item(1)), 0, False) & " and dated <= " & FormatDate(CDate(ReportFilters.Item(2)), 0, False) & ""
        S88 = S88 & " group by dated,mastercode1"

        rsDailybal = New ADODB.Recordset
        rsDailybal = QueryExecutor.RunSqlQueryReturn(S88, 1)

        Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)

        ' The company date type decides whether dates go through Uae2IndDate or a plain dd-MM-yyyy
        ' format; the same choice is repeated for each row.
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header3.Text = "From : " & Uae2IndDate(CDate(ReportFilters.Item(1))) & " To : " & Uae2IndDate(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If
        Dim Sum_Deb_Bal As Double = 0
        Dim Sum_Cre_Bal As Double = 0
        Dim i As Integer = 1

        ProgressCounter = 1
        Do While Not rsDailybal.EOF
            ' An abort returns at once, leaving the rows added so far in the list and skipping the
            ' closing steps at the end of the method.
            If ReportState.reportAbort Then Return
            ' The counter starts at 1, so with 3 records the bar reads 33, then 67, then 100;
            ' Option Strict Off lets the Double result be assigned to the integer Value.
            PrgressBar.Value = ProgressCounter / rsDailybal.RecordCount * 100
            ProgressCounter += 1

            TmpStr(0) = ""
            TmpStr(1) = ""
            TmpStr(2) = ""
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                TmpStr(0) = Uae2IndDate(CDate(rsDailybal.Fields("dated").Value))
            Else
                TmpStr(0) = Format(rsDailybal.Fields("dated").Value, "dd-MM-yyyy")
            End If

            ' A zero or negative day total is shown negated in the Debit column and a positive one
            ' in the Credit column; for example, bal -250 shows 250 under Debit, and a zero day
            ' shows under Debit as well.
            If rsDailybal.Fields("bal").Value <= 0 Then
                TmpStr(1) = FormatAmount2(rsDailybal.Fields("bal").Value * -1, 2)
                ' Footer totals are kept as strings, so a blank entry is set to 0 before CDbl
                ' parses it, and the running sum is re-parsed and re-formatted on every row;
                ' footer index 1 matches the debit column.
                If VB.Len(Trim(Throw_Total_Footer(1))) = 0 Then
                    Throw_Total_Footer(1) = 0
                End If
                Throw_Total_Footer(1) = FormatAmount2(CDbl(Throw_Total_Footer(1)) + (CDbl(rsDailybal.Fields("bal").Value * -1)), 2)

            Else
                TmpStr(2) = FormatAmount2(rsDailybal.Fields("bal").Value, 2)
                ' Footer index 2 matches the credit column and is built the same way as the debit
                ' total.
                If VB.Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(rsDailybal.Fields("bal").Value), 2)
            End If
            tmpItm = New System.Windows.Forms.ListViewItem(TmpStr)
            ' The tag is a semicolon-separated string that starts with "Rep5026" and the account
            ' name, repeats the row's date as both from and to, and then gives fixed option
            ' values, ending with a trailing semicolon.
            tmpItm.Tag = "Rep5026;" & ReportFilters.Item(0) & ";" & Format(rsDailybal.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(rsDailybal.Fields("dated").Value, "dd-MM-yyyy") & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"

            MastList.Items.Add(tmpItm)
            rsDailybal.MoveNext()
        Loop

        ' Setting reportAbort here also stops any loop that is still checking the flag, and
        ' DoEvents lets the hidden progress bar and the new rows repaint.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' ReportFilters holds the from date at index 0, the to date at index 1 and a voucher-type
    ''' choice at index 2; each tran1 voucher with v21 = 1 in the range is listed with its tran2
    ''' lines in srno order.
    ''' </summary>
    Public Sub LoadPDCReport(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If ((RefreshReport.Checked) And (ReportReload = True)) Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Return
        End If
        ReportReload = True
        Dim TmpStr() As String
        Dim tmpItm As System.Windows.Forms.ListViewItem
        Dim Vch_just_before_vcode As Double
        LableHading.Text = "Pending PDC Report"
        MastList.Items.Clear()

        MastList.Columns.Clear()
        MastList.Refresh()

        ClearReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add(("Dated"), 120, HorizontalAlignment.Left)
        MastList.Columns.Add(("PDC Date"), 120, HorizontalAlignment.Left)
        MastList.Columns.Add(("Vch Type"), 120, HorizontalAlignment.Left)
        MastList.Columns.Add(("Vch No"), 120, HorizontalAlignment.Left)
        MastList.Columns.Add(("Particular"), 240, HorizontalAlignment.Left)
        MastList.Columns.Add(("Debit Amt"), 150, HorizontalAlignment.Right)
        MastList.Columns.Add(("Credit Amt"), 150, HorizontalAlignment.Right)
        ' Only indexes 0 to 6 are filled below, one for each of the seven columns.
        ReDim TmpStr(8)

        GetMasterHeader("PDCReport", MastList)


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' This report puts its date range in Lbl_Header4, not Lbl_Header3.
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header4.Text = "From : " & Uae2IndDate(CDate(ReportFilters.Item(0))) & " To : " & Uae2IndDate(CDate(ReportFilters.Item(1)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If
        Dim rsmast As ADODB.Recordset
        Dim rstran As ADODB.Recordset
        Dim strMast As String

        Dim strtran As String

        strMast = "SELECT dated,dated2,vchtype,vchcode,vchno,seriescode from tran1 where v21=1  "

        strMast = strMast & " and dated >= " & FormatDate(CDate(ReportFilters.Item(0)), 0, False) & " and dated <= " & FormatDate(CDate(ReportFilters.Item(1)), 0, False) & " "

        Lbl_Footer1.Text = "F4 - Regularize PDC"
        ' "Reciept Only" maps to vchtype 14 and "Payment Only" to 19; any other text adds no type
        ' clause, so every voucher type in the range is included.
        If ReportFilters.Item(2) = "Show Both" Then
            strMast = strMast & " and vchtype in (14,19) "
        ElseIf ReportFilters.Item(2) = "Reciept Only" Then
            strMast = strMast & " and vchtype in (14) "
        ElseIf ReportFilters.Item(2) = "Payment Only" Then
            strMast = strMast & " and vchtype in (19) "
        End If
        ' Ordering by dated and then vchcode keeps each voucher's lines together and the vouchers
        ' in date order.
        strMast = strMast & " order by dated,vchcode"

        rsmast = New ADODB.Recordset
        rsmast = QueryExecutor.RunSqlQueryReturn(strMast, 1)

        ProgressCounter = 1
        ' With no matching vouchers the list stays empty and the method goes straight to the
        ' closing steps.
        If rsmast.RecordCount > 0 Then
            Do While Not rsmast.EOF
                If ReportState.reportAbort Then Return
                PrgressBar.Value = ProgressCounter / rsmast.RecordCount * 100
                ProgressCounter += 1
                ' The marker is reset for each voucher so that the first tran2 line always differs
                ' from it and gets the voucher's date, PDC date, type and number.
                Vch_just_before_vcode = 9.999999999999E+12

                ' One extra query runs per voucher, fetching the party name from master1 and the
                ' debit and credit amounts for each line.
                strtran = "SELECT vchcode,(select name from master1 where code=tran2.mastercode1) as pname,v1 as deb,v2 as cre from tran2 where vchcode=" & rsmast.Fields("vchcode").Value & " order by srno"

                rstran = New ADODB.Recordset
                rstran = QueryExecutor.RunSqlQueryReturn(strtran, 1)

                If rstran.RecordCount > 0 Then
                    Do While Not rstran.EOF

                        TmpStr(0) = ""
                        TmpStr(1) = ""
                        TmpStr(2) = ""
                        TmpStr(3) = ""
                        TmpStr(4) = ""
                        TmpStr(5) = ""
                        TmpStr(6) = ""

                        ' Every line of one voucher shares the same vchcode, so only the first
                        ' line fills columns 0 to 3; for a voucher with three lines, the next two
                        ' rows show only the particular and the amounts.
                        If Vch_just_before_vcode <> rstran.Fields("vchcode").Value Then
                            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                TmpStr(0) = Uae2IndDate(CDate(rsmast.Fields("dated").Value))
                            Else
                                TmpStr(0) = Format(rsmast.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                TmpStr(1) = Uae2IndDate(CDate(rsmast.Fields("dated2").Value))
                            Else
                                TmpStr(1) = Format(rsmast.Fields("dated2").Value, "dd-MM-yyyy")
                            End If


                            TmpStr(2) = MasterData.Vchtype2ShortName(CLng(rsmast.Fields("vchtype").Value))
                            TmpStr(3) = Trim(rsmast.Fields("vchno").Value)
                        Else
                            TmpStr(0) = ""
                            TmpStr(1) = ""
                            TmpStr(2) = ""
                            TmpStr(3) = ""
                        End If

                        Vch_just_before_vcode = rstran.Fields("vchcode").Value

                        TmpStr(4) = rstran.Fields("pname").Value
                        TmpStr(5) = FormatAmount2(rstran.Fields("deb").Value, 2)

                        ' Footer indexes 5 and 6 line up with the debit and credit columns, and
                        ' blank entries are set to 0 before being parsed as in the daily report.
                        If VB.Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = FormatAmount2(CDbl(Throw_Total_Footer(5)) + CDbl(rstran.Fields("deb").Value), 2)

                        TmpStr(6) = FormatAmount2(rstran.Fields("cre").Value, 2)

                        If VB.Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = 0
                        End If
                        Throw_Total_Footer(6) = FormatAmount2(CDbl(Throw_Total_Footer(6)) + CDbl(rstran.Fields("cre").Value), 2)

                        tmpItm = New System.Windows.Forms.ListViewItem(TmpStr)
                        ' Every line of a voucher carries the same vchcode;vchtype;seriescode tag,
                        ' so selecting any of its rows identifies the whole voucher.
                        tmpItm.Tag = rsmast.Fields("Vchcode").Value & ";" & rsmast.Fields("vchtype").Value _
                        & ";" & rsmast.Fields("seriescode").Value & ";"

                        MastList.Items.Add(tmpItm)

                        rstran.MoveNext()
                    Loop
                End If

                rsmast.MoveNext()
            Loop

        End If

        ' These closing steps match the daily balance report, so both reports leave the abort flag
        ' set and the progress bar hidden when they finish.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
