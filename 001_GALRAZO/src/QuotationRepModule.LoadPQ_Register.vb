' Builds a register of voucher type 27 lines in a ListView from a SQL query assembled out of the
' ReportFilters array and shared branch settings. Each returned line becomes one row, and its
' cells follow the same column order that was added earlier in the same call. Flags in
' ReportFilters add location, price, optional-field and purchase-bill columns. They also add
' detail rows under each line for serial numbers, batches, parameters and MRP. Column sums build
' up in Throw_Total_Footer by column index and go to TotalLvtotals at the end, while the shared
' flags reportAbort and tmpentercnt control early stop and completion.
Imports BL
Imports System.Text.RegularExpressions

Partial Public Class QuotationRepModule
    ''' <summary>
    ''' Fills MastList and the header labels from ReportFilters, read by fixed index. Index 0 is the
    ''' item scope mode (ONE, ALL, GROUP, SELECTED, CATEGORY); 1 and 2 are the group or item or
    ''' category name; 3 and 4 are the purchase-type mode and name; 5 is the series name; 6 and 7
    ''' are the from and to dates; 8 is the item column name. Indexes 9 to 17 are "Y" flags that add
    ''' columns or detail rows. Every argument is ByRef, so the caller sees the changes to
    ''' ReportReload and Throw_Total_Footer.
    ''' </summary>
    Sub LoadPQ_Register(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The local copy of the company date type constant. Comp_CompanyDateType is compared with
        ' it to choose between DateToString and a plain dd-MM-yyyy format, both for the header
        ' dates and for each row's date cell.
        Const FinFromTo As String = CompanyDateTypeAD
        ' Loaded only when optional fields are requested for one named series. It is read again
        ' when the purchase-bill rows skip optional cells, and there only in the branch that is
        ' reached when a single series was chosen.
        Dim optFld As ConfigurationInfo.udtVoucherSeriesConfig
        ' Counts main rows for the progress bar. The detail sections overwrite it, and the value
        ' saved in mainreccount puts it back before the next main row.
        Dim reccount As Long
        '===================PURCHASE QUOTATION REGISTER==================
        If RefreshReport.Checked = True And ReportReload = True Then
            ' The skip path sets the same completion flags as the normal end of the method, so the
            ' caller cannot tell which of the two paths ran. The list contents and the footer
            ' totals are not touched.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages so that the hidden progress bar is repainted
            ' before control goes back to the caller.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        ' From here on the list is rebuilt from nothing. All items and columns are removed first,
        ' so the column indexes used later start again at 0.
        LableHading.Text = "Purchase Quotation Register"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Called before any cells or totals are written, and called a second time once the main
        ' query text is complete.
        DefineHeadersHeights(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' A branch restriction on seriescode. It is appended to the query that is sent, so every
        ' main row comes only from the series codes of the chosen branch.
        Dim AdditionalConditionStr1 As String = ""
        ' "ALL" adds no branch restriction. For any other branch name, the ReportBranchGroup value
        ' "ONE" or "GROUP" selects the second argument of BranchSeriesCodes. Any other group value
        ' leaves the string empty, so no branch filter is applied.
        If ReportBranchName <> "ALL" Then
            If ReportBranchGroup = "ONE" Then
                ' BranchSeriesCodes returns the text placed inside "seriescode in ( ... )", so it
                ' must be a list that the database accepts there.
                AdditionalConditionStr1 = AdditionalConditionStr1 & " and seriescode in (" & BranchSeriesCodes(ReportBranchName, False) & " ) "
            ElseIf ReportBranchGroup = "GROUP" Then
                AdditionalConditionStr1 = AdditionalConditionStr1 & " and seriescode in (" & BranchSeriesCodes(ReportBranchName, True) & " ) "
            End If
        End If

        Dim qrystr As String = "select * from (select mastercode1,srno,(select name from master1 where code=tran2.mastercode1) as pname"
        qrystr = qrystr & " from tran2 where trantype in (1,1001)   and vchtype=27 "

        If ReportFilters.Item(0) = "ONE" Then
            qrystr = qrystr & " and mastercode1 in (" & MasterData.MasterName2Code((ReportFilters.Item(2)), 6, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "ALL" Then
            qrystr = qrystr & " "
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            qrystr = qrystr & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code((ReportFilters.Item(1)), 5, 0) & ") and m.mastertype=6)"
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            qrystr = qrystr & " and mastercode1 in (" & TempSelectedItem & ")"
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            qrystr = qrystr & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code((ReportFilters.Item(2)), 121, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        End If
        If ReportFilters.Item(5) = "--All Series--" Then
            qrystr = qrystr & ""
        Else
            qrystr = qrystr & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(5)), 27) & "  "
        End If
        qrystr = qrystr & "  and dated >= " & ConDateH(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & ConDateH(CDate(ReportFilters.Item(7)), 0, False) & "  " & AdditionalConditionStr1 & ""
        qrystr = qrystr & " group by mastercode1,srno ) as v order by srno,pname"
        Dim MasterItemRs As New ADODB.Recordset
        Dim MasterItem() As String
        MasterItemRs = myquery.RunSqlQueryReturn(qrystr, 1)
        ReDim MasterItem(MasterItemRs.RecordCount)
        Dim abcount As Integer = 0
        If MasterItemRs.RecordCount > 0 Then
            For abcount = 0 To MasterItemRs.RecordCount - 1
                MasterItem(abcount) = MasterItemRs.Fields("pname").Value
                MasterItemRs.MoveNext()
            Next
        End If
        ' The fixed columns always come first, in this order. For example, with location and price
        ' both on, the indexes are Date 0, Vch No 1, Party Name 2, Item Name 3, Location 4,
        ' Purchases Type 5, Quantity 6, Unit 7, Price 8 and Amount 9. The row-building loop moves
        ' tmpcol through the same sequence, so this order and the cell order must be changed
        ' together.
        MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
        ' The Location column is present only when filter 9 is "Y". Every later column index
        ' shifts by one when it is absent. The row code and each detail section test the same flag
        ' so that their cells stay aligned.
        If ReportFilters.Item(9) = "Y" Then
            MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        End If
        ' Purchases Type and Quantity come straight after Item Name or Location. With location
        ' off, Quantity sits at index 5, and that is also the index its total is stored under in
        ' Throw_Total_Footer.
        MastList.Columns.Add("Purchases Type", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        ' Price and Amount are added together when filter 10 is "Y". The row code fills both or
        ' neither, and stores a running total for each under its own column index.
        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' The twenty flags start False. Each one decides three things for its field: whether a
        ' column is added, whether a subquery for that field is put in the main query, and whether
        ' a cell is filled in each row.
        Dim OpShow1, OpShow2, OpShow3, OpShow4, OpShow5, OpShow6, OpShow7, OpShow8, OpShow9, OpShow10, OpShow11, OpShow12, _
        OpShow13, OpShow14, OpShow15, OpShow16, OpShow17, OpShow18, OpShow19, OpShow20 As Boolean
        ' The captions are set only for fields whose flag is True, and they become the column
        ' header text when the optional columns are added below.
        Dim OPCaption1, OPCaption2, OPCaption3, OPCaption4, OPCaption5, OPCaption6, OPCaption7, OPCaption8, OPCaption9, OPCaption10, _
        OPCaption11, OPCaption12, OPCaption13, OPCaption14, OPCaption15, OPCaption16, OPCaption17, OPCaption18, OPCaption19, _
        OPCaption20 As String
        ' Filter 16 turns optional fields on. Without it, no flag is set, so no optional columns,
        ' subqueries or cells appear, and the purchase-bill rows skip no cells for them.
        If ReportFilters.Item(16) = "Y" Then
            ' With every series selected, no single series configuration applies. All twenty
            ' fields are shown, each with a generic caption.
            If ReportFilters.Item(5) = "--All Series--" Then
                OpShow1 = True
                OpShow2 = True
                OpShow3 = True
                OpShow4 = True
                OpShow5 = True
                OpShow6 = True
                OpShow7 = True
                OpShow8 = True
                OpShow9 = True
                OpShow10 = True
                OpShow11 = True
                OpShow12 = True
                OpShow13 = True
                OpShow14 = True
                OpShow15 = True
                OpShow16 = True
                OpShow17 = True
                OpShow18 = True
                OpShow19 = True
                OpShow20 = True
                OPCaption1 = "Op1"
                OPCaption2 = "Op2"
                OPCaption3 = "Op3"
                OPCaption4 = "Op4"
                OPCaption5 = "Op5"
                OPCaption6 = "Op6"
                OPCaption7 = "Op7"
                OPCaption8 = "Op8"
                OPCaption9 = "Op9"
                OPCaption10 = "Op10"
                OPCaption11 = "Op11"
                OPCaption12 = "Op12"
                OPCaption13 = "Op13"
                OPCaption14 = "Op14"
                OPCaption15 = "Op15"
                OPCaption16 = "Op16"
                OPCaption17 = "Op17"
                OPCaption18 = "Op18"
                OPCaption19 = "Op19"
                OPCaption20 = "Op20"
            Else
                ' Reads the optional-window configuration of the series whose code is looked up
                ' from the chosen series name. OptFld gives how many leading fields that series
                ' uses, and udtMasterOptionalFld holds their captions.
                optFld = mychk2.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(5)), 27), "OptionalWindow", 0)

                ' OptFld n turns on the first n flags, so the fields are always a prefix of field
                ' 1 up to field n. For example, OptFld 3 shows fields 1, 2 and 3. A value of 0 or
                ' one above 20 matches no branch, so no optional field is shown.
                If optFld.OptFld = 1 Then
                    OpShow1 = True
                ElseIf optFld.OptFld = 2 Then
                    OpShow1 = True
                    OpShow2 = True
                ElseIf optFld.OptFld = 3 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                ElseIf optFld.OptFld = 4 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                ElseIf optFld.OptFld = 5 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                ElseIf optFld.OptFld = 6 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                ElseIf optFld.OptFld = 7 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                ElseIf optFld.OptFld = 8 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                ElseIf optFld.OptFld = 9 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                ElseIf optFld.OptFld = 10 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                ElseIf optFld.OptFld = 11 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                ElseIf optFld.OptFld = 12 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                ElseIf optFld.OptFld = 13 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                    OpShow13 = True
                ElseIf optFld.OptFld = 14 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                    OpShow13 = True
                    OpShow14 = True
                ElseIf optFld.OptFld = 15 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                    OpShow13 = True
                    OpShow14 = True
                    OpShow15 = True
                ElseIf optFld.OptFld = 16 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                    OpShow13 = True
                    OpShow14 = True
                    OpShow15 = True
                    OpShow16 = True
                ElseIf optFld.OptFld = 17 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                    OpShow13 = True
                    OpShow14 = True
                    OpShow15 = True
                    OpShow16 = True
                    OpShow17 = True
                ElseIf optFld.OptFld = 18 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                    OpShow13 = True
                    OpShow14 = True
                    OpShow15 = True
                    OpShow16 = True
                    OpShow17 = True
                    OpShow18 = True
                ElseIf optFld.OptFld = 19 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                    OpShow13 = True
                    OpShow14 = True
                    OpShow15 = True
                    OpShow16 = True
                    OpShow17 = True
                    OpShow18 = True
                    OpShow19 = True
                ElseIf optFld.OptFld = 20 Then
                    OpShow1 = True
                    OpShow2 = True
                    OpShow3 = True
                    OpShow4 = True
                    OpShow5 = True
                    OpShow6 = True
                    OpShow7 = True
                    OpShow8 = True
                    OpShow9 = True
                    OpShow10 = True
                    OpShow11 = True
                    OpShow12 = True
                    OpShow13 = True
                    OpShow14 = True
                    OpShow15 = True
                    OpShow16 = True
                    OpShow17 = True
                    OpShow18 = True
                    OpShow19 = True
                    OpShow20 = True
                End If

                ' The caption array is zero-based, so field n takes its caption from element n -
                ' 1. Only elements for enabled fields are read.
                If OpShow1 = True Then OPCaption1 = optFld.udtMasterOptionalFld(0).Caption
                If OpShow2 = True Then OPCaption2 = optFld.udtMasterOptionalFld(1).Caption
                If OpShow3 = True Then OPCaption3 = optFld.udtMasterOptionalFld(2).Caption
                If OpShow4 = True Then OPCaption4 = optFld.udtMasterOptionalFld(3).Caption
                If OpShow5 = True Then OPCaption5 = optFld.udtMasterOptionalFld(4).Caption
                If OpShow6 = True Then OPCaption6 = optFld.udtMasterOptionalFld(5).Caption
                If OpShow7 = True Then OPCaption7 = optFld.udtMasterOptionalFld(6).Caption
                If OpShow8 = True Then OPCaption8 = optFld.udtMasterOptionalFld(7).Caption
                If OpShow9 = True Then OPCaption9 = optFld.udtMasterOptionalFld(8).Caption
                If OpShow10 = True Then OPCaption10 = optFld.udtMasterOptionalFld(9).Caption
                If OpShow11 = True Then OPCaption11 = optFld.udtMasterOptionalFld(10).Caption
                If OpShow12 = True Then OPCaption12 = optFld.udtMasterOptionalFld(11).Caption
                If OpShow13 = True Then OPCaption13 = optFld.udtMasterOptionalFld(12).Caption
                If OpShow14 = True Then OPCaption14 = optFld.udtMasterOptionalFld(13).Caption
                If OpShow15 = True Then OPCaption15 = optFld.udtMasterOptionalFld(14).Caption
                If OpShow16 = True Then OPCaption16 = optFld.udtMasterOptionalFld(15).Caption
                If OpShow17 = True Then OPCaption17 = optFld.udtMasterOptionalFld(16).Caption
                If OpShow18 = True Then OPCaption18 = optFld.udtMasterOptionalFld(17).Caption
                If OpShow19 = True Then OPCaption19 = optFld.udtMasterOptionalFld(18).Caption
                If OpShow20 = True Then OPCaption20 = optFld.udtMasterOptionalFld(19).Caption
            End If

            ' The optional columns are added in field order after the price columns. Each one is
            ' 100 wide and left aligned. The row loop fills the cells in the same order, one per
            ' enabled flag, so the columns and cells line up.
            If OpShow1 = True Then MastList.Columns.Add(OPCaption1, 100, HorizontalAlignment.Left)
            If OpShow2 = True Then MastList.Columns.Add(OPCaption2, 100, HorizontalAlignment.Left)
            If OpShow3 = True Then MastList.Columns.Add(OPCaption3, 100, HorizontalAlignment.Left)
            If OpShow4 = True Then MastList.Columns.Add(OPCaption4, 100, HorizontalAlignment.Left)
            If OpShow5 = True Then MastList.Columns.Add(OPCaption5, 100, HorizontalAlignment.Left)
            If OpShow6 = True Then MastList.Columns.Add(OPCaption6, 100, HorizontalAlignment.Left)
            If OpShow7 = True Then MastList.Columns.Add(OPCaption7, 100, HorizontalAlignment.Left)
            If OpShow8 = True Then MastList.Columns.Add(OPCaption8, 100, HorizontalAlignment.Left)
            If OpShow9 = True Then MastList.Columns.Add(OPCaption9, 100, HorizontalAlignment.Left)
            If OpShow10 = True Then MastList.Columns.Add(OPCaption10, 100, HorizontalAlignment.Left)
            If OpShow11 = True Then MastList.Columns.Add(OPCaption11, 100, HorizontalAlignment.Left)
            If OpShow12 = True Then MastList.Columns.Add(OPCaption12, 100, HorizontalAlignment.Left)
            If OpShow13 = True Then MastList.Columns.Add(OPCaption13, 100, HorizontalAlignment.Left)
            If OpShow14 = True Then MastList.Columns.Add(OPCaption14, 100, HorizontalAlignment.Left)
            If OpShow15 = True Then MastList.Columns.Add(OPCaption15, 100, HorizontalAlignment.Left)
            If OpShow16 = True Then MastList.Columns.Add(OPCaption16, 100, HorizontalAlignment.Left)
            If OpShow17 = True Then MastList.Columns.Add(OPCaption17, 100, HorizontalAlignment.Left)
            If OpShow18 = True Then MastList.Columns.Add(OPCaption18, 100, HorizontalAlignment.Left)
            If OpShow19 = True Then MastList.Columns.Add(OPCaption19, 100, HorizontalAlignment.Left)
            If OpShow20 = True Then MastList.Columns.Add(OPCaption20, 100, HorizontalAlignment.Left)
        End If

        ' The three purchase-bill columns are always last. Their cells are filled only by the
        ' purchase-bill rows, which first skip over every column that comes before them.
        If ReportFilters.Item(15) = "Y" Then
            MastList.Columns.Add("Purchase Bill Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Purchase Bill No.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Desc. Of Goods", 100, HorizontalAlignment.Right)

        End If

        ' Details view with grid lines and full-row selection shows the cells of tmpStr as
        ' separate columns. ApplyListViewSetting runs once all columns exist and before any row is
        ' added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ApplyListViewSetting("PurchaseQuotationRegister", MastList)
        ' One buffer of 51 cells is reused for every row. The widest layout needs 4 fixed cells,
        ' plus location, plus 3, plus 2 price cells, plus 20 optional cells, plus 3 bill cells,
        ' which is 33 and fits.
        Dim tmpStr(50) As String
        ' The write position inside tmpStr. Each section resets it to the first cell it fills and
        ' moves it forward one cell per column. The main row, the blank cells of each detail row
        ' and the purchase-bill row all advance it in the same column order.
        Dim tmpcol As Integer = 0

        ' The main query sums v145 as qty and v151 as amt for each group defined at the end of the
        ' query. AccountName is the name of the master whose code is the voucher header's v1.
        qrystr = "select dated,vchcode,vchno,mastercode1,sum(v145) as qty,sum(v151) as amt,seriescode,srno,(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName"
        ' The item text comes from a master1 column named by filter 8. ColumnIdentifier allows
        ' only an identifier-shaped name to reach the query text. mcname comes from mastercode2,
        ' and unit is the name of the v4 master with mastertype 8.
        qrystr = qrystr & ",(select " & ColumnIdentifier(ReportFilters.Item(8)) & " from master1 where code=tran2.mastercode1) as IName,(select name from master1 where code=tran2.mastercode2) as mcname,(select name from master1 as m where m.code=tran2.v4 and m.mastertype=8) as unit "
        ' SalePurType is the header's v3 code, and it is turned into a name per row. The
        ' purchase-type filter below also matches on tran1 v3.
        qrystr = qrystr & ",(select t.v3 from tran1 as t where t.vchcode=tran2.vchcode) as SalePurType"
        ' vchaproval reads header column v40 for the same voucher and series. When filter 17 is
        ' "Y", a value of 0 colours the row.
        qrystr = qrystr & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"
        ' Each enabled flag adds one column aliased opfN from vchotherinfo for the voucher. The
        ' row loop reads those aliases only under the same flags, so a field not selected here is
        ' never read.
        If OpShow1 = True Then qrystr = qrystr & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
        If OpShow2 = True Then qrystr = qrystr & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
        If OpShow3 = True Then qrystr = qrystr & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
        If OpShow4 = True Then qrystr = qrystr & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
        If OpShow5 = True Then qrystr = qrystr & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
        If OpShow6 = True Then qrystr = qrystr & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
        If OpShow7 = True Then qrystr = qrystr & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
        If OpShow8 = True Then qrystr = qrystr & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
        If OpShow9 = True Then qrystr = qrystr & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
        If OpShow10 = True Then qrystr = qrystr & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
        If OpShow11 = True Then qrystr = qrystr & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
        If OpShow12 = True Then qrystr = qrystr & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
        If OpShow13 = True Then qrystr = qrystr & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
        If OpShow14 = True Then qrystr = qrystr & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
        If OpShow15 = True Then qrystr = qrystr & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
        If OpShow16 = True Then qrystr = qrystr & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
        If OpShow17 = True Then qrystr = qrystr & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
        If OpShow18 = True Then qrystr = qrystr & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
        If OpShow19 = True Then qrystr = qrystr & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
        If OpShow20 = True Then qrystr = qrystr & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"

        ' Restricts the lines to trantype 1 or 1001 and vchtype 27. The detail queries use the
        ' same vchtype 27 literal, and so do the row tags.
        qrystr = qrystr & " from tran2 where trantype in (1,1001)    and vchtype=27 "

        ' Item scope: ONE matches the named item's code, GROUP matches items whose parentgrp is
        ' the named group and whose mastertype is 6, SELECTED uses the shared TempSelectedItem
        ' list, and CATEGORY matches items in mastercategory for the named category. Each branch
        ' adds the purchase-type condition when filter 3 is "ONE". A mode outside these five adds
        ' neither condition.
        If ReportFilters.Item(0) = "ONE" Then
            qrystr = qrystr & " and mastercode1 in (" & MasterData.MasterName2Code((ReportFilters.Item(2)), 6, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "ALL" Then
            qrystr = qrystr & " "
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            qrystr = qrystr & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code((ReportFilters.Item(1)), 5, 0) & ") and m.mastertype=6)"
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' TempSelectedItem is inserted as it stands inside "in ( ... )". It must already hold
            ' a list of item codes set up before this method is called.
            qrystr = qrystr & " and mastercode1 in (" & TempSelectedItem & ")"
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            qrystr = qrystr & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code((ReportFilters.Item(2)), 121, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code((ReportFilters.Item(4)), 14, 0) & "))"
            End If
        End If
        ' The literal "--All Series--" means no series condition. Any other name is turned into a
        ' series code and matched exactly.
        If ReportFilters.Item(5) = "--All Series--" Then
            qrystr = qrystr & ""
        Else
            qrystr = qrystr & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(5)), 27) & "  "
        End If
        ' Both date bounds are inclusive, and the branch restriction built at the start is
        ' appended here. The detail queries repeat the same date bounds with the same ConDateH
        ' conversion.
        qrystr = qrystr & "   and dated >= " & ConDateH(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & ConDateH(CDate(ReportFilters.Item(7)), 0, False) & "  " & AdditionalConditionStr1 & ""
        ' Grouping by dated, vchcode, vchno, mastercode1, seriescode, mastercode2, v4 and srno
        ' gives one row per item line per location and unit in a voucher. The rows are ordered by
        ' date, then voucher number, then voucher code.
        qrystr = qrystr & "    group by dated,vchcode,vchno,mastercode1,seriescode ,mastercode2,v4,srno  order by dated,vchno,vchcode"
        '==================2nd
        DefineHeadersHeights(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The header labels repeat the chosen filters. The item label follows the same five modes
        ' as the query, and any other mode leaves the text that DefineHeadersHeights left there.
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
        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header3.Text = "Purchases Type : " & ReportFilters.Item(4)
        Else
            Lbl_Header3.Text = "Purchases Type : All"
        End If
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)
        ' The header dates use the same choice between DateToString and dd-MM-yyyy as the rows,
        ' which depends on whether the company date type equals FinFromTo.
        If Comp_CompanyDateType = FinFromTo Then
            Lbl_Header5.Text = "From : " & DateToString(CDate(ReportFilters.Item(6))) & " To : " & DateToString(CDate(ReportFilters.Item(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If
        Dim MasterItemRs1 As New ADODB.Recordset
        ' The row loop below divides by RecordCount for the progress value. It reads each field by
        ' name, so every alias chosen above must stay as it is.
        MasterItemRs1 = myquery.RunSqlQueryReturn(qrystr, 1)
        ' reccount is shared state; the detail sections below reset it, and it is restored after
        ' them. The percentage is reccount / RecordCount * 100, and ProgressBar.Value accepts only
        ' 0 to 100, so this relies on the recordset reporting its true count. For example, the 3rd
        ' of 12 rows gives 25.
        reccount = 1
        ' Each pass writes one main row, then the detail rows that its flags request, all tagged
        ' with the same voucher. The recordset moves forward only at the end of the pass.
        While MasterItemRs1.EOF = False
            ' reportAbort is polled once per main row, and also once per bill row further down.
            ' The method sets it True when it finishes, so the caller has to set it back to False
            ' before the next load, or the loop stops at the first row. Stopping this way skips
            ' the totals and the final cleanup.
            If reportAbort = True Then
                Exit Sub
            Else
                PrgressBar.Value = CInt((reccount / MasterItemRs1.RecordCount) * 100)
                reccount = reccount + 1
            End If
            ' Keeps the progress counter for this main row, because the detail sections reset
            ' reccount to 1. It is put back just before the next row.
            Dim mainreccount As Integer = reccount
            Dim s As Integer
            ' Blanks every cell that has a column, so values left by the previous row or its
            ' detail rows do not show in this row.
            For s = 0 To MastList.Columns.Count - 1
                tmpStr(s) = ""
            Next

            ' Rows use the same date-type choice as the header labels, either DateToString or the
            ' dd-MM-yyyy format.
            If Comp_CompanyDateType = FinFromTo Then
                tmpStr(0) = DateToString(CDate(MasterItemRs1.Fields("dated").Value))
            Else
                tmpStr(0) = Format(MasterItemRs1.Fields("dated").Value, "dd-MM-yyyy")
            End If

            ' The voucher number is trimmed. Cells 2 and 3 take the party name and the item text
            ' that the main query looked up.
            tmpStr(1) = Trim(CStr(MasterItemRs1.Fields("vchno").Value))
            tmpStr(2) = MasterItemRs1.Fields("AccountName").Value
            tmpStr(3) = MasterItemRs1.Fields("Iname").Value
            tmpcol = 4
            ' tmpcol starts at 4 and moves one step for each column in the order they were added.
            ' With location off, the purchase type goes into cell 4 and the quantity into cell 5.
            If ReportFilters.Item(9) = "Y" Then
                tmpStr(tmpcol) = MasterItemRs1.Fields("mcname").Value
                tmpcol = tmpcol + 1
            End If
            ' A voucher with no header v3 shows "___" instead of a purchase-type name. Both
            ' branches move tmpcol forward, so the later cells stay in place.
            If IsDBNull(MasterItemRs1.Fields("SalePurType").Value) Then
                tmpStr(tmpcol) = "___"
                tmpcol = tmpcol + 1
            Else
                tmpStr(tmpcol) = MasterData.MasterCode2Name(CLng(MasterItemRs1.Fields("SalePurType").Value))
                tmpcol = tmpcol + 1
            End If
            ' The quantity cell is formatted with the company's quantity decimals. Its total is
            ' kept in Throw_Total_Footer under the same index as the Quantity column.
            tmpStr(tmpcol) = Rs2No(CStr(MasterItemRs1.Fields("qty").Value), myCompInv.QtyDecimal)
            ' An empty or blank footer entry is set to 0 first, so CDbl on the next line has a
            ' number to convert. For example, a first quantity of 4 makes the entry 0 + 4 = 4.
            If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                Throw_Total_Footer(tmpcol) = 0
            End If
            ' Each row adds its unrounded qty to the running total, and RsrndF with 2 is applied
            ' after every addition. For example, 4 plus 2.5 gives 6.5.
            Throw_Total_Footer(tmpcol) = RsrndF(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MasterItemRs1.Fields("qty").Value), 2)
            tmpcol = tmpcol + 1
            tmpStr(tmpcol) = MasterItemRs1.Fields("unit").Value
            tmpcol = tmpcol + 1
            ' Price is amt divided by qty and passed through RsrndF with 2. For example, amt 250
            ' and qty 4 give 62.5. The Price total adds up these per-row prices, and the Amount
            ' total adds up the raw amt values.
            If ReportFilters.Item(10) = "Y" Then
                tmpStr(tmpcol) = RsrndF(CDbl(MasterItemRs1.Fields("amt").Value / MasterItemRs1.Fields("qty").Value), 2)
                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                    Throw_Total_Footer(tmpcol) = 0
                End If
                Throw_Total_Footer(tmpcol) = RsrndF(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MasterItemRs1.Fields("amt").Value / MasterItemRs1.Fields("qty").Value), 2)
                tmpcol = tmpcol + 1

                ' The Amount cell uses the company's currency decimal places, while its footer
                ' total is passed through RsrndF with 2.
                tmpStr(tmpcol) = RsrndF(CDbl(MasterItemRs1.Fields("amt").Value), myCompBasic.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                    Throw_Total_Footer(tmpcol) = 0
                End If
                Throw_Total_Footer(tmpcol) = RsrndF(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MasterItemRs1.Fields("amt").Value), 2)
                tmpcol = tmpcol + 1
            End If
            ' Each enabled optional field fills one cell with the name that MasterOptFldCode2Name
            ' returns for the stored code. A null value leaves the cell blank, but tmpcol still
            ' moves forward so the next field stays under its own column.
            If OpShow1 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf1").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf1").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow2 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf2").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf2").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow3 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf3").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf3").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow4 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf4").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf4").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow5 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf5").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf5").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow6 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf6").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf6").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow7 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf7").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf7").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow8 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf8").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf8").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow9 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf9").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf9").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow10 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf10").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf10").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow11 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf11").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf11").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow12 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf12").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf12").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow13 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf13").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf13").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow14 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf14").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf14").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow15 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf15").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf15").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow16 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf16").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf16").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow17 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf17").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf17").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow18 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf18").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf18").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow19 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf19").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf19").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            If OpShow20 = True Then
                If IsDBNull(MasterItemRs1.Fields("opf20").Value) = False Then
                    tmpStr(tmpcol) = MasterData.MasterOptFldCode2Name(CStr(MasterItemRs1.Fields("opf20").Value))
                End If
                tmpcol = tmpcol + 1
            End If
            ' When filter 17 is "Y", rows whose v40 is 0 are drawn in maroon. All other rows keep
            ' the default colour.
            If ReportFilters.Item(17) = "Y" Then
                If MasterItemRs1.Fields("vchaproval").Value = 0 Then
                    Dim lvwitem As ListViewItem
                    lvwitem = New ListViewItem(tmpStr)
                    ' Every row, main or detail, carries the tag "vchcode;27;seriescode;", so
                    ' clicking any row leads back to its voucher. For example, voucher 1045 in
                    ' series 3 gives "1045;27;3;".
                    lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                    lvwitem.ForeColor = Color.Maroon
                    MastList.Items.Add(lvwitem)
                Else
                    Dim lvwitem As ListViewItem
                    lvwitem = New ListViewItem(tmpStr)
                    lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                    MastList.Items.Add(lvwitem)
                End If
            Else
                Dim lvwitem As ListViewItem
                lvwitem = New ListViewItem(tmpStr)
                lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                MastList.Items.Add(lvwitem)
            End If
            ' Blanks the cells again after the main row, so the detail rows start from empty cells
            ' and only column 3 carries text.
            For s = 0 To MastList.Columns.Count - 1
                tmpStr(s) = ""
            Next
            ' Serial numbers for this item in this voucher are read from itemserialnumer within
            ' the same date range. They appear as a caption row followed by one row per serial.
            If ReportFilters.Item(11) = "Y" Then
                '==================================for Serial no

                Dim mystr As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & MasterItemRs1.Fields("mastercode1").Value & _
                        " and vchtype=" & 27 & " and vchcode=" & MasterItemRs1.Fields("vchcode").Value & _
                        ""
                mystr = mystr & "  and dated >= " & ConDateH(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & ConDateH(CDate(ReportFilters.Item(7)), 0, False) & "  "
                Dim BillItemdetailrs As New ADODB.Recordset
                BillItemdetailrs = myquery.RunSqlQueryReturn(mystr, 1)
                ' Resets the shared counter. The main loop puts back its own value from
                ' mainreccount before moving on.
                reccount = 1
                ' The green caption row is added only when serials exist. Its text sits in the
                ' Item Name column, and the other fixed cells are written blank along the same
                ' column walk as the main row.
                If BillItemdetailrs.RecordCount > 0 Then
                    tmpStr(0) = ""
                    tmpStr(1) = ""
                    tmpStr(2) = ""
                    tmpStr(3) = "***** serial no. wise details *****"
                    tmpcol = 4

                    If ReportFilters.Item(9) = "Y" Then
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                    End If
                    tmpStr(tmpcol) = " "
                    tmpcol = tmpcol + 1
                    tmpStr(tmpcol) = ""
                    tmpcol = tmpcol + 1
                    tmpStr(tmpcol) = ""
                    tmpcol = tmpcol + 1
                    If ReportFilters.Item(10) = "Y" Then
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1

                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                    End If

                    Dim lvwitem As ListViewItem
                    lvwitem = New ListViewItem(tmpStr)
                    lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                    lvwitem.ForeColor = Color.Green
                    MastList.Items.Add(lvwitem)
                End If
                ' Only rows with a non-zero vchtype produce a detail line, drawn in chocolate. The
                ' rest are skipped but still passed over by MoveNext.
                While BillItemdetailrs.EOF = False
                    If BillItemdetailrs.Fields("vchtype").Value <> 0 Then
                        tmpStr(0) = ""
                        tmpStr(1) = ""
                        tmpStr(2) = ""
                        ' Column 3 joins the serial number and the quantity formatted with the
                        ' quantity decimals. When prices are shown it also adds v3 passed through
                        ' RsrndF with 2. Each gap is seven spaces: one, then five from Space, then
                        ' one.
                        If BillItemdetailrs.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(10) = "Y" Then
                                tmpStr(3) = BillItemdetailrs.Fields("serialno").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal) & " " & Space(5) & " " & RsrndF(CDbl(BillItemdetailrs.Fields("v3").Value), 2)
                            Else
                                tmpStr(3) = BillItemdetailrs.Fields("serialno").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal)
                            End If
                        Else
                            If ReportFilters.Item(10) = "Y" Then
                                tmpStr(3) = BillItemdetailrs.Fields("serialno").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal) & " " & Space(5) & " " & RsrndF(CDbl(BillItemdetailrs.Fields("v3").Value), 2)
                            Else
                                tmpStr(3) = BillItemdetailrs.Fields("serialno").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal)
                            End If
                        End If
                        tmpcol = 4
                        If ReportFilters.Item(9) = "Y" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If
                        tmpStr(tmpcol) = " "
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        If ReportFilters.Item(10) = "Y" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1

                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If

                        Dim lvwitem As ListViewItem
                        lvwitem = New ListViewItem(tmpStr)
                        lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                        lvwitem.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvwitem)
                    End If
                    BillItemdetailrs.MoveNext()
                End While

            End If
            ' Batch details come from batchdetails, where the item code is matched against
            ' mastercode2 rather than itemcode. Apart from that, the caption row, the non-zero
            ' vchtype rule and the cell layout follow the serial section.
            If ReportFilters.Item(12) = "Y" Then
                '=================================for Batch  Details
                Dim mystr As String = ("select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & MasterItemRs1.Fields("mastercode1").Value & _
                       " and vchtype=" & 27 & " and vchcode=" & MasterItemRs1.Fields("vchcode").Value & " ")
                mystr = mystr & "  and dated >= " & ConDateH(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & ConDateH(CDate(ReportFilters.Item(7)), 0, False) & "  "
                Dim BillItemdetailrs As New ADODB.Recordset
                BillItemdetailrs = myquery.RunSqlQueryReturn(mystr, 1)
                reccount = 1
                If BillItemdetailrs.RecordCount > 0 Then
                    tmpStr(0) = ""
                    tmpStr(1) = ""
                    tmpStr(2) = ""
                    tmpStr(3) = "***** Batch wise details *****"
                    tmpcol = 4

                    If ReportFilters.Item(9) = "Y" Then
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                    End If
                    tmpStr(tmpcol) = " "
                    tmpcol = tmpcol + 1
                    tmpStr(tmpcol) = ""
                    tmpcol = tmpcol + 1
                    tmpStr(tmpcol) = ""
                    tmpcol = tmpcol + 1
                    If ReportFilters.Item(10) = "Y" Then
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1

                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                    End If

                    Dim lvwitem As ListViewItem
                    lvwitem = New ListViewItem(tmpStr)
                    lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                    lvwitem.ForeColor = Color.Green
                    MastList.Items.Add(lvwitem)
                End If

                ' Each batch row puts the batch number and the formatted quantity into column 3,
                ' and adds v3 when prices are shown. It is drawn in chocolate with the same
                ' voucher tag.
                While BillItemdetailrs.EOF = False
                    If BillItemdetailrs.Fields("vchtype").Value <> 0 Then
                        tmpStr(0) = ""
                        tmpStr(1) = ""
                        tmpStr(2) = ""
                        If BillItemdetailrs.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(10) = "Y" Then
                                tmpStr(3) = BillItemdetailrs.Fields("batchno").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal) & " " & Space(5) & " " & RsrndF(CDbl(BillItemdetailrs.Fields("v3").Value), 2)
                            Else
                                tmpStr(3) = BillItemdetailrs.Fields("batchno").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal)
                            End If
                        Else
                            If ReportFilters.Item(10) = "Y" Then
                                tmpStr(3) = BillItemdetailrs.Fields("batchno").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal) & " " & Space(5) & " " & RsrndF(CDbl(BillItemdetailrs.Fields("v3").Value), 2)
                            Else
                                tmpStr(3) = BillItemdetailrs.Fields("batchno").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal)
                            End If
                        End If
                        tmpcol = 4
                        If ReportFilters.Item(9) = "Y" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If
                        tmpStr(tmpcol) = " "
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        If ReportFilters.Item(10) = "Y" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1

                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If

                        Dim lvwitem As ListViewItem
                        lvwitem = New ListViewItem(tmpStr)
                        lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                        lvwitem.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvwitem)
                    End If
                    BillItemdetailrs.MoveNext()
                End While

            End If
            ' Parameter details use the parameter configuration of the item's group to label up to
            ' twelve values that are stored for each item line in itemparameterdetails.
            If ReportFilters.Item(13) = "Y" Then
                '=================================for parameterized stock
                Dim qrystr1 As String
                ' When the item group's ParameterConfigType is 0, the configuration row stored
                ' under item group code -1 is used. Otherwise the row for the item's own parent
                ' group is used.
                If mymasterconfig.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(CLng(MasterItemRs1.Fields("mastercode1").Value))).ParameterConfigType = 0 Then
                    qrystr1 = "select numberofparameter, p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12  from parameterconfig where itemgrpcode in(-1)"
                Else
                    qrystr1 = "select numberofparameter, p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12  from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterItemRs1.Fields("mastercode1").Value & ")"
                End If
                Dim ParameterConfigRs As New ADODB.Recordset
                ParameterConfigRs = myquery.RunSqlQueryReturn(qrystr1, 1)
                Dim nopara As Integer = 0
                Dim tmprs As New ADODB.Recordset
                ' Runs once for each configuration row returned, and each pass queries and lists
                ' the item's parameter rows again. No configuration row means no parameter output
                ' for this item.
                While ParameterConfigRs.EOF = False
                    For i As Integer = 0 To MastList.Columns.Count - 1
                        tmpStr(i) = ""
                    Next
                    ' numberofparameter decides how many of the pairs P1 to P12 are written. For
                    ' example, 2 gives "P1(caption) : name , P2(caption) : name , Qty :
                    ' quantity(unit)".
                    nopara = ParameterConfigRs.Fields("numberofparameter").Value
                    ' munit is the name of the master whose code is the item's v1. It is shown in
                    ' brackets after each parameter quantity.
                    Dim strsqlqry As String = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12 , " & _
                        " mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & MasterItemRs1.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & MasterItemRs1.Fields("mastercode1").Value & ""
                    strsqlqry = strsqlqry & " and vchcode=" & MasterItemRs1.Fields("Vchcode").Value & " and vchtype=" & 27 & " "
                    strsqlqry = strsqlqry & "  and dated >= " & ConDateH(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & ConDateH(CDate(ReportFilters.Item(7)), 0, False) & "  "
                    tmprs = myquery.RunSqlQueryReturn(strsqlqry, 1)
                    ' The green caption row is added only when parameter rows exist, and the
                    ' caption row comes before all of them.
                    If tmprs.RecordCount > 0 Then
                        tmpStr(0) = ""
                        tmpStr(1) = ""
                        tmpStr(2) = ""
                        ' The parameter caption row clears only cells 0 to 7 and does not use
                        ' tmpcol.
                        tmpStr(3) = "***** Parameter wise details *****"
                        tmpStr(4) = ""
                        tmpStr(5) = ""
                        tmpStr(6) = ""
                        tmpStr(7) = ""
                        Dim lvwitem As ListViewItem
                        lvwitem = New ListViewItem(tmpStr)
                        lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                        lvwitem.ForeColor = Color.Green
                        MastList.Items.Add(lvwitem)
                        While tmprs.EOF = False
                            tmpStr(0) = ""
                            tmpStr(1) = ""
                            tmpStr(2) = ""
                            ' The sign test is made on the quantity after Rs2No formats it. When
                            ' it is below zero, the Else branch builds the text instead.
                            If Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) >= 0 Then
                                If nopara = 1 Then
                                    ' Each parameter value is shown by its name from
                                    ' MasterParameterCode2Name, after its caption from the
                                    ' configuration row. The quantity follows, formatted with the
                                    ' company's quantity decimals.
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 2 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 3 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 4 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 5 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 6 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 7 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 8 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 9 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & ", " & "P9(" & ParameterConfigRs.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para9").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 10 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & " , " & "P9(" & ParameterConfigRs.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para9").Value)) & "  , " & "P10(" & ParameterConfigRs.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para10").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 11 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & " , " & "P9(" & ParameterConfigRs.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para9").Value)) & "  , " & "P10(" & ParameterConfigRs.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para10").Value)) & "   , " & "P11(" & ParameterConfigRs.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para11").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 12 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & " , " & "P9(" & ParameterConfigRs.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para9").Value)) & "  , " & "P10(" & ParameterConfigRs.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para10").Value)) & "   , " & "P11(" & ParameterConfigRs.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para11").Value)) & " , " & "P12(" & ParameterConfigRs.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para12").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                End If
                            Else
                                If nopara = 1 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value * -1), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 2 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value * -1), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 3 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value * -1), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 4 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value * -1), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 5 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value * -1), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 6 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 7 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 8 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 9 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & ", " & "P9(" & ParameterConfigRs.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para9").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 10 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & " , " & "P9(" & ParameterConfigRs.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para9").Value)) & "  , " & "P10(" & ParameterConfigRs.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para10").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 11 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & " , " & "P9(" & ParameterConfigRs.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para9").Value)) & "  , " & "P10(" & ParameterConfigRs.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para10").Value)) & "   , " & "P11(" & ParameterConfigRs.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para11").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                ElseIf nopara = 12 Then
                                    tmpStr(3) = "P1(" & ParameterConfigRs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para1").Value)) & " , " & "P2(" & ParameterConfigRs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para2").Value)) & " , " & "P3(" & ParameterConfigRs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para3").Value)) & " , " & "P4(" & ParameterConfigRs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para4").Value)) & " , " & "P5(" & ParameterConfigRs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para5").Value)) & " , " & "P6(" & ParameterConfigRs.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para6").Value)) & "  , " & "P7(" & ParameterConfigRs.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para7").Value)) & " , " & "P8(" & ParameterConfigRs.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para8").Value)) & " , " & "P9(" & ParameterConfigRs.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para9").Value)) & "  , " & "P10(" & ParameterConfigRs.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para10").Value)) & "   , " & "P11(" & ParameterConfigRs.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para11").Value)) & " , " & "P12(" & ParameterConfigRs.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(tmprs.Fields("para12").Value)) & ", Qty : " & Rs2No(CStr(tmprs.Fields("mainqty").Value), myCompInv.QtyDecimal) & "(" & tmprs.Fields("munit").Value & ")"
                                End If
                            End If

                            Dim lvwitem2 As ListViewItem
                            lvwitem2 = New ListViewItem(tmpStr)
                            lvwitem2.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                            lvwitem2.ForeColor = Color.Chocolate
                            ' Each parameter row is drawn in chocolate and carries the voucher
                            ' tag. Unlike the serial, batch and MRP sections, every returned row
                            ' is listed, with no vchtype test.
                            MastList.Items.Add(lvwitem2)
                            tmprs.MoveNext()
                        End While
                    End If
                    ParameterConfigRs.MoveNext()
                End While
            End If
            ' MRP details come from itemmrpwisedetails for the item and voucher, again with a
            ' caption row only when rows exist, and detail rows only where vchtype is non-zero.
            If ReportFilters.Item(14) = "Y" Then
                '=============================MRP Wise Details
                Dim mystr As String = ("select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & MasterItemRs1.Fields("mastercode1").Value & _
                       " and vchtype=" & 27 & " and vchcode=" & MasterItemRs1.Fields("vchcode").Value & " ")
                mystr = mystr & "  and dated >= " & ConDateH(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & ConDateH(CDate(ReportFilters.Item(7)), 0, False) & "  "
                Dim BillItemdetailrs As New ADODB.Recordset
                BillItemdetailrs = myquery.RunSqlQueryReturn(mystr, 1)
                reccount = 1
                If BillItemdetailrs.RecordCount > 0 Then
                    tmpStr(0) = ""
                    tmpStr(1) = ""
                    tmpStr(2) = ""
                    tmpStr(3) = "***** MRP wise details *****"
                    tmpcol = 4

                    If ReportFilters.Item(9) = "Y" Then
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                    End If
                    tmpStr(tmpcol) = " "
                    tmpcol = tmpcol + 1
                    tmpStr(tmpcol) = ""
                    tmpcol = tmpcol + 1
                    tmpStr(tmpcol) = ""
                    tmpcol = tmpcol + 1
                    If ReportFilters.Item(10) = "Y" Then
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1

                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                    End If

                    Dim lvwitem As ListViewItem
                    lvwitem = New ListViewItem(tmpStr)
                    lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                    lvwitem.ForeColor = Color.Green
                    MastList.Items.Add(lvwitem)

                End If
                While BillItemdetailrs.EOF = False
                    If BillItemdetailrs.Fields("vchtype").Value <> 0 Then

                        tmpStr(0) = ""
                        tmpStr(1) = ""
                        tmpStr(2) = ""
                        ' Column 3 starts with "MRP:" and the MRP value, followed by the formatted
                        ' quantity. When prices are shown it ends with v3 passed through RsrndF
                        ' with 2, and the seven-space gaps match the serial rows.
                        If BillItemdetailrs.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(10) = "Y" Then
                                tmpStr(3) = "MRP:" & BillItemdetailrs.Fields("mrp").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal) & " " & Space(5) & " " & RsrndF(CDbl(BillItemdetailrs.Fields("v3").Value), 2)
                            Else
                                tmpStr(3) = "MRP:" & BillItemdetailrs.Fields("mrp").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal)
                            End If
                        Else
                            If ReportFilters.Item(10) = "Y" Then
                                tmpStr(3) = "MRP:" & BillItemdetailrs.Fields("mrp").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal) & " " & Space(5) & " " & RsrndF(CDbl(BillItemdetailrs.Fields("v3").Value), 2)
                            Else
                                tmpStr(3) = "MRP:" & BillItemdetailrs.Fields("mrp").Value & " " & Space(5) & " " & Rs2No(CStr(BillItemdetailrs.Fields("mainqty").Value), myCompInv.QtyDecimal)
                            End If
                        End If
                        tmpcol = 4
                        If ReportFilters.Item(9) = "Y" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If
                        tmpStr(tmpcol) = " "
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        If ReportFilters.Item(10) = "Y" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1

                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If

                        Dim lvwitem As ListViewItem
                        lvwitem = New ListViewItem(tmpStr)
                        lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                        lvwitem.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvwitem)
                    End If
                    BillItemdetailrs.MoveNext()
                End While
            End If
            ' Purchase-bill fields come from the voucher header in Tran1, one row per header row
            ' returned, and are placed under the three bill columns added last.
            If ReportFilters.Item(15) = "Y" Then

                tmpcol = 0
                Dim billstr As String = "select PurcBillNo,PurcBillDate,PurcDesofGoods from Tran1  where vchtype=" & 27 & " and vchcode=" & MasterItemRs1.Fields("vchcode").Value & ""
                billstr = billstr & "  and dated >= " & ConDateH(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & ConDateH(CDate(ReportFilters.Item(7)), 0, False) & "  "
                Dim billrs As New ADODB.Recordset
                billrs = myquery.RunSqlQueryReturn(billstr, 1)
                reccount = 1
                ' Each bill row polls reportAbort again, so a long bill list can also be stopped.
                ' Stopping here also skips the totals and cleanup at the end.
                While billrs.EOF = False
                    If reportAbort = True Then
                        Exit Sub
                    Else
                        ' The bill row walks every earlier column, writing blanks, so the bill
                        ' values land under their own headers. For example, with location, price
                        ' and three optional fields, the bill date goes into cell 13.
                        tmpcol = 0
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        If ReportFilters.Item(9) = "Y" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        If ReportFilters.Item(10) = "Y" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1

                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If
                        ' With optional fields on, one cell is skipped here for each optional
                        ' column that was added: all 20 for every series, else the series' OptFld.
                        If ReportFilters.Item(16) = "Y" And ReportFilters.Item(5) = "--All Series--" Then
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            tmpStr(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        ElseIf ReportFilters.Item(16) = "Y" And optFld.OptFld >= 1 And optFld.OptFld <= 20 Then
                            For s = 1 To optFld.OptFld
                                tmpStr(tmpcol) = ""
                                tmpcol = tmpcol + 1
                            Next
                        End If
                        ' A null bill date becomes an empty cell. The bill number and description
                        ' are converted with CStr as they are.
                        If IsDBNull(billrs.Fields("PurcBillDate").Value) = False Then
                            tmpStr(tmpcol) = CStr(billrs.Fields("PurcBillDate").Value)
                        Else
                            tmpStr(tmpcol) = ""
                        End If
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = CStr(billrs.Fields("PurcBillNo").Value)
                        tmpcol = tmpcol + 1
                        tmpStr(tmpcol) = CStr(billrs.Fields("PurcDesofGoods").Value)
                        tmpcol = tmpcol + 1
                        Dim lvwitem As ListViewItem
                        lvwitem = New ListViewItem(tmpStr)
                        lvwitem.Tag = MasterItemRs1.Fields("Vchcode").Value & ";" & 27 & ";" & MasterItemRs1.Fields("seriescode").Value & ";"
                        ' Bill rows keep the default colour and carry the same voucher tag as the
                        ' main row above them.
                        MastList.Items.Add(lvwitem)
                    End If
                    billrs.MoveNext()
                End While
            End If
            ' Puts back the main row's progress counter after the detail sections reset it, so the
            ' next percentage continues from this row.
            reccount = mainreccount
            MasterItemRs1.MoveNext()
        End While
        ' TotalLvtotals receives the list and the per-column running totals, and its result
        ' replaces the footer array that the caller holds.
        Throw_Total_Footer = TotalLvtotals(MastList, Throw_Total_Footer)
        ' A finished load ends with the same flags as a skipped one, so the caller has to clear
        ' reportAbort before loading again.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Takes the item-text column name from filter 8 and returns it trimmed. The value goes into
    ''' the main query text only after this check.
    ''' </summary>
    Private Function ColumnIdentifier(ByVal value As Object) As String
        Dim columnName As String = Trim(CStr(value))
        ' The name must begin with a letter or underscore and contain only letters, digits and
        ' underscores. For example, "name" passes, while "2name" and "name x" throw
        ' ArgumentException before any query runs.
        If Not Regex.IsMatch(columnName, "^[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New ArgumentException("Invalid column name.", "value")
        End If
        Return columnName
    End Function

End Class
