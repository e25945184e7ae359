' Builds the "Packing List" report into a caller-supplied ListView by reading packing-list voucher
' lines (vchtype 35, trantype 1) from tran2 within a date range and optional series. It first
' works out which optional-field columns the chosen series defines, then lays out the fixed and
' optional columns, builds one SQL query with correlated lookups for names, units, tagged voucher
' and pack status, and fills one row per record. Quantity and packed quantity are summed into the
' shared Throw_Total_Footer array at the index of their column. The shared flags reportAbort,
' tmpentercnt and the ByRef ReportReload control whether a call rebuilds the report or returns at
' once.
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, 8 is "Y" to add optional-field columns, and 9 is "Y" to include
    ''' unapproved vouchers with a leading marker column. Everything is ByRef, so label text, footer
    ''' totals and ReportReload are passed back to the caller.
    ''' </summary>
    Sub LoadPackingListList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comp_CompanyDateType is compared with this value to pick between MyFormatDateString and
        ' a plain dd-MM-yyyy format, both for the header range and for each row's date.
        Const BS As String = CompanyDateTypeAD
        ' Both come from AppGlobals; every query below goes through ExecuteQuery, and bp supplies
        ' the tag-series-group settings.
        Dim ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim bp As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim GroupSeriesCode As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Counts rows already shown so the progress bar can be set as a percentage of
        ' Rs.RecordCount.
        Dim CurrentReportRowCount As Long

        ' With the refresh box checked, a call made while ReportReload is already True returns
        ' without touching the list; ReportReload is set True further down on every full load, so
        ' only the first call after the caller resets it rebuilds the report.
        If RefreshReport.Checked And ReportReload Then

            ' The same three UI and flag updates run at the end of a full load, so callers see the
            ' same state whichever way the method returns.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()


            Exit Sub

        End If
        Dim SqlQry As String
        Dim Qry As String
        ' The numeric -1 is stored as the string "-1"; it is replaced by the group's p1 value when
        ' the lookup finds a row and is spliced as-is into the seriescode IN list when the report
        ' covers all series.
        Dim TmpSeriesCodes As String = -1
        Dim Rs As ADODB.Recordset


        ' Flag n turns on the optional-field column whose caption sits at udtMasterOptionalFld(n -
        ' 1); all start False, so with no series selected none of them is used.
        Dim bol_OptFld1, bol_OptFld2, bol_OptFld3, bol_OptFld4, bol_OptFld5, bol_OptFld6, bol_OptFld7, bol_OptFld8, bol_OptFld9, bol_OptFld10, bol_OptFld11, bol_OptFld12, bol_OptFld13, bol_OptFld14, bol_OptFld15, bol_OptFld16, bol_OptFld17, bol_OptFld18, bol_OptFld19, bol_OptFld20 As Boolean


        ' When tag series grouping is on, the group record (mastertype 51) holds in p1 the series
        ' codes that an all-series report is limited to.
        If bp.GeneralDetails.EnableTagSeriesGroup = True Then
            Rs = New ADODB.Recordset
            Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim TR As String = "select top 1 p1 from master1  where mastertype=51 and code =" & bp.GeneralDetails.TagSeriesGroup & " "
            Rs = ExecuteQuery.RunSqlQueryReturn(TR, 1)
            ' If the group code has no master record, TmpSeriesCodes stays "-1", so the later
            ' filter becomes "seriescode in (-1)".
            If Rs.RecordCount > 0 Then
                TmpSeriesCodes = Rs.Fields("p1").Value
            End If
        End If
        ' A named series is turned into its code for vchtype 35 and its configuration is loaded to
        ' learn how many optional fields it defines.
        If ReportFilters(0) <> "--All Series--" Then
            GroupSeriesCode = LoadVoucherSeriesConfig(MasterSeriesName2Code(ReportFilters(0), 35), "OptionalWindow", 0)
            ' OptFld = n turns on flags 1 through n, so the series' first n optional captions
            ' become columns; for example OptFld = 3 sets flags 1 to 3 and adds captions 0, 1 and
            ' 2. A value of 0, below 1 or above 20 matches no branch and leaves every flag False.
            If GroupSeriesCode.OptFld = 1 Then
                bol_OptFld1 = True
            ElseIf GroupSeriesCode.OptFld = 2 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
            ElseIf GroupSeriesCode.OptFld = 3 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
            ElseIf GroupSeriesCode.OptFld = 4 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
            ElseIf GroupSeriesCode.OptFld = 5 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
            ElseIf GroupSeriesCode.OptFld = 6 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
            ElseIf GroupSeriesCode.OptFld = 7 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
            ElseIf GroupSeriesCode.OptFld = 8 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
            ElseIf GroupSeriesCode.OptFld = 9 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
            ElseIf GroupSeriesCode.OptFld = 10 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
            ElseIf GroupSeriesCode.OptFld = 11 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
            ElseIf GroupSeriesCode.OptFld = 12 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
            ElseIf GroupSeriesCode.OptFld = 13 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
                bol_OptFld13 = True
            ElseIf GroupSeriesCode.OptFld = 14 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
                bol_OptFld13 = True
                bol_OptFld14 = True
            ElseIf GroupSeriesCode.OptFld = 15 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
                bol_OptFld13 = True
                bol_OptFld14 = True
                bol_OptFld15 = True
            ElseIf GroupSeriesCode.OptFld = 16 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
                bol_OptFld13 = True
                bol_OptFld14 = True
                bol_OptFld15 = True
                bol_OptFld16 = True
            ElseIf GroupSeriesCode.OptFld = 17 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
                bol_OptFld13 = True
                bol_OptFld14 = True
                bol_OptFld15 = True
                bol_OptFld16 = True
                bol_OptFld17 = True
            ElseIf GroupSeriesCode.OptFld = 18 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
                bol_OptFld13 = True
                bol_OptFld14 = True
                bol_OptFld15 = True
                bol_OptFld16 = True
                bol_OptFld17 = True
                bol_OptFld18 = True
            ElseIf GroupSeriesCode.OptFld = 19 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
                bol_OptFld13 = True
                bol_OptFld14 = True
                bol_OptFld15 = True
                bol_OptFld16 = True
                bol_OptFld17 = True
                bol_OptFld18 = True
                bol_OptFld19 = True
            ElseIf GroupSeriesCode.OptFld = 20 Then
                bol_OptFld1 = True
                bol_OptFld2 = True
                bol_OptFld3 = True
                bol_OptFld4 = True
                bol_OptFld5 = True
                bol_OptFld6 = True
                bol_OptFld7 = True
                bol_OptFld8 = True
                bol_OptFld9 = True
                bol_OptFld10 = True
                bol_OptFld11 = True
                bol_OptFld12 = True
                bol_OptFld13 = True
                bol_OptFld14 = True
                bol_OptFld15 = True
                bol_OptFld16 = True
                bol_OptFld17 = True
                bol_OptFld18 = True
                bol_OptFld19 = True
                bol_OptFld20 = True
            End If
        End If


        ' Set before the list is built so that, with the refresh box checked, the next call takes
        ' the early return above.
        ReportReload = True

        LableHading.Text = "Packing List"

        ' Rows and columns are both cleared because the column set depends on filters 8 and 9 and
        ' on the series, and it can change between calls.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Called before any column is added or any total is summed, with the footer array that the
        ' row loop adds into.
        AddHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Position in arr of the next cell to fill; it must advance in step with the column order
        ' built below, or values land under the wrong heading.
        Dim mIndex As Double = 0

        ' This narrow unnamed column holds the "*" marker, and it shifts every later cell one slot
        ' to the right, including the footer total indexes.
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Center)

        End If

        ' The order of these 13 columns must match the order in which arr is filled in the row
        ' loop.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Packed Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Packed Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Packing No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Marka", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Pack Status", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Tag Vch No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)

        ' Optional columns come after the 13 fixed ones, and in the loop they are filled from the
        ' op1 to op20 fields of vchotherinfo.
        If ReportFilters(8) = "Y" Then

            If ReportFilters(0) <> "--All Series--" Then
                ' For a named series, only the columns the series config turns on are added,
                ' headed by its own captions and kept in order.
                If bol_OptFld1 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld2 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld3 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld4 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld5 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld6 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld7 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld8 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld9 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld10 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld11 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld12 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld13 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld14 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld15 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld16 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld17 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld18 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld19 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If bol_OptFld20 = True Then
                    MastList.Columns.Add(GroupSeriesCode.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                ' With all series there is no single config to read captions from, so all 20
                ' columns get generic Op headings.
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
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called after the full column set exists, under the key "PackingListList".
        LoadListViewCaptions("PackingListList", MastList)
        ' Holds indexes 0 to 200 and is reused for every row; each row becomes one ListViewItem
        ' built from the whole array.
        Dim arr(200) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' One row per tran2 line; approvalstatus is tran1.v40 of the same voucher and is what the
        ' "*" marker and maroon color test against.
        Qry = "select Dated,vchcode,vchtype,seriescode,vchno, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus , "
        ' Party, item and both unit names are resolved from master1 by code inside the query, so
        ' the loop needs no extra lookups for them.
        Qry &= "(select name from master1 where code in(select v1 from tran1 where vchcode=tran2.vchcode)) as PartyName,"
        Qry &= "(select name from master1 where master1.code=tran2.mastercode1) as ItemName,v1 as quantity,"
        Qry &= "(select name from master1 where master1.code=tran2.v4) as main_unit,v33 as Packed_quantity,"
        Qry &= "(select name from master1 where master1.code=tran2.v34) as packed_unit,"
        ' vchno1 and vchtype1 come from the voucher whose code is stored in this voucher's
        ' tran1.ExternalVchCode, and they fill the "Tag Vch No." and "VchType" columns.
        Qry &= "(select vchno from tran1 where vchcode in (select ExternalVchCode from tran1 as t where t.vchcode=tran2.vchcode )) as vchno1,"
        Qry &= "(select vchtype from tran1 where vchcode in(select ExternalVchCode from tran1 as t where t.vchcode=tran2.vchcode)) as vchtype1,"
        Qry &= "(select packstatus from tran1 where vchcode=tran2.vchcode) as packstatus,"
        Qry &= "T24 as Packing_number,t25 as marka "
        ' Limits the report to vchtype 35 lines with trantype 1; the same vchtype 35 appears in
        ' the approval subquery and in the series-code lookup.
        Qry &= "from tran2 where trantype=1 and vchtype=35"

        ' When unapproved vouchers are not wanted, only vouchers whose tran1 row matches "(v40 <>
        ' 0 or approvalstatus=0)" are kept.
        If ReportFilters(9) = "N" Then
            Qry = Qry & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 35 & " )  "
        End If
        ' All series means no series filter, unless tag grouping limits it to the group's codes; a
        ' named series means exactly its code.
        If ReportFilters(0) = "--All Series--" Then
            If bp.GeneralDetails.EnableTagSeriesGroup = True Then
                Qry &= " and seriescode in (" & TmpSeriesCodes & ") "
            End If
        Else
            Qry &= " and seriescode = " & MasterSeriesName2Code(ReportFilters(0), 35) & "  "
        End If
        ' Both bounds are inclusive, and each date is converted by CDateSerpd before it is written
        ' into the SQL text.
        Qry = Qry & " and dated >= " & CDateSerpd(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDateSerpd(CDate(ReportFilters(2)), 0, False) & ""
        ' Rows come in date order, and the footer totals add up in that same order.
        Qry &= " order by dated"


        Rs = New ADODB.Recordset
        ' RecordCount is read in the loop for the progress percentage, so the recordset must
        ' report a true count.
        Rs = ExecuteQuery.RunSqlQueryReturn(Qry, 1)

        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        ' The header shows the same range as the query, formatted the same way as the row dates.
        If Comp_CompanyDateType = BS Then
            Lbl_Header5.Text = "From : " & MyFormatDateString(ReportFilters(1)) & " To : " & MyFormatDateString(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' The footer note explains the "*" marker and uses the same maroon as the marked rows.
        If ReportFilters(9) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = Color.Maroon
        End If

        ' Starts at 1 so the first row already moves the bar, and the last row sets it to exactly
        ' 100.
        CurrentReportRowCount = 1
        Do While Not Rs.EOF
            ' A running load returns here as soon as reportAbort is True; that return leaves the
            ' progress bar visible, and the caller must reset the flag before a new load or the
            ' loop stops at the first row.
            If reportAbort Then
                Exit Sub
            End If
            ' Example with 3 rows: 1/3*100 = 33.3 gives 33, then 66.7 gives 67, then 100; the
            ' bar's Maximum must be at least 100.
            PrgressBar.Value = ((CurrentReportRowCount / Rs.RecordCount) * 100)
            CurrentReportRowCount = CurrentReportRowCount + 1
            ' Every slot is blanked so that values from the previous row, such as op fields when
            ' the next voucher has no vchotherinfo row, do not carry over.
            arr(0) = ""
            arr(1) = ""
            arr(2) = ""
            arr(3) = ""
            arr(4) = ""
            arr(5) = ""
            arr(6) = ""
            arr(7) = ""
            arr(8) = ""
            arr(9) = ""
            arr(10) = ""
            arr(11) = ""
            arr(12) = ""
            arr(13) = ""
            arr(14) = ""
            arr(15) = ""
            For ClearIndex As Integer = 16 To UBound(arr)
                arr(ClearIndex) = ""
            Next
            mIndex = 0

            ' The marker slot is always used when the column exists: approved rows get an empty
            ' cell there, so later cells stay aligned.
            If ReportFilters(9) = "Y" Then
                If Rs.Fields("approvalstatus").Value = 0 Then
                    arr(mIndex) = "*"
                End If
                mIndex += 1
            End If

            ' Uses the same date format test as the header range.
            If Comp_CompanyDateType = BS Then
                arr(mIndex) = MyFormatDateString(Rs.Fields("dated").Value)
            Else
                arr(mIndex) = Format(Rs.Fields("dated").Value, "dd-MM-yyyy")
            End If
            mIndex += 1
            arr(mIndex) = Trim(Rs.Fields("vchno").Value)
            mIndex += 1
            arr(mIndex) = Rs.Fields("PartyName").Value
            mIndex += 1
            arr(mIndex) = Rs.Fields("ItemName").Value
            mIndex += 1
            ' The footer total uses the same mIndex as this cell, so it lines up under the Qty.
            ' column: index 4, or 5 when the marker column is shown.
            arr(mIndex) = Myformatstring(Rs.Fields("quantity").Value, QtyDecimal)
            ' A blank footer slot is first set to 0 so that CDbl on the next line does not fail on
            ' an empty string.
            If Len(Trim(Throw_Total_Footer(mIndex))) = 0 Then Throw_Total_Footer(mIndex) = 0
            ' Rounded to 2 places after each addition; for example 12.5 then 3.333 gives
            ' Round(15.833, 2) = 15.83, whatever QtyDecimal shows in the cells.
            Throw_Total_Footer(mIndex) = Round(CDbl(Throw_Total_Footer(mIndex)) + CDbl(Rs.Fields("quantity").Value), 2)
            mIndex += 1
            arr(mIndex) = Rs.Fields("main_unit").Value
            mIndex += 1
            ' Packed quantity is summed the same way, at index 6, or 7 when the marker column is
            ' shown.
            arr(mIndex) = Myformatstring(Rs.Fields("Packed_quantity").Value, QtyDecimal)
            If Len(Trim(Throw_Total_Footer(mIndex))) = 0 Then Throw_Total_Footer(mIndex) = 0
            Throw_Total_Footer(mIndex) = Round(CDbl(Throw_Total_Footer(mIndex)) + CDbl(Rs.Fields("Packed_quantity").Value), 2)
            mIndex += 1
            arr(mIndex) = Rs.Fields("packed_unit").Value
            mIndex += 1
            arr(mIndex) = Rs.Fields("Packing_number").Value
            mIndex += 1
            arr(mIndex) = Rs.Fields("marka").Value
            mIndex += 1
            ' packstatus 0 shows "UnPacked" and 1 shows "Packed"; any other value shows
            ' "SemiPacked". Each branch advances mIndex by one, so the column count stays the
            ' same.
            If Rs.Fields("packstatus").Value = 0 Then
                arr(mIndex) = "UnPacked"
                mIndex += 1
            ElseIf Rs.Fields("packstatus").Value = 1 Then
                arr(mIndex) = "Packed"
                mIndex += 1
            Else
                arr(mIndex) = "SemiPacked"
                mIndex += 1
            End If

            ' Filled from the tagged voucher columns in the query; the voucher type code is shown
            ' by its short name.
            arr(mIndex) = Trim(Rs.Fields("vchno1").Value)
            mIndex += 1
            arr(mIndex) = Vchtype2ShortName(Rs.Fields("vchtype1").Value)
            mIndex += 1
            ' Runs one more query per row against vchotherinfo, so a report with many rows makes
            ' that many extra round trips.
            If ReportFilters(8) = "Y" Then
                SqlQry = "select * from vchotherinfo where vchcode=" & Rs.Fields("vchcode").Value & ""
                Dim Rs2 As ADODB.Recordset
                Rs2 = New ADODB.Recordset
                Rs2 = ExecuteQuery.RunSqlQueryReturn(SqlQry, 1)

                ' Only the first vchotherinfo row for the voucher is read. When there is none, all
                ' optional cells stay blank from the clearing step.
                If Rs2.RecordCount > 0 Then

                    ' All 20 op values are copied in order whenever a row exists, however many
                    ' optional columns were added; in Details view the ListView shows only as many
                    ' subitems as there are columns.
                    arr(mIndex) = Rs2.Fields("op1").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op2").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op3").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op4").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op5").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op6").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op7").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op8").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op9").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op10").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op11").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op12").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op13").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op14").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op15").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op16").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op17").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op18").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op19").Value
                    mIndex += 1
                    arr(mIndex) = Rs2.Fields("op20").Value
                    mIndex += 1
                End If
            End If


            ' The first array slot becomes the item text and the rest become subitems in column
            ' order.
            Dim LItm As New ListViewItem(arr)
            ' The tag holds "vchcode;vchtype;seriescode;" with a trailing semicolon, and code that
            ' reads the row back splits it on semicolons.
            LItm.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("vchtype").Value & ";" & Rs.Fields("seriescode").Value & ";"
            ' Only rows that carry the "*" marker are colored, so a row is maroon only when
            ' unapproved vouchers are shown and this one has approvalstatus 0.
            If ReportFilters(9) = "Y" And Rs.Fields("approvalstatus").Value = 0 Then
                LItm.ForeColor = Color.Maroon
            End If
            MastList.Items.Add(LItm)

            ' Without this the loop would never reach EOF.
            Rs.MoveNext()

        Loop

        ' Also set on the early return, so both exit paths leave reportAbort True and tmpentercnt
        ' True for the caller to check or reset.
        tmpentercnt = True

        reportAbort = True


        ' DoEvents lets the hidden bar and the newly filled list repaint before control returns to
        ' the caller.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
