' Fills a ListView with a voucher-wise labour charges report, one row per grouped LabourCharges
' record. The code first checks the refresh checkbox and ReportReload, then builds seven columns.
' It composes one SQL query from the date, worker and process choices in ReportFilters and writes
' matching header labels. It then walks the recordset and keeps running totals for quantity, price
' and amount in Throw_Total_Footer. Date and voucher number are printed only when vchcode differs
' from the previous row, and the shared AppGlobals flags are set on every exit path.
Imports ADODB

Partial Public Class ProdRepModule

    Public Sub loadVoucherLabourChargesReport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
    ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
    ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
    ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportProgressCount As Long
        Dim TmpSql As String
        Dim K, L, M2 As Long
        Dim TRANRs, TmpRs1, TmpRs2 As ADODB.Recordset
        Dim ColData() As String
        Dim ColValue As Double
        Dim LVitem As ListViewItem
        Dim LcCol As Integer
        Dim V As Object
        Dim Vcode As Long

        ' When refresh is ticked and a load has already happened, the sub only sets the flags,
        ' hides the progress bar and returns. Otherwise ReportReload becomes True, so the next
        ' call with refresh ticked takes this early exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Voucher Wise Worker & Process Wise Report"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        TRANRs = New ADODB.Recordset
        TmpRs1 = New ADODB.Recordset
        TmpRs2 = New ADODB.Recordset
        ' One 51-cell buffer is reused for every row, and each pass blanks only the cells up to
        ' the column count before refilling them.
        ReDim ColData(0 To 50)

        ColValue = 0.0
        LcCol = 0

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Called after the seven default columns exist, so it works on this column set.
        Call loadReportHeadingFromDataBase("VoucherLabourChargesReport", MastList)


        ' Sums v3 as quantity, v6 as amount and v5 as price per group, and looks up the series
        ' from tran1 and the item and unit names from master1 with correlated subqueries.
        TmpSql = "select dated,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=LabourCharges.vchcode) as series,sum(v3) as mqty,sum(v6) as amt,sum(v5) as price,(select name from master1 as m where m.code=LabourCharges.mastercode) as Iname,mastercode,(select name from master1 as m where m.code=LabourCharges.v10) as unit"
        TmpSql = TmpSql & " from LabourCharges where vchtype in(" & 8 & "," & 6 & ") "
        ' The date range is inclusive at both ends and takes filter items 6 (from) and 7 (to).
        TmpSql = TmpSql & "  and dated >= " & Date2String(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & Date2String(CDate(ReportFilters.Item(7)), 0, False) & "  "


        ' Worker filter on v1. ONE resolves the name in item 2 with type 210, and GROUP takes
        ' every code whose parentgrp is the group named in item 1 (type 209). ALL, or any other
        ' value, adds no condition.
        If ReportFilters.Item(0) = "ONE" Then
            TmpSql = TmpSql & " and v1 in (" & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 210, 0) & ")"
        ElseIf ReportFilters.Item(0) = "ALL" Then
            TmpSql = TmpSql & " "
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            TmpSql = TmpSql & " and v1 in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters.Item(1)), 209, 0) & "))"
        End If


        ' Process filter on v2. ALL adds nothing and GROUP uses the group named in item 4 (type
        ' 207), while any other value is treated as a single process named in item 5 (type 206).
        If ReportFilters.Item(3) = "ALL" Then
            TmpSql = TmpSql & ""
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            TmpSql = TmpSql & " and v2 in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters.Item(4)), 207, 0) & "))"
        Else
            TmpSql = TmpSql & " and v2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 206, 0) & ""
        End If


        ' Grouping also by v1, v2 and v10 lets one voucher yield several rows. The voucher-change
        ' check below compares only with the previous row, so date and number print once per
        ' voucher only when its rows arrive consecutively in this order.
        TmpSql = TmpSql & " group by dated,vchcode,vchno,vchtype,v1,v2,v10,mastercode order by dated,v1,v2,mastercode "

        ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Worker Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "Worker Name   : All"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Worker Group : " & ReportFilters.Item(1)
        End If

        If ReportFilters.Item(3) = "ALL" Then
            Lbl_Header4.Text = "ALL Processes"
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            Lbl_Header4.Text = "Proces Group : " & ReportFilters.Item(4)
        Else
            Lbl_Header4.Text = "Proces Name : " & ReportFilters.Item(5)
        End If

        ' AD companies get locale-formatted dates, and all others get a fixed dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
            Lbl_Header5.Text = "From : " & SetDateFormatAsLocale(CDate(ReportFilters.Item(6))) & " To : " & SetDateFormatAsLocale(CDate(ReportFilters.Item(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If


        ' K holds the previous row's vchcode, and -1 makes the first record always count as a new
        ' voucher.
        K = -1 : L = -1 : M2 = -1
        Vcode = -1
        TRANRs = QueryExecutor.RunSqlQueryReturn(TmpSql, 1)

        ReportProgressCount = 1
        Do While Not TRANRs.EOF
            ' The shared abort flag is checked once per record. If it is set, the recordset is
            ' closed and the rows added so far stay in the list.
            If AppGlobals.reportAbort Then
                TRANRs.Close()
                Exit Sub
            End If
            ' Percent of records done, e.g. the 3rd of 12 records gives 3/12*100 = 25.
            PrgressBar.Value = (ReportProgressCount / TRANRs.RecordCount) * 100
            ReportProgressCount = ReportProgressCount + 1

            For V = 0 To MastList.Columns.Count - 1
                ColData(V) = ""
            Next

            ' Quantity is shown and totalled as an absolute value, so -4.5 becomes 4.5, while
            ' price and amount keep their sign.
            If TRANRs.Fields("mqty").Value < 0 Then
                ColValue = TRANRs.Fields("mqty").Value * -1
            Else
                ColValue = TRANRs.Fields("mqty").Value
            End If

            ' A new voucher fills date and number, and later rows of the same voucher leave both
            ' blank. The remaining cells are filled the same way in both branches.
            If K <> TRANRs.Fields("vchcode").Value Then

                If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                    ColData(0) = SetDateFormatAsLocale(CDate(TRANRs.Fields("dated").Value))
                Else
                    ColData(0) = Format(TRANRs.Fields("dated").Value, "dd-MM-yyyy")
                End If

                ColData(1) = Trim(TRANRs.Fields("vchno").Value())

                If IsDBNull(TRANRs.Fields("iname").Value) = False Then
                    ColData(2) = TRANRs.Fields("iname").Value()
                Else
                    ColData(2) = ""
                End If


                LcCol = 3
                ColData(LcCol) = If(IsDBNull(TRANRs.Fields("unit").Value), "", TRANRs.Fields("unit").Value())
                LcCol = LcCol + 1
                ColData(LcCol) = FormatAmount(ColValue, 2)

                ' Footer cells hold formatted strings, so an empty cell is seeded with 0 before
                ' adding. The sum is re-formatted each time, e.g. "12.50" plus 3 gives "15.50".
                If Len(Trim(Throw_Total_Footer(LcCol))) = 0 Then
                    Throw_Total_Footer(LcCol) = 0
                End If
                Throw_Total_Footer(LcCol) = FormatAmount(Throw_Total_Footer(LcCol) + ColValue, 2)

                LcCol = LcCol + 1
                ColData(LcCol) = FormatAmount(CDbl(TRANRs.Fields("price").Value()), 2)


                If Len(Trim(Throw_Total_Footer(LcCol))) = 0 Then
                    Throw_Total_Footer(LcCol) = 0
                End If
                ' Price is summed into the footer the same way as quantity and amount.
                Throw_Total_Footer(LcCol) = FormatAmount(CDbl(Throw_Total_Footer(LcCol)) + CDbl(TRANRs.Fields("price").Value()), 2)

                LcCol = LcCol + 1
                ColData(LcCol) = FormatAmount(CDbl(TRANRs.Fields("amt").Value()), 2)


                If Len(Trim(Throw_Total_Footer(LcCol))) = 0 Then
                    Throw_Total_Footer(LcCol) = 0
                End If
                Throw_Total_Footer(LcCol) = FormatAmount(CDbl(Throw_Total_Footer(LcCol)) + CDbl(TRANRs.Fields("amt").Value()), 2)

                LcCol = LcCol + 1
            Else

                ' Continuation rows of the same voucher leave date and voucher number empty.
                ColData(0) = ""
                ColData(1) = ""

                If IsDBNull(TRANRs.Fields("iname").Value) = False Then
                    ColData(2) = TRANRs.Fields("iname").Value()
                Else
                    ColData(2) = ""
                End If


                LcCol = 3
                ColData(LcCol) = If(IsDBNull(TRANRs.Fields("unit").Value), "", TRANRs.Fields("unit").Value())
                LcCol = LcCol + 1
                ColData(LcCol) = FormatAmount(ColValue, 2)

                If Len(Trim(Throw_Total_Footer(LcCol))) = 0 Then
                    Throw_Total_Footer(LcCol) = 0
                End If
                Throw_Total_Footer(LcCol) = FormatAmount(Throw_Total_Footer(LcCol) + ColValue, 2)

                LcCol = LcCol + 1
                ColData(LcCol) = FormatAmount(CDbl(TRANRs.Fields("price").Value), 2)

                If Len(Trim(Throw_Total_Footer(LcCol))) = 0 Then
                    Throw_Total_Footer(LcCol) = 0
                End If
                Throw_Total_Footer(LcCol) = FormatAmount(CDbl(Throw_Total_Footer(LcCol)) + CDbl(TRANRs.Fields("price").Value()), 2)

                LcCol = LcCol + 1
                ColData(LcCol) = FormatAmount(CDbl(TRANRs.Fields("amt").Value()), 2)


                If Len(Trim(Throw_Total_Footer(LcCol))) = 0 Then
                    Throw_Total_Footer(LcCol) = 0
                End If
                Throw_Total_Footer(LcCol) = FormatAmount(CDbl(Throw_Total_Footer(LcCol)) + CDbl(TRANRs.Fields("amt").Value()), 2)

                LcCol = LcCol + 1

            End If
            ' Updated only after the branch test, so the next record is compared with this one's
            ' voucher.
            K = CLng(TRANRs.Fields("vchcode").Value())
            LVitem = New ListViewItem(ColData)
            ' The tag packs vchcode, series and vchtype, each followed by a semicolon.
            LVitem.Tag = TRANRs.Fields("Vchcode").Value & ";" & TRANRs.Fields("series").Value & ";" & TRANRs.Fields("vchtype").Value & ";"
            MastList.Items.Add(LVitem)

            TRANRs.MoveNext()

        Loop
        TRANRs.Close()

        ' The normal end sets the same flags and hides the progress bar, as the early-exit path
        ' does.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub

End Class
