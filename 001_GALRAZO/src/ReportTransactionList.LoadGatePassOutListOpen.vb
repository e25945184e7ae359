' Fills a ListView with a report headed "List of Gate Pass Out Vouchers Open" for voucher type 29
' and series code 1487 over the date range in ReportFilters items 0 and 1. One query combines item
' lines from tran2 with a header-only row for each cancelled tran1 voucher, sorted so each
' voucher's rows are adjacent. Date, voucher number, party and the optional columns appear only on
' a voucher's first row. Quantity and amount totals are added into Throw_Total_Footer by column
' index. When both the refresh checkbox and ReportReload are already set on entry, the method only
' resets the shared flags and returns.
Imports VB = Microsoft.VisualBasic

Partial Public Class ReportTransactionList
    ''' <summary>
    ''' ReportFilters is read by index: 0 and 1 are the from and to dates, 2 is the master1 column
    ''' used for the party name, 3 shows the material centre, 4 shows price and amount, and 5 shows
    ''' the tax number. The header and footer labels are passed on to FillTheRepotrFooter.
    ''' </summary>
    Public Sub LoadGatePassOutListOpen(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim AppSettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Const CmpDteCommercial As String = CompanyDateTypeAD
        Dim acntgoup As Long
        Dim Datas() As String
        Dim Lvitm As System.Windows.Forms.ListViewItem
        Dim I, K As Long
        Dim J As Double
        Dim tmpstr As String
        Dim rssales1 As ADODB.Recordset
        Dim stkvchcode As Double
        ' ReportReload is set True further down, so a later call with the refresh box checked
        ' stops here without rebuilding the list. It still sets the same flags and hides the
        ' progress bar, as the normal exit at the end does.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        Dim rsEntry As ADODB.Recordset
        Dim strsql As String
        Dim strsql1 As String
        Dim classificiation As String
        Dim RsTemp As ADODB.Recordset
        Dim tmpsrt As String
        classificiation = -1

        ' With tag series grouping on, p1 is read from the matching master1 row. If no row
        ' matches, classificiation keeps the string "-1".
        If AppSettings.GeneralDetails.EnableTagSeriesGroup = True Then
            RsTemp = New ADODB.Recordset
            RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            tmpsrt = "select top 1 p1 from master1  where mastertype=51 and code =" & AppSettings.GeneralDetails.TagSeriesGroup & " "
            RsTemp = QueryExecutor.RunSqlQueryReturn(tmpsrt, 1)
            If RsTemp.RecordCount > 0 Then
                classificiation = RsTemp.Fields("p1").Value
            End If
        End If

        ReportReload = True
        LableHading.Text = "List of Gate Pass Out Vouchers Open"

        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ' Holds the previous row's vchcode. Starting it at this value makes the first row count as
        ' a new voucher, as long as no vchcode equals it.
        stkvchcode = "99999999999.99"


        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' Columns must be added in the same order the loop fills Datas. After the fixed three come
        ' the tax number (filter 5) and then the material centre (filter 3), so item, qty and unit
        ' shift right by one for each optional column shown.
        If ReportFilters.Item(5) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        If ReportFilters.Item(3) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        Call Fillin_Listview_Column_position("GatePassOutListOpen", MastList)
        ' The item is built from the whole 91-slot array. Each row resets only slots 0 to 9, which
        ' is enough because the widest layout is 3 + 2 + 3 + 2 = 10 columns.
        ReDim Datas(90)
        I = 0
        K = 0

        strsql = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 29 & ""
        strsql = strsql & " and seriescode = 1487  "
        strsql = strsql & " and dated >= " & funcPutdate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & funcPutdate(CDate(ReportFilters.Item(1)), 0, False) & " "
        strsql = strsql & "  group by vchcode "
        strsql = strsql & " union all "
        strsql = strsql & " select vchcode from tran1 where vchtype=" & 29 & "and cancelled<>0"
        strsql = strsql & " and seriescode = 1487  "
        strsql = strsql & " and dated >= " & funcPutdate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & funcPutdate(CDate(ReportFilters.Item(1)), 0, False) & " "
        strsql = strsql & "  group by vchcode ) as v  "
        rsEntry = New ADODB.Recordset
        rsEntry = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        If rsEntry.RecordCount > 0 Then
            I = rsEntry.Fields("entryno").Value
        End If

        ' The tran2 branch returns one row per line, with srno, item text, unit name and amount.
        ' The tran1 branch returns one row per cancelled voucher with srno 0, item '0' and zero
        ' qty and amount. Sorting by dated, vchno, vchcode and srno keeps a voucher's rows
        ' together, so the change check in the loop works.
        strsql1 = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        strsql1 = strsql1 & " (select " & ReportFilters.Item(2) & " from master1 where code =tran2.v80) as partyName,"
        strsql1 = strsql1 & " t1 as itemName ,(Select name from master1 as m  where m.code=tran2.v4) as unit,"
        strsql1 = strsql1 & " (select v2 from tran1 as t where t.vchcode=tran2.vchcode) as MC,"
        strsql1 = strsql1 & " (select t10 from master1 where code=tran2.v80) as gstno,"
        strsql1 = strsql1 & " v1 as qty , v151  as amount"
        strsql1 = strsql1 & " from tran2 "
        strsql1 = strsql1 & " where trantype=1 and vchtype=" & 29 & ""
        strsql1 = strsql1 & " and seriescode = 1487  "
        strsql1 = strsql1 & " and dated >= " & funcPutdate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & funcPutdate(CDate(ReportFilters.Item(1)), 0, False) & " "
        strsql1 = strsql1 & "   "
        strsql1 = strsql1 & " union all "
        strsql1 = strsql1 & " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,cancelled as cancel,   "
        strsql1 = strsql1 & " (select " & ReportFilters.Item(2) & " from master1 where code=tran1.v1) as partyName,"
        strsql1 = strsql1 & " '0' as itemName ,'' as unit,"
        strsql1 = strsql1 & " tran1.v2 as MC,"
        strsql1 = strsql1 & " (select t10 from master1 where code = tran1.v1) as gstno,"
        strsql1 = strsql1 & " 0 as qty , 0 as amount"
        strsql1 = strsql1 & " from tran1 "
        strsql1 = strsql1 & " where vchtype=" & 29 & "and cancelled<>0"
        strsql1 = strsql1 & " and seriescode = 1487  "
        strsql1 = strsql1 & " and dated >= " & funcPutdate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & funcPutdate(CDate(ReportFilters.Item(1)), 0, False) & " "
        strsql1 = strsql1 & "  ) as v order by dated,vchno,vchcode,srno "
        rssales1 = New ADODB.Recordset
        rssales1 = QueryExecutor.RunSqlQueryReturn(strsql1, 1)

        tmpstr = ""

        ' This runs before the date-range text is set, so Lbl_Header5 takes the range text below
        ' rather than whatever this call puts there.
        Call FillTheRepotrFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If AppGlobals.Comp_CompanyDateType = CmpDteCommercial Then
            Lbl_Header5.Text = "From : " & FormatCommercialDate(CDate(ReportFilters.Item(0))) & " To : " & FormatCommercialDate(CDate(ReportFilters.Item(1))) & ""

        Else
            Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & ""
        End If

        acntgoup = 1
        ' Each pass adds one ListView row. Setting reportAbort elsewhere stops the loop and leaves
        ' the rows already added, and the progress bar stays visible.
        Do While rssales1.EOF = False
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' acntgoup starts at 1, so with 50 records the first row shows 2 and the 50th shows
            ' 100.
            PrgressBar.Value = (acntgoup / rssales1.RecordCount * 100)
            acntgoup = acntgoup + 1
            Datas(0) = ""
            Datas(1) = ""
            Datas(2) = ""
            Datas(3) = ""
            Datas(4) = ""
            Datas(5) = ""
            Datas(6) = ""
            Datas(7) = ""
            Datas(8) = ""
            Datas(9) = ""
            J = 0


            ' Only the first row of each voucher gets date, number, party and the optional
            ' columns. K goes up once per voucher, so it works as the voucher's running position
            ' in the list.
            If stkvchcode <> rssales1.Fields("vchcode").Value Then
                K = K + 1
                If AppGlobals.Comp_CompanyDateType = CmpDteCommercial Then
                    Datas(0) = FormatCommercialDate(CDate(rssales1.Fields("dated").Value))
                Else
                    Datas(0) = VB.Format(rssales1.Fields("dated").Value, "dd-MM-yyyy")
                End If


                Datas(1) = VB.Trim(rssales1.Fields("vchno").Value)

                If IsDBNull(rssales1.Fields("partyName").Value) = False Then
                    Datas(2) = rssales1.Fields("partyName").Value
                Else
                    Datas(2) = ""
                End If

                J = 3
                If ReportFilters.Item(5) = "Y" Then
                    If IsDBNull(rssales1.Fields("gstno").Value) = False Then
                        Datas(J) = rssales1.Fields("gstno").Value
                        J = J + 1
                    Else
                        Datas(J) = ""
                        J = J + 1
                    End If
                End If

                If ReportFilters.Item(3) = "Y" Then
                    If IsDBNull(rssales1.Fields("MC").Value) = False Then
                        Datas(J) = MasterData.MasterCode2Name(rssales1.Fields("MC").Value)
                        J = J + 1
                    Else
                        Datas(J) = ""
                        J = J + 1
                    End If
                End If
            Else
                Datas(0) = ""
                Datas(1) = ""
                Datas(2) = ""
                J = 3
                If ReportFilters.Item(5) = "Y" Then
                    Datas(J) = " "
                    J = J + 1
                End If
                If ReportFilters.Item(3) = "Y" Then
                    Datas(J) = " "
                    J = J + 1
                End If
            End If
            ' This is updated after the comparison so that the next row is checked against this
            ' voucher.
            stkvchcode = rssales1.Fields("vchcode").Value

            Datas(J) = rssales1.Fields("itemName").Value
            J = J + 1

            Datas(J) = FormatDecimal(rssales1.Fields("qty").Value, InventorySettings.QtyDecimal)
            ' Totals are stored under the same column index as the value. For example, with only
            ' filter 5 on, qty sits at index 5, so Throw_Total_Footer(5) holds the qty total. A
            ' blank slot is treated as 0, and each sum is rounded to 2 places.
            If VB.Len(VB.Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
            Throw_Total_Footer(J) = funcrndoff(CDbl(Throw_Total_Footer(J)) + CDbl(rssales1.Fields("qty").Value), 2)
            J = J + 1

            Datas(J) = If(IsDBNull(rssales1.Fields("unit").Value), "", rssales1.Fields("unit").Value)
            J = J + 1

            If ReportFilters.Item(4) = "Y" Then
                ' Price is derived as amount divided by qty, rounded to the item price decimals.
                ' For example, 250 / 4 gives 62.5. Rows with zero qty, which includes
                ' cancelled-voucher rows, leave price blank.
                If CDbl(rssales1.Fields("qty").Value) <> 0 Then
                    Datas(J) = funcrndoff(CDbl(rssales1.Fields("amount").Value / rssales1.Fields("qty").Value), InventorySettings.ItemPriceDecimal)
                Else
                    Datas(J) = ""
                End If
                J = J + 1

                Datas(J) = funcrndoff(rssales1.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If VB.Len(VB.Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                Throw_Total_Footer(J) = funcrndoff(CDbl(Throw_Total_Footer(J)) + CDbl(rssales1.Fields("amount").Value), 2)
                J = J + 1
            End If

            Lvitm = New System.Windows.Forms.ListViewItem(Datas)

            ' The Tag holds "vchcode;seriescode;29;K;I;", which is the voucher, its series, the
            ' fixed type, the voucher's running position and the total voucher count.
            Lvitm.Tag = rssales1.Fields("Vchcode").Value & ";" & rssales1.Fields("SeriesCode").Value & ";" & 29 & ";" & K & ";" & I & ";"
            MastList.Items.Add(Lvitm)
            rssales1.MoveNext()

        Loop

        ' These are the same closing steps as the early exit: the flags are set and the progress
        ' bar is hidden after the list is built.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
