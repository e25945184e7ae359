' Builds the sales quotation register in a Windows Forms ListView from ADODB recordsets, for tran2
' lines with voucher type 26 and trantype 1 or 1001. The one method reads its filter choices by
' position from ReportFilters and turns them into WHERE conditions for two queries: a grouping
' query and the detail query that drives the list. It creates columns whose order must match the
' order in which each row's cells are filled. It then walks the detail rows, adding one main row
' per grouped line plus optional coloured sub-rows for serial, batch, parameter and MRP details.
' Per-column totals build up in Throw_Total_Footer and are handed to PrintTotalFooter at the end.
' The shared flags AppGlobals.ReportAbort and AppGlobals.tmpentercnt, with ReportReload and the
' refresh checkbox, decide whether a call runs, stops early or skips the rebuild.
Partial Public Class QuotationRepModule

#Region "Sales Quotation Register"

    ''' <summary>
    ''' Every argument is ByRef. ReportReload is written back to the caller, and Throw_Total_Footer
    ''' is replaced by the array that PrintTotalFooter returns. ReportFilters is read only by index:
    ''' 0 is the item scope, 1 the group name, 2 the item or category name, 3 the sales type scope
    ''' and 4 the sales type name. 5 is the series name, 6 and 7 the date range, 8 the master1
    ''' column shown as the item name, and 9 the location column. 10 turns on price and amount, 11
    ''' to 14 the serial, batch, parameter and MRP sub-rows, 15 the optional fields, and 16 the
    ''' inclusion of unapproved vouchers.
    ''' </summary>
    Public Sub LoadSQ_Register( _
    ByRef LableHading As System.Windows.Forms.Label, _
    ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
    ByRef MastList As System.Windows.Forms.ListView, _
    ByRef ReportFilters As ArrayList, _
    ByRef Throw_Total_Footer() As String, _
    ByRef Lbl_Header2 As System.Windows.Forms.Label, _
    ByRef Lbl_Header3 As System.Windows.Forms.Label, _
    ByRef Lbl_Header4 As System.Windows.Forms.Label, _
    ByRef Lbl_Header5 As System.Windows.Forms.Label, _
    ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
    ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
    ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
    ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
    ByRef SelectedMaster() As String, _
    ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of detail rows processed so far, used only to compute the progress bar
        ' percentage.
        Dim tmpProgressCnt As Long
        ' Filled only when optional fields are on and one series is chosen; in every other case it
        ' is never read.
        Dim udtVchSeries As ConfigurationInfo.udtVoucherSeriesConfig

        Dim mtmpSQl As String
        Dim TmprsMast As ADODB.Recordset
        Dim tmpListItem As ListViewItem
        ' Receives the pname column of the grouping query, one entry per returned row.
        Dim tmpPname() As String

        ' When the refresh box is ticked and an earlier call has already set ReportReload, the
        ' method only sets both global flags, hides the progress bar and lets pending window
        ' messages run through DoEvents. It then returns without touching the list, so the rows
        ' already shown stay as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.ReportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Set before any work is done, so a later call with the refresh box ticked takes the early
        ' exit above. Nothing in this method sets it back to False.
        ReportReload = True

        LableHading.Text = "Sales Quotation Register"
        ' Both items and columns are cleared because the column set depends on filters 9, 10 and
        ' 15 and can differ from the previous load.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Called here and again once the detail query is built, each time with the same labels and
        ' footer array, before any total is added to the footer.
        ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Extra condition appended after the date range in both queries. With branch name ALL it
        ' stays empty. Otherwise a group of ONE or GROUP chooses the Boolean passed to
        ' ToBranchCode, and its result is placed inside an in (...) list, so it has to be a
        ' comma-separated list of series codes. Any other group value also leaves the condition
        ' empty.
        Dim tmpBranchStr As String = ""
        '===== Select Branch Name 
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                tmpBranchStr = tmpBranchStr & " and seriescode in (" & ToBranchCode(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                tmpBranchStr = tmpBranchStr & " and seriescode in (" & ToBranchCode(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        ' Grouping query: one row per distinct pair of mastercode1 and srno among the quotation
        ' lines, with pname looked up in master1. It shares the item, sales type, series, date and
        ' branch conditions of the detail query but has no approval condition.
        mtmpSQl = "select * from (select mastercode1,srno,(select name from master1 where code=tran2.mastercode1) as pname"
        mtmpSQl = mtmpSQl & " from tran2 where trantype in (1,1001)  and vchtype=26 "


        ' Item scope filter. ONE, GROUP, SELECTED and CATEGORY each restrict mastercode1, while
        ' ALL adds nothing. The sales type condition on tran1.v3 sits inside each branch, so when
        ' Item(0) holds any other value neither the item nor the sales type restriction is
        ' applied. The same chain is repeated for the detail query, and both copies must be
        ' changed together or the two result sets will disagree.
        If ReportFilters.Item(0) = "ONE" Then
            ' ONE resolves the single name in Item(2) to its code list. The nested check then adds
            ' the sales type condition when Item(3) is ONE.
            mtmpSQl = mtmpSQl & " and mastercode1 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(2), 6, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                mtmpSQl = mtmpSQl & " and vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "ALL" Then
            mtmpSQl = mtmpSQl & " "
            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                mtmpSQl = mtmpSQl & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' GROUP keeps every master whose parentgrp is in the resolved group codes and whose
            ' mastertype is 6.
            mtmpSQl = mtmpSQl & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & cGlobalReports.MasterName2Code(ReportFilters.Item(1), 5, 0) & ") and m.mastertype=6)"
            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                mtmpSQl = mtmpSQl & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "SELECTED" Then

            ' TempSelectedItem is inserted into the in (...) list as it stands. When SELECTED is
            ' chosen it must already hold a comma-separated list of item codes.
            mtmpSQl = mtmpSQl & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"

            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                mtmpSQl = mtmpSQl & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If

        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            ' The category match uses = rather than in, so the lookup result is treated as exactly
            ' one code.
            mtmpSQl = mtmpSQl & " and mastercode1 in (select mastercode from mastercategory where catecode=" & cGlobalReports.MasterName2Code(ReportFilters.Item(2), 121, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                mtmpSQl = mtmpSQl & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If
        End If

        ' The literal --All Series-- skips the series condition. Any other text is turned into one
        ' series code and compared with =.
        If ReportFilters.Item(5) = "--All Series--" Then
            mtmpSQl = mtmpSQl & ""
        Else
            mtmpSQl = mtmpSQl & " and seriescode = " & cGlobalReports.MasterSeriesName2Code(ReportFilters.Item(5), 26) & "  "
        End If
        ' Both bounds are inclusive, so rows dated exactly on the From or the To day are kept.
        ' FormatedDate renders each bound for the SQL text, and the branch condition is appended
        ' after it.
        mtmpSQl = mtmpSQl & " and dated >= " & FormatedDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters.Item(7)), 0, False) & "  " & tmpBranchStr
        ' Grouping by mastercode1 and srno collapses repeated lines. The outer select wraps the
        ' grouped result so it can be ordered by the computed pname.
        mtmpSQl = mtmpSQl & " group by mastercode1,srno ) as v order by srno,pname"
        TmprsMast = New ADODB.Recordset
        TmprsMast = QueryExecutor.RunSqlQueryReturn(mtmpSQl, 1)
        ' ReDim with RecordCount as the upper bound gives RecordCount + 1 slots. With 3 rows,
        ' indices 0 to 3 exist and 0 to 2 are filled. The loop relies on RecordCount matching the
        ' number of rows actually returned.
        ReDim tmpPname(TmprsMast.RecordCount)
        Dim tmper As Integer = 0
        If TmprsMast.RecordCount > 0 Then
            For tmper = 0 To TmprsMast.RecordCount - 1
                tmpPname(tmper) = TmprsMast.Fields("pname").Value
                TmprsMast.MoveNext()
            Next
        End If
        ' The column order fixes the cell index used for every row and for Throw_Total_Footer.
        ' With location and price both on, the indices are 0 Date, 1 Vch No, 2 Party Name, 3 Item
        ' Name, 4 Location, 5 Sales Type, 6 Quantity, 7 Unit, 8 Alt Qty, 9 Alt Unit, 10 Sub Qty,
        ' 11 Sub Unit, 12 Price and 13 Amount, with optional fields from 14. Without location,
        ' everything after Item Name moves left by one.
        MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        ' The location column appears only when filter 9 is Y. The row loop fills the mastercode2
        ' name into it under the same test.
        If ReportFilters.Item(9) = "Y" Then '===== For Showing Location Name
            MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Sales Type", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        ' Price and Amount appear together or not at all, matching the two cells each row fills
        ' when filter 10 is Y.
        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' One flag per optional field, all False by default. They stay False unless filter 15 is
        ' Y. They decide three things that must agree: which columns are added, which opf
        ' subqueries are selected and which cells each row fills.
        Dim tmpOP1 As Boolean, tmpOP2 As Boolean, tmpOP3 As Boolean, tmpOP4 As Boolean, tmpOP5 As Boolean, tmpOP6 As Boolean, tmpOP7 As Boolean, tmpOP8 As Boolean, tmpOP9 As Boolean, tmpOP10 As Boolean
        Dim tmpOP11 As Boolean, tmpOP12 As Boolean, tmpOP13 As Boolean, tmpOP14 As Boolean, tmpOP15 As Boolean, tmpOP16 As Boolean, tmpOP17 As Boolean, tmpOP18 As Boolean, tmpOP19 As Boolean, tmpOP20 As Boolean

        If ReportFilters.Item(15) = "Y" Then '==== Optional Window

            ' Fallback captions, used as column headers when all series are shown and no series
            ' configuration is loaded.
            Dim tmpOP1S As String = "Op1", tmpOP2S As String = "Op2", tmpOP3S As String = "Op3", tmpOP4S As String = "Op4", tmpOP5S As String = "Op5", tmpOP6S As String = "Op6", tmpOP7S As String = "Op7", tmpOP8S As String = "Op8", tmpOP9S As String = "Op9", tmpOP10S As String = "Op10"
            Dim tmpOP11S As String = "Op11", tmpOP12S As String = "Op12", tmpOP13S As String = "Op13", tmpOP14S As String = "Op14", tmpOP15S As String = "Op15", tmpOP16S As String = "Op16", tmpOP17S As String = "Op17", tmpOP18S As String = "Op18", tmpOP19S As String = "Op19", tmpOP20S As String = "Op20"

            ' With all series selected, every one of the 20 optional columns is switched on under
            ' its generic Op caption, and no series configuration is read.
            If ReportFilters.Item(5) = "--All Series--" Then
                tmpOP1 = True
                tmpOP2 = True
                tmpOP3 = True
                tmpOP4 = True
                tmpOP5 = True
                tmpOP6 = True
                tmpOP7 = True
                tmpOP8 = True
                tmpOP9 = True
                tmpOP10 = True
                tmpOP11 = True
                tmpOP12 = True
                tmpOP13 = True
                tmpOP14 = True
                tmpOP15 = True
                tmpOP16 = True
                tmpOP17 = True
                tmpOP18 = True
                tmpOP19 = True
                tmpOP20 = True
            Else
                ' For one series, the configuration is loaded and OptFld switches on that many
                ' flags, counting from the first. OptFld 3 sets OP1 to OP3 and leaves OP4 to OP20
                ' False. Zero or any value above 20 matches no branch, so no optional column
                ' appears.
                udtVchSeries = cVoucherSeries.LoadVoucherSeriesConfig(cGlobalReports.MasterSeriesName2Code(ReportFilters.Item(5), 26), "OptionalWindow", 0)

                If udtVchSeries.OptFld = 1 Then
                    tmpOP1 = True
                ElseIf udtVchSeries.OptFld = 2 Then
                    tmpOP1 = True
                    tmpOP2 = True
                ElseIf udtVchSeries.OptFld = 3 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                ElseIf udtVchSeries.OptFld = 4 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                ElseIf udtVchSeries.OptFld = 5 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                ElseIf udtVchSeries.OptFld = 6 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                ElseIf udtVchSeries.OptFld = 7 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                ElseIf udtVchSeries.OptFld = 8 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                ElseIf udtVchSeries.OptFld = 9 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                ElseIf udtVchSeries.OptFld = 10 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                ElseIf udtVchSeries.OptFld = 11 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                ElseIf udtVchSeries.OptFld = 12 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                ElseIf udtVchSeries.OptFld = 13 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                    tmpOP13 = True
                ElseIf udtVchSeries.OptFld = 14 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                    tmpOP13 = True
                    tmpOP14 = True
                ElseIf udtVchSeries.OptFld = 15 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                    tmpOP13 = True
                    tmpOP14 = True
                    tmpOP15 = True
                ElseIf udtVchSeries.OptFld = 16 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                    tmpOP13 = True
                    tmpOP14 = True
                    tmpOP15 = True
                    tmpOP16 = True
                ElseIf udtVchSeries.OptFld = 17 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                    tmpOP13 = True
                    tmpOP14 = True
                    tmpOP15 = True
                    tmpOP16 = True
                    tmpOP17 = True
                ElseIf udtVchSeries.OptFld = 18 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                    tmpOP13 = True
                    tmpOP14 = True
                    tmpOP15 = True
                    tmpOP16 = True
                    tmpOP17 = True
                    tmpOP18 = True
                ElseIf udtVchSeries.OptFld = 19 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                    tmpOP13 = True
                    tmpOP14 = True
                    tmpOP15 = True
                    tmpOP16 = True
                    tmpOP17 = True
                    tmpOP18 = True
                    tmpOP19 = True
                ElseIf udtVchSeries.OptFld = 20 Then
                    tmpOP1 = True
                    tmpOP2 = True
                    tmpOP3 = True
                    tmpOP4 = True
                    tmpOP5 = True
                    tmpOP6 = True
                    tmpOP7 = True
                    tmpOP8 = True
                    tmpOP9 = True
                    tmpOP10 = True
                    tmpOP11 = True
                    tmpOP12 = True
                    tmpOP13 = True
                    tmpOP14 = True
                    tmpOP15 = True
                    tmpOP16 = True
                    tmpOP17 = True
                    tmpOP18 = True
                    tmpOP19 = True
                    tmpOP20 = True
                End If

                ' Captions come from udtMasterOptionalFld by zero-based position, so flag n reads
                ' entry n - 1. Flags left False keep their Op default, which is never shown
                ' because their columns are not added.
                If tmpOP1 = True Then tmpOP1S = udtVchSeries.udtMasterOptionalFld(0).Caption
                If tmpOP2 = True Then tmpOP2S = udtVchSeries.udtMasterOptionalFld(1).Caption
                If tmpOP3 = True Then tmpOP3S = udtVchSeries.udtMasterOptionalFld(2).Caption
                If tmpOP4 = True Then tmpOP4S = udtVchSeries.udtMasterOptionalFld(3).Caption
                If tmpOP5 = True Then tmpOP5S = udtVchSeries.udtMasterOptionalFld(4).Caption
                If tmpOP6 = True Then tmpOP6S = udtVchSeries.udtMasterOptionalFld(5).Caption
                If tmpOP7 = True Then tmpOP7S = udtVchSeries.udtMasterOptionalFld(6).Caption
                If tmpOP8 = True Then tmpOP8S = udtVchSeries.udtMasterOptionalFld(7).Caption
                If tmpOP9 = True Then tmpOP9S = udtVchSeries.udtMasterOptionalFld(8).Caption
                If tmpOP10 = True Then tmpOP10S = udtVchSeries.udtMasterOptionalFld(9).Caption
                If tmpOP11 = True Then tmpOP11S = udtVchSeries.udtMasterOptionalFld(10).Caption
                If tmpOP12 = True Then tmpOP12S = udtVchSeries.udtMasterOptionalFld(11).Caption
                If tmpOP13 = True Then tmpOP13S = udtVchSeries.udtMasterOptionalFld(12).Caption
                If tmpOP14 = True Then tmpOP14S = udtVchSeries.udtMasterOptionalFld(13).Caption
                If tmpOP15 = True Then tmpOP15S = udtVchSeries.udtMasterOptionalFld(14).Caption
                If tmpOP16 = True Then tmpOP16S = udtVchSeries.udtMasterOptionalFld(15).Caption
                If tmpOP17 = True Then tmpOP17S = udtVchSeries.udtMasterOptionalFld(16).Caption
                If tmpOP18 = True Then tmpOP18S = udtVchSeries.udtMasterOptionalFld(17).Caption
                If tmpOP19 = True Then tmpOP19S = udtVchSeries.udtMasterOptionalFld(18).Caption
                If tmpOP20 = True Then tmpOP20S = udtVchSeries.udtMasterOptionalFld(19).Caption

            End If


            ' Optional columns are added in flag order after all fixed columns, each 100 wide and
            ' left aligned. The row loop fills them in the same order.
            If tmpOP1 = True Then MastList.Columns.Add(tmpOP1S, 100, HorizontalAlignment.Left)
            If tmpOP2 = True Then MastList.Columns.Add(tmpOP2S, 100, HorizontalAlignment.Left)
            If tmpOP3 = True Then MastList.Columns.Add(tmpOP3S, 100, HorizontalAlignment.Left)
            If tmpOP4 = True Then MastList.Columns.Add(tmpOP4S, 100, HorizontalAlignment.Left)
            If tmpOP5 = True Then MastList.Columns.Add(tmpOP5S, 100, HorizontalAlignment.Left)
            If tmpOP6 = True Then MastList.Columns.Add(tmpOP6S, 100, HorizontalAlignment.Left)
            If tmpOP7 = True Then MastList.Columns.Add(tmpOP7S, 100, HorizontalAlignment.Left)
            If tmpOP8 = True Then MastList.Columns.Add(tmpOP8S, 100, HorizontalAlignment.Left)
            If tmpOP9 = True Then MastList.Columns.Add(tmpOP9S, 100, HorizontalAlignment.Left)
            If tmpOP10 = True Then MastList.Columns.Add(tmpOP10S, 100, HorizontalAlignment.Left)
            If tmpOP11 = True Then MastList.Columns.Add(tmpOP11S, 100, HorizontalAlignment.Left)
            If tmpOP12 = True Then MastList.Columns.Add(tmpOP12S, 100, HorizontalAlignment.Left)
            If tmpOP13 = True Then MastList.Columns.Add(tmpOP13S, 100, HorizontalAlignment.Left)
            If tmpOP14 = True Then MastList.Columns.Add(tmpOP14S, 100, HorizontalAlignment.Left)
            If tmpOP15 = True Then MastList.Columns.Add(tmpOP15S, 100, HorizontalAlignment.Left)
            If tmpOP16 = True Then MastList.Columns.Add(tmpOP16S, 100, HorizontalAlignment.Left)
            If tmpOP17 = True Then MastList.Columns.Add(tmpOP17S, 100, HorizontalAlignment.Left)
            If tmpOP18 = True Then MastList.Columns.Add(tmpOP18S, 100, HorizontalAlignment.Left)
            If tmpOP19 = True Then MastList.Columns.Add(tmpOP19S, 100, HorizontalAlignment.Left)
            If tmpOP20 = True Then MastList.Columns.Add(tmpOP20S, 100, HorizontalAlignment.Left)

        End If

        ' Details view with grid lines and full-row selection shows the columns built above as a
        ' table.
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Called once every column, including the optional ones, has been added to the list.
        FillRegionArray("SalesQuotationRegister", MastList)

        ' Reusable cell buffer of 41 strings, indices 0 to 40. The widest layout needs 34 cells: 4
        ' leading columns, location, sales type, 6 quantity and unit columns, price and amount,
        ' and 20 optional fields. Every ListViewItem is built from the whole array, so its cells
        ' must be reset between rows.
        Dim tmpMastItems(40) As String
        ' Cnt is the loop counter that blanks the first eight cells in the parameter section.
        Dim tmpPrice As Double = 0, Cnt As Integer = 0
        Dim tmpSqlstr As String

        ' Detail query. It returns one row per date, voucher, item, location (mastercode2) and
        ' unit combination, summing v145, v146, v147 and v151 into qty, aqty, sqty and amt.
        ' AccountName is the master referenced by tran1.v1 of the same voucher.
        tmpSqlstr = "select dated,vchcode,vchno,mastercode1,sum(v145) as qty,sum(v146) as aqty,sum(v147) as sqty,sum(v151) as amt,seriescode,(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName"
        ' Filter 8 is a column name inserted into the SQL as it stands, and it chooses which
        ' master1 column is shown as the item name. mcname is the mastercode2 name displayed under
        ' Location.
        tmpSqlstr = tmpSqlstr & ",(select " & ReportFilters.Item(8) & " from master1 where code=tran2.mastercode1) as IName,(select name from master1 where code=tran2.mastercode2) as mcname,(select name from master1 as m where m.code=tran2.v4 and m.mastertype=8) as unit "
        ' Unit lookups accept only masters of mastertype 8. A code in v4, v7 or v10 that is not of
        ' that type yields Null, which the row loop shows as a blank cell.
        tmpSqlstr = tmpSqlstr & ",(select name from master1 as m where m.code=tran2.v7 and m.mastertype=8) as Aunit,(select name from master1 as m where m.code=tran2.v10 and m.mastertype=8) as Sunit"
        ' SalePurType is the voucher-level tran1.v3, shown as Sales Type and also used by the
        ' sales type filter.
        tmpSqlstr = tmpSqlstr & ",(select t.v3 from tran1 as t where t.vchcode=tran2.vchcode) as SalePurType"
        ' vchaproval is tran1.v40 for the same voucher and series. A value of 0 marks the row for
        ' maroon colouring when unapproved vouchers are included.
        tmpSqlstr = tmpSqlstr & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"

        ' Each enabled flag adds an opfN subquery on vchotherinfo. The row loop reads a field only
        ' when its flag is on, so it never asks for a column that is missing from the select.
        If tmpOP1 = True Then tmpSqlstr = tmpSqlstr & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
        If tmpOP2 = True Then tmpSqlstr = tmpSqlstr & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
        If tmpOP3 = True Then tmpSqlstr = tmpSqlstr & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
        If tmpOP4 = True Then tmpSqlstr = tmpSqlstr & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
        If tmpOP5 = True Then tmpSqlstr = tmpSqlstr & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
        If tmpOP6 = True Then tmpSqlstr = tmpSqlstr & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
        If tmpOP7 = True Then tmpSqlstr = tmpSqlstr & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
        If tmpOP8 = True Then tmpSqlstr = tmpSqlstr & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
        If tmpOP9 = True Then tmpSqlstr = tmpSqlstr & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
        If tmpOP10 = True Then tmpSqlstr = tmpSqlstr & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
        If tmpOP11 = True Then tmpSqlstr = tmpSqlstr & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
        If tmpOP12 = True Then tmpSqlstr = tmpSqlstr & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
        If tmpOP13 = True Then tmpSqlstr = tmpSqlstr & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
        If tmpOP14 = True Then tmpSqlstr = tmpSqlstr & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
        If tmpOP15 = True Then tmpSqlstr = tmpSqlstr & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
        If tmpOP16 = True Then tmpSqlstr = tmpSqlstr & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
        If tmpOP17 = True Then tmpSqlstr = tmpSqlstr & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
        If tmpOP18 = True Then tmpSqlstr = tmpSqlstr & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
        If tmpOP19 = True Then tmpSqlstr = tmpSqlstr & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
        If tmpOP20 = True Then tmpSqlstr = tmpSqlstr & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"

        tmpSqlstr = tmpSqlstr & " from tran2 where trantype in (1,1001)   and vchtype=26 "

        ' Unless filter 16 is Y, vouchers whose tran1.v40 is 0 are excluded here. With Y they are
        ' kept, and the row loop draws them in maroon.
        If ReportFilters.Item(16) <> "Y" Then
            tmpSqlstr = tmpSqlstr & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
        End If

        ' The same item and sales type chain as in the grouping query. The two copies must stay
        ' identical.
        If ReportFilters.Item(0) = "ONE" Then
            tmpSqlstr = tmpSqlstr & " and mastercode1 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(2), 6, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                tmpSqlstr = tmpSqlstr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "ALL" Then
            tmpSqlstr = tmpSqlstr & " "
            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                tmpSqlstr = tmpSqlstr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            tmpSqlstr = tmpSqlstr & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & cGlobalReports.MasterName2Code(ReportFilters.Item(1), 5, 0) & ") and m.mastertype=6)"
            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                tmpSqlstr = tmpSqlstr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "SELECTED" Then

            tmpSqlstr = tmpSqlstr & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"

            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                tmpSqlstr = tmpSqlstr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If

        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            tmpSqlstr = tmpSqlstr & " and mastercode1 in (select mastercode from mastercategory where catecode=" & cGlobalReports.MasterName2Code(ReportFilters.Item(2), 121, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then '===== BSR
                tmpSqlstr = tmpSqlstr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & cGlobalReports.MasterName2Code(ReportFilters.Item(4), 13, 0) & "))"
            End If
        End If

        ' The series condition repeats the grouping query's rule: the all-series literal adds
        ' nothing, and any other name becomes one code.
        If ReportFilters.Item(5) = "--All Series--" Then
            tmpSqlstr = tmpSqlstr & ""
        Else
            tmpSqlstr = tmpSqlstr & " and seriescode = " & cGlobalReports.MasterSeriesName2Code(ReportFilters.Item(5), 26) & "  "
        End If

        ' The same inclusive date range and branch condition as the grouping query.
        tmpSqlstr = tmpSqlstr & "  and dated >= " & FormatedDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters.Item(7)), 0, False) & "  " & tmpBranchStr
        ' The GROUP BY includes mastercode2, v4, v7 and v10, so one item in one voucher gives
        ' several rows when its lines differ in location or units. Rows come back ordered by date,
        ' then voucher number, then vchcode.
        tmpSqlstr = tmpSqlstr & "    group by dated,vchcode,vchno,mastercode1,seriescode ,mastercode2,v4,v7,v10  order by dated,vchno,vchcode"

        ' Reset once more with the same arguments, just before the header labels are filled from
        ' the filters.
        ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The header labels mirror the item scope. Any other Item(0) value leaves Lbl_Header2
        ' unchanged after the reset.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "Item Name   : All"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item Name   : Selected"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Item Category  : " & ReportFilters.Item(2)
        End If

        ' The sales type header shows the chosen name only when Item(3) is ONE, matching when the
        ' queries add the tran1.v3 condition.
        If ReportFilters.Item(3) = "ONE" Then '===== BSR
            Lbl_Header3.Text = "Sales Type : " & ReportFilters.Item(4)
        Else
            Lbl_Header3.Text = "Sales Type : All"
        End If

        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)

        ' With the ENG date type, both bounds are shown through FromDate. Any other type prints
        ' them as day-month-year with two-digit day and month, the same rule used for each row's
        ' Date cell.
        If AppGlobals.Comp_CompanyDateType = ENG Then
            Lbl_Header5.Text = "From : " & FromDate(CDate(ReportFilters.Item(6))) & " To : " & FromDate(CDate(ReportFilters.Item(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If

        Dim rsCompany As ADODB.Recordset
        rsCompany = New ADODB.Recordset
        rsCompany = QueryExecutor.RunSqlQueryReturn(tmpSqlstr, 1)
        ' Starts at 1 so the first row already reports progress instead of zero.
        tmpProgressCnt = 1

        ' The abort check runs at the top of each row. When ReportAbort is True the method returns
        ' at once: the rows added so far stay, no footer totals are printed and the progress bar
        ' is not hidden. Because this method leaves the flag True at both of its normal exits, it
        ' must be False again before the next call reaches this loop, or that loop stops on its
        ' first row.
        Do While Not rsCompany.EOF
            '===== For BreakPoint
            If AppGlobals.ReportAbort = True Then Exit Sub

            ' Percentage of rows processed, counting the current one. With 3 rows the Double
            ' results 33.33, 66.67 and 100 become 33, 67 and 100 when assigned to the Integer
            ' Value.
            PrgressBar.Value = (tmpProgressCnt / rsCompany.RecordCount) * 100
            tmpProgressCnt = tmpProgressCnt + 1

            ' Clears only as many cells as there are columns. Cells beyond that are never written
            ' by the row code and stay empty.
            For tmpcnt As Integer = 0 To MastList.Columns.Count - 1
                tmpMastItems(tmpcnt) = ""
            Next tmpcnt

            ' The same date display rule as the header: FromDate for ENG, otherwise
            ' day-month-year.
            If AppGlobals.Comp_CompanyDateType = ENG Then
                tmpMastItems(0) = FromDate(rsCompany.Fields("dated").Value)
            Else
                tmpMastItems(0) = Format(rsCompany.Fields("dated").Value, "dd-MM-yyyy")
            End If

            ' The voucher number is trimmed, and AccountName and the chosen item name fill cells 2
            ' and 3, which are fixed in every layout.
            tmpMastItems(1) = Trim(rsCompany.Fields("vchno").Value)
            tmpMastItems(2) = rsCompany.Fields("AccountName").Value
            tmpMastItems(3) = rsCompany.Fields("Iname").Value
            ' ColCount tracks the next cell index from here on, because the cells after Item Name
            ' move depending on which optional columns exist. It must advance exactly once per
            ' created column, in the same order the columns were added.
            Dim ColCount As Integer = 4

            If ReportFilters.Item(9) = "Y" Then '===== For Showing Location Name
                ' The location cell is always used up when its column exists. A Null mastercode2
                ' name gives a blank cell rather than moving later values left.
                If IsDBNull((rsCompany.Fields("mcname").Value)) = False Then
                    tmpMastItems(ColCount) = rsCompany.Fields("mcname").Value
                    ColCount = ColCount + 1
                Else
                    tmpMastItems(ColCount) = ""
                    ColCount = ColCount + 1
                End If
            End If

            '==================== Added For Show SalesType ===================
            If IsDBNull((rsCompany.Fields("SalePurType").Value)) = True Then
                ' A Null tran1.v3 shows three underscores. Otherwise the code is turned into its
                ' master name, and the cell is used up either way.
                tmpMastItems(ColCount) = "___"
                ColCount = ColCount + 1
            Else
                tmpMastItems(ColCount) = cGlobalReports.MasterCode2Name(rsCompany.Fields("SalePurType").Value)
                ColCount = ColCount + 1
            End If

            ' Quantities are shown with the sign flipped: a summed v145 of -5 displays as 5 at
            ' CompanyInfo.QtyDecimal places. The same negated value is added to the footer.
            tmpMastItems(ColCount) = StringConversion(rsCompany.Fields("qty").Value * (-1), CompanyInfo.QtyDecimal)

            ' Footer totals are strings indexed by column. An empty slot is seeded with 0 before
            ' adding, and each running total is rounded to 2 decimals. Rows with 5 and then 2.5
            ' leave 7.5 in that column's slot.
            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
            Throw_Total_Footer(ColCount) = RndNumeric(CDbl(Throw_Total_Footer(ColCount)) + CDbl(rsCompany.Fields("qty").Value * (-1)), 2)
            ColCount = ColCount + 1

            ' Not IsDBNull(...) = True groups as Not (IsDBNull(...) = True), so a non-Null unit is
            ' shown and Null gives a blank. The cell is used up in both cases.
            If Not IsDBNull((rsCompany.Fields("unit").Value)) = True Then
                tmpMastItems(ColCount) = rsCompany.Fields("unit").Value
            Else
                tmpMastItems(ColCount) = ""
            End If
            ColCount = ColCount + 1

            ' The alternate quantity follows the same rule: the sign is flipped for display and
            ' for the running total in its own column slot.
            tmpMastItems(ColCount) = StringConversion(rsCompany.Fields("Aqty").Value * (-1), CompanyInfo.QtyDecimal)

            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
            Throw_Total_Footer(ColCount) = RndNumeric(CDbl(Throw_Total_Footer(ColCount)) + CDbl(rsCompany.Fields("Aqty").Value * (-1)), 2)
            ColCount = ColCount + 1

            If Not IsDBNull((rsCompany.Fields("Aunit").Value)) = True Then
                tmpMastItems(ColCount) = rsCompany.Fields("Aunit").Value
            Else
                tmpMastItems(ColCount) = ""
            End If
            ColCount = ColCount + 1

            ' The sub quantity follows the same negate, display and total steps. Its unit cell
            ' comes next.
            tmpMastItems(ColCount) = StringConversion(rsCompany.Fields("Sqty").Value * (-1), CompanyInfo.QtyDecimal)

            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
            Throw_Total_Footer(ColCount) = RndNumeric(CDbl(Throw_Total_Footer(ColCount)) + CDbl(rsCompany.Fields("Sqty").Value * (-1)), 2)
            ColCount = ColCount + 1
            If Not IsDBNull((rsCompany.Fields("Sunit").Value)) = True Then
                tmpMastItems(ColCount) = rsCompany.Fields("Sunit").Value
            Else
                tmpMastItems(ColCount) = ""
            End If
            ColCount = ColCount + 1
            If ReportFilters.Item(10) = "Y" Then

                ' Price is derived, not read: the rounded amt divided by the rounded negated qty.
                ' An amt of 250 with a qty of -10 gives 250 / 10 = 25.00.
                tmpPrice = RndNumeric(rsCompany.Fields("amt").Value, 2) / RndNumeric(rsCompany.Fields("qty").Value * (-1), 2)
                tmpMastItems(ColCount) = RndNumeric(tmpPrice, 2)
                ColCount = ColCount + 1

                ' Amount is shown and totalled from amt without a sign change, unlike the
                ' quantities. Price has no footer total.
                tmpMastItems(ColCount) = RndNumeric(rsCompany.Fields("amt").Value, 2)
                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                Throw_Total_Footer(ColCount) = RndNumeric(CDbl(Throw_Total_Footer(ColCount)) + CDbl(rsCompany.Fields("amt").Value), 2)
                ColCount = ColCount + 1
            End If

            ' Each enabled optional field always uses up one cell. A Null value leaves the cell
            ' blank from the clearing at the top of the loop. Otherwise the stored code is turned
            ' into its name by MasterOptFldCode2Name.
            If tmpOP1 = True Then
                If Not IsDBNull(rsCompany.Fields("opf1").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf1").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP2 = True Then
                If Not IsDBNull(rsCompany.Fields("opf2").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf2").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP3 = True Then
                If Not IsDBNull(rsCompany.Fields("opf3").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf3").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP4 = True Then
                If Not IsDBNull(rsCompany.Fields("opf4").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf4").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP5 = True Then
                If Not IsDBNull(rsCompany.Fields("opf5").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf5").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP6 = True Then
                If Not IsDBNull(rsCompany.Fields("opf6").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf6").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP7 = True Then
                If Not IsDBNull(rsCompany.Fields("opf7").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf7").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP8 = True Then
                If Not IsDBNull(rsCompany.Fields("opf8").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf8").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP9 = True Then
                If Not IsDBNull(rsCompany.Fields("opf9").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf9").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP10 = True Then
                If Not IsDBNull(rsCompany.Fields("opf10").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf10").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP11 = True Then
                If Not IsDBNull(rsCompany.Fields("opf11").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf11").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP12 = True Then
                If Not IsDBNull(rsCompany.Fields("opf12").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf12").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP13 = True Then
                If Not IsDBNull(rsCompany.Fields("opf13").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf13").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP14 = True Then
                If Not IsDBNull(rsCompany.Fields("opf14").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf14").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP15 = True Then
                If Not IsDBNull(rsCompany.Fields("opf15").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf15").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP16 = True Then
                If Not IsDBNull(rsCompany.Fields("opf16").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf16").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP17 = True Then
                If Not IsDBNull(rsCompany.Fields("opf17").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf17").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP18 = True Then
                If Not IsDBNull(rsCompany.Fields("opf18").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf18").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP19 = True Then
                If Not IsDBNull(rsCompany.Fields("opf19").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf19").Value)
                ColCount = ColCount + 1
            End If
            If tmpOP20 = True Then
                If Not IsDBNull(rsCompany.Fields("opf20").Value) Then tmpMastItems(ColCount) = cGlobalReports.MasterOptFldCode2Name(rsCompany.Fields("opf20").Value)
                ColCount = ColCount + 1
            End If

            ' Every main row carries the Tag vchcode;26;seriescode; with a trailing semicolon, and
            ' every sub-row below copies the same Tag, so a reader of Tag sees the parent voucher
            ' for sub-rows too. When unapproved vouchers are excluded, the query has already
            ' dropped them, so each row is added in the default colour.
            If ReportFilters.Item(16) <> "Y" Then

                tmpListItem = New ListViewItem(tmpMastItems)
                tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"

                MastList.Items.Add(tmpListItem)

            Else
                ' With unapproved vouchers included, a vchaproval of 0 sends the row to the maroon
                ' branch, and any other value keeps the default colour.
                If rsCompany.Fields("Vchaproval").Value <> 0 Then

                    tmpListItem = New ListViewItem(tmpMastItems)
                    tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"

                    MastList.Items.Add(tmpListItem)

                Else

                    tmpListItem = New ListViewItem(tmpMastItems)
                    tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                    tmpListItem.ForeColor = Color.Maroon

                    MastList.Items.Add(tmpListItem)

                End If

            End If
            ' Resets the buffer before the detail sub-rows so they do not repeat the main row's
            ' values. Sub-rows write only cell 3 and padding, which leaves every later cell blank.
            For tmpcnt As Integer = 0 To MastList.Columns.Count - 1
                tmpMastItems(tmpcnt) = ""
            Next tmpcnt
            '================== For Printing Serial No,Batch No,Parameters ================

            If ReportFilters.Item(11) = "Y" Then
                ' Serial numbers for this item in this voucher, limited to the report's date
                ' range. A green heading row appears only when at least one row is returned. Each
                ' serial with a nonzero vchtype then becomes a chocolate row.
                Dim templateSql As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsCompany.Fields("mastercode1").Value & " and vchtype=" & 26 & " and vchcode=" & rsCompany.Fields("vchcode").Value & ""
                Dim tempFilterstr As String

                tempFilterstr = templateSql & "  and dated >= " & FormatedDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters.Item(7)), 0, False) & "  "

                Dim rsTran1A As ADODB.Recordset

                rsTran1A = New ADODB.Recordset
                rsTran1A = QueryExecutor.RunSqlQueryReturn(tempFilterstr, 1)
                Dim iL1 As Integer

                ' The heading text sits in the Item Name cell, and cells 0 to 2 are blank so the
                ' heading lines up under the main row.
                If rsTran1A.RecordCount > 0 Then
                    tmpMastItems(0) = ""
                    tmpMastItems(1) = ""
                    tmpMastItems(2) = ""
                    tmpMastItems(3) = "***** serial no. wise details *****"
                    ' The padding mirrors the fixed layout: an optional location cell, a single
                    ' space in Sales Type and blanks after it. The remaining quantity and optional
                    ' cells are already blank from the reset.
                    ColCount = 4

                    If ReportFilters.Item(9) = "Y" Then
                        tmpMastItems(ColCount) = ""
                        ColCount = ColCount + 1
                    End If
                    tmpMastItems(ColCount) = " " : ColCount = ColCount + 1
                    tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    If ReportFilters.Item(10) = "Y" Then
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    End If

                    tmpListItem = New ListViewItem(tmpMastItems)
                    tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                    tmpListItem.ForeColor = Color.Green
                    MastList.Items.Add(tmpListItem)
                End If
                While Not rsTran1A.EOF
                    ' Rows whose vchtype is 0 are skipped and produce no sub-row, though they
                    ' still count toward the heading check above.
                    If rsTran1A.Fields("vchtype").Value <> 0 Then
                        For iL1 = 0 To 2
                            tmpMastItems(iL1) = ""
                        Next iL1
                        ' Negative quantities are printed negated, so -3 and 3 both appear as
                        ' 3.00. The v3 value follows, rounded to 2 places, only when price columns
                        ' are shown.
                        If rsTran1A.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(10) = "Y" Then
                                tmpMastItems(3) = rsTran1A.Fields("serialno").Value & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("v3").Value, 2)
                            Else
                                tmpMastItems(3) = rsTran1A.Fields("serialno").Value & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("mainqty").Value, 2)
                            End If
                        Else
                            If ReportFilters.Item(10) = "Y" Then
                                tmpMastItems(3) = rsTran1A.Fields("serialno").Value & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("v3").Value, 2)
                            Else
                                tmpMastItems(3) = rsTran1A.Fields("serialno").Value & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("mainqty").Value * -1, 2)
                            End If
                        End If
                        ' ColCount restarts at 4 for every sub-row because cells before it were
                        ' written directly and the padding is recomputed.
                        ColCount = 4


                        If ReportFilters.Item(9) = "Y" Then
                            tmpMastItems(ColCount) = ""
                            ColCount = ColCount + 1
                        End If

                        tmpMastItems(ColCount) = " " : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        If ReportFilters.Item(10) = "Y" Then
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        End If

                        tmpListItem = New ListViewItem(tmpMastItems)
                        tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                        tmpListItem.ForeColor = Color.Chocolate
                        MastList.Items.Add(tmpListItem)
                    End If
                    rsTran1A.MoveNext()
                End While
            End If

            '=================== For Item Wise Batch Details ==========================
            If ReportFilters.Item(12) = "Y" Then

                ' Batch rows are matched on batchdetails.mastercode2 against the item code, with
                ' the same voucher, type and date limits as the serial rows.
                Dim templateSql As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsCompany.Fields("mastercode1").Value & " and vchtype=" & 26 & " and vchcode=" & rsCompany.Fields("vchcode").Value & ""
                Dim tempFilterstr As String

                tempFilterstr = templateSql & "  and dated >= " & FormatedDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters.Item(7)), 0, False) & "  "

                Dim rsTran1A As ADODB.Recordset

                rsTran1A = New ADODB.Recordset
                rsTran1A = QueryExecutor.RunSqlQueryReturn(tempFilterstr, 1)
                Dim iL1 As Integer

                If rsTran1A.RecordCount > 0 Then
                    tmpMastItems(0) = ""
                    tmpMastItems(1) = ""
                    tmpMastItems(2) = ""
                    tmpMastItems(3) = "***** Batch wise details *****"
                    ColCount = 4

                    If ReportFilters.Item(9) = "Y" Then '===== For Showing Location Name
                        tmpMastItems(ColCount) = ""
                        ColCount = ColCount + 1
                    End If
                    tmpMastItems(ColCount) = " " : ColCount = ColCount + 1
                    tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    If ReportFilters.Item(10) = "Y" Then
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    End If

                    tmpListItem = New ListViewItem(tmpMastItems)
                    tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                    tmpListItem.ForeColor = Color.Green
                    MastList.Items.Add(tmpListItem)
                End If
                While Not rsTran1A.EOF
                    If rsTran1A.Fields("vchtype").Value <> 0 Then
                        For iL1 = 0 To 2
                            tmpMastItems(iL1) = ""
                        Next iL1
                        ' The sign test runs on the StringConversion result compared with 0. The
                        ' printed quantity uses CompanyInfo.QtyDecimal places, while serial rows
                        ' round to 2.
                        If StringConversion(rsTran1A.Fields("mainqty").Value, CompanyInfo.QtyDecimal) >= 0 Then
                            If ReportFilters.Item(10) = "Y" Then
                                tmpMastItems(3) = rsTran1A.Fields("batchno").Value & " " & Space(5) & " " & StringConversion(rsTran1A.Fields("mainqty").Value, CompanyInfo.QtyDecimal) & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("v3").Value, 2)
                            Else
                                tmpMastItems(3) = rsTran1A.Fields("batchno").Value & " " & Space(5) & " " & StringConversion(rsTran1A.Fields("mainqty").Value, CompanyInfo.QtyDecimal)
                            End If
                        Else
                            If ReportFilters.Item(10) = "Y" Then
                                tmpMastItems(3) = rsTran1A.Fields("batchno").Value & " " & Space(5) & " " & StringConversion(rsTran1A.Fields("mainqty").Value * -1, CompanyInfo.QtyDecimal) & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("v3").Value, 2)
                            Else
                                tmpMastItems(3) = rsTran1A.Fields("batchno").Value & " " & Space(5) & " " & StringConversion(rsTran1A.Fields("mainqty").Value * -1, CompanyInfo.QtyDecimal)
                            End If
                        End If
                        ColCount = 4

                        If ReportFilters.Item(9) = "Y" Then '===== For Showing Location Name
                            tmpMastItems(ColCount) = ""
                            ColCount = ColCount + 1
                        End If
                        tmpMastItems(ColCount) = " " : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        If ReportFilters.Item(10) = "Y" Then
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        End If

                        tmpListItem = New ListViewItem(tmpMastItems)
                        tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                        tmpListItem.ForeColor = Color.Chocolate
                        MastList.Items.Add(tmpListItem)
                    End If
                    rsTran1A.MoveNext()
                End While
            End If

            If ReportFilters.Item(13) = "Y" Then
                Dim tmppara As Object

                ' A ParameterConfigType of 0 on the item's parent group makes the lookup use the
                ' parameterconfig rows stored under itemgrpcode -1. Any other value uses the rows
                ' for the item's own parent group. mtmpSQl can be reused because the grouping
                ' query has already run.
                If mGlobalReports.LoadItemGrpMaster(cGlobalReports.MasterCode2ParGrpCode(rsCompany.Fields("mastercode1").Value)).ParameterConfigType = 0 Then
                    mtmpSQl = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    mtmpSQl = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsCompany.Fields("mastercode1").Value & ")"
                End If

                Dim SrsMastItems As ADODB.Recordset
                SrsMastItems = New ADODB.Recordset
                SrsMastItems = QueryExecutor.RunSqlQueryReturn(mtmpSQl, 1)
                ' For each configuration row, the item's parameter details in this voucher are
                ' fetched and listed under a green heading. Two configuration rows list the same
                ' details twice.
                While Not SrsMastItems.EOF

                    ' Only cells 0 to 7 are reset here. Later cells keep the blanks left by the
                    ' earlier reset of the buffer.
                    For Cnt = 0 To 7
                        tmpMastItems(Cnt) = ""
                    Next Cnt

                    ' numberofparameter decides how many label and value pairs are printed. A
                    ' value of 2 gives P1(p1 caption) : para1 name , P2(p2 caption) : para2 name ,
                    ' Qty : quantity(unit).
                    tmppara = SrsMastItems.Fields("numberofparameter").Value

                    Dim TemplateSQL As String
                    ' munit is the name of the master referenced by the item's own v1 column,
                    ' printed in brackets after each quantity.
                    TemplateSQL = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsCompany.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsCompany.Fields("mastercode1").Value
                    TemplateSQL = TemplateSQL & " and vchcode=" & rsCompany.Fields("Vchcode").Value & " and vchtype=" & 26 & " "
                    Dim tempStr As String
                    tempStr = TemplateSQL & "  and dated >= " & FormatedDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters.Item(7)), 0, False) & "  "


                    Dim srsparameterdata As ADODB.Recordset
                    srsparameterdata = New ADODB.Recordset

                    srsparameterdata = QueryExecutor.RunSqlQueryReturn(tempStr, 1)
                    ' The heading row is added only when the details query returns rows, so a
                    ' configuration with no matching details adds nothing.
                    If srsparameterdata.RecordCount > 0 Then
                        tmpMastItems(0) = ""
                        tmpMastItems(1) = ""
                        tmpMastItems(2) = ""
                        tmpMastItems(3) = "***** Parameter wise details *****"
                        ColCount = 4

                        If ReportFilters.Item(9) = "Y" Then
                            tmpMastItems(ColCount) = ""
                            ColCount = ColCount + 1
                        End If
                        tmpMastItems(ColCount) = " " : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        If ReportFilters.Item(10) = "Y" Then
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        End If

                        tmpListItem = New ListViewItem(tmpMastItems)
                        tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                        tmpListItem.ForeColor = Color.Green
                        MastList.Items.Add(tmpListItem)

                        While Not srsparameterdata.EOF
                            tmpMastItems(0) = ""
                            tmpMastItems(1) = ""
                            tmpMastItems(2) = ""
                            ' The sign test picks whether mainqty is printed as stored or negated.
                            ' The parameter text is otherwise the same in both branches.
                            If StringConversion(srsparameterdata.Fields("mainqty").Value, CompanyInfo.QtyDecimal) >= 0 Then
                                If tmppara = 1 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value, CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                ElseIf tmppara = 2 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , P2(" & SrsMastItems.Fields("p2").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para2").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value, CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                ElseIf tmppara = 3 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , P2(" & SrsMastItems.Fields("p2").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para2").Value) & " , P3(" & SrsMastItems.Fields("p3").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para3").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value, CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                ElseIf tmppara = 4 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , P2(" & SrsMastItems.Fields("p2").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para2").Value) & " , P3(" & SrsMastItems.Fields("p3").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para3").Value) & " , P4(" & SrsMastItems.Fields("p4").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para4").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value, CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                ElseIf tmppara = 5 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , P2(" & SrsMastItems.Fields("p2").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para2").Value) & " , P3(" & SrsMastItems.Fields("p3").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para3").Value) & " , P4(" & SrsMastItems.Fields("p4").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para4").Value) & " , P5(" & SrsMastItems.Fields("p5").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para5").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value, CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                End If
                            Else
                                If tmppara = 1 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value * (-1), CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                ElseIf tmppara = 2 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , P2(" & SrsMastItems.Fields("p2").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para2").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value * (-1), CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                ElseIf tmppara = 3 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , P2(" & SrsMastItems.Fields("p2").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para2").Value) & " , P3(" & SrsMastItems.Fields("p3").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para3").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value * (-1), CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                ElseIf tmppara = 4 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , P2(" & SrsMastItems.Fields("p2").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para2").Value) & " , P3(" & SrsMastItems.Fields("p3").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para3").Value) & " , P4(" & SrsMastItems.Fields("p4").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para4").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value * (-1), CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                ElseIf tmppara = 5 Then
                                    tmpMastItems(3) = "P1(" & SrsMastItems.Fields("p1").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para1").Value) & " , P2(" & SrsMastItems.Fields("p2").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para2").Value) & " , P3(" & SrsMastItems.Fields("p3").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para3").Value) & " , P4(" & SrsMastItems.Fields("p4").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para4").Value) & " , P5(" & SrsMastItems.Fields("p5").Value & ")" & " : " & cGlobalReports.MasterParameterCode2Name(srsparameterdata.Fields("para5").Value) & " , Qty : " & StringConversion(srsparameterdata.Fields("mainqty").Value * (-1), CompanyInfo.QtyDecimal) & "(" & srsparameterdata.Fields("munit").Value & ")"
                                End If
                            End If

                            ' The same padding as the other sub-rows, so the parameter text stays
                            ' in the Item Name column.
                            ColCount = 4
                            If ReportFilters.Item(9) = "Y" Then
                                tmpMastItems(ColCount) = ""
                                ColCount = ColCount + 1
                            End If
                            tmpMastItems(ColCount) = " " : ColCount = ColCount + 1
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                            If ReportFilters.Item(10) = "Y" Then
                                tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                                tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                            End If

                            tmpListItem = New ListViewItem(tmpMastItems)
                            tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                            tmpListItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(tmpListItem)
                            ' Advances the details recordset. The outer loop then moves to the
                            ' next configuration row.
                            srsparameterdata.MoveNext()


                        End While
                    End If
                    SrsMastItems.MoveNext()
                End While
            End If

            'For MRP Wise details

            If ReportFilters.Item(14) = "Y" Then

                ' MRP rows for this item in this voucher within the date range, keyed on itemcode
                ' like the serial rows.
                Dim templateSql As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsCompany.Fields("mastercode1").Value & " and vchtype=" & 26 & " and vchcode=" & rsCompany.Fields("vchcode").Value & " "
                Dim tempFilterstr As String

                tempFilterstr = templateSql & "  and dated >= " & FormatedDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters.Item(7)), 0, False) & "  "

                Dim rsTran1A As ADODB.Recordset

                rsTran1A = New ADODB.Recordset
                rsTran1A = QueryExecutor.RunSqlQueryReturn(tempFilterstr, 1)
                Dim iL1 As Integer



                ' The green heading row is added only when the MRP query returns at least one row.
                If rsTran1A.RecordCount > 0 Then
                    tmpMastItems(0) = ""
                    tmpMastItems(1) = ""
                    tmpMastItems(2) = ""
                    tmpMastItems(3) = "***** MRP wise details *****"
                    ColCount = 4

                    If ReportFilters.Item(9) = "Y" Then '===== For Showing Location Name
                        tmpMastItems(ColCount) = ""
                        ColCount = ColCount + 1
                    End If
                    tmpMastItems(ColCount) = " " : ColCount = ColCount + 1
                    tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    If ReportFilters.Item(10) = "Y" Then
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                    End If

                    tmpListItem = New ListViewItem(tmpMastItems)
                    tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                    tmpListItem.ForeColor = Color.Green
                    MastList.Items.Add(tmpListItem)
                End If

                While Not rsTran1A.EOF

                    If rsTran1A.Fields("vchtype").Value <> 0 Then
                        For iL1 = 0 To 2
                            tmpMastItems(iL1) = ""
                        Next iL1
                        If StringConversion(rsTran1A.Fields("mainqty").Value, CompanyInfo.QtyDecimal) >= 0 Then
                            If ReportFilters.Item(10) = "Y" Then
                                ' The MRP value gets a MRP: prefix, then the quantity at
                                ' CompanyInfo.QtyDecimal places. When prices are shown, v3 rounded
                                ' to 2 places follows.
                                tmpMastItems(3) = "MRP:" & rsTran1A.Fields("mrp").Value & " " & Space(5) & " " & StringConversion(rsTran1A.Fields("mainqty").Value, CompanyInfo.QtyDecimal) & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("v3").Value, 2)

                            Else
                                tmpMastItems(3) = "MRP:" & rsTran1A.Fields("mrp").Value & " " & Space(5) & " " & StringConversion(rsTran1A.Fields("mainqty").Value, CompanyInfo.QtyDecimal)
                            End If
                        Else
                            If ReportFilters.Item(10) = "Y" Then

                                tmpMastItems(3) = "MRP:" & rsTran1A.Fields("mrp").Value & " " & Space(5) & " " & StringConversion(rsTran1A.Fields("mainqty").Value * -1, CompanyInfo.QtyDecimal) & " " & Space(5) & " " & RndNumeric(rsTran1A.Fields("v3").Value, 2)

                            Else
                                tmpMastItems(3) = "MRP:" & rsTran1A.Fields("mrp").Value & " " & Space(5) & " " & StringConversion(rsTran1A.Fields("mainqty").Value * -1, CompanyInfo.QtyDecimal)
                            End If
                        End If
                        ' The padding keeps the MRP text in the Item Name column, exactly as in
                        ' the serial and batch sub-rows.
                        ColCount = 4

                        If ReportFilters.Item(9) = "Y" Then '===== For Showing Location Name
                            tmpMastItems(ColCount) = ""
                            ColCount = ColCount + 1
                        End If
                        tmpMastItems(ColCount) = " " : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        If ReportFilters.Item(10) = "Y" Then
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                            tmpMastItems(ColCount) = "" : ColCount = ColCount + 1
                        End If

                        tmpListItem = New ListViewItem(tmpMastItems)
                        tmpListItem.Tag = rsCompany.Fields("Vchcode").Value & ";" & 26 & ";" & rsCompany.Fields("seriescode").Value & ";"
                        tmpListItem.ForeColor = Color.Chocolate
                        MastList.Items.Add(tmpListItem)
                    End If
                    rsTran1A.MoveNext()
                End While
            End If


            ' Moves to the next detail row only after all of this row's sub-rows have been added,
            ' so sub-rows sit directly under their main row.
            rsCompany.MoveNext()
        Loop
        ' PrintTotalFooter receives the list and the per-column totals, and its result replaces
        ' the caller's array through the ByRef parameter.
        Throw_Total_Footer = PrintTotalFooter(MastList, Throw_Total_Footer)

        ' The same closing steps as the early exit: both flags are left True, the progress bar is
        ' hidden and DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.ReportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region


End Class
