' Fills a ListView with receipt vouchers of voucher type 4 and their QC status, reading them
' through ADODB recordsets and the filters held in ReportFilters. The filters choose between one
' row per voucher from tran1 and one row per item line from tran2, and they also set the columns,
' series, date range and approval scope. Each record becomes a label array whose layout must match
' the columns added earlier. Quantity totals are kept in Throw_Total_Footer and handed to
' populateSummaryData at the end. AppGlobals.reportAbort and ReportReload carry state between
' calls.
Imports ADODB

Partial Public Class ReportTransactionList


    Public Sub loadQCMatRetList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim CompanyConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim DecimalSettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim rpCnt As Long

        ' When the refresh box is ticked and an earlier call already set ReportReload, this call
        ' only raises the abort and enter flags and hides the progress bar, so nothing is
        ' reloaded.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If


        ' Holds the comma list of series codes used in the "seriescode in (...)" clause; it starts
        ' as "-1" and keeps that value when the tag group lookup returns no row.
        Dim tmpGrpList As String = -1
        Dim tmprst As Recordset
        Dim sSQL As String
        If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
            tmprst = New Recordset
            tmprst.CursorLocation = CursorLocationEnum.adUseClient
            sSQL = "select top 1 p1 from master1 " & _
                " where mastertype=51 and code =" & CompanyConfig.GeneralDetails.TagSeriesGroup & " "
            tmprst = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
            If tmprst.RecordCount > 0 Then
                tmpGrpList = tmprst.Fields("p1").Value
            End If
        End If
        ' Set before the query runs, so the next call with the refresh box ticked takes the early
        ' exit above.
        ReportReload = True
        Dim rst As Recordset
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        LableHading.Text = "List of Material Receipt for QC"

        Dim grpCode As Double
        Dim colIndex As Double

        ' Sentinel voucher code that a real vchcode is not expected to equal, so the first record
        ' is treated as the start of a new voucher.
        grpCode = "99999999999.99"

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Series", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

        ' The loop checks the same flags as these optional columns (item 5 for Material Centre,
        ' item 6 for the three item columns), so label positions stay aligned with the columns.
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If

        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)

        listview_Heading_Add(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        PopulateHiddenColumns("QCMatRetList", MastList)
        ' Only slots 0 to 9 are cleared per record; the widest layout has 9 columns: 4 fixed,
        ' Material Centre, three item columns and Status.
        Dim arrayLabels(0 To 90) As String
        If ReportFilters.Item(6) = "Y" Then

            ' Item-line query: one row per tran2 line with trantype 1, with the voucher's approval
            ' value, party, item, material centre, unit, the series QC flag b87 and the first
            ' VchQCItems match pulled in as subqueries; items 3 and 4 supply the master1 column
            ' names used for the party and item names.
            sSQL = " select SeriesCode,dated,vchtype,vchcode,vchno,srno, (select v40 from tran1 where vchcode = tran2.vchcode) as approval "
            sSQL = sSQL & ",(select " & ReportFilters.Item(3) & " from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pname"
            sSQL = sSQL & ",mastercode1,(select " & ReportFilters.Item(4) & " from master1 where code=tran2.mastercode1) as iname"
            sSQL = sSQL & ",mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname"
            sSQL = sSQL & ",v4,(select name from master1 where code=tran2.v4) as Unit"
            sSQL = sSQL & ",(select b87 from SeriesConfig where code=tran2.SeriesCode) as qcEnable"
            sSQL = sSQL & ",(select top 1 vchcode from VchQCItems where vchcode=tran2.vchcode) as penDone"
            sSQL = sSQL & ",v145  from tran2 where vchtype=" & 4 & " and trantype=1"

            ' Item 8 set to "N" drops vouchers whose tran1 v40 is zero.
            If ReportFilters.Item(8) = "N" Then
                sSQL = sSQL & " and vchcode in (select Vchcode from tran1 where v40 <>0 and vchtype=" & 4 & " ) "
            End If

            ' With "--All Series--" the series is restricted only when tag series groups are
            ' enabled; otherwise the chosen series name is converted to its code for voucher type
            ' 4.
            If ReportFilters.Item(0) = "--All Series--" Then
                If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                    sSQL = sSQL & " and seriescode in (" & tmpGrpList & ") "
                End If
            Else
                sSQL = sSQL & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 4) & "  "
            End If

            sSQL = sSQL & " and dated >= " & FormatDbDateTime(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDbDateTime(CDate(ReportFilters.Item(2)), 0, False) & " "
            ' Sorting by date, number and code keeps the lines of one voucher adjacent, which the
            ' grpCode comparison in the loop relies on to blank repeated header cells.
            sSQL = sSQL & " order by dated,vchno,vchcode"
        Else

            ' Voucher-level query: srno is fixed at 1 and approval comes straight from tran1.v40,
            ' so each voucher yields one row.
            sSQL = " select SeriesCode,dated,vchtype,vchcode,vchno ,1 as srno , v40 as approval "
            sSQL = sSQL & ",(select " & ReportFilters.Item(3) & " from master1 where code =tran1.v1) as pname"
            sSQL = sSQL & ",(select " & ReportFilters.Item(3) & " from master1 where code =tran1.v2) as mcname"
            sSQL = sSQL & ",(select b87 from SeriesConfig where code=tran1.SeriesCode) as qcEnable"
            sSQL = sSQL & ",(select top 1 vchcode from VchQCItems where vchcode=tran1.vchcode) as penDone"

            sSQL = sSQL & " from tran1 where vchtype=" & 4 & " "

            ' Here the "N" filter keeps vouchers with a non-zero v40 or an approvalstatus of 0.
            If ReportFilters.Item(8) = "N" Then
                sSQL = sSQL & " and (v40 <> 0 or approvalstatus=0)  "
            End If
            If ReportFilters.Item(0) = "--All Series--" Then
                If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                    sSQL = sSQL & " and seriescode in (" & tmpGrpList & ") "
                End If
            Else
                sSQL = sSQL & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 4) & "  "
            End If

            sSQL = sSQL & " and dated >= " & FormatDbDateTime(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDbDateTime(CDate(ReportFilters.Item(2)), 0, False) & " "

            sSQL = sSQL & " order by dated,vchno,vchcode"
        End If

        rst = New Recordset
        rst = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
        PopulateReportFiltersTitle(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

        ' The period in the header follows the company's date type: Date2Str for the alternate
        ' calendar and dd-MM-yyyy otherwise. Each row's date below makes the same choice.
        If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
            Lbl_Header5.Text = "From : " & Date2Str(ReportFilters.Item(1)) & " To : " & Date2Str(ReportFilters.Item(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        rpCnt = 1
        Do While rst.EOF = False

            ' Leaves at once when reportAbort is raised, keeping the rows already added.
            If AppGlobals.reportAbort = True Then Exit Sub

            ' Percentage of records processed; for example, the first of 4 records gives 1 / 4 *
            ' 100 = 25.
            PrgressBar.Value = rpCnt / rst.RecordCount * 100
            rpCnt = rpCnt + 1

            arrayLabels(0) = ""
            arrayLabels(1) = ""
            arrayLabels(2) = ""
            arrayLabels(3) = ""
            arrayLabels(4) = ""
            arrayLabels(5) = ""
            arrayLabels(6) = ""
            arrayLabels(7) = ""
            arrayLabels(8) = ""
            arrayLabels(9) = ""
            colIndex = 0

            ' A vchcode that differs from the previous row starts a new voucher, so its date,
            ' series, number, party and material centre are shown. Later lines of the same voucher
            ' get blank cells that still advance colIndex, which keeps the columns aligned.
            If grpCode <> rst.Fields("vchcode").Value Then

                If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                    arrayLabels(colIndex) = Date2Str(rst.Fields("dated").Value)
                Else
                    arrayLabels(colIndex) = Format(rst.Fields("dated").Value, "dd-MM-yyyy")
                End If
                colIndex = colIndex + 1

                arrayLabels(colIndex) = MasterData.MasterCode2Name(rst.Fields("SeriesCode").Value)
                colIndex = colIndex + 1


                arrayLabels(colIndex) = Trim(rst.Fields("vchno").Value)
                colIndex = colIndex + 1

                If IsDBNull(rst.Fields("pname").Value) = False Then
                    arrayLabels(colIndex) = rst.Fields("pname").Value
                    colIndex = colIndex + 1
                Else
                    arrayLabels(colIndex) = ""
                    colIndex = colIndex + 1
                End If


                If ReportFilters.Item(5) = "Y" Then
                    arrayLabels(colIndex) = rst.Fields("mcname").Value
                    colIndex = colIndex + 1
                End If

            Else

                arrayLabels(colIndex) = ""
                colIndex = colIndex + 1

                arrayLabels(colIndex) = ""
                colIndex = colIndex + 1

                arrayLabels(colIndex) = ""
                colIndex = colIndex + 1

                arrayLabels(colIndex) = ""
                colIndex = colIndex + 1

                If ReportFilters.Item(5) = "Y" Then
                    arrayLabels(colIndex) = " "
                    colIndex = colIndex + 1
                End If
            End If

            If ReportFilters.Item(6) = "Y" Then
                arrayLabels(colIndex) = rst.Fields("iname").Value
                colIndex = colIndex + 1

                ' The quantity is shown with the configured quantity decimals. The footer total
                ' for the same column index is summed and rounded to 2 places, and an empty footer
                ' slot is first set to 0. With items 5 and 6 both "Y", the quantity sits at index
                ' 6; for example, 2.5 then 1.25 gives 3.75.
                arrayLabels(colIndex) = Curr2Str(rst.Fields("v145").Value, DecimalSettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then Throw_Total_Footer(colIndex) = 0
                Throw_Total_Footer(colIndex) = RoundOff(CDbl(Throw_Total_Footer(colIndex)) + CDbl(rst.Fields("v145").Value), 2)
                colIndex = colIndex + 1

                arrayLabels(colIndex) = rst.Fields("Unit").Value
                colIndex = colIndex + 1
            End If


            ' Status is written only on a voucher's first row. A b87 of 0 gives "Not Required";
            ' otherwise the status is "Done" when a VchQCItems row exists and "Pending" when the
            ' penDone subquery is null.
            If grpCode <> rst.Fields("vchcode").Value Then
                If rst.Fields("qcEnable").Value = 0 Then
                    arrayLabels(colIndex) = "Not Required"
                Else
                    If rst.Fields("qcEnable").Value <> 0 Then

                        If IsDBNull(rst.Fields("penDone").Value) = False Then
                            arrayLabels(colIndex) = "Done"
                        Else
                            arrayLabels(colIndex) = "Pending"
                        End If

                    End If
                End If
                colIndex = colIndex + 1
            End If

            ' Stored after both checks, so the next record can tell whether it continues this
            ' voucher.
            grpCode = rst.Fields("vchcode").Value

            Call addMasterListItem(MastList, arrayLabels, rst.Fields("vchcode").Value, rst.Fields("srno").Value, 1, 1, 0)

            Dim lvItem As New ListViewItem(arrayLabels)
            ' The tag holds vchcode, series code, voucher type 4 and the QC flag, separated by
            ' semicolons with a trailing semicolon.
            lvItem.Tag = rst.Fields("Vchcode").Value & ";" & rst.Fields("SeriesCode").Value & ";" & 4 & ";" & rst.Fields("qcEnable").Value & ";"
            ' When unapproved vouchers are included, those with a zero approval value are shown in
            ' maroon.
            If ReportFilters.Item(8) = "Y" And rst.Fields("approval").Value = 0 Then
                lvItem.ForeColor = Color.Maroon
            End If
            MastList.Items.Add(lvItem)

            rst.MoveNext()
        Loop


        ' populateSummaryData receives the accumulated totals, and its result replaces
        ' Throw_Total_Footer.
        Throw_Total_Footer = populateSummaryData(MastList, Throw_Total_Footer)
        ' The flags are raised and the progress bar hidden, the same as in the early exit for a
        ' ticked refresh box.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
