' Fills a list view with the open Gate Pass In vouchers (voucher type 28, series 1486) dated
' within the chosen range. The column layout depends on the "Y" flags in ReportFilters. A count
' query gives the number of vouchers. A union query then returns each item line from tran2 and one
' extra row for each cancelled voucher from tran1, sorted so that all rows of a voucher sit
' together. In the loop, only the first row of each voucher shows the voucher-level cells, running
' totals collect in Throw_Total_Footer, and every row gets a tag. AppGlobals.reportAbort and
' tmpentercnt are shared flags: the loop checks reportAbort, and both exits set both flags.
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters(0) and (1) are the date bounds. Item (2) is a master1 column name used as the
    ''' party name. Items (3), (4) and (5) are "Y" flags for the Material Centre, Amount and
    ''' tax-number columns.
    ''' </summary>
    Public Sub LoadGatePassInListOpen(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim CompanySettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim ReportProgressCounter As Long
        ' This runs when refresh is checked and the report has already loaded once (ReportReload
        ' is set further down). The existing list is then kept, and the flags and hidden progress
        ' bar match the end of a normal load.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Stays -1 unless the tag series group lookup below finds a row.
        Dim GateType As String = -1
        If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim VRS As ADODB.Recordset
            VRS = New ADODB.Recordset
            VRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim sql As String = "select top 1 p1 from master1 " & _
                                " where mastertype=51 and code =" & CStr(CompanySettings.GeneralDetails.TagSeriesGroup) & " "
            VRS = QueryExecutor.RunSqlQueryReturn(sql, 1)
            If VRS.RecordCount > 0 Then
                GateType = VRS.Fields("p1").Value
            End If
            VRS.Close()
        End If
        ' Set before the list is rebuilt, so the next call with refresh checked takes the early
        ' exit.
        ReportReload = True
        LableHading.Text = "List of Gate Pass In Vouchers Open"
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        Dim Amt1 As Double
        Dim _sum As Double
        ' This is the starting value for the previous-voucher check, so the first record counts as
        ' a new voucher unless its vchcode equals it.
        Amt1 = CDbl("99999999999.99")
        Dim BlankRow As String()
        Dim AddItem As ListViewItem
        Dim slno As Long = 0
        Dim entrycnt As Long = 0
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' Only the heading depends on Comp_Country; the value always comes from master1.t10, read
        ' as gstno.
        If ReportFilters(5) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Item Description", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        LoadListColumnSettings("GatePassInListOpen", MastList)

        ' The widest layout uses indexes 0 to 8, so clearing slots 0 to 9 on each row covers every
        ' column.
        ReDim BlankRow(90)
        Dim sql1 As String
        ' This counts vouchers, not rows. Item lines are grouped to one per vchcode, cancelled
        ' vouchers from tran1 are appended, and the same series and date filters as the main query
        ' keep the total in each tag in step with the listed vouchers.
        sql1 = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1 " & _
               " and vchtype=" & CStr(28) & ""
        sql1 += " and seriescode = 1486  "
        ' Both date bounds are inclusive, and the same bounds are repeated in every query part.
        sql1 += " and dated >= " & FormatDate(ReportFilters(0), 0, False) & "  and dated <= " & FormatDate(ReportFilters(1), 0, False) & " "
        sql1 += "  group by vchcode "

        sql1 += " union all "
        sql1 += " select vchcode from tran1 where vchtype=" & CStr(28) & "and cancelled<>0"
        sql1 += " and seriescode = 1486  "
        sql1 += " and dated >= " & FormatDate(ReportFilters(0), 0, False) & "  and dated <= " & FormatDate(ReportFilters(1), 0, False) & " "
        sql1 += "  group by vchcode ) as v  "
        Dim RS As ADODB.Recordset
        RS = New ADODB.Recordset
        RS = QueryExecutor.RunSqlQueryReturn(sql1, 1)
        If RS.RecordCount > 0 Then
            entrycnt = RS.Fields("entryno").Value
        End If
        RS.Close()


        Dim sql2 As String
        sql2 = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        ' ReportFilters(2) goes into the SQL as a column name, so it chooses which party master
        ' field is shown.
        sql2 += " (select " & ReportFilters(2) & " from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as partyName,"
        sql2 += " t1 as itemName ,(Select name from master1 as m  where m.code=tran2.v4) as unit,"
        sql2 += " (select v2 from tran1 as t where t.vchcode=tran2.vchcode) as MC,"
        sql2 += " (select t10 from master1 where code=tran2.v80) as gstno,"
        sql2 += " v1 as qty , v151  as amount"
        sql2 += " from tran2 "
        sql2 += " where trantype=1 and vchtype=" & CStr(28) & ""
        sql2 += " and seriescode = 1486  "
        sql2 += " and dated >= " & FormatDate(ReportFilters(0), 0, False) & "  and dated <= " & FormatDate(ReportFilters(1), 0, False) & " "
        sql2 += "  "

        sql2 += " union all "
        ' This branch adds one row per cancelled voucher, with srno 0, item name '0', and zero
        ' quantity and amount. Under UNION ALL its column list must match the first branch in
        ' count and order.
        sql2 += " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,cancelled as cancel,   "
        sql2 += " (select " & ReportFilters(2) & " from master1 where code=tran1.v1) as partyName,"
        sql2 += " '0' as itemName ,'' as unit,"
        sql2 += " tran1.v2 as MC,"
        sql2 += " (select t10 from master1 where code = tran1.v1) as gstno,"
        sql2 += " 0 as qty , 0  as amount"
        sql2 += " from tran1 "
        sql2 += " where vchtype=" & CStr(28) & "and cancelled<>0"
        sql2 += " and seriescode = 1486  "
        sql2 += " and dated >= " & FormatDate(ReportFilters(0), 0, False) & "  and dated <= " & FormatDate(ReportFilters(1), 0, False) & " "
        ' Sorting by dated, vchno and vchcode keeps each voucher's rows adjacent, which the loop's
        ' grouping needs. Because its srno is 0, a cancelled voucher's row sorts ahead of its item
        ' rows.
        sql2 += "  ) as v order by dated,vchno,vchcode,srno "


        Dim RSL As ADODB.Recordset
        RSL = New ADODB.Recordset
        RSL = QueryExecutor.RunSqlQueryReturn(sql2, 1)
        Dim tmp1 As String = ""

        ai_TotalColumnCount_Set(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If AppGlobals.Comp_CompanyDateType = AlternateDateType Then
            Lbl_Header5.Text = "From : " & FormatDateByCompanyType(ReportFilters(0)) & " To : " & FormatDateByCompanyType(ReportFilters(1))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ReportProgressCounter = 1
        While (RSL.EOF = False)
            ' Checked on every row so a long load can stop part way. Rows already added stay in
            ' the list.
            If AppGlobals.reportAbort = True Then RSL.Close() : Exit Sub  '---- Aborting Report
            ' Row k of n gives k/n*100. For example, row 3 of 8 gives 37.5, which becomes 38 when
            ' assigned to the integer Value, and the last row gives 100. With no rows the loop
            ' never runs, so there is no zero divisor.
            PrgressBar.Value = ReportProgressCounter / RSL.RecordCount * 100
            ReportProgressCounter = ReportProgressCounter + 1
            '---- Progress Bar Display
            BlankRow(0) = ""
            BlankRow(1) = ""
            BlankRow(2) = ""
            BlankRow(3) = ""
            BlankRow(4) = ""
            BlankRow(5) = ""
            BlankRow(6) = ""
            BlankRow(7) = ""
            BlankRow(8) = ""
            BlankRow(9) = ""
            _sum = 0
            ' A change of vchcode marks the first row of a new voucher. slno counts vouchers, so
            ' every item row of a voucher carries the same ordinal.
            If Amt1 <> RSL.Fields("vchcode").Value Then
                slno = slno + 1
                If AppGlobals.Comp_CompanyDateType = AlternateDateType Then
                    BlankRow(0) = FormatDateByCompanyType(RSL.Fields("dated").Value)
                Else
                    BlankRow(0) = Format(RSL.Fields("dated").Value, "dd-MM-yyyy")
                End If
                BlankRow(1) = Trim(RSL.Fields("vchno").Value)
                If IsDBNull(RSL.Fields("partyName").Value) = False Then
                    BlankRow(2) = RSL.Fields("partyName").Value
                Else
                    BlankRow(2) = ""
                End If
                ' _sum walks BlankRow in the same order the columns were added, starting after
                ' Date, Vch No and Party Name. Adding or moving a column needs the same change
                ' here and in the footer indexes.
                _sum = 3
                If ReportFilters(5) = "Y" Then
                    If IsDBNull(RSL.Fields("gstno").Value) = False Then
                        BlankRow(_sum) = RSL.Fields("gstno").Value
                        _sum = _sum + 1
                    Else
                        BlankRow(_sum) = ""
                        _sum = _sum + 1
                    End If
                End If

                If ReportFilters(3) = "Y" Then
                    If IsDBNull(RSL.Fields("MC").Value) = True Then
                        BlankRow(_sum) = ""
                        _sum = _sum + 1
                    Else
                        BlankRow(_sum) = MasterData.MasterCode2Name(RSL.Fields("MC").Value)
                        _sum = _sum + 1
                    End If
                End If
            Else
                ' Later item rows of the same voucher leave date, number and party blank. They put
                ' a space in the optional tax and store cells so that _sum stays aligned.
                BlankRow(0) = ""
                BlankRow(1) = ""
                BlankRow(2) = ""
                _sum = 3
                If ReportFilters(5) = "Y" Then
                    BlankRow(_sum) = " "
                    _sum = _sum + 1
                End If
                If ReportFilters(3) = "Y" Then
                    BlankRow(_sum) = " "
                    _sum = _sum + 1
                End If
            End If
            Amt1 = RSL.Fields("vchcode").Value
            ' Cancelled vouchers show "0" here, from the placeholder in the second SELECT branch.
            BlankRow(_sum) = RSL.Fields("itemName").Value
            _sum = _sum + 1
            BlankRow(_sum) = FormatQty(RSL.Fields("qty").Value, InventorySettings.QtyDecimal)
            ' A footer total uses the same index as its column. A blank slot is seeded with 0, and
            ' each running sum is formatted to 2 places; for example, "12.50" plus 3 gives 15.5
            ' formatted.
            If Len(Trim(Throw_Total_Footer(_sum))) = 0 Then
                Throw_Total_Footer(_sum) = 0
            End If
            Throw_Total_Footer(_sum) = FormatDecimal(CDbl(Throw_Total_Footer(_sum)) + CDbl(RSL.Fields("qty").Value), 2)
            _sum = _sum + 1
            BlankRow(_sum) = If(IsDBNull(RSL.Fields("unit").Value), "", RSL.Fields("unit").Value)
            _sum = _sum + 1
            If ReportFilters(4) = "Y" Then
                BlankRow(_sum) = FormatDecimal(RSL.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(_sum))) = 0 Then
                    Throw_Total_Footer(_sum) = 0
                End If
                Throw_Total_Footer(_sum) = FormatDecimal(CDbl(Throw_Total_Footer(_sum)) + CDbl(RSL.Fields("amount").Value), 2)
                _sum = _sum + 1
            End If
            AddItem = New ListViewItem(BlankRow)
            ' The tag has the form "vchcode;seriescode;28;ordinal;total;". For example,
            ' "1234;1486;28;2;40;" is the second of 40 vouchers.
            AddItem.Tag = RSL.Fields("Vchcode").Value & ";" & RSL.Fields("SeriesCode").Value & ";" & 28 & ";" & slno & ";" & entrycnt & ";"
            MastList.Items.Add(AddItem)


            RSL.MoveNext()
        End While
        RSL.Close()
        ' These are the same flags as the early exit. The progress bar is hidden only here and
        ' there.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
