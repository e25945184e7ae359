' Fills a ListView with voucher type 41 records and shows the quality-check status of each one. It
' uses one of two SQL queries, chosen by the item-detail filter, and runs it through
' QueryExecutor. It then walks the ADODB recordset row by row, updating the progress bar and
' stopping early if AppGlobals.reportAbort is set. It writes the header and footer labels and adds
' a running quantity total into Throw_Total_Footer. QuoteSqlColumnName bracket-escapes the column
' names taken from the filters before they are spliced into the SQL.
Imports ADODB
Partial Public Class ReportTransactionList
    Public Sub LoadQCICRList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim gMasterLookup As GALRAZO.MasterService = AppGlobals.MasterData
        Dim gcompdbid As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim gDecPlace As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings

        '********check running report request by ENTER key
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Setting reportAbort makes a run already inside the row loop stop at its next row,
            ' and this call then returns without rebuilding the list.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        '********end of check running report request by ENTER key

        Dim tmpGroupCode, x As Double
        Dim tmpstring(90) As String
        Dim SQLstring As String
        Dim icr1, p1 As ADODB.Recordset
        Dim exequery As String
        Dim tmpItemList As ListViewItem
        Dim tmpSeries As String = -1

        ' With tag-series grouping on, field p1 of the mastertype 51 row is spliced as-is into an
        ' IN list for the "--All Series--" case. If no row matches, tmpSeries keeps its initial
        ' value.
        If gcompdbid.GeneralDetails.EnableTagSeriesGroup = True Then
            p1 = New ADODB.Recordset
            p1.CursorLocation = CursorLocationEnum.adUseClient
            exequery = "select top 1 p1 from master1 " & _
            " where mastertype=51 and code =" & gcompdbid.GeneralDetails.TagSeriesGroup & " "
            p1 = QueryExecutor.RunSqlQueryReturn(exequery, 1)
            If p1.RecordCount > 0 Then tmpSeries = p1.Fields("p1").Value
            p1.Close()
        End If
        ' Marks a report as running, so a later call with RefreshReport checked takes the abort
        ' branch above.
        ReportReload = True
        MastList.Items.Clear() : MastList.Refresh() : MastList.Columns.Clear()

        LableHading.Text = "List of Internal Challan Receipt for QC"
        ' Starts with a value unlikely to match any vchcode, so the first row is treated as the
        ' start of a new voucher.
        tmpGroupCode = "99999999999.99"
        'fill list header
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Series", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' Filter slots used here: 0 is the series name, 1 and 2 are the from and to dates, 3 and 4
        ' are column names, 5 and 6 are "Y"/"N" switches for the material centre column and item
        ' detail, and 8 controls whether unapproved vouchers are included.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        Call addHighLight("QCICRList", MastList)

        ' Item mode reads tran2, giving one row per item line; otherwise tran1 gives one row per
        ' voucher. Both queries sort by dated, vchno, vchcode so that all lines of a voucher are
        ' adjacent, which the grouping in the loop relies on.
        If ReportFilters(6) = "Y" Then
            SQLstring = " select SeriesCode,dated,vchtype,vchcode,vchno, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus, srno "
            SQLstring = SQLstring & ",(select name from master1 where code in (select v2 from tran1 where vchcode=tran2.vchcode)) as pname"
            SQLstring = SQLstring & ",mastercode1,(select " & QuoteSqlColumnName(ReportFilters(4)) & " from master1 where code=tran2.mastercode1) as iname"
            SQLstring = SQLstring & ",mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname"
            SQLstring = SQLstring & ",v4,(select name from master1 where code=tran2.v4) as Unit"
            SQLstring = SQLstring & ",(select b87 from SeriesConfig where code=tran2.SeriesCode) as qcEnable"
            SQLstring = SQLstring & ",(select top 1 vchcode from VchQCItems where vchcode=tran2.vchcode) as penDone"
            SQLstring = SQLstring & ",v145  from tran2 where vchtype=" & 41 & " and trantype=1"
            ' When unapproved vouchers are excluded, only vouchers whose tran1 row has v40 <> 0 or
            ' approvalstatus = 0 are kept.
            If ReportFilters(8) = "N" Then SQLstring = SQLstring & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 41 & " )  "
            If ReportFilters(0) = "--All Series--" Then
                If gcompdbid.GeneralDetails.EnableTagSeriesGroup = True Then SQLstring = SQLstring + " and seriescode in (" & tmpSeries & ") "
            Else
                SQLstring = SQLstring & " and seriescode = " & gMasterLookup.MasterSeriesName2Code(ReportFilters(0), 41) & "  "
            End If
            SQLstring = SQLstring & " and dated >= " & FormatDateForSql(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForSql(CDate(ReportFilters(2)), 0, False) & " "
            SQLstring = SQLstring & " order by dated,vchno,vchcode"
        Else
            SQLstring = " select SeriesCode,dated,vchtype,vchcode,vchno , v40 as approvalstatus  "
            SQLstring = SQLstring & ",(select name from master1 where code =tran1.v2) as pname"
            ' In voucher mode, mcname is read from the party's own master1 row, using the column
            ' named by ReportFilters(3).
            SQLstring = SQLstring & ",(select " & QuoteSqlColumnName(ReportFilters(3)) & " from master1 where code =tran1.v2) as mcname"
            SQLstring = SQLstring & ",(select b87 from SeriesConfig where code=tran1.SeriesCode) as qcEnable"
            SQLstring = SQLstring & ",(select top 1 vchcode from VchQCItems where vchcode=tran1.vchcode) as penDone"
            SQLstring = SQLstring & " from tran1 where vchtype=" & 41 & " "
            If ReportFilters(8) = "N" Then SQLstring = SQLstring & " and (v40 <> 0 or approvalstatus=0) "
            If ReportFilters(0) = "--All Series--" Then
                If gcompdbid.GeneralDetails.EnableTagSeriesGroup = True Then SQLstring = SQLstring + " and seriescode in (" & tmpSeries & ") "
            Else
                SQLstring = SQLstring & " and seriescode = " & gMasterLookup.MasterSeriesName2Code(ReportFilters(0), 41) & "  "
            End If
            SQLstring = SQLstring & " and dated >= " & FormatDateForSql(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForSql(CDate(ReportFilters(2)), 0, False) & " "
            SQLstring = SQLstring & " order by dated,vchno,vchcode"
        End If

        icr1 = New ADODB.Recordset
        icr1 = QueryExecutor.RunSqlQueryReturn(SQLstring, 1)

        LableFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Set after LableFooter so it is not overwritten by that call.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
            Lbl_Header5.Text = "From : " & MyStr(ReportFilters(1)) & " To : " & MyStr(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        progresscount = 1
        Do While icr1.EOF = False
            If AppGlobals.reportAbort = True Then
                icr1.Close()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' Each row advances the bar by its share of the total, e.g. the 10th of 50 rows sets
            ' 10/50*100 = 20.
            PrgressBar.Value = (progresscount / icr1.RecordCount) * 100
            progresscount += 1

            tmpstring(0) = ""
            tmpstring(1) = ""
            tmpstring(2) = ""
            tmpstring(3) = ""
            tmpstring(4) = ""
            tmpstring(5) = ""
            tmpstring(6) = ""
            tmpstring(7) = ""
            tmpstring(8) = ""
            tmpstring(9) = ""

            ' x is the next column index, and it moves as optional columns appear. With both
            ' switches "Y" the columns are Date 0, Series 1, Vch No 2, Party 3, Material Centre 4,
            ' Item 5, Qty 6, Unit 7, Status 8. Without the material centre column, Qty is at 5.
            x = 0
            ' Only the first row of a voucher shows date, series, number, party and material
            ' centre. Its further item rows start with blanks.
            If tmpGroupCode <> icr1.Fields("vchcode").Value Then
                If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                    tmpstring(x) = MyStr(icr1.Fields("dated").Value)
                Else
                    tmpstring(x) = Format(icr1.Fields("dated").Value, "dd-MM-yyyy")
                End If
                x = x + 1
                tmpstring(x) = gMasterLookup.MasterCode2Name(icr1.Fields("SeriesCode").Value)
                x = x + 1
                tmpstring(x) = Trim(icr1.Fields("vchno").Value)
                x = x + 1
                If IsDBNull(icr1.Fields("pname").Value) = False Then
                    tmpstring(x) = icr1.Fields("pname").Value
                    x = x + 1
                Else
                    tmpstring(x) = ""
                    x = x + 1
                End If
                If ReportFilters(5) = "Y" Then
                    tmpstring(x) = icr1.Fields("mcname").Value
                    x = x + 1
                End If
            Else
                ' Blank placeholders keep the item and status columns aligned with the headers on
                ' continuation rows.
                tmpstring(x) = "" : x = x + 1
                tmpstring(x) = "" : x = x + 1
                tmpstring(x) = "" : x = x + 1
                tmpstring(x) = "" : x = x + 1
                If ReportFilters(5) = "Y" Then
                    tmpstring(x) = " " : x = x + 1
                End If
            End If

            If ReportFilters(6) = "Y" Then
                tmpstring(x) = icr1.Fields("iname").Value : x = x + 1
                tmpstring(x) = FormatQty(icr1.Fields("v145").Value, gDecPlace.QtyDecimal)
                ' The footer total is indexed by the same x as the Qty column, so the sum lines up
                ' under it. An empty slot is seeded with 0, and the sum is rounded to 2 places
                ' after every addition.
                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                Throw_Total_Footer(x) = myRound(CDbl(Throw_Total_Footer(x)) + CDbl(icr1.Fields("v145").Value), 2) : x = x + 1
                tmpstring(x) = icr1.Fields("Unit").Value : x = x + 1
            End If

            ' Status is decided once per voucher. A qcEnable of 0 gives "Not Required". Otherwise
            ' the voucher is "Done" if any VchQCItems row exists for it and "Pending" if none
            ' does. Continuation rows keep the empty value from the reset at the top of the loop.
            If tmpGroupCode <> icr1.Fields("vchcode").Value Then
                If icr1.Fields("qcEnable").Value = 0 Then
                    tmpstring(x) = "Not Required"
                ElseIf icr1.Fields("qcEnable").Value <> 0 Then
                    If IsDBNull(icr1.Fields("penDone").Value) = False Then
                        tmpstring(x) = "Done"
                    Else
                        tmpstring(x) = "Pending"
                    End If
                End If
                x = x + 1
            End If


            tmpGroupCode = icr1.Fields("vchcode").Value
            tmpItemList = New ListViewItem(tmpstring)
            ' Tag holds vchcode, series code, the constant 2 and qcEnable, each followed by ";",
            ' e.g. "1205;17;2;1;".
            tmpItemList.Tag = icr1.Fields("Vchcode").Value & ";" & icr1.Fields("SeriesCode").Value & ";" & 2 & ";" & icr1.Fields("qcEnable").Value & ";"
            ' Unapproved vouchers are shown only when filter 8 is "Y", and they are coloured
            ' maroon to stand apart.
            If ReportFilters(8) = "Y" And icr1.Fields("approvalstatus").Value = 0 Then tmpItemList.ForeColor = Color.Maroon
            MastList.Items.Add(tmpItemList)

            icr1.MoveNext()
        Loop
        icr1.Close()


        '********Reset which is used to do some on progress operation
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets for SQL Server. One existing outer bracket pair is
    ''' stripped and its doubled "]]" undone, then every "]" is doubled again. For example, "[a]]b]"
    ''' and "a]b" both become "[a]]b]", so a name is never quoted twice.
    ''' </summary>
    Private Shared Function QuoteSqlColumnName(ByVal columnName As Object) As String
        Dim name As String = Trim(CStr(columnName))
        If name.StartsWith("[") AndAlso name.EndsWith("]") AndAlso name.Length >= 2 Then
            name = name.Substring(1, name.Length - 2).Replace("]]", "]")
        End If
        Return "[" & name.Replace("]", "]]") & "]"
    End Function
End Class
