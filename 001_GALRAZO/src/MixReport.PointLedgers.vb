' Fills a report ListView with a point ledger for one account, read from the VchPoints table
' through ADODB recordsets. LoadPointLedger270224 lists one row per voucher of type 9 in a date
' range, with a running balance. LoadPointLedger2 lists the individual VchPoints rows of a single
' voucher. Both read the same ReportFilters layout: account name, from date, to date, a "Y" flag
' that adds value columns, and a voucher code at index 4 for the detail view. Both add column
' totals into Throw_Total_Footer at the index of their column. Both check the shared
' AppGlobals.reportAbort flag on each row and set it True when they finish, so a caller must clear
' it before the next load.
Imports ADODB
Imports System.Math

Partial Public Class MixReport

    ''' <summary>
    ''' Builds the summary ledger. An opening balance is taken from points dated before the from
    ''' date. Each voucher row in the range then adds its earned and redeemed sums to that balance,
    ''' and the balance is shown in the last column.
    ''' </summary>
    Public Sub LoadPointLedger270224(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportCnt As Long

        Dim j As Double
        ' A checked RefreshReport with ReportReload already True means a load has already run. The
        ' method then only resets the shared flags and hides the progress bar, leaving the list
        ' untouched. Because ReportReload is set True just below, a second call with the box still
        ' checked always returns here.
        If RefreshReport.Checked = True And ReportReload = True Then 'Report Refresh required 
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ReportReload = True
        LableHading.Text = "Point Ledger"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        LoadReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        j = 0
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Earned Point", 120, HorizontalAlignment.Right)
        ' The value columns exist only when filter 3 is "Y", and the row loop advances j past them
        ' under the same test, so column positions and xlistitems indices stay aligned. That gives
        ' 8 columns (indices 0–7) with the flag and 6 (0–5) without.
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Earned Point Value", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Redeem Point", 120, HorizontalAlignment.Right)
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Redeem Point value", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance Point", 120, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        SetListHeaderHeight("PointLedger", MastList)
        ' Sized for 21 entries, but only indices 0–8 are blanked per row, which covers the widest
        ' layout this method builds.
        Dim xlistitems(20) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim SQLstring, tmpstr1 As String
        Dim MastRs As ADODB.Recordset
        ' The opening balance is the net of every VchPoints row for the account dated before the
        ' from date. Unlike the row query, it has no vchtype filter and no method split, so all
        ' points are summed together as stored.
        SQLstring = "select  sum(points) as opn   from VchPoints  where " & _
            "  Mastercode1 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  " & _
            " and dated < " & MyDateString(CDate(ReportFilters(1)), 0, False) & ""
        MastRs = New ADODB.Recordset
        MastRs = QueryExecutor.RunSqlQueryReturn(SQLstring, 1)
        Dim BalanceAmt, BalanceQty As Double
        BalanceAmt = 0

        ' A SUM query yields a single row whose value is NULL when no earlier rows exist; the
        ' opening balance then stays 0.
        While Not MastRs.EOF
            If Not IsDBNull(MastRs.Fields("opn").Value) Then BalanceAmt = MastRs.Fields("opn").Value
            MastRs.MoveNext()
        End While
        If BalanceAmt < 0 Then
            Lbl_Header5.Text = "Opening Balance : " & FormatAmount(BalanceAmt, 2)
        Else
            Lbl_Header5.Text = "Opening Balance : " & FormatAmount(BalanceAmt, 2)
        End If
        ' BalanceQty is the running balance carried from row to row; BalanceAmt is not changed
        ' after this point.
        BalanceQty = BalanceAmt


        ' Each correlated subquery sums over every VchPoints row sharing the voucher code: method
        ' 1 gives earned and method 2 gives redeemed, for points and pointsVal separately. The
        ' outer filter keeps vchtype 9 rows for the account within the inclusive date range.
        tmpstr1 = "select dated,vchcode,vchtype,(select vchno from tran1 where vchcode=vchpoints.vchcode) as vchno,vchtype" & _
        ",(select sum(points) from vchpoints as vp1 where vp1.vchcode=vchpoints.vchcode and vp1.method=1) as eraned" & _
        ",(select sum(points) from vchpoints as vp1 where vp1.vchcode=vchpoints.vchcode and vp1.method=2) as redeem" & _
         ",(select sum(pointsVal) from vchpoints as vp1 where vp1.vchcode=vchpoints.vchcode and vp1.method=1) as eranedval" & _
        ",(select sum(pointsVal) from vchpoints as vp1 where vp1.vchcode=vchpoints.vchcode and vp1.method=2) as redeemval" & _
        " from Vchpoints where vchtype=9" & _
            " and Mastercode1 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  " & _
            " and dated >= " & MyDateString(CDate(ReportFilters(1)), 0, False) & "  " & _
            "  and dated <= " & MyDateString(CDate(ReportFilters(2)), 0, False) & ""
        ' Grouping collapses the voucher's rows to one per date and voucher code. Ordering by date
        ' then code keeps the running balance in date sequence.
        tmpstr1 = tmpstr1 & " group by dated,vchcode,vchtype order by dated,vchcode"

        MastRs = New ADODB.Recordset
        MastRs = QueryExecutor.RunSqlQueryReturn(tmpstr1, 1)

        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)

        If AppGlobals.Comp_CompanyDateType = CMPDateTypeBS Then
            Lbl_Header3.Text = "Date From : " & RepDate(ReportFilters(1)) & " To : " & RepDate(ReportFilters(2))
        Else
            Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ReportCnt = 1

        While Not MastRs.EOF
            ' Checked before each row. If reportAbort is already True on entry, no rows are added
            ' at all, and this method itself leaves it True at the end.
            If AppGlobals.reportAbort = True Then
                Exit While
            End If
            ' ReportCnt starts at 1, so with 4 rows the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = (ReportCnt / MastRs.RecordCount) * 100
            ReportCnt = ReportCnt + 1
            ' Blanking keeps a previous row's text out of columns this row leaves empty, such as
            ' the redeem cells of a voucher with no method 2 rows.
            xlistitems(0) = ""
            xlistitems(1) = ""
            xlistitems(2) = ""
            xlistitems(3) = ""
            xlistitems(4) = ""
            xlistitems(5) = ""
            xlistitems(6) = ""
            xlistitems(7) = ""
            xlistitems(8) = ""

            ' j walks the columns left to right and is also the index into Throw_Total_Footer, so
            ' each total lands under its own column.
            j = 0

            If AppGlobals.Comp_CompanyDateType = CMPDateTypeBS Then
                xlistitems(j) = RepDate(MastRs.Fields("dated").Value)
            Else
                xlistitems(j) = Format(CDate(MastRs.Fields("dated").Value), "dd-MM-yyyy")
            End If

            j = j + 1
            'VchNo
            xlistitems(j) = Trim(MastRs.Fields("vchno").Value)
            j = j + 1
            'VchType
            xlistitems(j) = MasterData.Vchtype2ShortName(MastRs.Fields("vchtype").Value)

            j = j + 1

            If Not IsDBNull(MastRs.Fields("eraned").Value) Then
                xlistitems(j) = FormatAmount(CDbl(MastRs.Fields("eraned").Value), 2)
                ' Addfootervalue
                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                    Throw_Total_Footer(j) = 0
                End If
                Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(MastRs.Fields("eraned").Value), 2)

            End If


            j = j + 1

            If ReportFilters.Item(3) = "Y" Then
                If Not IsDBNull(MastRs.Fields("eranedval").Value) Then
                    xlistitems(j) = FormatAmount(CDbl(MastRs.Fields("eranedval").Value), 2)
                    ' Addfootervalue
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                        Throw_Total_Footer(j) = 0
                    End If
                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(MastRs.Fields("eranedval").Value), 2)

                End If

                j = j + 1
            End If
            If Not IsDBNull(MastRs.Fields("redeem").Value) Then
                ' Redeemed points are shown and totalled with their sign flipped: a redeem sum of
                ' -20 appears as 20 and adds 20 to the footer.
                xlistitems(j) = FormatAmount(CDbl(MastRs.Fields("redeem").Value * -1), 2)
                ' Addfootervalue
                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                    Throw_Total_Footer(j) = 0
                End If
                Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(MastRs.Fields("redeem").Value * -1), 2)

            End If

            j = j + 1
            If ReportFilters.Item(3) = "Y" Then
                If Not IsDBNull(MastRs.Fields("redeemval").Value) Then
                    xlistitems(j) = FormatAmount(CDbl(MastRs.Fields("redeemval").Value * -1), 2)
                    ' Addfootervalue
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                        Throw_Total_Footer(j) = 0
                    End If
                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(MastRs.Fields("redeemval").Value * -1), 2)

                End If

                j = j + 1
            End If

            ' The balance uses the raw sums, not the flipped display values, and treats a NULL
            ' side as 0.
            Dim redeem As Double = 0
            If Not IsDBNull(MastRs.Fields("redeem").Value) Then
                redeem = MastRs.Fields("redeem").Value
            End If
            Dim eraned As Double = 0
            If Not IsDBNull(MastRs.Fields("eraned").Value) Then
                eraned = MastRs.Fields("eraned").Value
            End If

            ' Example: an opening balance of 100, earned 50 and a redeem sum of -20 give 100 +
            ' (-20) + 50 = 130, while the Redeem column for that row reads 20.
            BalanceQty = BalanceQty + redeem + eraned

            ' At this point j is 5 without the value columns or 7 with them, the last column in
            ' either layout.
            xlistitems(j) = FormatAmount(BalanceQty, 2)

            j = j + 1

            ' Rewritten on every row, so after the loop it holds the last row's balance. With no
            ' rows, this method does not set it.
            Lbl_Footer4.Text = "Closing Point. : " & FormatAmount(BalanceQty, 2)

            Dim lvitem As ListViewItem
            lvitem = New ListViewItem(xlistitems)
            ' The Tag holds "PointLedger2", then the four filters and the voucher code, each
            ' followed by a semicolon. LoadPointLedger2 filters on a voucher code taken from
            ' ReportFilters(4).
            lvitem.Tag = "PointLedger2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & MastRs.Fields("vchcode").Value & ";"

            MastList.Items.Add(lvitem)

            MastRs.MoveNext()
        End While
        ' The early-exit path sets the same flags, so both ways out leave reportAbort and
        ' tmpentercnt True.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Shows the VchPoints rows of one voucher, given by ReportFilters(4), under the same account
    ''' and date filters as the summary. Two per-row columns are added when the value flag is set.
    ''' </summary>
    Public Sub LoadPointLedger2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportCnt As Long

        Dim j As Double
        ' Same refresh guard as the summary: with the box checked and a load already done, only
        ' the flags and progress bar are reset.
        If RefreshReport.Checked = True And ReportReload = True Then 'Report Refresh required 
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ReportReload = True
        LableHading.Text = "Point Ledger"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        LoadReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        j = 0
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Earned Point", 120, HorizontalAlignment.Right)
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Earned Point Value", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Redeem Point", 120, HorizontalAlignment.Right)
        If ReportFilters.Item(3) = "Y" Then
            MastList.Columns.Add("Redeem Point value", 120, HorizontalAlignment.Right)
            ' With the flag set there are 9 columns at indices 0–8, matching the nine slots
            ' blanked per row. Without it there are 5.
            MastList.Columns.Add("Per Point Value", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Point Value", 110, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        SetListHeaderHeight("PointLedger2", MastList)
        Dim xlistitems(20) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim SQLstring, tmpstr1 As String
        Dim MastRs As ADODB.Recordset
        SQLstring = "select  sum(points) as opn   from VchPoints  where" & _
            "  Mastercode1 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  " & _
            " and dated < " & MyDateString(CDate(ReportFilters(1)), 0, False) & ""
        MastRs = New ADODB.Recordset
        MastRs = QueryExecutor.RunSqlQueryReturn(SQLstring, 1)
        Dim BalanceAmt, BalanceQty As Double
        BalanceAmt = 0

        While Not MastRs.EOF
            If Not IsDBNull(MastRs.Fields("opn").Value) Then BalanceAmt = MastRs.Fields("opn").Value
            MastRs.MoveNext()
        End While

        BalanceQty = BalanceAmt

        ' There is no grouping here, so each VchPoints row of the voucher becomes a list row. The
        ' subquery sums cover the whole voucher and repeat on every row, while perpts, PointsVal
        ' and points come from the row itself.
        tmpstr1 = "select dated,vchcode,vchtype,(select vchno from tran1 where vchcode=vchpoints.vchcode) as vchno," & _
        " vchtype,perpts" & _
        ",(select sum(points) from vchpoints as vp1 where vp1.vchcode=vchpoints.vchcode and vp1.method=1) as eraned" & _
        ",(select sum(points) from vchpoints as vp1 where vp1.vchcode=vchpoints.vchcode and vp1.method=2) as redeem" & _
         ",(select sum(pointsVal) from vchpoints as vp1 where vp1.vchcode=vchpoints.vchcode and vp1.method=1) as eranedval" & _
        ",(select sum(pointsVal) from vchpoints as vp1 where vp1.vchcode=vchpoints.vchcode and vp1.method=2) as redeemval" & _
        ",PointsVal,points"
        ' Val turns an empty or non-numeric filter into 0, and the query then matches voucher code
        ' 0.
        tmpstr1 = tmpstr1 & " from Vchpoints where vchcode=" & Val(ReportFilters(4)) & " and vchtype=9"
        tmpstr1 = tmpstr1 & " and Mastercode1 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  " & _
            " and dated >= " & MyDateString(CDate(ReportFilters(1)), 0, False) & "  " & _
            "  and dated <= " & MyDateString(CDate(ReportFilters(2)), 0, False) & ""
        tmpstr1 = tmpstr1 & "  order by dated"

        MastRs = New ADODB.Recordset
        MastRs = QueryExecutor.RunSqlQueryReturn(tmpstr1, 1)

        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)

        If AppGlobals.Comp_CompanyDateType = CMPDateTypeBS Then
            Lbl_Header3.Text = "Date From : " & RepDate(ReportFilters(1)) & " To : " & RepDate(ReportFilters(2))
        Else
            Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ReportCnt = 1

        While Not MastRs.EOF
            If AppGlobals.reportAbort = True Then
                Exit While
            End If
            PrgressBar.Value = (ReportCnt / MastRs.RecordCount) * 100
            ReportCnt = ReportCnt + 1
            xlistitems(0) = ""
            xlistitems(1) = ""
            xlistitems(2) = ""
            xlistitems(3) = ""
            xlistitems(4) = ""
            xlistitems(5) = ""
            xlistitems(6) = ""
            xlistitems(7) = ""
            xlistitems(8) = ""

            j = 0

            If AppGlobals.Comp_CompanyDateType = CMPDateTypeBS Then
                xlistitems(j) = RepDate(MastRs.Fields("dated").Value)
            Else
                xlistitems(j) = Format(CDate(MastRs.Fields("dated").Value), "dd-MM-yyyy")
            End If

            j = j + 1
            'VchNo
            xlistitems(j) = Trim(MastRs.Fields("vchno").Value)
            j = j + 1
            'VchType
            xlistitems(j) = MasterData.Vchtype2ShortName(MastRs.Fields("vchtype").Value)

            j = j + 1

            ' Values in this method are shown as Trim returns them, without FormatAmount or sign
            ' change. The earned columns add nothing to the footer.
            If Not IsDBNull(MastRs.Fields("eraned").Value) Then
                xlistitems(j) = Trim(MastRs.Fields("eraned").Value)
            End If


            j = j + 1

            If ReportFilters.Item(3) = "Y" Then
                If Not IsDBNull(MastRs.Fields("eranedval").Value) Then
                    xlistitems(j) = Trim(MastRs.Fields("eranedval").Value)
                End If


                j = j + 1
            End If
            ' Redeem sums are added to the footer at this column index as stored, with no sign
            ' flip, unlike the summary method.
            If Not IsDBNull(MastRs.Fields("redeem").Value) Then
                xlistitems(j) = Trim(MastRs.Fields("redeem").Value)
                ' Addfootervalue
                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                    Throw_Total_Footer(j) = 0
                End If
                Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(MastRs.Fields("redeem").Value), 2)

            End If

            j = j + 1

            If ReportFilters.Item(3) = "Y" Then
                If Not IsDBNull(MastRs.Fields("redeemval").Value) Then
                    xlistitems(j) = Trim(MastRs.Fields("redeemval").Value)
                    ' Addfootervalue
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                        Throw_Total_Footer(j) = 0
                    End If
                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(MastRs.Fields("redeemval").Value), 2)

                End If


                ' perpts and PointsVal are read only when the flag is "Y", the only case in which
                ' their columns exist.
                j = j + 1
                'Pervalue
                xlistitems(j) = FormatAmount(CDbl(MastRs.Fields("perpts").Value), 2)

                j = j + 1
                ' PointsVal is this row's own value, so its footer is the sum over the listed rows
                ' of the voucher.
                xlistitems(j) = FormatAmount(CDbl(MastRs.Fields("PointsVal").Value), 2)
                ' Addfootervalue
                If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                    Throw_Total_Footer(j) = 0
                End If
                Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(MastRs.Fields("PointsVal").Value), 2)
                j = j + 1
            End If

            Dim lvitem As ListViewItem
            ' No Tag is set, so these rows carry no data for a further drill-down.
            lvitem = New ListViewItem(xlistitems)

            MastList.Items.Add(lvitem)

            MastRs.MoveNext()
        End While
        ' Leaves reportAbort True, as the summary method does, so the next load needs it cleared
        ' first.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
