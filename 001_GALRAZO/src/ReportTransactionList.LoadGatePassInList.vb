' Builds the "Gate Pass In" voucher list report in a ListView from filter values chosen elsewhere.
' It reads unit and optional-field settings, sets up the columns, and fills the header labels. It
' then counts the matching vouchers and runs one UNION query that returns detail lines plus
' cancelled voucher headers, and turns each record into a row. Column totals build up in the
' caller's Throw_Total_Footer array at the same column index used for each row. Shared AppGlobals
' flags (reportAbort, tmpentercnt) let a running fill stop early and mark when loading has
' finished.
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' Fills MastList with one row per voucher line of voucher type 28. ReportFilters is read by
    ''' position: 0 series name or "--All Series--", 1 and 2 the from and to dates, 3 the master1
    ''' column used as party name, 4/5/6/7 "Y" flags for material centre, price and amount, tax
    ''' number and optional fields, 8 "N" to hide unapproved vouchers, 9 unit mode. ReportReload and
    ''' Throw_Total_Footer are ByRef so the caller sees the reload state and the accumulated footer
    ''' totals.
    ''' </summary>
    Public Sub LoadGatePassInList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim dbproFields As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim dbmaster As GALRAZO.MasterService = AppGlobals.MasterData
        Dim dbprocess As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim Dataprocess As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim TempData As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim CurrencyFormat As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        Dim ReportTempVchSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim tmpentercnt1 As Long
        ' When the refresh box is ticked and the report has already been loaded once, the existing
        ' list is kept. The method sets the finish flags, hides the progress bar and returns
        ' before touching any column or row.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        End If
        ' The Integer -1 is converted to the string "-1". If no tag-series record is found, the
        ' later filters become "seriescode in (-1)" rather than an empty IN list.
        Dim strTagSeriesCode As String = -1
        Dim tmprs As ADODB.Recordset
        Dim strSql As String
        If Dataprocess.GeneralDetails.EnableTagSeriesGroup = True Then
            tmprs = New ADODB.Recordset
            tmprs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' The p1 value of the configured tag series group record is inserted unchanged inside
            ' "seriescode in (...)". It must therefore be text that SQL accepts as a list of
            ' codes.
            strSql = "select top 1 p1 from master1  where mastertype=51 and code =" & Dataprocess.GeneralDetails.TagSeriesGroup & " "
            tmprs = dbprocess.RunSqlQueryReturn(strSql, 1)
            ' Only the first matching record is read because of "top 1". When the query returns
            ' nothing, strTagSeriesCode keeps its "-1" default.
            If tmprs.RecordCount > 0 Then strTagSeriesCode = tmprs.Fields("p1").Value
        End If


        ' These three flags control which unit column groups are built and which unit fields the
        ' query selects. Row filling follows the same flags, so columns and cells stay in step.
        Dim TmpAltUnit As Boolean = False : Dim TmpSubUnit As Boolean = False
        Dim TmpMainUnit As Boolean = False
        ' Under "All", the main unit is always shown, and alternate and sub units appear only if
        ' inventory settings enable them. For example, with AltUnit on and SubUnit off, you get
        ' the main and alternate groups. Any unrecognised value leaves all three flags False, so
        ' no quantity columns appear.
        If ReportFilters.Item(9) = "All" Then
            TmpMainUnit = True
            If TempData.AltUnit = True Then TmpAltUnit = True
            If TempData.SubUnit = True Then TmpSubUnit = True
        ElseIf ReportFilters.Item(9) = "Main" Then
            TmpMainUnit = True
        ElseIf ReportFilters.Item(9) = "Alternate" Then
            TmpAltUnit = True : TmpMainUnit = False
        ElseIf ReportFilters.Item(9) = "Sub" Then
            TmpSubUnit = True : TmpMainUnit = False
        End If


        Dim OptionalFld1 As Boolean = False : Dim OptionalFld2 As Boolean = False
        Dim OptionalFld3 As Boolean = False : Dim OptionalFld4 As Boolean = False
        Dim OptionalFld5 As Boolean = False : Dim OptionalFld6 As Boolean = False
        Dim OptionalFld7 As Boolean = False : Dim OptionalFld8 As Boolean = False
        Dim OptionalFld9 As Boolean = False : Dim OptionalFld10 As Boolean = False
        Dim OptionalFld11 As Boolean = False : Dim OptionalFld12 As Boolean = False
        Dim OptionalFld13 As Boolean = False : Dim OptionalFld14 As Boolean = False
        Dim OptionalFld15 As Boolean = False : Dim OptionalFld16 As Boolean = False
        Dim OptionalFld17 As Boolean = False : Dim OptionalFld18 As Boolean = False
        Dim OptionalFld19 As Boolean = False : Dim OptionalFld20 As Boolean = False
        ' Optional-field captions can be used only for one specific series. For "--All Series--"
        ' the flags stay False and generic headings are used later instead.
        If ReportFilters.Item(0) <> "--All Series--" Then
            ReportTempVchSeriesConfig = dbproFields.LoadVoucherSeriesConfig(dbmaster.MasterSeriesName2Code(ReportFilters.Item(0), 28), "OptionalWindow", 0)
            ' OptFld = n turns on the first n flags. For example, OptFld = 3 sets fields 1 to 3
            ' and adds captions from udtMasterOptionalFld(0) to (2). A value outside 1 to 20
            ' leaves every flag False.
            If ReportTempVchSeriesConfig.OptFld = 1 Then
                OptionalFld1 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 2 Then
                OptionalFld1 = True : OptionalFld2 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 3 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 4 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 5 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 6 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 7 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 8 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 9 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 10 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 11 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 12 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 13 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
                OptionalFld13 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 14 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
                OptionalFld13 = True : OptionalFld14 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 15 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
                OptionalFld13 = True : OptionalFld14 = True : OptionalFld15 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 16 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
                OptionalFld13 = True : OptionalFld14 = True : OptionalFld15 = True : OptionalFld16 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 17 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
                OptionalFld13 = True : OptionalFld14 = True : OptionalFld15 = True : OptionalFld16 = True
                OptionalFld17 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 18 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
                OptionalFld13 = True : OptionalFld14 = True : OptionalFld15 = True : OptionalFld16 = True
                OptionalFld17 = True : OptionalFld18 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 19 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
                OptionalFld13 = True : OptionalFld14 = True : OptionalFld15 = True : OptionalFld16 = True
                OptionalFld17 = True : OptionalFld18 = True : OptionalFld19 = True
            ElseIf ReportTempVchSeriesConfig.OptFld = 20 Then
                OptionalFld1 = True : OptionalFld2 = True : OptionalFld3 = True : OptionalFld4 = True
                OptionalFld5 = True : OptionalFld6 = True : OptionalFld7 = True : OptionalFld8 = True
                OptionalFld9 = True : OptionalFld10 = True : OptionalFld11 = True : OptionalFld12 = True
                OptionalFld13 = True : OptionalFld14 = True : OptionalFld15 = True : OptionalFld16 = True
                OptionalFld17 = True : OptionalFld18 = True : OptionalFld19 = True : OptionalFld20 = True
            End If
        End If
        ' Once this is set, a later call with RefreshReport checked takes the early exit at the
        ' top.
        ReportReload = True
        LableHading.Text = "List of Gate Pass In Vouchers"
        MastList.Items.Clear() : MastList.Refresh() : MastList.Columns.Clear()
        ' This sentinel cannot match a real vchcode, so the first record always counts as the
        ' start of a new voucher and gets the date, number and party cells.
        Dim tmpVoucherNo As Double = CDbl("99999999999.99")
        ' Columns are added in the same order the row loop fills TmpStr. Adding, removing or
        ' reordering a column here needs the matching change in the loop and in the footer index
        ' positions.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' Only the heading depends on the company country. The cell value always comes from
        ' master1.t10 in the query.
        If ReportFilters.Item(6) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If

        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Item Description", 330, HorizontalAlignment.Left)
        ' Each enabled unit adds a quantity and a unit column. A price column is added only when
        ' filter 5 is "Y", and the same filter adds the final Amount column.
        If TmpMainUnit = True Then
            MastList.Columns.Add("Qty (Main)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Main)", 100, HorizontalAlignment.Left)
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Price (Main)", 100, HorizontalAlignment.Right)
            End If
        End If
        If TmpAltUnit = True Then
            MastList.Columns.Add("Qty (Alt)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Alt)", 100, HorizontalAlignment.Left)
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Price (Alt)", 100, HorizontalAlignment.Right)
            End If
        End If
        If TmpSubUnit = True Then
            MastList.Columns.Add("Qty (Sub)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Sub)", 100, HorizontalAlignment.Left)
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Price (Sub)", 100, HorizontalAlignment.Right)
            End If
        End If
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' A specific series uses its own configured captions for as many columns as OptFld allows.
        ' "--All Series--" always adds twenty generic Op columns, because there is no single
        ' series configuration to take captions from.
        If ReportFilters.Item(7) = "Y" Then
            If ReportFilters.Item(0) <> "--All Series--" Then
                If OptionalFld1 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld2 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld3 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld4 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld5 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld6 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld7 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld8 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld9 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld10 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld11 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld12 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld13 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld14 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld15 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld16 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld17 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld18 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld19 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If OptionalFld20 = True Then MastList.Columns.Add(ReportTempVchSeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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
        Dim CurrInList2 As String = ""
        ' UpdateHeader runs first, so the series and date lines written just after it replace
        ' whatever it put in Lbl_Header4 and Lbl_Header5.
        Call UpdateHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        ' The header range is shown in Nepali dates or as dd-MM-yyyy, depending on the company
        ' date type. Both use the raw filter strings converted with CDate.
        If AppGlobals.Comp_CompanyDateType = NepaliDateType Then
            Lbl_Header5.Text = "From : " & GetNepaliDate(CDate(ReportFilters.Item(1))) & " To : " & GetNepaliDate(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        MastList.View = View.Details
        MastList.GridLines = True : MastList.FullRowSelect = True : MastList.MultiSelect = True

        ' The sort settings are stored under the "GatePassInList" key, so this report keeps its
        ' own sort state apart from other lists.
        Call ListViewSortSetting("GatePassInList", MastList)

        ' Declaring with an upper bound of 90 gives 91 slots, indexes 0 to 90. Every row gets a
        ' value for each slot, and unused slots stay empty strings.
        Dim TmpStr(90) As String
        Dim tmpvchnoTotal As Long = 0
        Dim CurrVchID As Long = 0
        Dim SP1 As String = ""
        ' The count is the number of voucher codes with trantype 1 lines, plus cancelled vouchers
        ' from tran1, each grouped by vchcode. The result goes into every row's Tag as the total
        ' voucher count.
        SP1 = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1" & " " & " and vchtype=" & 28 & ""
        ' With filter 8 set to "N", only vouchers whose tran1 record has v40 <> 0 or
        ' approvalstatus = 0 are counted. The same condition is repeated in each of the other
        ' three query parts.
        If ReportFilters.Item(8) = "N" Then SP1 = SP1 & "  and vchcode in (select vchcode from tran1 where vchtype= " & 28 & " and (v40 <> 0 or approvalstatus=0)) "
        ' Series filtering has three cases. A specific series matches its code. "All" with tag
        ' groups enabled matches the tag list. "All" without tag groups excludes series code 1486.
        ' The same branch is repeated in every part of both queries.
        If ReportFilters.Item(0) = "--All Series--" Then
            If Dataprocess.GeneralDetails.EnableTagSeriesGroup = True Then
                SP1 = SP1 & " and seriescode in (" & strTagSeriesCode & ") "
            Else
                If Dataprocess.GeneralDetails.EnableTagSeriesGroup = False Then
                    SP1 = SP1 & " and seriescode <> 1486 "
                End If
            End If
        Else
            SP1 = SP1 & " and seriescode = " & dbmaster.MasterSeriesName2Code(ReportFilters.Item(0), 28) & "  "
        End If
        ' Both ends of the date range are inclusive. dbputfield formats each date for the SQL
        ' text.
        SP1 = SP1 & " and dated >= " & dbputfield(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & dbputfield(CDate(ReportFilters.Item(2)), 0, False) & " "

        SP1 = SP1 & "  group by vchcode "
        SP1 = SP1 & " union all "
        ' This second branch of the union adds cancelled vouchers, so they are counted even though
        ' they are taken from tran1 rather than from tran2 lines.
        SP1 = SP1 & " select vchcode from tran1 where vchtype=" & 28 & "and cancelled<>0"
        If ReportFilters.Item(8) = "N" Then SP1 = SP1 & " and (v40 <> 0 or approvalstatus=0) "
        If ReportFilters.Item(0) = "--All Series--" Then
            If Dataprocess.GeneralDetails.EnableTagSeriesGroup = True Then
                SP1 = SP1 & " and seriescode in (" & strTagSeriesCode & ") "
            Else
                If Dataprocess.GeneralDetails.EnableTagSeriesGroup = False Then
                    SP1 = SP1 & " and seriescode <> 1486 "
                End If
            End If
        Else
            SP1 = SP1 & " and seriescode = " & dbmaster.MasterSeriesName2Code(ReportFilters.Item(0), 28) & "  "
        End If
        SP1 = SP1 & " and dated >= " & dbputfield(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & dbputfield(CDate(ReportFilters.Item(2)), 0, False) & " "

        SP1 = SP1 & "  group by vchcode ) as v  "
        Dim rs1 As New ADODB.Recordset
        rs1 = dbprocess.RunSqlQueryReturn(SP1, 1)
        ' A COUNT query returns one record, so tmpvchnoTotal takes its value. It stays 0 only if
        ' the executor returns no records at all.
        If rs1.RecordCount > 0 Then tmpvchnoTotal = CLng(rs1.Fields("entryno").Value)

        ' The first half of the union returns one record per tran2 line and pulls cancel status,
        ' approval (v40) and party from the parent tran1 record through subqueries. The outer
        ' ORDER BY on dated, vchno, vchcode and srno keeps all lines of one voucher together,
        ' which the row loop depends on to detect voucher boundaries.
        strSql = " select * from (select SeriesCode ,dated ,vchcode ,srno, vchno ,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, (select V40 from tran1 where vchcode = tran2.vchcode) as approval, "
        ' The column name in filter 3 is placed directly into the SELECT. It has to name a valid
        ' master1 column, or the whole query fails.
        strSql = strSql & " (select " & ReportFilters.Item(3) & " from master1 where code in (select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as partyName,"
        strSql = strSql & "  (select Name from master1 where code = tran2.mastercode1 ) as itemName ,"
        ' Unit fields are selected only for enabled units, and the same aliases must appear in the
        ' same order in the union's second half. Otherwise the two halves no longer have matching
        ' column lists.
        If TmpMainUnit = True Then strSql = strSql & " (Select Name from master1 as m  where m.code=tran2.v4) as munit, v145 as mqty , v43 as mprice,"
        If TmpAltUnit = True Then strSql = strSql & " (Select Name from master1 as m  where m.code=tran2.v7)  as aunit, v146 as aqty, v53 as aprice,"
        If TmpSubUnit = True Then strSql = strSql & " (Select Name from master1 as m  where m.code=tran2.v10) as sunit, v147 as sqty, v54 as sprice,"
        strSql = strSql & " (select v2 from tran1 as t where t.vchcode=tran2.vchcode) as MC,"
        strSql = strSql & " (select t10 from master1 where code=tran2.v80) as gstno,"
        strSql = strSql & "  v151  as amount"
        strSql = strSql & " from tran2 "
        ' Both trantype 1 and 1001 lines are listed here, while the count query above uses only
        ' trantype 1.
        strSql = strSql & " where trantype in (1,1001) and vchtype=" & 28 & ""
        If ReportFilters.Item(8) = "N" Then strSql = strSql & " and vchcode in (select vchcode from tran1 where vchtype= " & 28 & " and (v40 <> 0 or approvalstatus=0)) "
        If ReportFilters.Item(0) = "--All Series--" Then
            If Dataprocess.GeneralDetails.EnableTagSeriesGroup = True Then
                strSql = strSql & " and seriescode in (" & strTagSeriesCode & ") "
            Else
                If Dataprocess.GeneralDetails.EnableTagSeriesGroup = False Then
                    strSql = strSql & " and seriescode <> 1486 "
                End If
            End If
        Else
            strSql = strSql & " and seriescode = " & dbmaster.MasterSeriesName2Code(ReportFilters.Item(0), 28) & "  "
        End If
        strSql = strSql & " and dated >= " & dbputfield(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & dbputfield(CDate(ReportFilters.Item(2)), 0, False) & " "

        strSql = strSql & "  "

        strSql = strSql & " union all "
        ' Cancelled vouchers come back as one header-only record with srno 0, an empty item and
        ' zero quantities, prices and amount. Sorting by srno puts this record ahead of any lines
        ' of the same voucher.
        strSql = strSql & " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,cancelled as cancel, v40  as  approval,  "
        strSql = strSql & " (select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as partyName,"
        strSql = strSql & "  '' as itemName ,"
        ' These placeholders mirror the unit fields of the first half, column for column, so the
        ' UNION ALL stays valid for any mix of unit flags.
        If TmpMainUnit = True Then strSql = strSql & " '' as munit, 0 as mqty , 0 as mprice,"
        If TmpAltUnit = True Then strSql = strSql & " '' as aunit, 0 as aqty, 0 as aprice,"
        If TmpSubUnit = True Then strSql = strSql & " '' as sunit,0 as sqty, 0 as sprice,"
        strSql = strSql & " v2 as MC,"
        ' Here the tax number is looked up from the voucher's party (tran1.v1). The detail half
        ' looks it up through tran2.v80.
        strSql = strSql & " (select t10 from master1 where code = tran1.v1) as gstno,"
        strSql = strSql & " 0  as amount"
        strSql = strSql & " from tran1 "
        strSql = strSql & " where vchtype=" & 28 & " and cancelled<>0 "
        If ReportFilters.Item(8) = "N" Then strSql = strSql & " and (v40 <> 0 or approvalstatus=0)"
        If ReportFilters.Item(0) = "--All Series--" Then
            If Dataprocess.GeneralDetails.EnableTagSeriesGroup = True Then
                strSql = strSql & " and seriescode in (" & strTagSeriesCode & ") "
            Else
                If Dataprocess.GeneralDetails.EnableTagSeriesGroup = False Then
                    strSql = strSql & " and seriescode <> 1486 "
                End If
            End If
        Else
            strSql = strSql & " and seriescode = " & dbmaster.MasterSeriesName2Code(ReportFilters.Item(0), 28) & "  "
        End If
        strSql = strSql & " and dated >= " & dbputfield(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & dbputfield(CDate(ReportFilters.Item(2)), 0, False) & " "

        strSql = strSql & "  ) as v order by dated,vchno,vchcode,srno "
        Dim rs As New ADODB.Recordset
        rs = dbprocess.RunSqlQueryReturn(strSql, 1)
        ' This counter drives the progress bar and starts at 1, so the last record shows 100
        ' percent.
        tmpentercnt1 = 1
        Do While rs.EOF = False
            ' Another part of the program can set reportAbort to stop the fill. The method then
            ' returns at once, keeping the rows added so far and leaving the progress bar as it
            ' is.
            If AppGlobals.reportAbort = True Then Exit Sub
            ' The percentage is the records processed so far out of the recordset's total. For
            ' example, on record 25 of 50 the value is CInt(25 / 50 * 100) = 50.
            PrgressBar.Value = CInt((tmpentercnt1 / rs.RecordCount) * 100) : tmpentercnt1 = tmpentercnt1 + 1


            ' These locals are declared inside the loop, so each record starts with zero amount
            ' and quantities. A NULL field therefore shows 0 instead of the previous line's value.
            Dim CurrTotalAmount As Double = 0
            Dim Q1 As Double = 0
            Dim CurrentRow As Double = 0
            Dim QA As Double = 0
            Dim Q3 As Double = 0

            ' All 91 slots are cleared on every record, so values from the previous row cannot
            ' leak into cells this row leaves unset.
            TmpStr(0) = "" : TmpStr(1) = "" : TmpStr(2) = "" : TmpStr(3) = ""
            TmpStr(4) = "" : TmpStr(5) = "" : TmpStr(6) = "" : TmpStr(7) = ""
            TmpStr(8) = "" : TmpStr(9) = ""
            For tmpIdx As Integer = 10 To TmpStr.Length - 1 : TmpStr(tmpIdx) = "" : Next

            CurrentRow = 0
            ' A change of vchcode means the first line of a new voucher. It advances the voucher
            ' ordinal and fills date, number, party and the optional tax number and
            ' material-centre cells. Later lines of the same voucher leave those cells blank.
            If tmpVoucherNo <> rs.Fields("vchcode").Value Then
                CurrVchID = CurrVchID + 1
                ' Row dates always go through GetNepaliDate, whatever the company date type used
                ' in the header.
                If IsDBNull(rs.Fields("dated").Value) = False Then TmpStr(0) = GetNepaliDate(CDate(rs.Fields("dated").Value))
                TmpStr(1) = Trim(CStr(rs.Fields("vchno").Value))
                If IsDBNull(rs.Fields("partyName").Value) = False Then
                    TmpStr(2) = CStr(rs.Fields("partyName").Value)
                Else
                    TmpStr(2) = ""
                End If
                ' CurrentRow is the TmpStr index of the next cell, not a row number. After the
                ' three fixed cells it moves forward one per enabled column, in the same order the
                ' headers were added.
                CurrentRow = 3
                If ReportFilters.Item(6) = "Y" Then
                    If IsDBNull(rs.Fields("gstno").Value) = False Then
                        TmpStr(CurrentRow) = CStr(rs.Fields("gstno").Value) : CurrentRow = CurrentRow + 1
                    Else
                        TmpStr(CurrentRow) = "" : CurrentRow = CurrentRow + 1
                    End If
                End If
                If ReportFilters.Item(4) = "Y" Then
                    If IsDBNull(rs.Fields("MC").Value) = True Then
                        TmpStr(CurrentRow) = "" : CurrentRow = CurrentRow + 1
                    Else
                        ' The material-centre cell shows the master name for the code in tran1.v2,
                        ' looked up once for each voucher.
                        TmpStr(CurrentRow) = dbmaster.MasterCode2Name(CLng(rs.Fields("MC").Value)) : CurrentRow = CurrentRow + 1
                    End If
                End If
            Else

                TmpStr(0) = ""
                TmpStr(1) = ""
                TmpStr(2) = ""
                CurrentRow = 3
                If ReportFilters.Item(6) = "Y" Then
                    ' Continuation lines put a space in these cells. This advances the index
                    ' exactly as the first line did, keeping the later cells aligned with their
                    ' headers.
                    TmpStr(CurrentRow) = " " : CurrentRow = CurrentRow + 1
                End If
                If ReportFilters.Item(4) = "Y" Then
                    TmpStr(CurrentRow) = " " : CurrentRow = CurrentRow + 1
                End If

            End If
            ' The current code is kept so the next record can tell whether it continues this
            ' voucher.
            tmpVoucherNo = rs.Fields("vchcode").Value

            ' The item cell is filled only when the value is not NULL. The index still advances,
            ' so a cancelled voucher's empty item keeps its column position.
            If IsDBNull(rs.Fields("itemName").Value) = False Then TmpStr(CurrentRow) = rs.Fields("itemName").Value
            CurrentRow = CurrentRow + 1
            If IsDBNull(rs.Fields("amount").Value) = False Then CurrTotalAmount = rs.Fields("amount").Value


            If TmpMainUnit = True Then
                If IsDBNull(rs.Fields("mqty").Value) = False Then Q1 = rs.Fields("mqty").Value
                TmpStr(CurrentRow) = FormatQuantity(CStr(Q1), TempData.QtyDecimal)

                ' Footer totals are kept as formatted strings at the same index as the cell. An
                ' empty slot is seeded with 0, then the value is parsed, increased and reformatted
                ' to 2 decimals. For example, "12.50" plus a quantity of 3 gives "15.50".
                If Len(Trim(Throw_Total_Footer(CurrentRow))) = 0 Then Throw_Total_Footer(CurrentRow) = 0
                Throw_Total_Footer(CurrentRow) = FormatNumber(CDbl(Throw_Total_Footer(CurrentRow)) + Q1, 2)
                CurrentRow = CurrentRow + 1

                If IsDBNull(rs.Fields("munit").Value) = False Then TmpStr(CurrentRow) = CStr(rs.Fields("munit").Value)
                CurrentRow = CurrentRow + 1
                If ReportFilters.Item(5) = "Y" Then
                    ' Prices use the currency decimal setting, while the footer totals above
                    ' always use 2 decimals.
                    If IsDBNull(rs.Fields("mprice").Value) = False Then TmpStr(CurrentRow) = FormatNumber(CDbl(rs.Fields("mprice").Value), CurrencyFormat.CurrencyDecimalPlace)
                    CurrentRow = CurrentRow + 1
                End If
            End If

            If TmpAltUnit = True Then
                If IsDBNull(rs.Fields("aqty").Value) = False Then QA = rs.Fields("aqty").Value
                TmpStr(CurrentRow) = FormatQuantity(CStr(QA), TempData.QtyDecimal)

                If Len(Trim(Throw_Total_Footer(CurrentRow))) = 0 Then Throw_Total_Footer(CurrentRow) = 0
                Throw_Total_Footer(CurrentRow) = FormatNumber(CDbl(Throw_Total_Footer(CurrentRow)) + QA, 2)


                CurrentRow = CurrentRow + 1
                If IsDBNull(rs.Fields("aunit").Value) = False Then TmpStr(CurrentRow) = CStr(rs.Fields("aunit").Value)
                CurrentRow = CurrentRow + 1
                If ReportFilters.Item(5) = "Y" Then
                    If IsDBNull(rs.Fields("aprice").Value) = False Then TmpStr(CurrentRow) = FormatNumber(CDbl(rs.Fields("aprice").Value), CurrencyFormat.CurrencyDecimalPlace)
                    CurrentRow = CurrentRow + 1
                End If
            End If

            If TmpSubUnit = True Then
                If IsDBNull(rs.Fields("sqty").Value) = False Then Q3 = rs.Fields("sqty").Value
                TmpStr(CurrentRow) = FormatQuantity(CStr(Q3), TempData.QtyDecimal)

                If Len(Trim(Throw_Total_Footer(CurrentRow))) = 0 Then Throw_Total_Footer(CurrentRow) = 0
                Throw_Total_Footer(CurrentRow) = FormatNumber(CDbl(Throw_Total_Footer(CurrentRow)) + Q3, 2)


                CurrentRow = CurrentRow + 1
                If IsDBNull(rs.Fields("sunit").Value) = False Then TmpStr(CurrentRow) = CStr(rs.Fields("sunit").Value)
                CurrentRow = CurrentRow + 1
                If ReportFilters.Item(5) = "Y" Then
                    If IsDBNull(rs.Fields("sprice").Value) = False Then TmpStr(CurrentRow) = FormatNumber(CDbl(rs.Fields("sprice").Value), CurrencyFormat.CurrencyDecimalPlace)
                    CurrentRow = CurrentRow + 1
                End If
            End If

            ' The amount comes from tran2.v151, or 0 for cancelled voucher records. It is also
            ' added to the footer total for its column.
            If ReportFilters.Item(5) = "Y" Then
                TmpStr(CurrentRow) = FormatNumber(CurrTotalAmount, CurrencyFormat.CurrencyDecimalPlace)

                If Len(Trim(Throw_Total_Footer(CurrentRow))) = 0 Then Throw_Total_Footer(CurrentRow) = 0
                Throw_Total_Footer(CurrentRow) = FormatNumber(CDbl(Throw_Total_Footer(CurrentRow)) + CurrTotalAmount, 2)
                CurrentRow = CurrentRow + 1
            End If
            ' The extra details are queried once per record, so every line of a multi-line voucher
            ' repeats the same twenty values. When no vchotherinfo record exists, those cells stay
            ' empty and the index does not advance.
            If ReportFilters.Item(7) = "Y" Then

                Dim SP2 As String = ""
                SP2 = "select * from vchotherinfo where vchcode=" & rs.Fields("vchcode").Value & ""
                Dim rs2 As New ADODB.Recordset
                rs2 = dbprocess.RunSqlQueryReturn(SP2, 1)
                If rs2.RecordCount > 0 Then
                    If IsDBNull(rs2.Fields("op1").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op1").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op2").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op2").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op3").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op3").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op4").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op4").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op5").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op5").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op6").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op6").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op7").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op7").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op8").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op8").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op9").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op9").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op10").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op10").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op11").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op11").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op12").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op12").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op13").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op13").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op14").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op14").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op15").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op15").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op16").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op16").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op17").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op17").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op18").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op18").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op19").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op19").Value
                    CurrentRow = CurrentRow + 1
                    If IsDBNull(rs2.Fields("op20").Value) = False Then TmpStr(CurrentRow) = rs2.Fields("op20").Value
                    CurrentRow = CurrentRow + 1
                End If
            End If

            ' The first TmpStr entry becomes the item text (the Date column), and the remaining 90
            ' become subitems.
            Dim ListItem1 As New ListViewItem(TmpStr)
            ' The tag holds "vchcode;seriescode;28;voucher ordinal;total vouchers;". For example,
            ' the third voucher of 40 with code 517 in series 12 gets "517;12;28;3;40;". Every
            ' line of the same voucher shares the same ordinal.
            ListItem1.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & "28" & ";" & CurrVchID & ";" & tmpvchnoTotal & ";"

            ' When unapproved vouchers are included, rows whose tran1.v40 is 0 are shown in
            ' maroon.
            If ReportFilters.Item(8) = "Y" And rs.Fields("approval").Value = 0 Then
                ListItem1.ForeColor = Color.Maroon
            End If
            MastList.Items.Add(ListItem1)
            rs.MoveNext()
        Loop
        ' Setting both flags marks the load as complete, the same as the early exit at the top,
        ' and the progress bar is hidden.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
