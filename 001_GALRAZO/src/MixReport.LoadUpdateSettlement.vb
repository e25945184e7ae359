' Fills a ListView with one row per voucher in a date range, showing the voucher total beside its
' cash, ten card, cheque and party settlement amounts. The same call either starts the report or,
' when the refresh box is ticked and a load has already begun, only raises the shared abort flag
' so a running load stops. A load sets up the columns and header labels and builds one SQL query
' from the ReportFilters entries. It then walks the ADO recordset, keeps only rows that pass the
' settlement filter, and tags each row with its voucher keys.
Imports ADODB
Imports System.Security
Imports System.Data.SqlClient
Partial Public Class MixReport

   ''' <summary>
   ''' ReportFilters is read by position: 0 is the voucher type name, 1 the series name, 2 and 3 the
   ''' from and to dates, and 4 the settlement filter. The shared flags tmpentercnt and reportAbort
   ''' are set to True on every exit, and reportAbort is also checked inside the row loop.
   ''' </summary>
   Public Sub LoadUpdateSettlement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList,
                            ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label,
                            ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label,
                            ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
Const gCFromToDate As String = CompanyDateTypeAD
Dim ICnt As Long

        ' This is the break path. A call made while a load is running, reached through the
        ' DoEvents calls inside the loop, sets reportAbort, and the running loop then exits on its
        ' next pass.
        If RefreshReport.Checked = True And ReportReload = True Then  'Break Report
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload first means that a second call arriving through DoEvents during
            ' this load takes the break branch instead of starting another load.
            ReportReload = True
            LableHading.Text = "Update Settlement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels are filled here before Lbl_Header4 and Lbl_Header5 are
            ' overwritten below, so this call must come first.
            MixReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The column order must match the Col indexes used below: date 0, voucher number 1,
            ' party 2, total 3, cash 4, cards 5 to 14, cheque 15, party amount 16.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Voucher No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 200, HorizontalAlignment.Left)

            MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("CashAmount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card1Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card2Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card3Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card4Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card5Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card6Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card7Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card8Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card9Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Card10Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("ChequeAmount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("PartyAmount", 150, HorizontalAlignment.Right)

            ' Col has 51 slots, 0 to 50, and only 0 to 16 are filled. The row is built from the
            ' whole array, so the remaining entries go in as blank subitems.
            Dim Col(50) As String
            Call SetListItemFontBold("UpdateSettlement", MastList)
            Dim itm1 As ListViewItem
            itm1 = New ListViewItem
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Lbl_Header4.Text = "Voucher Type : " & ReportFilters(0) & " ;Series : " & ReportFilters(1)
            ' A company date type equal to CompanyDateTypeAD uses the company's own date
            ' formatter. Any other type falls back to a fixed day-month-year layout.
            If Comp_CompanyDateType = gCFromToDate Then
                Lbl_Header5.Text = "Date From : " & FormatCompanyDate(CDate(ReportFilters(2))) & " To : " & FormatCompanyDate(CDate(ReportFilters(3)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            Dim strSQLQuery As String
            ' Each settlement amount is fetched with its own scalar subquery keyed on vchcode. A
            ' voucher with no settlement row gets NULL in all thirteen columns. A subquery must
            ' return at most one row per voucher, or the query fails.
            strSQLQuery = "select seriescode,dated,vchtype,vchcode,(select name from master1 where code =tran1.v1) as Party,v1,vchno,amount"
            strSQLQuery = strSQLQuery & ",(select CashAmt from settlement where vchcode=tran1.vchcode) as CashAmount"
            strSQLQuery = strSQLQuery & ",(select Card1Amt from settlement where vchcode=tran1.vchcode) as Card1Amount"
            strSQLQuery = strSQLQuery & ",(select Card2Amt from settlement where vchcode=tran1.vchcode) as Card2Amount"
            strSQLQuery = strSQLQuery & ",(select Card3Amt from settlement where vchcode=tran1.vchcode)  as Card3Amount"
            strSQLQuery = strSQLQuery & ",(select Card4Amt from settlement where vchcode=tran1.vchcode)  as Card4Amount"
            strSQLQuery = strSQLQuery & ",(select Card5Amt from settlement where vchcode=tran1.vchcode)  as Card5Amount"
            strSQLQuery = strSQLQuery & ",(select Card6Amt from settlement where vchcode=tran1.vchcode) as Card6Amount"
            strSQLQuery = strSQLQuery & ",(select Card7Amt from settlement where vchcode=tran1.vchcode)  as Card7Amount"
            strSQLQuery = strSQLQuery & ",(select Card8Amt from settlement where vchcode=tran1.vchcode) as Card8Amount"
            strSQLQuery = strSQLQuery & ",(select Card9Amt from settlement where vchcode=tran1.vchcode)  as Card9Amount"
            strSQLQuery = strSQLQuery & ",(select Card10Amt from settlement where vchcode=tran1.vchcode)  as Card10Amount"
            strSQLQuery = strSQLQuery & ",(select ChequeAmt from settlement where vchcode=tran1.vchcode) as ChequeAmount"
            strSQLQuery = strSQLQuery & ",(select PartyAmt  from settlement where vchcode=tran1.vchcode) as PartyAmount"

            ' Both date bounds are inclusive and are put into the SQL text through funcFormatDate,
            ' not passed as parameters.
            strSQLQuery = strSQLQuery & " from tran1 where dated>=" & funcFormatDate(CDate(ReportFilters(2)), 0, False) & " and dated<=" & funcFormatDate(CDate(ReportFilters(3)), 0, False) & " "


            ' In both branches a voucher type name other than the four listed adds no vchtype
            ' condition. The query then returns every voucher type in the date range, and in the
            ' series branch it ignores the series as well.
            If ReportFilters(1) = "--All Series--" Then
                If ReportFilters(0) = "Sales" Then
                    strSQLQuery = strSQLQuery & " and vchtype = " & VchType.Sales & "  "
                End If
                If ReportFilters(0) = "Purchase" Then
                    strSQLQuery = strSQLQuery & " and  vchtype = " & VchType.purchase & "  "
                End If
                If ReportFilters(0) = "Purchase Return" Then
                    strSQLQuery = strSQLQuery & " and  vchtype = " & VchType.PurchaseReturn & "  "
                End If
                If ReportFilters(0) = "Sale Return" Then
                    strSQLQuery = strSQLQuery & " and  vchtype = " & VchType.SalesReturn & "  "
                End If


            Else
                If ReportFilters(0) = "Sales" Then
                    ' The series name from the filter is turned into its code for the matching
                    ' voucher type, because the same name can map to different codes per type.
                    strSQLQuery = strSQLQuery & " and  vchtype = " & VchType.Sales & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.Sales) & " "
                End If
                If ReportFilters(0) = "Purchase" Then
                    strSQLQuery = strSQLQuery & " and  vchtype = " & VchType.purchase & "  and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.purchase) & " "
                End If
                If ReportFilters(0) = "Purchase Return" Then
                    strSQLQuery = strSQLQuery & " and  vchtype = " & VchType.PurchaseReturn & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.PurchaseReturn) & " "
                End If
                If ReportFilters(0) = "Sale Return" Then
                    strSQLQuery = strSQLQuery & " and  vchtype = " & VchType.SalesReturn & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), VchType.SalesReturn) & " "
                End If
            End If

            strSQLQuery = strSQLQuery & " order by dated,vchcode,vchno"

            Dim Rs2 As Recordset
            Rs2 = New Recordset
            ' The recordset just created on the line above is replaced by the one the query
            ' executor returns.
            Rs2 = QueryExecutor.RunSqlQueryReturn(strSQLQuery, 1)
            ICnt = 1
            Dim Filtertrue As Boolean

            Filtertrue = False

            While Rs2.EOF = False
                Application.DoEvents()
                If reportAbort = True Then
                    Exit While
                End If
                ' The progress value is ICnt out of RecordCount, scaled to 100. For 200 rows, the
                ' first row gives 0.5, stored as 0 in the Integer property, and the last gives
                ' 100. The loop never runs on an empty result, so RecordCount is never zero here.
                PrgressBar.Value = (ICnt / Rs2.RecordCount) * 100
                ICnt = ICnt + 1
                Dim i As Integer
                ' Slots 0 to 49 are cleared so that a NULL field leaves a blank cell and not the
                ' previous row's value. Slot 50 is never written.
                For i = 0 To 49
                    Col(i) = ""
                Next
                Dim tmpAmount As Decimal = 0
                ' A filter value other than these four never sets Filtertrue. It starts False, so
                ' no rows are listed in that case.
                If ReportFilters(4) = "All" Then
                    Filtertrue = True
                ElseIf ReportFilters(4) = "Settled" Then
                    Filtertrue = False
                    ' A row counts as settled when any of the thirteen amounts is above zero. Once
                    ' Filtertrue is True, the remaining checks leave it unchanged.
                    If RecalculateBalance.Num(Rs2.Fields("CashAmount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card1Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card2Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card3Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card4Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card5Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card6Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card7Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card8Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card9Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("Card10Amount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("ChequeAmount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                    If RecalculateBalance.Num(Rs2.Fields("PartyAmount").Value) > 0 And Filtertrue = False Then Filtertrue = True
                ElseIf ReportFilters(4) = "Un Settled" Then
                    Filtertrue = False
                    ' A row counts as unsettled only when all thirteen amounts equal zero after
                    ' RecalculateBalance.Num. A row with, say, cash of -5 and every other amount 0
                    ' is neither settled nor unsettled, so it shows only under All.
                    If RecalculateBalance.Num(Rs2.Fields("CashAmount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card1Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card2Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card3Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card4Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card5Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card6Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card7Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card8Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card9Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("Card10Amount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("ChequeAmount").Value) = 0 And RecalculateBalance.Num(Rs2.Fields("PartyAmount").Value) = 0 Then Filtertrue = True
                ElseIf ReportFilters(4) = "Mis Matched" Then
                    ' Here the voucher amount is compared with the sum of the thirteen parts, and
                    ' NULL fields are skipped. With an amount of 1000, cash of 600 and card1 of
                    ' 400, the row is not listed. With only cash of 600, it is. A voucher with no
                    ' settlement row sums to 0, so it is listed whenever its amount is non-zero.
                    Dim PartyAmount As Decimal = 0
                    Filtertrue = False
                    If IsDBNull(Rs2.Fields("amount").Value) = False Then PartyAmount = Rs2.Fields("amount").Value
                    ' Assigning here, not adding, gives the same result because tmpAmount is reset
                    ' to 0 for every row.
                    If IsDBNull(Rs2.Fields("CashAmount").Value) = False Then tmpAmount = Rs2.Fields("CashAmount").Value
                    If IsDBNull(Rs2.Fields("Card1Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card1Amount").Value
                    If IsDBNull(Rs2.Fields("Card2Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card2Amount").Value
                    If IsDBNull(Rs2.Fields("Card3Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card3Amount").Value
                    If IsDBNull(Rs2.Fields("Card4Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card4Amount").Value
                    If IsDBNull(Rs2.Fields("Card5Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card5Amount").Value
                    If IsDBNull(Rs2.Fields("Card6Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card6Amount").Value
                    If IsDBNull(Rs2.Fields("Card7Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card7Amount").Value
                    If IsDBNull(Rs2.Fields("Card8Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card8Amount").Value
                    If IsDBNull(Rs2.Fields("Card9Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card9Amount").Value
                    If IsDBNull(Rs2.Fields("Card10Amount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("Card10Amount").Value
                    If IsDBNull(Rs2.Fields("ChequeAmount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("ChequeAmount").Value
                    If IsDBNull(Rs2.Fields("PartyAmount").Value) = False Then tmpAmount = tmpAmount + Rs2.Fields("PartyAmount").Value
                    ' Exact decimal comparison, so parts that differ from the total only in
                    ' later decimals still count as mismatched.
                    If PartyAmount <> tmpAmount Then Filtertrue = True
                End If
                If Filtertrue = True Then
                    ' The date cell uses the default string conversion of the field value, not the
                    ' header's date format.
                    If IsDBNull(Rs2.Fields("dated").Value) = False Then Col(0) = Rs2.Fields("dated").Value
                    If IsDBNull(Rs2.Fields("vchno").Value) = False Then Col(1) = Trim(Rs2.Fields("vchno").Value)
                    If IsDBNull(Rs2.Fields("Party").Value) = False Then Col(2) = Rs2.Fields("Party").Value

                    ' The amounts are shown through ToIndianCurrency with 2 as its second
                    ' argument. NULL amounts leave their cells blank.
                    If IsDBNull(Rs2.Fields("amount").Value) = False Then Col(3) = ToIndianCurrency(Rs2.Fields("amount").Value, 2)
                    If IsDBNull(Rs2.Fields("CashAmount").Value) = False Then Col(4) = ToIndianCurrency(Rs2.Fields("CashAmount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card1Amount").Value) = False Then Col(5) = ToIndianCurrency(Rs2.Fields("Card1Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card2Amount").Value) = False Then Col(6) = ToIndianCurrency(Rs2.Fields("Card2Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card3Amount").Value) = False Then Col(7) = ToIndianCurrency(Rs2.Fields("Card3Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card4Amount").Value) = False Then Col(8) = ToIndianCurrency(Rs2.Fields("Card4Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card5Amount").Value) = False Then Col(9) = ToIndianCurrency(Rs2.Fields("Card5Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card6Amount").Value) = False Then Col(10) = ToIndianCurrency(Rs2.Fields("Card6Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card7Amount").Value) = False Then Col(11) = ToIndianCurrency(Rs2.Fields("Card7Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card8Amount").Value) = False Then Col(12) = ToIndianCurrency(Rs2.Fields("Card8Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card9Amount").Value) = False Then Col(13) = ToIndianCurrency(Rs2.Fields("Card9Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("Card10Amount").Value) = False Then Col(14) = ToIndianCurrency(Rs2.Fields("Card10Amount").Value, 2)
                    If IsDBNull(Rs2.Fields("ChequeAmount").Value) = False Then Col(15) = ToIndianCurrency(Rs2.Fields("ChequeAmount").Value, 2)
                    If IsDBNull(Rs2.Fields("PartyAmount").Value) = False Then Col(16) = ToIndianCurrency(Rs2.Fields("PartyAmount").Value, 2)

                    itm1 = New ListViewItem(Col)
                    ' The tag holds vchcode, vchtype and seriescode, each followed by a semicolon.
                    ' Splitting it on ";" therefore gives an empty fourth element.
                    itm1.Tag = Rs2.Fields("vchcode").Value & ";" & Rs2.Fields("vchtype").Value & ";" & Rs2.Fields("seriescode").Value & ";"
                    MastList.Items.Add(itm1)
                End If
                ' MoveNext runs whether or not the row passed the filter, so every record is
                ' visited exactly once unless the loop is aborted.
                Rs2.MoveNext()

            End While
            ' Exit While on abort still comes through here, so the recordset is closed after both
            ' a full and an interrupted load.
            Rs2.Close()
        End If
        ' Both branches end here. The flags are set, the progress bar is hidden, and pending UI
        ' messages are processed before control returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
