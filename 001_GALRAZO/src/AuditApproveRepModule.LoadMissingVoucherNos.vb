' Builds a "missing voucher numbers" report in a ListView. A first query groups transactions by
' series and voucher type. For each group it returns a first voucher number in the date range and
' the highest one up to the end date. The caller's prefix and suffix are stripped from both, so
' the numeric part can be walked one value at a time. Each value is rebuilt with prefix and suffix
' and looked up in tran1, and each one not found becomes a row. Both the skipped path and the
' finished path end at the same cleanup label.
Imports ADODB
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

Partial Public Class AuditApproveRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 voucher type, 1 series name or "--All Series--", 2
    ''' prefix, 3 suffix, 4 from date, 5 to date. ReportReload is ByRef and is set to True here, so
    ''' the caller keeps that state between calls.
    ''' </summary>
    Public Sub LoadMissingVoucherNos(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                                    ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                       ByRef Lbl_Header2 As Label, _
                                       ByRef Lbl_Header3 As Label, _
                                       ByRef Lbl_Header4 As Label, _
                                       ByRef Lbl_Header5 As Label, _
                                       ByRef Lbl_Footer1 As Label, _
                                       ByRef Lbl_Footer2 As Label, _
                                       ByRef Lbl_Footer3 As Label, _
                                       ByRef Lbl_Footer4 As Label, _
                                       ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim reccnt As Long
        ' When the refresh box is ticked and a report is already loaded, nothing is rebuilt and
        ' control jumps straight to the cleanup at nullvalue, leaving the list as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

            GoTo nullvalue
        End If
        ReportReload = True
        LableHading.Text = "Missing Voucher Nos"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetGridHeaderFooterLabels(Lbl_Header2, _
                                                     Lbl_Header3, _
                                                     Lbl_Header4, _
                                                     Lbl_Header5, _
                                                     Lbl_Footer1, _
                                                     Lbl_Footer2, _
                                                     Lbl_Footer3, _
                                                     Lbl_Footer4, _
                                                     Throw_Total_Footer)

        ' The series column appears only for "--All Series--". The row-building code below makes
        ' the same test, so its cells line up with these columns.
        If ReportFilters(1) = "--All Series--" Then
            MastList.Columns.Add("Vch Series", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Missing Vch No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Reason", 240, HorizontalAlignment.Left)

        Else
            MastList.Columns.Add("Missing Vch No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Reason", 240, HorizontalAlignment.Left)

        End If

        ' Row buffer handed to each new ListViewItem; at most three of its slots are written per
        ' row.
        Dim MasterNames(8) As String
        AddTitleFieldsToView("MissingVoucherNos", MastList)

        Dim newlist As New ListViewItem
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Lbl_Header4.Text = "Voucher Type : " & ReportFilters(0) & " ;Series : " & ReportFilters(1)

        If AppGlobals.Comp_CompanyDateType = iENG Then
            Lbl_Header5.Text = "From : " & FormatDisplayDate(ReportFilters(4)) + " To : " & FormatDisplayDate(ReportFilters(5))
        Else : Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") + " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        ' FirstVch takes the top row dated on or after the from date with no ORDER BY, so which
        ' voucher it returns depends on the row order the database gives. LastVch is the maximum
        ' vchno up to the end date. Both subqueries are correlated to the current series and type
        ' group.
        Dim strsql As String = "select (select top 1 vchno from tran1  where  dated >= " & DTFormat(CDate(ReportFilters(4)), 0, False) & "  and vchtype = t.vchtype and seriescode = t.seriescode) as FirstVch," _
                                & "(select   max(vchno) from tran1  where dated<= " & DTFormat(CDate(ReportFilters(5)), 0, False) & "   and vchtype = t.vchtype   and seriescode = t.seriescode ) as LastVch,(select name from master1 as m where m.code=t.seriescode) as series,seriescode,vchtype   "
        strsql = strsql + " from tran1 as t where "
        ' For all series, groups are limited by voucher type only. Otherwise the series name is
        ' converted to its code and the filter is on seriescode.
        If ReportFilters(1) = "--All Series--" Then
            strsql = strsql + "   vchtype = " & AddSingleQuotes(ReportFilters(0))
        Else : strsql = strsql + "   seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(1), AddSingleQuotes(ReportFilters(0)))
        End If

        strsql = strsql + " group by seriescode,vchtype "

        Dim ra As Long = 1
        Dim FromVchno As String = 0
        Dim ToVchno As String = 0
        Dim FromVchInt As Integer = 0
        Dim ToVchInt As Integer = 0

        ' Prefix and suffix around the numeric part of a voucher number, e.g. prefix "INV/" on
        ' "INV/12".
        Dim Repstr As String = Trim(ReportFilters(2))
        Dim RepStr2 As String = Trim(ReportFilters(3))

        Dim inclen As Integer = Len(Trim(Repstr))

        Dim enterparaIndex As Integer = Len(Trim(enterparaIndex))

        Dim incstr As String = ""

        Dim nextnoInt As Integer = 0

        Dim VoucherDt As String = ""

        Dim MissingVchno As String = ""

        Dim ColCount As Integer = 0

        Dim Rs2 As New ADODB.Recordset
        Dim RsBank As New ADODB.Recordset
        Rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(strsql, 1)
        reccnt = 1
        Do Until Rs2.EOF

            ' reccnt starts at 1 and is incremented after use, so the bar shows 1/N of 100 on the
            ' first group and 100 on the last.
            PrgressBar.Value = ((reccnt / Rs2.RecordCount) * 100)

            reccnt = reccnt + 1

            FromVchno = Rs2.Fields("Firstvch").Value & ""
            ToVchno = Rs2.Fields("Lastvch").Value & ""

            ' Replace removes every occurrence of the prefix, not only a leading one; for example,
            ' "INV/3" becomes "3".
            If Trim(Repstr) <> "" Then
                FromVchno = Trim(FromVchno.Replace(Repstr, ""))
            End If

            If Trim(RepStr2) <> "" Then
                FromVchno = Trim(FromVchno.Replace(RepStr2, ""))
            End If


            If Trim(Repstr) <> "" Then
                ToVchno = Trim(ToVchno.Replace(Repstr, ""))
            End If

            If Trim(RepStr2) <> "" Then
                ToVchno = Trim(ToVchno.Replace(RepStr2, ""))
            End If

            ' If only one end is numeric, the other is set to 1, so a first of "A" and a last of
            ' "7" scans 1 to 7. If neither end is numeric, the group is skipped.
            If IsNumeric(FromVchno) Or IsNumeric(ToVchno) Then
                If Not IsNumeric(FromVchno) Then FromVchno = 1
                If Not IsNumeric(ToVchno) Then ToVchno = 1

                FromVchInt = FromVchno
                ToVchInt = ToVchno

                ' The range is inclusive: with 3 and 6 it checks 3, 4, 5 and 6.
                Do While FromVchInt < ToVchInt + 1
                    MissingVchno = ""

                    ' Rebuilds the candidate, e.g. "INV/" + "5" + "" gives "INV/5"; CStr adds no
                    ' leading zeros.
                    MissingVchno = Trim(Repstr + CStr(FromVchInt) + RepStr2)

                    strsql = "select  vchno,dated "
                    strsql = strsql + " from tran1 as t where "
                    ' The vchtype and seriescode values from the group row are inserted without
                    ' quotes. The voucher number is quoted with any single quotes doubled, and it
                    ' is compared against trim(vchno).
                    strsql = strsql + "   vchtype = " & Rs2.Fields("Vchtype").Value

                    strsql = strsql + "  and seriescode = " & Rs2.Fields("seriescode").Value
                    strsql = strsql + " and trim(vchno) = '" & MissingVchno.Replace("'", "''") & "' "

                    RsBank = AppGlobals.QueryExecutor.RunSqlQueryReturn(strsql, 1)
                    ' VoucherDt keeps the date of the last voucher found and is never cleared. A
                    ' missing number therefore reports the date of the nearest earlier found
                    ' number: if INV/4 exists and INV/5 is missing, INV/4's date is shown. Before
                    ' any match, the row reads "Not Found".
                    If RsBank.RecordCount <> 0 Then
                        VoucherDt = RsBank.Fields("dated").Value
                    End If

                    ' Only the first four slots are cleared because at most three cells are
                    ' written. ColCount shifts the number and reason one column left when there is
                    ' no series column.
                    If RsBank.RecordCount = 0 Then
                        MasterNames(0) = ""
                        MasterNames(1) = ""
                        MasterNames(2) = ""
                        MasterNames(3) = ""
                        ColCount = 0
                        If ReportFilters(1) = "--All Series--" Then
                            MasterNames(ColCount) = Rs2.Fields("series").Value & ""
                            ColCount = ColCount + 1
                        End If
                        MasterNames(ColCount) = MissingVchno
                        ColCount = ColCount + 1
                        If VoucherDt = "" Then
                            MasterNames(ColCount) = "Voucher No is Missing " & MissingVchno & " Previous Vch Date : Not Found"
                        Else : MasterNames(ColCount) = "Voucher No is Missing " & MissingVchno & " Previous Vch Date : " + FormatDisplayDate(VoucherDt)
                        End If

                        ColCount = ColCount + 1
                        newlist = New ListViewItem(MasterNames)
                        MastList.Items.Add(newlist)
                    End If
                    FromVchInt = FromVchInt + 1
                Loop
            End If
            Rs2.MoveNext()
        Loop


' Shared exit for both paths: the two report flags are set, the progress bar is hidden, and
' DoEvents lets the form repaint.
nullvalue:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
