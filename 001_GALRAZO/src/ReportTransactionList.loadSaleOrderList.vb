' Builds a listing of sale order vouchers in a ListView. It reads the series, the date range and a
' set of "Y" switches from ReportFilters, adds the columns those switches call for, runs a count
' query and a detail query against tran1 and tran2, and then walks the detail rows once to fill
' the list. Lines of one voucher are grouped by comparing each row's vchcode with the previous
' one, and quantity and amount totals are added into Throw_Total_Footer by column index. Calls are
' linked by AppGlobals.reportAbort, AppGlobals.tmpentercnt, the ByRef ReportReload flag and the
' RefreshReport checkbox: once a call gets past its opening check it sets ReportReload, and a
' later call with the box checked returns before touching the list.
Imports ADODB
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportReload and the entries of Throw_Total_Footer are written and seen by the caller.
    ''' ReportFilters is read by position: 0 is the series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, 3 and 4 are column expressions for the party and item names, and 5, 6, 7,
    ''' 8, 9, 10 and 11 are "Y" switches for material centre, price and amount, tax number,
    ''' parameter details, cancelled vouchers, party order details and optional fields.
    ''' </summary>
    Public Sub loadSaleOrderList( _
                              ByRef LableHading As Label, _
                              ByRef PrgressBar As ProgressBar, _
                              ByRef MastList As ListView, _
                              ByRef ReportFilters As ArrayList, _
                              ByRef Throw_Total_Footer() As String, _
                              ByRef Lbl_Header2 As Label, _
                              ByRef Lbl_Header3 As Label, _
                              ByRef Lbl_Header4 As Label, _
                              ByRef Lbl_Header5 As Label, _
                              ByRef Lbl_Footer1 As Label, _
                              ByRef Lbl_Footer2 As Label, _
                              ByRef Lbl_Footer3 As Label, _
                              ByRef Lbl_Footer4 As Label, _
                              ByRef SelectedMaster() As String, _
                              ByRef RefreshReport As CheckBox, _
                              ByRef ReportReload As Boolean)
        ' Local handles to the shared AppGlobals objects. The rest of the method reads
        ' configuration, runs SQL and maps codes to names through them.
        Dim vchcfg As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim mastsrv As GALRAZO.MasterService = AppGlobals.MasterData
        Dim bql As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim mastcfg As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim btscfg As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim invcfg As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim curcfg As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Loaded only when a single series is chosen, and read only under that same condition when
        ' the optional-field columns are added.
        Dim pubSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Running row number used only to drive the progress bar during the main loop.
        Dim reportCurRow As Long

        ' A second call after a load, made with the refresh box checked, does not rebuild the
        ' list. It sets the same flags as the normal end of the method, hides the progress bar and
        ' returns.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        Dim tmpseries As String
        ' CInt(-1) is stored as the string "-1". If the tag lookup below finds no row, the series
        ' filter becomes "seriescode in (-1)".
        tmpseries = CInt(-1)
        ' With tag series groups enabled, the series list for "--All Series--" comes from the p1
        ' field of the master1 row of type 51 whose code is the user's TagSeriesGroup.
        If (btscfg.GeneralDetails.EnableTagSeriesGroup = True) Then

            Dim rsTmp As New ADODB.Recordset
            rsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim stSqlSeries As String
            ' p1 is pasted as-is into the "seriescode in (...)" clauses further down, so it must
            ' hold a comma-separated list of series codes.
            stSqlSeries = "select top 1 p1 from master1 " & _
                      " where mastertype=51 and code =" & btscfg.GeneralDetails.TagSeriesGroup & " "
            rsTmp = bql.RunSqlQueryReturn(stSqlSeries, 1)
            ' Only the first returned row is read, which matches the "top 1" in the query.
            If rsTmp.RecordCount > 0 Then
                tmpseries = rsTmp.Fields("p1").Value
            End If
        End If

        ' Twenty flags for the twenty optional-field slots. They are declared in slot order from
        ' One to Twelve and then Third to Tenth, and each flag maps to udtMasterOptionalFld index
        ' 0 to 19 in that order.
        Dim OneAddnFld As Boolean
        Dim TwoAddnFld As Boolean
        Dim ThreeAddnFld As Boolean
        Dim FourAddnFld As Boolean
        Dim FiveAddnFld As Boolean
        Dim SixAddnFld As Boolean
        Dim SevenAddnFld As Boolean
        Dim EightAddnFld As Boolean
        Dim NineAddnFld As Boolean
        Dim TenAddnFld As Boolean
        Dim ElevenAddnFld As Boolean
        Dim TwelveAddnFld As Boolean
        Dim ThirdAddnFld As Boolean
        Dim FourthAddnFld As Boolean
        Dim FifthAddnFld As Boolean
        Dim SixthAddnFld As Boolean
        Dim SeventhAddnFld As Boolean
        Dim EighthAddnFld As Boolean
        Dim NinthAddnFld As Boolean
        Dim TenthAddnFld As Boolean

        ' Optional-field captions are known only for a specific series. The series name is turned
        ' into its code with voucher type 12, and that series' configuration is loaded.
        If ReportFilters(0) <> "--All Series--" Then
            pubSeriesConfig = vchcfg.LoadVoucherSeriesConfig(mastsrv.MasterSeriesName2Code(ReportFilters(0), 12), "OptionalWindow", 0)
            ' OptFld = n sets the first n flags. For example, 3 turns on One, Two and Three, which
            ' later add columns captioned from udtMasterOptionalFld(0), (1) and (2). A value below
            ' 1 or above 20 leaves every flag False.
            If pubSeriesConfig.OptFld = 1 Then
                OneAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 2 Then
                OneAddnFld = True
                TwoAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 3 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 4 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 5 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 6 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 7 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 8 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 9 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 10 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 11 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True

            ElseIf pubSeriesConfig.OptFld = 12 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 13 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
                ThirdAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 14 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
                ThirdAddnFld = True
                FourthAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 15 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
                ThirdAddnFld = True
                FourthAddnFld = True
                FifthAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 16 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
                ThirdAddnFld = True
                FourthAddnFld = True
                FifthAddnFld = True
                SixthAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 17 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
                ThirdAddnFld = True
                FourthAddnFld = True
                FifthAddnFld = True
                SixthAddnFld = True
                SeventhAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 18 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
                ThirdAddnFld = True
                FourthAddnFld = True
                FifthAddnFld = True
                SixthAddnFld = True
                SeventhAddnFld = True
                EighthAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 19 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
                ThirdAddnFld = True
                FourthAddnFld = True
                FifthAddnFld = True
                SixthAddnFld = True
                SeventhAddnFld = True
                EighthAddnFld = True
                NinthAddnFld = True
            ElseIf pubSeriesConfig.OptFld = 20 Then
                OneAddnFld = True
                TwoAddnFld = True
                ThreeAddnFld = True
                FourAddnFld = True
                FiveAddnFld = True
                SixAddnFld = True
                SevenAddnFld = True
                EightAddnFld = True
                NineAddnFld = True
                TenAddnFld = True
                ElevenAddnFld = True
                TwelveAddnFld = True
                ThirdAddnFld = True
                FourthAddnFld = True
                FifthAddnFld = True
                SixthAddnFld = True
                SeventhAddnFld = True
                EighthAddnFld = True
                NinthAddnFld = True
                TenthAddnFld = True

            End If
        End If


        ' From this point the list is being rebuilt. Setting ReportReload lets the opening check
        ' stop a later refresh call.
        ReportReload = True
        LableHading.Text = "List of Sale Order Vouchers"
        ' The columns and rows from any earlier report are removed before the new layout is built.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        Dim dblcode As Double
        ' Starting value for the previous-vchcode tracker. Each row's vchcode is compared with it,
        ' and a difference starts a new voucher block that shows date, number and party.
        dblcode = "99999999999.99"
        ' The columns are added in the same order in which the loop fills udtLedStrSel: date,
        ' voucher number and party, then the optional tax and material centre columns, then item,
        ' quantity and unit, and then the optional groups.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

        ' Both captions head the same value, the t10 field of the party master. Only the caption
        ' and width depend on the company country.
        If ReportFilters(7) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If

        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

        ' Price and Amount are added as a pair, so the loop fills two slots whenever switch 6 is
        ' on.
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' The three party order columns are filled from tran1 fields purcbillno, purcbilldate and
        ' PurcDesofGoods.
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Party Order No.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Party Order Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Desc. Of Goods", 100, HorizontalAlignment.Right)
        End If


        ' A specific series gets one column per enabled flag, captioned from that series'
        ' configuration. "--All Series--" has no single configuration, so it always gets twenty
        ' generic columns, Op1 to Op20.
        If ReportFilters(11) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If OneAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If

                If TwoAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If ThreeAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If FourAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If FiveAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If SixAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If SevenAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If EightAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If NineAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If TenAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If ElevenAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If TwelveAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If ThirdAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If FourthAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If FifthAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If SixthAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If SeventhAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If EighthAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If NinthAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If TenthAddnFld = True Then
                    MastList.Columns.Add(pubSeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
            End If

        End If

        ' Report view with grid lines and full-row, multi-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Called once every column exists, under the key "SaleOrderList".
        ReloadMastListSetting("SaleOrderList", MastList)

        ' Row buffer with 201 slots (indexes 0 to 200). Each ListViewItem is built from the whole
        ' array, but only as many slots as there are columns are displayed.
        Dim udtLedStrSel(200) As String
        ' linecnt counts voucher blocks shown so far. headercnt is the voucher total from the
        ' count query. Both go into each voucher line's Tag.
        Dim linecnt As Long
        Dim headercnt As Long
        Dim stSql As String
        ' tmpcolcnt is a Double but is used as an array index. Visual Basic converts it to an
        ' integer at each use, and it only ever holds whole numbers here.
        Dim tmpcolcnt As Double

        linecnt = 0
        headercnt = 0

        ' Counts voucher codes from two sources: grouped tran2 lines with trantype 1, and
        ' cancelled tran1 headers. Both are filtered by voucher type 12, series and date. The
        ' union all adds the two group counts together.
        stSql = " select count(vchcode) as entryno from(" & _
                "select vchcode from tran2 where trantype=1 " & " and vchtype=" & 12 & " "

        ' The same three-way series filter is repeated for each select in this method. A
        ' tag-series list uses an IN list, "--All Series--" without tagging excludes series code
        ' 1289, and a named series matches its single code.
        If ReportFilters(0) = "--All Series--" Then
            If btscfg.GeneralDetails.EnableTagSeriesGroup = True Then
                stSql = stSql & " and seriescode in (" & tmpseries & ") "
            End If
            If btscfg.GeneralDetails.EnableTagSeriesGroup = False Then
                stSql = stSql & " and seriescode <> 1289  "
            End If
        Else
            stSql = stSql & " and seriescode = " & _
                            mastsrv.MasterSeriesName2Code(ReportFilters(0), 12) & "  "
        End If

        ' Both date bounds are inclusive. funDateQuote turns the filter dates into the literal
        ' form placed in the SQL.
        stSql = stSql & " and dated >= " & funDateQuote(CDate(ReportFilters(1)), 0, False) & _
                       "  and dated <= " & funDateQuote(CDate(ReportFilters(2)), 0, False) & " "
        stSql = stSql & "  group by vchcode "
        stSql = stSql & " union all "
        stSql = stSql & " select vchcode from tran1 where vchtype=" & 12 & " and cancelled<>0"

        If ReportFilters(0) = "--All Series--" Then
            If btscfg.GeneralDetails.EnableTagSeriesGroup = True Then
                stSql = stSql & " and seriescode in (" & tmpseries & ") "
            End If
            If btscfg.GeneralDetails.EnableTagSeriesGroup = False Then
                stSql = stSql & " and seriescode <> 1289  "
            End If
        Else
            stSql = stSql & " and seriescode = " & _
                            mastsrv.MasterSeriesName2Code(ReportFilters(0), 12) & "  "
        End If

        stSql = stSql & " and dated >= " & funDateQuote(CDate(ReportFilters(1)), 0, False) & _
                       "  and dated <= " & funDateQuote(CDate(ReportFilters(2)), 0, False) & " "
        ' The derived table needs an alias ("v") so that the outer count can select from it.
        stSql = stSql & "  group by vchcode ) as v  "
        Dim rs As New ADODB.Recordset
        rs = bql.RunSqlQueryReturn(stSql, 1)

        ' headercnt stays 0 when the count query returns no row.
        If rs.RecordCount > 0 Then
            headercnt = rs.Fields("entryno").Value
        End If

        ' Each row is one tran2 line with its voucher's date, number, code and item code. The
        ' voucher's cancelled value comes from tran1 through a correlated subquery aliased as
        ' cancel.
        stSql = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select top 1 cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,  "
        ' ReportFilters(3) and ReportFilters(4) are pasted in as column expressions on master1.
        ' The caller decides which master field names the party (master code tran2.v80) and the
        ' item (tran2.mastercode1).
        stSql = stSql & " (select " & ReportFilters(3) & " from master1 where code in (tran2.v80)) as partyName,"
        ' unit is the unit code stored in the item master's v1 field. It is turned into a name
        ' later through MasterCode2Name.
        stSql = stSql & " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"

        ' The material centre is the master1 name for the line's mastercode2.
        stSql = stSql & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        stSql = stSql & " (select t10 from master1 where code = tran2.v80) as gstno,"
        ' Line quantity, price and amount come from the tran2 fields v1, v43 and v151.
        stSql = stSql & " v1  as qty , v43 as price,v151  as amount,"
        ' The party order number, date and description are read from the voucher's tran1 header.
        stSql = stSql & "   (select purcbillno from tran1 as t where t.vchcode=tran2.vchcode) as ordernumber,"
        stSql = stSql & " (select purcbilldate from tran1 as t where t.vchcode=tran2.vchcode) as orderdate,"
        stSql = stSql & " (select PurcDesofGoods from tran1 as t where t.vchcode=tran2.vchcode) as desgoods"

        stSql = stSql & " from tran2 "
        stSql = stSql & " where trantype=1 " & " and vchtype=12"

        If ReportFilters(0) = "--All Series--" Then
            If btscfg.GeneralDetails.EnableTagSeriesGroup = True Then
                stSql = stSql & " and seriescode in (" & tmpseries & ") "
            End If
            If btscfg.GeneralDetails.EnableTagSeriesGroup = False Then
                stSql = stSql & " and seriescode <> 1289  "
            End If
        Else
            stSql = stSql & " and seriescode = " & _
                            mastsrv.MasterSeriesName2Code(ReportFilters(0), 12) & "  "
        End If
        stSql = stSql & " and dated >= " & funDateQuote(CDate(ReportFilters(1)), 0, False) & _
                       "  and dated <= " & funDateQuote(CDate(ReportFilters(2)), 0, False) & " "

        ' With switch 9 on, one row per cancelled tran1 header is appended. It carries placeholder
        ' zeros for the item, unit, quantity, price and amount columns.
        If ReportFilters(9) = "Y" Then
            stSql = stSql & " union all "
            ' The columns must match the first select in count and order, because a union takes
            ' its column names from the first select. purcbillno, purcbilldate and PurcDesofGoods
            ' are therefore read back as ordernumber, orderdate and desgoods.
            stSql = stSql & " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,cancelled as cancel,   "
            stSql = stSql & " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
            stSql = stSql & " '0' as itemName ,0 as unit,"

            stSql = stSql & " (select name from master1 where code=tran1.v2) as MC,"
            stSql = stSql & "   (select t10 from master1 where code = tran1.v1) as gstno,"
            stSql = stSql & " 0 as qty , 0 as price,0  as amount,purcbillno,purcbilldate,PurcDesofGoods"
            stSql = stSql & " from tran1 "
            ' Every row from this branch has a non-zero cancel value. Such rows only ever reach
            ' the cancelled branch of the loop, so their placeholder values are never shown or
            ' totalled.
            stSql = stSql & " where vchtype=" & 12 & " and cancelled<>0 "

            If ReportFilters(0) = "--All Series--" Then
                If btscfg.GeneralDetails.EnableTagSeriesGroup = True Then
                    stSql = stSql & " and seriescode in (" & tmpseries & ") "
                End If
                If btscfg.GeneralDetails.EnableTagSeriesGroup = False Then
                    stSql = stSql & " and seriescode <> 1289  "
                End If
            Else
                stSql = stSql & " and seriescode = " & _
                                mastsrv.MasterSeriesName2Code(ReportFilters(0), 12) & "  "
            End If
            stSql = stSql & " and dated >= " & funDateQuote(CDate(ReportFilters(1)), 0, False) & _
                        "  and dated <= " & funDateQuote(CDate(ReportFilters(2)), 0, False) & " "
        End If

        ' Sorting by date, then voucher number, then code keeps the lines of one voucher next to
        ' each other. The change-of-vchcode test in the loop depends on this to show the voucher
        ' header once per block.
        stSql = stSql & "  order by dated,vchno,vchcode "

        Dim rsVch As New ADODB.Recordset
        rsVch = bql.RunSqlQueryReturn(stSql, 1)

        Dim Mastname As String
        Mastname = ""

        ' The footer and header labels are prepared before any row is added. Totals are then added
        ' into Throw_Total_Footer as rows are read.
        reportGenerateTotalFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, _
                                      Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, _
                                      Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        ' ENGLISH_DATE companies use funFormatDate. Other companies get a fixed dd-MM-yyyy format,
        ' and the same choice is repeated for every dated row below.
        If AppGlobals.Comp_CompanyDateType = ENGLISH_DATE Then
            Lbl_Header5.Text = "From : " & funFormatDate(CDate(ReportFilters(1))) & " To : " & funFormatDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' Starts at 1 so the progress value reaches 100 on the last row. For example, with 200
        ' rows the first row gives 0.5 and the last gives 200 / 200 * 100 = 100.
        reportCurRow = 1

        'Loop to Show the List
        Dim ledShow As ListViewItem
        ' One pass over the detail rows. Each row adds at most one voucher line, plus optional
        ' parameter rows or one cancelled row.
        Do While rsVch.EOF = False

            ' Precondition: reportAbort must be False on entry, because this method itself only
            ' sets it True on its way out. When it becomes True mid-run, the method returns at
            ' once, skipping the closing steps at the end.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' The Double ratio is converted to the progress bar's integer Value on assignment.
            PrgressBar.Value = reportCurRow / rsVch.RecordCount * 100
            reportCurRow = reportCurRow + 1

            ' Only slots 0 to 9 are reset at the top of each row. The later slots are cleared
            ' after each voucher line is added.
            udtLedStrSel(0) = ""
            udtLedStrSel(1) = ""
            udtLedStrSel(2) = ""
            udtLedStrSel(3) = ""
            udtLedStrSel(4) = ""
            udtLedStrSel(5) = ""
            udtLedStrSel(6) = ""
            udtLedStrSel(7) = ""
            udtLedStrSel(8) = ""
            udtLedStrSel(9) = ""
            tmpcolcnt = 0.0

            ' A cancel value of 0 means a live line. Any other value, whether from a tran2 line of
            ' a cancelled voucher or from the tran1 union branch, takes the Else path.
            If rsVch.Fields("cancel").Value = 0 Then

                tmpcolcnt = 0.0
                ' The first line of a new voucher fills date, number, party and the optional tax
                ' and material centre cells. Later lines of the same voucher leave those cells
                ' blank.
                If dblcode <> rsVch.Fields("vchcode").Value Then
                    ' linecnt counts voucher blocks, not list rows. It is stored in the Tag of
                    ' every line of the block.
                    linecnt = linecnt + 1
                    If AppGlobals.Comp_CompanyDateType = ENGLISH_DATE Then
                        udtLedStrSel(0) = funFormatDate(rsVch.Fields("dated").Value)
                    Else
                        udtLedStrSel(0) = Format(rsVch.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    udtLedStrSel(1) = Trim(rsVch.Fields("vchno").Value)

                    ' The party name sits in slot 2. Each optional cell that follows moves the
                    ' write position on by one.
                    tmpcolcnt = 2.0
                    ' A null party name is shown as an empty cell, but the slot is still used so
                    ' the columns keep their positions.
                    If Not IsDBNull(rsVch.Fields("partyName").Value) Then
                        udtLedStrSel(tmpcolcnt) = rsVch.Fields("partyName").Value
                        tmpcolcnt = tmpcolcnt + 1.0
                    Else
                        udtLedStrSel(tmpcolcnt) = ""
                        tmpcolcnt = tmpcolcnt + 1.0
                    End If

                    ' This cell must exist exactly when the tax column was added above, or every
                    ' later value would fall under the wrong heading.
                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(rsVch.Fields("gstno").Value) Then
                            udtLedStrSel(tmpcolcnt) = ""
                            tmpcolcnt = tmpcolcnt + 1
                        Else
                            udtLedStrSel(tmpcolcnt) = rsVch.Fields("gstno").Value
                            tmpcolcnt = tmpcolcnt + 1
                        End If
                    End If

                    If ReportFilters(5) = "Y" Then
                        ' Appending "" turns a null material centre name into an empty string.
                        udtLedStrSel(tmpcolcnt) = rsVch.Fields("MC").Value & ""
                        tmpcolcnt = tmpcolcnt + 1.0
                    End If

                Else
                    ' For a repeat line the header cells stay empty, but single spaces keep the
                    ' tax and material centre slots. With switches 7 and 5 both on, the item lands
                    ' in slot 5 here, just as it does on a header line.
                    udtLedStrSel(0) = ""
                    udtLedStrSel(1) = ""
                    udtLedStrSel(2) = ""
                    tmpcolcnt = 3.0
                    If ReportFilters(7) = "Y" Then
                        udtLedStrSel(tmpcolcnt) = " "
                        tmpcolcnt = tmpcolcnt + 1.0
                    End If
                    If ReportFilters(5) = "Y" Then
                        udtLedStrSel(tmpcolcnt) = " "
                        tmpcolcnt = tmpcolcnt + 1
                    End If

                End If
                ' Updated only for live lines. A cancelled row therefore does not reset the
                ' tracker for the voucher that follows it.
                dblcode = rsVch.Fields("vchcode").Value

                ' The item goes in the slot after the header cells, for example slot 3 when
                ' neither switch 7 nor switch 5 is on.
                udtLedStrSel(tmpcolcnt) = rsVch.Fields("itemName").Value
                tmpcolcnt = tmpcolcnt + 1

                ' The quantity is shown and totalled as a positive figure either way. For example,
                ' -5 is shown as 5 and adds 5 to the total, and 0 goes through the Else branch and
                ' stays 0.
                If rsVch.Fields("qty").Value > 0 Then
                    udtLedStrSel(tmpcolcnt) = funFormatQty(rsVch.Fields("qty").Value, invcfg.QtyDecimal)
                    ' Throw_Total_Footer is indexed by the same slot as the cell, so each total
                    ' sits under its own column. A blank entry is set to 0 first so that CDbl can
                    ' read it.
                    If Len(Trim(Throw_Total_Footer(tmpcolcnt))) = 0 Then Throw_Total_Footer(tmpcolcnt) = 0
                    ' The running total is kept as the text returned by formatField and is parsed
                    ' back with CDbl on the next add.
                    Throw_Total_Footer(tmpcolcnt) = formatField(CDbl(Throw_Total_Footer(tmpcolcnt)) + CDbl(rsVch.Fields("qty").Value), 2)
                    tmpcolcnt = tmpcolcnt + 1
                Else
                    udtLedStrSel(tmpcolcnt) = funFormatQty(rsVch.Fields("qty").Value * -1, invcfg.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmpcolcnt))) = 0 Then Throw_Total_Footer(tmpcolcnt) = 0
                    Throw_Total_Footer(tmpcolcnt) = formatField(CDbl(Throw_Total_Footer(tmpcolcnt)) + CDbl(rsVch.Fields("qty").Value * -1), 2)
                    tmpcolcnt = tmpcolcnt + 1
                End If



                ' The unit code from the item master is shown as its name.
                udtLedStrSel(tmpcolcnt) = mastsrv.MasterCode2Name(rsVch.Fields("unit").Value)
                tmpcolcnt = tmpcolcnt + 1

                If ReportFilters(6) = "Y" Then
                    ' The price uses the inventory price decimals, and the amount uses the
                    ' currency decimals.
                    udtLedStrSel(tmpcolcnt) = formatField(rsVch.Fields("price").Value, invcfg.ItemPriceDecimal)
                    tmpcolcnt = tmpcolcnt + 1
                    udtLedStrSel(tmpcolcnt) = formatField(rsVch.Fields("amount").Value, curcfg.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(tmpcolcnt))) = 0 Then Throw_Total_Footer(tmpcolcnt) = 0
                    ' Unlike quantities, amounts are added to the footer with their sign as
                    ' stored.
                    Throw_Total_Footer(tmpcolcnt) = formatField(CDbl(Throw_Total_Footer(tmpcolcnt)) + CDbl(rsVch.Fields("amount").Value), 2)
                    tmpcolcnt = tmpcolcnt + 1
                End If
                If ReportFilters(10) = "Y" Then
                    ' Appending "" lets null order details show as empty cells.
                    udtLedStrSel(tmpcolcnt) = rsVch.Fields("ordernumber").Value & ""
                    tmpcolcnt = tmpcolcnt + 1
                    udtLedStrSel(tmpcolcnt) = rsVch.Fields("orderdate").Value & ""
                    tmpcolcnt = tmpcolcnt + 1
                    udtLedStrSel(tmpcolcnt) = rsVch.Fields("desgoods").Value & ""
                    tmpcolcnt = tmpcolcnt + 1
                End If


                If ReportFilters(11) = "Y" Then

                    Dim stSql1 As String
                    ' This runs one extra query per listed line. The same twenty op values are
                    ' written whenever a vchotherinfo row exists. If no row exists, nothing is
                    ' written, and the slots stay blank.
                    stSql1 = "select * from vchotherinfo where vchcode=" & rsVch.Fields("vchcode").Value & ""
                    Dim rsVou As New ADODB.Recordset
                    rsVou = bql.RunSqlQueryReturn(stSql1, 1)

                    ' The op values go into the slots after the last standard cell, in op1 to op20
                    ' order, and line up with the optional columns added above.
                    If rsVou.RecordCount > 0 Then
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op1").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op2").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op3").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op4").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op5").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op6").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op7").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op8").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op9").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op10").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op11").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op12").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op13").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op14").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op15").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op16").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op17").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op18").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op19").Value
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = rsVou.Fields("op20").Value
                        tmpcolcnt = tmpcolcnt + 1
                    End If

                End If

                ' Each slot of the array becomes a cell, slot 0 being the first column.
                ledShow = New ListViewItem(udtLedStrSel)

                ' Semicolon-separated key: voucher code, series code, voucher type 12, block
                ' number and total voucher count, with a trailing ";". Only voucher lines get a
                ' Tag, and parameter and cancelled rows do not.
                ledShow.Tag = rsVch.Fields("Vchcode").Value & ";" & _
                                 rsVch.Fields("SeriesCode").Value & ";" & 12 & ";" & _
                                 linecnt & ";" & headercnt & ";"
                MastList.Items.Add(ledShow)
                ' The whole buffer is cleared so that no value from this line, including
                ' optional-field values, carries into the rows that follow.
                For clearIdx As Integer = 0 To udtLedStrSel.Length - 1
                    udtLedStrSel(clearIdx) = ""
                Next

                ' Parameter details are looked up for every live line, not just the first line of
                ' a voucher. Rows are added only when the item has matching itemparameterdetails
                ' records.
                If ReportFilters(8) = "Y" Then
                    Dim stPara As String
                    Dim tmpnumberofparameter As Object
                    Dim udtItemGrp As MasterConfig.udtMasterItemGrp

                    ' The item's parent group decides where the parameter captions come from.
                    udtItemGrp = mastcfg.LoadItemGrpMaster(mastsrv.MasterCode2ParGrpCode(rsVch.Fields("mastercode1").Value))
                    ' When ParameterConfigType is 0, the parameterconfig row stored under group
                    ' code -1 is used. Otherwise the rows for the item's own parent group are
                    ' used.
                    If udtItemGrp.ParameterConfigType = 0 Then
                        stPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        stPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & _
                            rsVch.Fields("mastercode1").Value & ")"
                    End If
                    Dim rsTmpPara As New ADODB.Recordset
                    rsTmpPara = bql.RunSqlQueryReturn(stPara, 1)

                    ' Each configuration row gives a parameter count and up to five captions, p1
                    ' to p5. The detail rows are fetched and shown once for each configuration
                    ' row.
                    Do While rsTmpPara.EOF = False

                        ' Slots 0 to 8 are cleared here; the later slots were cleared after the
                        ' voucher line was added.
                        udtLedStrSel(0) = ""
                        udtLedStrSel(1) = ""
                        udtLedStrSel(2) = ""
                        udtLedStrSel(3) = ""
                        udtLedStrSel(4) = ""
                        udtLedStrSel(5) = ""
                        udtLedStrSel(6) = ""
                        udtLedStrSel(7) = ""
                        udtLedStrSel(8) = ""

                        ' Kept as an Object and compared with 1 to 5 below. Any other count writes
                        ' no description, but the blank cells after it are still written.
                        tmpnumberofparameter = rsTmpPara.Fields("numberofparameter").Value
                        Dim stPara1 As String

                        ' munit is the name of the item's unit, looked up through the unit code in
                        ' the item master's v1 field. It is shown after each parameter quantity.
                        stPara1 = "Select para1,para2,para3,para4,para5, mainqty," & _
                        "(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsVch.Fields("mastercode1").Value & ")) as munit" & _
                        " from itemparameterdetails where itemcode=" & rsVch.Fields("mastercode1").Value & ""
                        ' Details are limited to this item within this voucher of type 12, and to
                        ' the report's date range.
                        stPara1 = stPara1 & " and vchcode=" & rsVch.Fields("Vchcode").Value & " and vchtype=" & 12 & " "

                        stPara1 = stPara1 & " and dated >= " & funDateQuote(CDate(ReportFilters(1)), 0, False) & _
                                       "  and dated <= " & funDateQuote(CDate(ReportFilters(2)), 0, False) & " "

                        Dim rsTmpPara1 As New ADODB.Recordset
                        rsTmpPara1 = bql.RunSqlQueryReturn(stPara1, 1)
                        ' The green heading row is added only when at least one detail row exists.
                        If rsTmpPara1.RecordCount > 0 Then
                            udtLedStrSel(0) = ""
                            udtLedStrSel(1) = ""
                            udtLedStrSel(2) = ""
                            ' The heading and detail rows use the same slot layout as a repeat
                            ' voucher line, so their text falls under the Item Name column.
                            tmpcolcnt = 3.0
                            If ReportFilters(7) = "Y" Then
                                udtLedStrSel(tmpcolcnt) = " "
                                tmpcolcnt = tmpcolcnt + 1.0
                            End If
                            If ReportFilters(5) = "Y" Then
                                udtLedStrSel(tmpcolcnt) = " "
                                tmpcolcnt = tmpcolcnt + 1
                            End If
                            ' Marker text placed in the item slot. The quantity and unit cells
                            ' that follow stay empty.
                            udtLedStrSel(tmpcolcnt) = "***** Parameters wise details *****"
                            tmpcolcnt = tmpcolcnt + 1
                            udtLedStrSel(tmpcolcnt) = ""
                            tmpcolcnt = tmpcolcnt + 1
                            udtLedStrSel(tmpcolcnt) = ""
                            tmpcolcnt = tmpcolcnt + 1

                            If ReportFilters(6) = "Y" Then
                                udtLedStrSel(tmpcolcnt) = ""
                                tmpcolcnt = tmpcolcnt + 1
                                udtLedStrSel(tmpcolcnt) = ""
                                tmpcolcnt = tmpcolcnt + 1
                            End If

                            ' Green marks the start of a parameter block.
                            ledShow = New ListViewItem(udtLedStrSel)
                            ledShow.ForeColor = Color.Green
                            MastList.Items.Add(ledShow)

                            ' One row per itemparameterdetails record.
                            Do While rsTmpPara1.EOF = False

                                udtLedStrSel(0) = ""
                                udtLedStrSel(1) = ""
                                udtLedStrSel(2) = ""
                                tmpcolcnt = 3.0
                                If ReportFilters(7) = "Y" Then
                                    udtLedStrSel(tmpcolcnt) = " "
                                    tmpcolcnt = tmpcolcnt + 1.0
                                End If
                                If ReportFilters(5) = "Y" Then
                                    udtLedStrSel(tmpcolcnt) = " "
                                    tmpcolcnt = tmpcolcnt + 1
                                End If

                                ' A negative mainqty is shown negated, matching how line
                                ' quantities are shown. Nothing here is added to the footer
                                ' totals.
                                If rsTmpPara1.Fields("mainqty").Value >= 0 Then
                                    ' The captions come from the configuration row, and the values
                                    ' are names looked up from the para codes. With 2 parameters
                                    ' the text is "P1(cap1) : name1 , P2(cap2) : name2 , Qty :
                                    ' q(unit)", where q is mainqty formatted with 2.
                                    If tmpnumberofparameter = 1 Then
                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , Qty : " & _
                                                                          formatField((rsTmpPara1.Fields("mainqty").Value), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"
                                        tmpcolcnt = tmpcolcnt + 1
                                    ElseIf tmpnumberofparameter = 2 Then

                                        ' Two parameters: captions p1 and p2 with values para1 and
                                        ' para2.
                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , P2(" & rsTmpPara.Fields("p2").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para2").Value) & " , Qty : " & _
                                                                          formatField((rsTmpPara1.Fields("mainqty").Value), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"
                                        tmpcolcnt = tmpcolcnt + 1

                                    ElseIf tmpnumberofparameter = 3 Then

                                        ' Three parameters: the same pattern as above, adding P3
                                        ' from p3 and para3.
                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , P2(" & rsTmpPara.Fields("p2").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para2").Value) & " , P3(" & _
                                                                   rsTmpPara.Fields("p3").Value & ")" & " : " & mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para3").Value) & " , Qty : " & _
                                                                          formatField((rsTmpPara1.Fields("mainqty").Value), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"

                                        tmpcolcnt = tmpcolcnt + 1
                                    ElseIf tmpnumberofparameter = 4 Then
                                        ' Four parameters: the same pattern, adding P4 from p4 and
                                        ' para4.
                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , P2(" & rsTmpPara.Fields("p2").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para2").Value) & " , P3(" & rsTmpPara.Fields("p3").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para3").Value) & " , P4(" & rsTmpPara.Fields("p4").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para4").Value) & " , Qty : " & _
                                                                          formatField((rsTmpPara1.Fields("mainqty").Value), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"

                                        tmpcolcnt = tmpcolcnt + 1
                                    ElseIf tmpnumberofparameter = 5 Then
                                        ' Five parameters: all of p1 to p5 and para1 to para5.
                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , P2(" & rsTmpPara.Fields("p2").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para2").Value) & " , P3(" & rsTmpPara.Fields("p3").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para3").Value) & " , P4(" & rsTmpPara.Fields("p4").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para4").Value) & " , P5(" & rsTmpPara.Fields("p5").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para5").Value) & " , Qty : " & _
                                                                          formatField((rsTmpPara1.Fields("mainqty").Value), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"

                                        tmpcolcnt = tmpcolcnt + 1
                                    End If

                                Else
                                    ' This branch mirrors the one above, with mainqty multiplied
                                    ' by -1 so that the figure shown is positive.
                                    If tmpnumberofparameter = 1 Then
                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , Qty : " & _
                                                                         formatField((rsTmpPara1.Fields("mainqty").Value * -1), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"

                                        tmpcolcnt = tmpcolcnt + 1
                                    ElseIf tmpnumberofparameter = 2 Then

                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , P2(" & rsTmpPara.Fields("p2").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para2").Value) & " , Qty : " & _
                                                                         formatField((rsTmpPara1.Fields("mainqty").Value * -1), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"
                                        tmpcolcnt = tmpcolcnt + 1

                                    ElseIf tmpnumberofparameter = 3 Then

                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , P2(" & rsTmpPara.Fields("p2").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para2").Value) & " , P3(" & _
                                                                    rsTmpPara.Fields("p3").Value & ")" & " : " & mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para3").Value) & " , Qty : " & _
                                                                         formatField((rsTmpPara1.Fields("mainqty").Value * -1), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"
                                        tmpcolcnt = tmpcolcnt + 1

                                    ElseIf tmpnumberofparameter = 4 Then
                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , P2(" & rsTmpPara.Fields("p2").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para2").Value) & " , P3(" & rsTmpPara.Fields("p3").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para3").Value) & " , P4(" & rsTmpPara.Fields("p4").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para4").Value) & " , Qty : " & _
                                                                         formatField((rsTmpPara1.Fields("mainqty").Value * -1), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"
                                        tmpcolcnt = tmpcolcnt + 1

                                    ElseIf tmpnumberofparameter = 5 Then
                                        udtLedStrSel(tmpcolcnt) = "P1(" & rsTmpPara.Fields("p1").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para1").Value) & " , P2(" & rsTmpPara.Fields("p2").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para2").Value) & " , P3(" & rsTmpPara.Fields("p3").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para3").Value) & " , P4(" & rsTmpPara.Fields("p4").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para4").Value) & " , P5(" & rsTmpPara.Fields("p5").Value & ")" & " : " & _
                                                                   mastsrv.MasterParameterCode2Name(rsTmpPara1.Fields("para5").Value) & " , Qty : " & _
                                                                         formatField((rsTmpPara1.Fields("mainqty").Value * -1), 2) & "(" & rsTmpPara1.Fields("munit").Value & ")"

                                        tmpcolcnt = tmpcolcnt + 1
                                    End If

                                End If
                                ' Empty quantity and unit cells, plus price and amount when switch
                                ' 6 is on, keep the row's width the same as the heading row.
                                udtLedStrSel(tmpcolcnt) = ""
                                tmpcolcnt = tmpcolcnt + 1
                                udtLedStrSel(tmpcolcnt) = ""
                                tmpcolcnt = tmpcolcnt + 1

                                If ReportFilters(6) = "Y" Then
                                    udtLedStrSel(tmpcolcnt) = ""
                                    tmpcolcnt = tmpcolcnt + 1
                                    udtLedStrSel(tmpcolcnt) = ""
                                    tmpcolcnt = tmpcolcnt + 1
                                End If

                                ' Chocolate marks parameter detail rows. The same colour is used
                                ' for cancelled voucher rows below.
                                ledShow = New ListViewItem(udtLedStrSel)
                                ledShow.ForeColor = Color.Chocolate
                                MastList.Items.Add(ledShow)

                                ' Advancing the detail recordset is what ends the inner loop.
                                rsTmpPara1.MoveNext()

                            Loop

                        End If
                        ' The next configuration row repeats the same detail lookup for the same
                        ' item and voucher.
                        rsTmpPara.MoveNext()
                    Loop
                End If

            Else


                ' Cancelled rows are shown only with switch 9 on. Otherwise they are read but
                ' skipped, and they are never counted in linecnt or the totals.
                If ReportFilters(9) = "Y" Then

                    If AppGlobals.Comp_CompanyDateType = ENGLISH_DATE Then
                        udtLedStrSel(0) = funFormatDate(rsVch.Fields("dated").Value)
                    Else
                        udtLedStrSel(0) = Format(rsVch.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    udtLedStrSel(1) = Trim(rsVch.Fields("vchno").Value)
                    ' "Cancelled" is written into the Party Name column in place of a party.
                    udtLedStrSel(2) = "Cancelled"
                    ' Five empty cells are written from slot 3, plus two more for price and
                    ' amount. The count does not depend on switches 7 and 5.
                    tmpcolcnt = 3.0
                    udtLedStrSel(tmpcolcnt) = ""
                    tmpcolcnt = tmpcolcnt + 1
                    udtLedStrSel(tmpcolcnt) = ""
                    tmpcolcnt = tmpcolcnt + 1

                    udtLedStrSel(tmpcolcnt) = ""
                    tmpcolcnt = tmpcolcnt + 1
                    udtLedStrSel(tmpcolcnt) = ""
                    tmpcolcnt = tmpcolcnt + 1
                    udtLedStrSel(tmpcolcnt) = ""
                    tmpcolcnt = tmpcolcnt + 1
                    If ReportFilters(6) = "Y" Then
                        udtLedStrSel(tmpcolcnt) = ""
                        tmpcolcnt = tmpcolcnt + 1
                        udtLedStrSel(tmpcolcnt) = ""
                        tmpcolcnt = tmpcolcnt + 1
                    End If

                    ' No Tag is set, so this row carries none of the voucher key that voucher
                    ' lines hold.
                    ledShow = New ListViewItem(udtLedStrSel)
                    ledShow.ForeColor = Color.Chocolate
                    MastList.Items.Add(ledShow)

                End If

            End If

            ' Advancing rsVch is what ends the main loop. A row that matches no branch still moves
            ' on here.
            rsVch.MoveNext()
        Loop

        ' Normal completion sets the same two shared flags as the early return at the top.
        ' reportAbort is left True, so it must be set False again before another load can fill
        ' rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

        ' The progress bar is hidden once loading ends, and DoEvents lets the form repaint before
        ' control returns.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
