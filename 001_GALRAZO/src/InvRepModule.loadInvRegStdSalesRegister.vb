' Builds an item-wise sales register in a ListView from the voucher tables, driven by a list of
' filters read by position. The method first decides whether to rebuild at all. It then lays out
' columns from the filter switches and the series' optional-field setup, and builds one SQL query
' whose selected columns follow the same switches. It walks that query's rows, filling a shared
' 41-cell buffer for each list row, and under each voucher line it can add serial, batch,
' parameter and MRP breakdown rows from their own queries. Quantity and amount totals accumulate
' in the caller's footer array, and AppGlobals.reportAbort is polled so a run can be stopped.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class InvRepModule

    ''' <summary>
    ''' Every argument is ByRef. The method writes back to ReportReload, which is set True on each
    ''' full build, and to Throw_Total_Footer, which is replaced by the array AddLastLine returns.
    ''' ReportFilters is read only by position: 0 item scope, 1 group name, 2 item or category name,
    ''' 3 and 4 sales-type scope and name, 5 series name, 6 and 7 the date range, and 8 the master1
    ''' column used as the item name. Positions 9 to 17 are Y switches for location, price, serial,
    ''' batch, parameter, MRP, optional fields, vouchers whose tran1.v40 is 0, and contact columns.
    ''' Position 18 decides whether later lines of one voucher skip rewriting the date, number and
    ''' party cells.
    ''' </summary>
    Public Sub loadInvRegStdSalesRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of main-query rows read so far. It is incremented after the progress bar
        ' is set, so the first row reports 1 / RecordCount of the way through.
        Dim RecordCounter As Long
        Dim tmpSeriesConfig As ConfigurationInfo.udtVoucherSeriesConfig
        ' One flag per optional voucher field, all False by default. They are set only when filter
        ' 15 is Y. From then on the same flags decide which caption columns are added, which opfN
        ' subqueries go into the main query and which row cells are filled, so those three stay in
        ' step.
        Dim IsOneSelect, IsTwoSelect, IsThreeSelect, IsFourSelect, IsFiveSelect, IsSixSelect, IsSevenSelect, IsEightSelect, IsNineSelect, IsTenSelect, IsElevenSelect, IsTwelveSelect, IsThirteenSelect, IsFourteenSelect, IsFifteenSelect, IsSixteenSelect, IsSeventeenSelect, IsEighteenSelect, IsNineteenSelect, IsTwentySelect As Boolean
        ' Column captions for the twenty optional fields: fixed Op1 to Op20 when every series is
        ' reported, otherwise the captions from the chosen series' configuration. A caption is
        ' read only for a field whose flag is set.
        Dim Opfield_one, Opfield_two, Opfield_three, Opfield_four, Opfield_five, Opfield_six, Opfield_seven, Opfield_eight, Opfield_nine, Opfield_ten, Opfield_eleven, Opfield_twelve, Opfield_thirteen, Opfield_fourteen, Opfield_fifteen, Opfield_sixteen, Opfield_seventeen, Opfield_eighteen, Opfield_nineteen, Opfield_twenty As String
        Dim qry As String
        Dim RS As Recordset
        Dim Records() As String

        ' A repeat call while the Refresh box is ticked and a report has already been built leaves
        ' the current list untouched. It sets the same global flags and hides the progress bar as
        ' the normal exit does, then jumps straight to ExitProc without clearing, querying or
        ' adding anything.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo ExitProc
        End If
        ' Marks that a full build has happened, so the next call with the Refresh box ticked takes
        ' the early exit above instead of rebuilding the list.
        ReportReload = True

        LableHading.Text = "Sales Register"

        ' Both items and columns are cleared because the column set built below depends on the
        ' filters and on the series configuration, so it can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        ' Called here and again just before the header texts are set. Lbl_Header2 to Lbl_Header5
        ' are given their final texts later in this method, once the main query has been built.
        LoadMultiHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        qry = "select * from (select mastercode1,srno,(select name from master1 where code=tran2.mastercode1) as pname"

        qry = qry + " from tran2 where trantype in (1,1001)  and vchtype=9 "

        ' ONE and CATEGORY take the name from index 2, and GROUP takes it from index 1. SELECTED
        ' pastes AppGlobals.TempSelectedItem straight into an IN list, so it must already be a
        ' comma-separated list of item codes. ALL, or any other value, adds no item clause. In
        ' every scope, index 3 equal to "ONE" also limits the result to vouchers whose tran1.v3 is
        ' the sales type named at index 4.
        If ReportFilters.Item(0) = "ONE" Then


            qry = qry + " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), eMasterType.Item, 0) & ")"

            If ReportFilters.Item(3) = "ONE" Then
                qry = qry + " and vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If

        ElseIf ReportFilters.Item(0) = "ALL" Then

            qry = qry & " "

            If ReportFilters.Item(3) = "ONE" Then
                qry = qry + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If

        ElseIf ReportFilters.Item(0) = "GROUP" Then

            qry = qry + " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters.Item(1), eMasterType.ItemGroup, 0) & ") and m.mastertype=6)"

            If ReportFilters.Item(3) = "ONE" Then
                qry = qry + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If

        ElseIf ReportFilters.Item(0) = "SELECTED" Then

            qry = qry + " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"

            If ReportFilters.Item(3) = "ONE" Then
                qry = qry + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If


        ElseIf ReportFilters.Item(0) = "CATEGORY" Then

            qry = qry + " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), eMasterType.Category, 0) & ")"

            If ReportFilters.Item(3) = "ONE" Then
                qry = qry + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If

        End If

        If ReportFilters.Item(5) = "--All Series--" Then
            'No Need to write anything
            qry = qry & ""
        Else
            qry = qry + " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), VchType.Sales) & "  "
        End If


        qry = qry + " and dated >= " & FormatDateTime(ReportFilters.Item(6), Microsoft.VisualBasic.DateFormat.GeneralDate, False) + "  and dated <= " & FormatDateTime(ReportFilters.Item(7), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  "


        qry = qry & " group by mastercode1,srno ) as v order by srno,pname"


        RS = New Recordset
        RS = AppGlobals.RunSqlQueryReturn(qry, 1)

        ReDim Records(RS.RecordCount)
        Dim RecordsCnt As Integer = 0
        If RS.RecordCount > 0 Then
            For RecordsCnt = 0 To RS.RecordCount - 1
                Records(RecordsCnt) = RS.Fields("pname").Value
                RS.MoveNext()
            Next
        End If

        ' Columns are added in a fixed order, and the row-filling loop mirrors that order with
        ' ColCnt. With contact, location and price switched off, the item name is at 3, sales type
        ' 4, quantity 5, unit 6, alternate quantity 7, alternate unit 8, sub quantity 9, sub unit
        ' 10, and optional fields start at 11. A column added, removed or moved here needs the
        ' same change in the loop and in every breakdown row layout.
        MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)

        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)

        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

        ' Contact columns sit between party and item, so switching them on moves every later
        ' column two places to the right. The loop and each breakdown row test the same filter 17
        ' and shift ColCnt by the same two places.
        If ReportFilters.Item(17) = "Y" Then

            MastList.Columns.Add("Contact Name", 200, HorizontalAlignment.Left)

            MastList.Columns.Add("Contact No.", 150, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

        ' The location column, when present, shifts everything from sales type onwards by one. For
        ' example, quantity moves from index 5 to 6 when contacts are off.
        If ReportFilters.Item(9) = "Y" Then
            MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Sales Type", 150, HorizontalAlignment.Left)

        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

        MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)

        MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)


        ' Price and amount follow the sub unit column. With contacts and location off they land at
        ' 11 and 12, and optional fields then start at 13.
        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' Optional-field columns are considered only when filter 15 is Y. Otherwise every
        ' IsXSelect flag keeps its False default, and no optional column, subquery or cell is
        ' produced anywhere below.
        If ReportFilters.Item(15) = "Y" Then


            ' With all series there is no single configuration to read, so all twenty fields are
            ' shown under their generic captions Op1 to Op20.
            If ReportFilters.Item(5) = "--All Series--" Then
                IsOneSelect = True
                IsTwoSelect = True
                IsThreeSelect = True
                IsFourSelect = True
                IsFiveSelect = True
                IsSixSelect = True
                IsSevenSelect = True
                IsEightSelect = True
                IsNineSelect = True
                IsTenSelect = True
                IsElevenSelect = True
                IsTwelveSelect = True
                IsThirteenSelect = True
                IsFourteenSelect = True
                IsFifteenSelect = True
                IsSixteenSelect = True
                IsSeventeenSelect = True
                IsEighteenSelect = True
                IsNineteenSelect = True
                IsTwentySelect = True
                Opfield_one = "Op1"
                Opfield_two = "Op2"
                Opfield_three = "Op3"
                Opfield_four = "Op4"
                Opfield_five = "Op5"
                Opfield_six = "Op6"
                Opfield_seven = "Op7"
                Opfield_eight = "Op8"
                Opfield_nine = "Op9"
                Opfield_ten = "Op10"
                Opfield_eleven = "Op11"
                Opfield_twelve = "Op12"
                Opfield_thirteen = "Op13"
                Opfield_fourteen = "Op14"
                Opfield_fifteen = "Op15"
                Opfield_sixteen = "Op16"
                Opfield_seventeen = "Op17"
                Opfield_eighteen = "Op18"
                Opfield_nineteen = "Op19"
                Opfield_twenty = "Op20"
            Else
                ' For one series, its configuration record is loaded. OptFld gives how many of the
                ' twenty fields that series uses, and udtMasterOptionalFld holds their captions in
                ' field order.
                tmpSeriesConfig = VoucherSeriesConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(5), VoucherType.Sales), "OptionalWindow", 0)

                ' OptFld n switches on exactly the first n fields. For example, 3 sets
                ' IsOneSelect, IsTwoSelect and IsThreeSelect, so three columns appear, captioned
                ' by udtMasterOptionalFld(0) to (2). A value of 0, below 0 or above 20 matches no
                ' branch and leaves every field off.
                If tmpSeriesConfig.OptFld = 1 Then
                    IsOneSelect = True
                ElseIf tmpSeriesConfig.OptFld = 2 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                ElseIf tmpSeriesConfig.OptFld = 3 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                ElseIf tmpSeriesConfig.OptFld = 4 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                ElseIf tmpSeriesConfig.OptFld = 5 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                ElseIf tmpSeriesConfig.OptFld = 6 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                ElseIf tmpSeriesConfig.OptFld = 7 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 8 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                ElseIf tmpSeriesConfig.OptFld = 9 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                ElseIf tmpSeriesConfig.OptFld = 10 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 11 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 12 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                ElseIf tmpSeriesConfig.OptFld = 13 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                    IsThirteenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 14 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                    IsThirteenSelect = True
                    IsFourteenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 15 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                    IsThirteenSelect = True
                    IsFourteenSelect = True
                    IsFifteenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 16 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                    IsThirteenSelect = True
                    IsFourteenSelect = True
                    IsFifteenSelect = True
                    IsSixteenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 17 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                    IsThirteenSelect = True
                    IsFourteenSelect = True
                    IsFifteenSelect = True
                    IsSixteenSelect = True
                    IsSeventeenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 18 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                    IsThirteenSelect = True
                    IsFourteenSelect = True
                    IsFifteenSelect = True
                    IsSixteenSelect = True
                    IsSeventeenSelect = True
                    IsEighteenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 19 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                    IsThirteenSelect = True
                    IsFourteenSelect = True
                    IsFifteenSelect = True
                    IsSixteenSelect = True
                    IsSeventeenSelect = True
                    IsEighteenSelect = True
                    IsNineteenSelect = True
                ElseIf tmpSeriesConfig.OptFld = 20 Then
                    IsOneSelect = True
                    IsTwoSelect = True
                    IsThreeSelect = True
                    IsFourSelect = True
                    IsFiveSelect = True
                    IsSixSelect = True
                    IsSevenSelect = True
                    IsEightSelect = True
                    IsNineSelect = True
                    IsTenSelect = True
                    IsElevenSelect = True
                    IsTwelveSelect = True
                    IsThirteenSelect = True
                    IsFourteenSelect = True
                    IsFifteenSelect = True
                    IsSixteenSelect = True
                    IsSeventeenSelect = True
                    IsEighteenSelect = True
                    IsNineteenSelect = True
                    IsTwentySelect = True
                End If

                ' Captions are read only for fields that are switched on, so with OptFld 3 only
                ' entries 0 to 2 of udtMasterOptionalFld are touched.
                If IsOneSelect = True Then
                    Opfield_one = tmpSeriesConfig.udtMasterOptionalFld(0).Caption
                End If
                If IsTwoSelect = True Then
                    Opfield_two = tmpSeriesConfig.udtMasterOptionalFld(1).Caption
                End If
                If IsThreeSelect = True Then
                    Opfield_three = tmpSeriesConfig.udtMasterOptionalFld(2).Caption
                End If
                If IsFourSelect = True Then
                    Opfield_four = tmpSeriesConfig.udtMasterOptionalFld(3).Caption
                End If
                If IsFiveSelect = True Then
                    Opfield_five = tmpSeriesConfig.udtMasterOptionalFld(4).Caption
                End If
                If IsSixSelect = True Then
                    Opfield_six = tmpSeriesConfig.udtMasterOptionalFld(5).Caption
                End If
                If IsSevenSelect = True Then
                    Opfield_seven = tmpSeriesConfig.udtMasterOptionalFld(6).Caption
                End If
                If IsEightSelect = True Then
                    Opfield_eight = tmpSeriesConfig.udtMasterOptionalFld(7).Caption
                End If
                If IsNineSelect = True Then
                    Opfield_nine = tmpSeriesConfig.udtMasterOptionalFld(8).Caption
                End If
                If IsTenSelect = True Then
                    Opfield_ten = tmpSeriesConfig.udtMasterOptionalFld(9).Caption
                End If
                If IsElevenSelect = True Then
                    Opfield_eleven = tmpSeriesConfig.udtMasterOptionalFld(10).Caption
                End If
                If IsTwelveSelect = True Then
                    Opfield_twelve = tmpSeriesConfig.udtMasterOptionalFld(11).Caption
                End If
                If IsThirteenSelect = True Then
                    Opfield_thirteen = tmpSeriesConfig.udtMasterOptionalFld(12).Caption
                End If
                If IsFourteenSelect = True Then
                    Opfield_fourteen = tmpSeriesConfig.udtMasterOptionalFld(13).Caption
                End If
                If IsFifteenSelect = True Then
                    Opfield_fifteen = tmpSeriesConfig.udtMasterOptionalFld(14).Caption
                End If
                If IsSixteenSelect = True Then
                    Opfield_sixteen = tmpSeriesConfig.udtMasterOptionalFld(15).Caption
                End If
                If IsSeventeenSelect = True Then
                    Opfield_seventeen = tmpSeriesConfig.udtMasterOptionalFld(16).Caption
                End If
                If IsEighteenSelect = True Then
                    Opfield_eighteen = tmpSeriesConfig.udtMasterOptionalFld(17).Caption
                End If
                If IsNineteenSelect = True Then
                    Opfield_nineteen = tmpSeriesConfig.udtMasterOptionalFld(18).Caption
                End If
                If IsTwentySelect = True Then
                    Opfield_twenty = tmpSeriesConfig.udtMasterOptionalFld(19).Caption
                End If
            End If

            ' Each optional column is 100 wide and is added in field order. That order matches the
            ' order of the opfN subqueries and of the cells the loop fills after price and amount.
            If IsOneSelect = True Then
                MastList.Columns.Add(Opfield_one, 100, HorizontalAlignment.Left)
            End If
            If IsTwoSelect = True Then
                MastList.Columns.Add(Opfield_two, 100, HorizontalAlignment.Left)
            End If
            If IsThreeSelect = True Then
                MastList.Columns.Add(Opfield_three, 100, HorizontalAlignment.Left)
            End If
            If IsFourSelect = True Then
                MastList.Columns.Add(Opfield_four, 100, HorizontalAlignment.Left)
            End If
            If IsFiveSelect = True Then
                MastList.Columns.Add(Opfield_five, 100, HorizontalAlignment.Left)
            End If
            If IsSixSelect = True Then
                MastList.Columns.Add(Opfield_six, 100, HorizontalAlignment.Left)
            End If
            If IsSevenSelect = True Then
                MastList.Columns.Add(Opfield_seven, 100, HorizontalAlignment.Left)
            End If
            If IsEightSelect = True Then
                MastList.Columns.Add(Opfield_eight, 100, HorizontalAlignment.Left)
            End If
            If IsNineSelect = True Then
                MastList.Columns.Add(Opfield_nine, 100, HorizontalAlignment.Left)
            End If
            If IsTenSelect = True Then
                MastList.Columns.Add(Opfield_ten, 100, HorizontalAlignment.Left)
            End If
            If IsElevenSelect = True Then
                MastList.Columns.Add(Opfield_eleven, 100, HorizontalAlignment.Left)
            End If
            If IsTwelveSelect = True Then
                MastList.Columns.Add(Opfield_twelve, 100, HorizontalAlignment.Left)
            End If
            If IsThirteenSelect = True Then
                MastList.Columns.Add(Opfield_thirteen, 100, HorizontalAlignment.Left)
            End If
            If IsFourteenSelect = True Then
                MastList.Columns.Add(Opfield_fourteen, 100, HorizontalAlignment.Left)
            End If
            If IsFifteenSelect = True Then
                MastList.Columns.Add(Opfield_fifteen, 100, HorizontalAlignment.Left)
            End If
            If IsSixteenSelect = True Then
                MastList.Columns.Add(Opfield_sixteen, 100, HorizontalAlignment.Left)
            End If
            If IsSeventeenSelect = True Then
                MastList.Columns.Add(Opfield_seventeen, 100, HorizontalAlignment.Left)
            End If
            If IsEighteenSelect = True Then
                MastList.Columns.Add(Opfield_eighteen, 100, HorizontalAlignment.Left)
            End If
            If IsNineteenSelect = True Then
                MastList.Columns.Add(Opfield_nineteen, 100, HorizontalAlignment.Left)
            End If
            If IsTwentySelect = True Then
                MastList.Columns.Add(Opfield_twenty, 100, HorizontalAlignment.Left)
            End If
        End If

        'disable the sorting for listview
        disable_sorting(MastList)

        ' Details view is the ListView mode that shows the columns added above, with each row's
        ' subitems laid out under them.
        MastList.View = View.Details

        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Runs after every column, including the optional ones, has been added, and is given the
        ' report key InvRegStdSalesRegister.
        LoadLangCaptions("InvRegStdSalesRegister", MastList)

        ' Shared row buffer reused for every list row, main and breakdown alike. The widest layout
        ' is 3 voucher cells, 2 contact cells, item, location, sales type, 6 quantity and unit
        ' cells, price, amount and 20 optional fields: 36 in all, which fits within the 41 slots.
        ' At the start of each new voucher the cells up to the column count are blanked; otherwise
        ' each row overwrites only the cells it writes.
        Dim TmpArr(40) As String
        ' Unit price for one voucher line, worked out as amount divided by the displayed quantity.
        Dim TmpRate As Double
        Dim ColCnt As Integer
        Dim tmpLI1 As ListViewItem

        TmpRate = 0
        ColCnt = 0

        Dim TmpqueryString As String = ""

        ' Main query, one row per voucher line. v145, v146 and v147 are summed as the main,
        ' alternate and sub quantities, and v151 as the amount. The party name is the master1 name
        ' of tran1.v1 for the same voucher.
        TmpqueryString = "select dated,vchcode,vchno,mastercode1,sum(v145) as qty,sum(v146) as aqty,sum(v147) as sqty,sum(v151) as amt,seriescode,srno,(select name from master1 where code =(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName"

        ' Filter 8 is a master1 column name spliced in as a bracketed identifier. Any ] in it is
        ' doubled so it stays one identifier; for example, Print]Name becomes [Print]]Name].
        ' mcname is the name of mastercode2 and fills the location column. The unit subquery on v4
        ' also requires mastertype 8.
        TmpqueryString = TmpqueryString & ",(select [" & Replace(CStr(ReportFilters.Item(8)), "]", "]]") & "] from master1 where code=tran2.mastercode1) as IName,(select name from master1 where code=tran2.mastercode2) as mcname,(select name from master1 as m where m.code=tran2.v4 and m.mastertype=8) as unit "

        ' Alternate and sub units come from v7 and v10 in the same way the main unit comes from
        ' v4. A code with no matching mastertype 8 master yields NULL, which the loop shows as an
        ' empty cell.
        TmpqueryString = TmpqueryString + ",(select name from master1 as m where m.code=tran2.v7 and m.mastertype=8) as Aunit,(select name from master1 as m where m.code=tran2.v10 and m.mastertype=8) as Sunit"

        '''changed for arranging columns in proper order
        TmpqueryString = TmpqueryString & ",(select t.v3 from tran1 as t where t.vchcode=tran2.vchcode) as SalePurType"

        ' Contact name and number are selected only when filter 17 is Y, because the loop reads
        ' Contactname and Contactno only under the same test. Both look up tran1.ContactCode in
        ' master1 with mastertype 109, taking name and t18 respectively.
        If ReportFilters.Item(17) = "Y" Then

            TmpqueryString = TmpqueryString & ",( select name from master1 where  mastertype = 109 and code = (select ContactCode from tran1 where vchcode = tran2.vchcode)) as Contactname"
            TmpqueryString = TmpqueryString & ",( select t18 from master1 where  mastertype = 109 and code = (select ContactCode from tran1 where vchcode = tran2.vchcode)) as Contactno"

        End If

        ' tran1.v40 for the voucher, matched on series as well as vchcode, is read for each row to
        ' choose the row colour when filter 16 is Y.
        TmpqueryString = TmpqueryString & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"

        ' Each switched-on optional field adds an opfN column taken from vchotherinfo for the
        ' voucher. The loop reads opf1 to opf20 only under the same flags, so the query columns
        ' and the cell reads always match.
        If IsOneSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
        End If
        If IsTwoSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
        End If
        If IsThreeSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
        End If
        If IsFourSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
        End If
        If IsFiveSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
        End If
        If IsSixSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
        End If
        If IsSevenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
        End If
        If IsEightSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
        End If
        If IsNineSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
        End If
        If IsTenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
        End If
        If IsElevenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
        End If
        If IsTwelveSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
        End If
        If IsThirteenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
        End If
        If IsFourteenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
        End If
        If IsFifteenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
        End If
        If IsSixteenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
        End If
        If IsSeventeenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
        End If
        If IsEighteenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
        End If
        If IsNineteenSelect = True Then
            TmpqueryString = TmpqueryString & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
        End If
        If IsTwentySelect = True Then
            TmpqueryString = TmpqueryString & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
        End If

        TmpqueryString = TmpqueryString & " from tran2 where trantype in (1,1001)   and vchtype=9 "

        ' Unless filter 16 is Y, vouchers whose tran1.v40 is 0 are left out of the query entirely.
        ' Only the Y case ever meets such rows, and it colours them differently.
        If ReportFilters.Item(16) <> "Y" Then
            TmpqueryString = TmpqueryString & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
        End If

        ' Scope and sales-type clauses follow the rules in the comment above the earlier filter
        ' block. An unrecognised scope adds no item clause here either, so all items are reported.
        If ReportFilters.Item(0) = "ONE" Then


            TmpqueryString = TmpqueryString + " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), eMasterType.Item, 0) & ")"

            If ReportFilters.Item(3) = "ONE" Then
                TmpqueryString = TmpqueryString + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If

        ElseIf ReportFilters.Item(0) = "ALL" Then

            TmpqueryString = TmpqueryString & " "

            If ReportFilters.Item(3) = "ONE" Then
                TmpqueryString = TmpqueryString + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If

        ElseIf ReportFilters.Item(0) = "GROUP" Then

            TmpqueryString = TmpqueryString + " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters.Item(1), eMasterType.ItemGroup, 0) & ") and m.mastertype=6)"

            If ReportFilters.Item(3) = "ONE" Then
                TmpqueryString = TmpqueryString + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If

        ElseIf ReportFilters.Item(0) = "SELECTED" Then

            TmpqueryString = TmpqueryString + " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"

            If ReportFilters.Item(3) = "ONE" Then
                TmpqueryString = TmpqueryString + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If


        ElseIf ReportFilters.Item(0) = "CATEGORY" Then

            TmpqueryString = TmpqueryString + " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), eMasterType.Category, 0) & ")"

            If ReportFilters.Item(3) = "ONE" Then
                TmpqueryString = TmpqueryString + " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.Sale_Type, 0) & "))"
            End If

        End If

        ' All series adds no clause. Otherwise the series name from filter 5 is turned into a
        ' code, and rows are pinned to it with seriescode.
        If ReportFilters.Item(5) = "--All Series--" Then
            TmpqueryString = TmpqueryString & ""
        Else
            TmpqueryString = TmpqueryString + " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), VchType.Sales) & "  "
        End If


        ' Both bounds are inclusive and are passed through FormatDateTime with GeneralDate, then
        ' spliced into the SQL. The batch, parameter and MRP breakdown queries reuse the same
        ' range, but the serial query does not.
        TmpqueryString = TmpqueryString + "  and dated >= " & FormatDateTime(ReportFilters.Item(6), Microsoft.VisualBasic.DateFormat.GeneralDate, False) + "  and dated <= " & FormatDateTime(ReportFilters.Item(7), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  "


        ' Grouping by srno together with the item, location and unit codes keeps each voucher line
        ' as its own row. Ordering by date, voucher number and vchcode keeps all lines of one
        ' voucher next to each other, which the vchcode comparison in the loop depends on.
        TmpqueryString = TmpqueryString & "    group by dated,vchcode,vchno,mastercode1,seriescode ,mastercode2,v4,v7,v10,srno  order by dated,vchno,vchcode"


        ' Second call, made right before the header labels are filled from the filters below.
        LoadMultiHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = ("Item Name : " & ReportFilters.Item(2))
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = ("Item Name   : All")
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = ("Item Group : " & ReportFilters.Item(1))
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = ("Item Name   : Selected")
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = ("Item Category  : " & ReportFilters.Item(2))
        End If

        ' Any value other than ONE at index 3 is reported as All. This matches the queries, which
        ' add the sales-type clause only for ONE.
        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header3.Text = "Sales Type" & " : " & ReportFilters.Item(4)
        Else
            Lbl_Header3.Text = ("Sales Type" & " : All")
        End If

        Lbl_Header4.Text = "Series Name" & " : " & ReportFilters.Item(5)

        ' The header's date range follows the company date setting: the short-date helper when
        ' Comp_CompanyDateType equals DateTypeShortShow, otherwise a dd-MM-yyyy pattern. Row dates
        ' in the loop make the same choice.
        If AppGlobals.Comp_CompanyDateType = DateTypeShortShow Then
            Lbl_Header5.Text = "From : " & FormatDateAsShortDate(ReportFilters.Item(6)) + " To : " & FormatDateAsShortDate(ReportFilters.Item(7))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") + " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If

        ' Holds the vchcode of the previous row, and only when filter 18 is Y. It starts at -9999,
        ' so the first row is treated as a new voucher unless its vchcode equals -9999. When
        ' filter 18 is not Y it is never updated, and every row is treated as a new voucher.
        Dim DateOld As Double = -9999
        ' Index used to blank the row buffer, cell by cell up to the column count, whenever a new
        ' voucher starts.
        Dim GreaterCnt As Integer

        'Fill The Data
        Dim RS1 As Recordset
        RS1 = New Recordset
        ' Opened with the same helper and second argument as the breakdown queries. The progress
        ' calculation below divides by its RecordCount, so it relies on the recordset reporting
        ' its real row count.
        RS1 = AppGlobals.RunSqlQueryReturn(TmpqueryString, 1)

        RecordCounter = 1

        ' List repainting is suspended for the whole fill. ExitProc calls EndUpdate on both the
        ' normal finish and an abort.
        MastList.BeginUpdate()

        ' One pass per voucher line. Each pass adds the main row first and then any breakdown
        ' rows, so the breakdowns appear directly beneath their line.
        Do While Not RS1.EOF

            ' Checked once per main row, so an abort takes effect before the next voucher line,
            ' never part way through a line's breakdown rows. The jump skips AddLastLine, leaving
            ' the totals gathered so far in Throw_Total_Footer. ExitProc itself sets reportAbort
            ' to True and this method never clears it, so the caller must set it False before each
            ' run, or the loop stops at the first row.
            If AppGlobals.reportAbort Then GoTo ExitProc

            ' Percentage of rows reached. With 200 rows, the 50th row sets 25. Because
            ' RecordCounter starts at 1, the last row sets exactly 100.
            PrgressBar.Value = CInt((RecordCounter / RS1.RecordCount) * 100)   ''' 'Shows the Progress Counter
            RecordCounter = RecordCounter + 1


            ' A new voucher begins when vchcode differs from the previous row's. The buffer cells
            ' up to the column count are then blanked, and the date, voucher number and party are
            ' written, plus the contact cells when shown. ColCnt ends at 3, or at 5 with contacts,
            ' which is where the item name goes.
            If DateOld <> RS1.Fields("vchcode").Value Then
                For GreaterCnt = 0 To MastList.Columns.Count - 1
                    TmpArr(GreaterCnt) = ""
                Next
                If AppGlobals.Comp_CompanyDateType = DateTypeShortShow Then
                    TmpArr(0) = FormatDateAsShortDate(RS1.Fields("dated").Value)
                Else
                    TmpArr(0) = (Format(RS1.Fields("dated").Value, "dd-MM-yyyy"))
                End If

                TmpArr(1) = Trim(RS1.Fields("vchno").Value)

                ' A NULL party name leaves cell 2 as the blank written just above.
                If Not IsDBNull(RS1.Fields("AccountName").Value) Then
                    TmpArr(2) = RS1.Fields("AccountName").Value
                End If
                ColCnt = 3


                If ReportFilters.Item(17) = "Y" Then
                    If Not IsDBNull(RS1.Fields("Contactname").Value) Then
                        TmpArr(ColCnt) = RS1.Fields("Contactname").Value
                    End If
                    ColCnt = ColCnt + 1

                    'Count Column number

                    If Not IsDBNull(RS1.Fields("Contactno").Value) Then
                        TmpArr(ColCnt) = RS1.Fields("Contactno").Value
                    End If
                    ColCnt = ColCnt + 1
                End If

            Else
                ' Same voucher as the previous row, which can only happen when filter 18 is Y. The
                ' voucher and contact cells are not rewritten, and ColCnt jumps straight to the
                ' item column: 3, or 5 with contacts.
                ColCnt = 3
                If ReportFilters.Item(17) = "Y" Then
                    ColCnt = 5
                End If
            End If

            ' From here on, every main row, whether it starts a new voucher or not, writes the
            ' item and all following cells in column order, advancing ColCnt once per column.
            TmpArr(ColCnt) = RS1.Fields("Iname").Value
            ColCnt = ColCnt + 1

            'Count Column number
            If ReportFilters.Item(9) = "Y" Then
                ' Location is written even when NULL, as an empty string, so ColCnt advances
                ' exactly once whenever the location column exists.
                If Not IsDBNull(RS1.Fields("mcname").Value) Then
                    TmpArr(ColCnt) = RS1.Fields("mcname").Value
                    ColCnt = ColCnt + 1
                Else
                    TmpArr(ColCnt) = ""
                    ColCnt = ColCnt + 1
                End If
            End If

            ' The sales type code tran1.v3 is turned into its name. A NULL code shows as three
            ' underscores, and ColCnt advances either way.
            If IsDBNull(RS1.Fields("SalePurType").Value) Then
                TmpArr(ColCnt) = "___"
                ColCnt = ColCnt + 1
            Else
                TmpArr(ColCnt) = MasterData.MasterCode2Name(RS1.Fields("SalePurType").Value)
                ColCnt = ColCnt + 1
            End If

            ' Stored quantities are negated for display, so a line whose summed v145 is -12 shows
            ' 12 in the quantity column.
            TmpArr(ColCnt) = (FormatNumber((RS1.Fields("qty").Value * (-1)), InventorySettings.QtyDecimal))


            ' A blank footer cell is seeded with 0 before the first addition, so CDbl never
            ' receives an empty string. ColCnt here is the quantity column, so the footer index
            ' lines up with the list column.
            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                Throw_Total_Footer(ColCnt) = 0
            End If

            ' The running total is the previous footer value plus this row's negated quantity,
            ' passed through FormatValue with the quantity decimals. For example, a footer of 12
            ' and a stored row value of -3 give 15.
            Throw_Total_Footer(ColCnt) = FormatValue(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RS1.Fields("qty").Value * (-1)), InventorySettings.QtyDecimal)


            ColCnt = ColCnt + 1

            'Count Column number

            If Not IsDBNull(RS1.Fields("unit").Value) Then
                TmpArr(ColCnt) = RS1.Fields("unit").Value
            Else
                TmpArr(ColCnt) = ""
            End If
            ColCnt = ColCnt + 1

            ' Alternate quantity, two columns to the right of the main quantity, with the same
            ' negation and its own footer total.
            TmpArr(ColCnt) = (FormatNumber((RS1.Fields("Aqty").Value * (-1)), InventorySettings.QtyDecimal))

            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                Throw_Total_Footer(ColCnt) = 0
            End If

            Throw_Total_Footer(ColCnt) = FormatValue(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RS1.Fields("Aqty").Value * (-1)), InventorySettings.QtyDecimal)

            ColCnt = ColCnt + 1

            'Count Column number

            If Not IsDBNull(RS1.Fields("Aunit").Value) Then
                TmpArr(ColCnt) = RS1.Fields("Aunit").Value
            Else
                TmpArr(ColCnt) = ""
            End If
            ColCnt = ColCnt + 1

            ' Sub quantity, two columns after the alternate quantity, again negated and totalled
            ' in its own footer cell.
            TmpArr(ColCnt) = (FormatNumber((RS1.Fields("Sqty").Value * (-1)), InventorySettings.QtyDecimal))

            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                Throw_Total_Footer(ColCnt) = 0
            End If

            Throw_Total_Footer(ColCnt) = FormatValue(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RS1.Fields("Sqty").Value * (-1)), InventorySettings.QtyDecimal)

            ColCnt = ColCnt + 1

            'Count Column number

            If Not IsDBNull(RS1.Fields("Sunit").Value) Then
                TmpArr(ColCnt) = RS1.Fields("Sunit").Value
            Else
                TmpArr(ColCnt) = ""
            End If
            ColCnt = ColCnt + 1

            If ReportFilters.Item(10) = "Y" Then
                ' Price is amount divided by displayed quantity, each passed through FormatValue
                ' first. For example, an amount of 1500 with a summed quantity of -12 gives 1500 /
                ' 12 = 125, which is then formatted with the item price decimals.
                TmpRate = (FormatValue(RS1.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)) / (FormatValue((RS1.Fields("qty").Value * (-1)), InventorySettings.QtyDecimal))
                TmpArr(ColCnt) = FormatValue(TmpRate, InventorySettings.ItemPriceDecimal)

                ColCnt = ColCnt + 1

                ' Amount is shown as stored, not negated, and is added to the footer cell of the
                ' amount column. The price column gets no total.
                TmpArr(ColCnt) = FormatValue(RS1.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                'Total Amount Column
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                    Throw_Total_Footer(ColCnt) = 0

                End If

                Throw_Total_Footer(ColCnt) = FormatValue(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RS1.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                ColCnt = ColCnt + 1
            End If

            ' Optional fields are filled in the order their columns were added. A NULL value
            ' leaves the cell as it was, but ColCnt still moves on, which keeps later fields in
            ' their own columns. A non-NULL value is turned from a code into a name by
            ' MasterOptFldCode2Name.
            If IsOneSelect = True Then

                If Not IsDBNull(RS1.Fields("opf1").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf1").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsTwoSelect = True Then

                If Not IsDBNull(RS1.Fields("opf2").Value) Then

                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf2").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsThreeSelect = True Then

                If Not IsDBNull(RS1.Fields("opf3").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf3").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsFourSelect = True Then

                If Not IsDBNull(RS1.Fields("opf4").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf4").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsFiveSelect = True Then

                If Not IsDBNull(RS1.Fields("opf5").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf5").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsSixSelect = True Then

                If Not IsDBNull(RS1.Fields("opf6").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf6").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsSevenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf7").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf7").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsEightSelect = True Then

                If Not IsDBNull(RS1.Fields("opf8").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf8").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsNineSelect = True Then

                If Not IsDBNull(RS1.Fields("opf9").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf9").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsTenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf10").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf10").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsElevenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf11").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf11").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsTwelveSelect = True Then

                If Not IsDBNull(RS1.Fields("opf12").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf12").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsThirteenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf13").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf13").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsFourteenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf14").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf14").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsFifteenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf15").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf15").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsSixteenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf16").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf16").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsSeventeenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf17").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf17").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsEighteenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf18").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf18").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsNineteenSelect = True Then

                If Not IsDBNull(RS1.Fields("opf19").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf19").Value))
                End If
                ColCnt = ColCnt + 1
            End If
            If IsTwentySelect = True Then

                If Not IsDBNull(RS1.Fields("opf20").Value) Then
                    TmpArr(ColCnt) = (MasterData.MasterOptFldCode2Name(RS1.Fields("opf20").Value))
                End If
                ColCnt = ColCnt + 1
            End If

            ''***** code for new concept
            AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, RS1.Fields("srno").Value, 1, 1, 0)
            ' The buffer is first passed to AddDRTR1TomasterList1 with the voucher code and srno,
            ' then copied into a new ListViewItem whose Tag holds vchcode;seriescode;. When filter
            ' 16 is not Y, the query has already dropped vouchers with v40 equal to 0, so rows are
            ' added in the default colour.
            If ReportFilters.Item(16) <> "Y" Then
                tmpLI1 = New ListViewItem(TmpArr)
                tmpLI1.Tag = RS1.Fields("Vchcode").Value & ";" & RS1.Fields("seriescode").Value & ";"
                MastList.Items.Add(tmpLI1)
            Else
                ' Only when filter 16 is Y can v40 be 0. Such rows are drawn in maroon, while the
                ' others keep the default colour; both carry the same Tag format.
                If RS1.Fields("Vchaproval").Value <> 0 Then
                    tmpLI1 = New ListViewItem(TmpArr)
                    tmpLI1.Tag = RS1.Fields("Vchcode").Value & ";" & RS1.Fields("seriescode").Value & ";"
                    MastList.Items.Add(tmpLI1)
                Else
                    tmpLI1 = New ListViewItem(TmpArr)
                    tmpLI1.Tag = RS1.Fields("Vchcode").Value & ";" & RS1.Fields("seriescode").Value & ";"
                    tmpLI1.ForeColor = Color.Maroon
                    MastList.Items.Add(tmpLI1)
                End If
            End If
            '***** code ended here



            If ReportFilters.Item(11) = "Y" Then

                ' Serial breakdown for this line, matched on item, the sales voucher type and the
                ' voucher, with no date or srno condition.
                Dim qry2 As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & RS1.Fields("mastercode1").Value & " and vchtype=" & VoucherType.Sales & " and vchcode=" & RS1.Fields("vchcode").Value & ""
                Dim RS2 As Recordset
                RS2 = New Recordset
                RS2 = AppGlobals.RunSqlQueryReturn(qry2, 1)


                ' A green heading row is added only when serial records exist. It blanks the
                ' voucher and contact cells, puts the heading in the item column, and blanks the
                ' following columns. Like every breakdown row, its AddDRTR1TomasterList1 call
                ' passes 1 where the main row passes srno.
                If RS2.RecordCount > 0 Then

                    '******printing single row for braek down  ***

                    TmpArr(0) = ""
                    TmpArr(1) = ""
                    TmpArr(2) = ""
                    ' ColCnt restarts at 3 and moves past the two contact cells when they are
                    ' shown, so the heading lands in the item column in every layout.
                    ColCnt = 3

                    If ReportFilters.Item(17) = "Y" Then

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        'Count Column number

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If

                    TmpArr(ColCnt) = "***** serial no. wise details *****"

                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(9) = "Y" Then
                        TmpArr(ColCnt) = ("")
                        ColCnt = ColCnt + 1
                    End If
                    ' The single space goes in the sales-type column, and the next two blanks
                    ' cover quantity and unit, plus price and amount when shown. The cells after
                    ' those are not written by this row.
                    TmpArr(ColCnt) = " "
                    ColCnt = ColCnt + 1

                    'Count Column number

                    TmpArr(ColCnt) = ""
                    ColCnt = ColCnt + 1

                    TmpArr(ColCnt) = ""
                    ColCnt = ColCnt + 1

                    If ReportFilters.Item(10) = "Y" Then
                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If
                    '******end   ***

                    AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, 1, 1, 1, 0)

                    tmpLI1 = New ListViewItem(TmpArr)
                    tmpLI1.ForeColor = Color.Green
                    MastList.Items.Add(tmpLI1)

                End If

                ' Each serial record becomes a chocolate-coloured row. Records whose vchtype is 0
                ' produce no row, while the heading above depends on the full record count,
                ' including them.
                Do While Not RS2.EOF

                    If RS2.Fields("vchtype").Value <> 0 Then

                        TmpArr(0) = ""
                        TmpArr(1) = ""
                        TmpArr(2) = ""
                        ColCnt = 3


                        If ReportFilters.Item(17) = "Y" Then

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            'Count Column number

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                        ' A negative quantity is negated, so the quantity shows without a sign: -2
                        ' and 2 both print as 2. With price on, v3 is appended after the quantity,
                        ' formatted with the quantity decimals.
                        If RS2.Fields("mainqty").Value >= 0 Then

                            If ReportFilters.Item(10) = "Y" Then
                                TmpArr(ColCnt) = RS2.Fields("serialno").Value & " " & Space(5) & " " & FormatValue(RS2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & FormatValue(RS2.Fields("v3").Value, InventorySettings.QtyDecimal)
                            Else
                                TmpArr(ColCnt) = RS2.Fields("serialno").Value & " " & Space(5) & " " & FormatValue(RS2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                            End If

                        Else
                            If ReportFilters.Item(10) = "Y" Then

                                TmpArr(ColCnt) = RS2.Fields("serialno").Value & " " & Space(5) & " " & FormatValue((RS2.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & " " & Space(5) & " " & FormatValue(RS2.Fields("v3").Value, InventorySettings.QtyDecimal)

                            Else
                                TmpArr(ColCnt) = RS2.Fields("serialno").Value & " " & Space(5) & " " & FormatValue((RS2.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal)

                            End If
                        End If

                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(9) = "Y" Then
                            TmpArr(ColCnt) = ("")
                            ColCnt = ColCnt + 1
                        End If

                        TmpArr(ColCnt) = " "
                        ColCnt = ColCnt + 1


                        'Count Column number

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        If ReportFilters.Item(10) = "Y" Then
                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If


                        ' Detail rows go through the same AddDRTR1TomasterList1 call as the
                        ' heading, with the parent line's vchcode. They are then added in
                        ' chocolate and get no Tag.
                        AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, 1, 1, 1, 0)

                        tmpLI1 = New ListViewItem(TmpArr)
                        tmpLI1.ForeColor = Color.Chocolate
                        MastList.Items.Add(tmpLI1)
                    End If
                    RS2.MoveNext()
                Loop
            End If

            If ReportFilters.Item(12) = "Y" Then

                ' Batch breakdown, matched on item, voucher and this line's srno, and limited to
                ' the report's date range, so each voucher line lists only its own batches.
                Dim qry2 As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & RS1.Fields("mastercode1").Value & " and vchtype=" & VoucherType.Sales & " and vchcode=" & RS1.Fields("vchcode").Value & "  and itemsrno =  " & RS1.Fields("srno").Value
                qry2 = qry2 + "  and dated >= " & FormatDateTime(ReportFilters.Item(6), Microsoft.VisualBasic.DateFormat.GeneralDate, False) + "  and dated <= " & FormatDateTime(ReportFilters.Item(7), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  "

                Dim RS2 As Recordset
                RS2 = New Recordset
                RS2 = AppGlobals.RunSqlQueryReturn(qry2, 1)


                ' Heading row laid out exactly like the serial heading, with the batch title in
                ' the item column, and added only when batch records exist.
                If RS2.RecordCount > 0 Then

                    '******printing single row for braek down  ***

                    TmpArr(0) = ""
                    TmpArr(1) = ""
                    TmpArr(2) = ""
                    ColCnt = 3

                    If ReportFilters.Item(17) = "Y" Then
                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        'Count Column number

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If

                    TmpArr(ColCnt) = "***** Batch wise details *****"

                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(9) = "Y" Then
                        TmpArr(ColCnt) = ("")
                        ColCnt = ColCnt + 1
                    End If
                    TmpArr(ColCnt) = " "
                    ColCnt = ColCnt + 1

                    'Count Column number

                    TmpArr(ColCnt) = ""
                    ColCnt = ColCnt + 1

                    TmpArr(ColCnt) = ""
                    ColCnt = ColCnt + 1

                    If ReportFilters.Item(10) = "Y" Then
                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If
                    '******end   ***

                    AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, 1, 1, 1, 0)

                    tmpLI1 = New ListViewItem(TmpArr)
                    tmpLI1.ForeColor = Color.Green
                    MastList.Items.Add(tmpLI1)

                End If

                Do While Not RS2.EOF

                    ' Batch records whose vchtype is 0 produce no row, as in the serial breakdown.
                    If RS2.Fields("vchtype").Value <> 0 Then

                        TmpArr(0) = ""
                        TmpArr(1) = ""
                        TmpArr(2) = ""
                        ColCnt = 3


                        If ReportFilters.Item(17) = "Y" Then

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            'Count Column number

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                        ' The sign is tested on the value after formatting to the quantity
                        ' decimals, and negative values are shown negated. With price on, v3 is
                        ' appended with 2 decimals, not with the quantity decimals used for
                        ' serials.
                        If CDbl(FormatNumber(RS2.Fields("mainqty").Value, InventorySettings.QtyDecimal)) >= 0 Then

                            If ReportFilters.Item(10) = "Y" Then
                                TmpArr(ColCnt) = RS2.Fields("batchno").Value & " " & Space(5) & " " & (FormatNumber(RS2.Fields("mainqty").Value, InventorySettings.QtyDecimal)) & " " & Space(5) & " " & FormatValue(RS2.Fields("v3").Value, 2)
                            Else
                                TmpArr(ColCnt) = RS2.Fields("batchno").Value & " " & Space(5) & " " & FormatNumber(RS2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                            End If

                        Else

                            If ReportFilters.Item(10) = "Y" Then

                                TmpArr(ColCnt) = RS2.Fields("batchno").Value & " " & Space(5) & " " & (FormatNumber((RS2.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal)) & " " & Space(5) & " " & FormatValue(RS2.Fields("v3").Value, 2)

                            Else
                                TmpArr(ColCnt) = RS2.Fields("batchno").Value & " " & Space(5) & " " & (FormatNumber((RS2.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal))

                            End If

                        End If

                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(9) = "Y" Then
                            TmpArr(ColCnt) = ("")
                            ColCnt = ColCnt + 1
                        End If

                        TmpArr(ColCnt) = " "
                        ColCnt = ColCnt + 1


                        'Count Column number

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        If ReportFilters.Item(10) = "Y" Then
                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If


                        AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, 1, 1, 1, 0)

                        tmpLI1 = New ListViewItem(TmpArr)
                        tmpLI1.ForeColor = Color.Chocolate
                        MastList.Items.Add(tmpLI1)
                    End If
                    RS2.MoveNext()
                Loop
            End If

            ' Parameter breakdown: first the parameter configuration rows that apply to the item
            ' are fetched, then, for each configuration row, the item's parameter details in this
            ' voucher.
            If ReportFilters.Item(13) = "Y" Then

                Dim tmpNoOfParameter As Object

                Dim RS3 As Recordset

                Dim qry3 As String = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                ' Which configuration applies depends on the item's group record. A
                ' ParameterConfigType of 0 uses the rows stored under itemgrpcode -1; any other
                ' value uses the rows stored under the item's parent group.
                If MasterItemGrp.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(RS1.Fields("mastercode1").Value)).ParameterConfigType = 0 Then
                    qry3 = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                Else
                    qry3 = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & RS1.Fields("mastercode1").Value & ")"
                End If
                RS3 = New Recordset
                RS3 = AppGlobals.RunSqlQueryReturn(qry3, 1)


                ' Runs once per configuration row, so a group with several rows repeats the detail
                ' query, and its heading and lines, for each of them.
                Do While Not RS3.EOF

                    ' Cells 0 to 7 are blanked before each configuration pass. Later cells are
                    ' overwritten as the rows below are laid out.
                    TmpArr(0) = ""
                    TmpArr(1) = ""
                    TmpArr(2) = ""
                    TmpArr(3) = ""
                    TmpArr(4) = ""
                    TmpArr(5) = ""
                    TmpArr(6) = ""
                    TmpArr(7) = ""

                    ' numberofparameter sets how many of the labels p1 to p12, and of the values
                    ' para1 to para12, go into each detail line.
                    tmpNoOfParameter = RS3.Fields("numberofparameter").Value


                    ' Details are matched on item, voucher, sales voucher type and date range, but
                    ' not on srno. munit is the name of the master whose code is the item's
                    ' master1.v1, and it is shown after the quantity.
                    Dim qry5 As String = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & RS1.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & RS1.Fields("mastercode1").Value & ""
                    qry5 = qry5 & " and vchcode=" & RS1.Fields("Vchcode").Value & " and vchtype=" & VoucherType.Sales & " "

                    qry5 = qry5 + "  and dated >= " & FormatDateTime(ReportFilters.Item(6), Microsoft.VisualBasic.DateFormat.GeneralDate, False) + "  and dated <= " & FormatDateTime(ReportFilters.Item(7), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  "

                    Dim RS5 As Recordset
                    RS5 = New Recordset
                    RS5 = AppGlobals.RunSqlQueryReturn(qry5, 1)

                    ' Nothing, not even the heading, is added when the voucher has no parameter
                    ' details for this item. The heading and the detail rows use the same layout
                    ' as the serial breakdown.
                    If RS5.RecordCount > 0 Then

                        '******printing single row for braek down  ***

                        TmpArr(0) = ""
                        TmpArr(1) = ""
                        TmpArr(2) = ""
                        ColCnt = 3
                        If ReportFilters.Item(17) = "Y" Then
                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            'Count Column number

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                        TmpArr(ColCnt) = "***** Parameter wise details *****"

                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(9) = "Y" Then
                            TmpArr(ColCnt) = ("")
                            ColCnt = ColCnt + 1
                        End If
                        TmpArr(ColCnt) = " "
                        ColCnt = ColCnt + 1

                        'Count Column number

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        If ReportFilters.Item(10) = "Y" Then
                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If
                        '******end   ***

                        AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, 1, 1, 1, 0)

                        tmpLI1 = New ListViewItem(TmpArr)
                        tmpLI1.ForeColor = Color.Green
                        MastList.Items.Add(tmpLI1)

                        ' Detail rows are produced only inside this branch, and unlike the serial,
                        ' batch and MRP records, none are filtered out by a vchtype test.
                        Do While Not RS5.EOF

                            TmpArr(0) = ""
                            TmpArr(1) = ""
                            TmpArr(2) = ""
                            ColCnt = 3


                            If ReportFilters.Item(17) = "Y" Then

                                TmpArr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                                'Count Column number

                                TmpArr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If

                            ' Each detail row lists Pk(label) : value name for k = 1 up to
                            ' numberofparameter, then the quantity and unit. With 2 parameters,
                            ' for example, it reads P1(A) : X , P2(B) : Y , Qty : 3(U). A negative
                            ' quantity is negated first.
                            If CDbl(FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal)) >= 0 Then

                                ' A count outside 1 to 12 matches no branch, and the item-column
                                ' cell keeps whatever was last written there.
                                If tmpNoOfParameter = 1 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"

                                ElseIf tmpNoOfParameter = 2 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 3 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 4 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 5 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 6 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 7 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 8 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 9 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , P9(" & RS3.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para9").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 10 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , P9(" & RS3.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para9").Value) & " , P10(" & RS3.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para10").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 11 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , P9(" & RS3.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para9").Value) & " , P10(" & RS3.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para10").Value) & " , P11(" & RS3.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para11").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 12 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , P9(" & RS3.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para9").Value) & " , P10(" & RS3.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para10").Value) & " , P11(" & RS3.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para11").Value) & " , P12(" & RS3.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para12").Value) & " , Qty : " & FormatNumber(RS5.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                End If
                            Else

                                If tmpNoOfParameter = 1 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"

                                ElseIf tmpNoOfParameter = 2 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 3 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 4 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 5 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 6 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 7 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 8 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 9 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , P9(" & RS3.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para9").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 10 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , P9(" & RS3.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para9").Value) & " , P10(" & RS3.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para10").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 11 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , P9(" & RS3.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para9").Value) & " , P10(" & RS3.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para10").Value) & " , P11(" & RS3.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para11").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                ElseIf tmpNoOfParameter = 12 Then

                                    TmpArr(ColCnt) = "P1(" & RS3.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para1").Value) & " , P2(" & RS3.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para2").Value) & " , P3(" & RS3.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para3").Value) & " , P4(" & RS3.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para4").Value) & " , P5(" & RS3.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para5").Value) & " , P6(" & RS3.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para6").Value) & " , P7(" & RS3.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para7").Value) & " , P8(" & RS3.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para8").Value) & " , P9(" & RS3.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para9").Value) & " , P10(" & RS3.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para10").Value) & " , P11(" & RS3.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para11").Value) & " , P12(" & RS3.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RS5.Fields("para12").Value) & " , Qty : " & FormatNumber((RS5.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & "(" & RS5.Fields("munit").Value & ")"
                                End If
                            End If

                            ' After the parameter text, the remaining cells are laid out as in the
                            ' other breakdown rows: location, a space for sales type, then blanks
                            ' for quantity and unit, plus price and amount when shown.
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(9) = "Y" Then
                                TmpArr(ColCnt) = ("")
                                ColCnt = ColCnt + 1
                            End If

                            TmpArr(ColCnt) = " "
                            ColCnt = ColCnt + 1


                            'Count Column number

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            If ReportFilters.Item(10) = "Y" Then
                                TmpArr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                                TmpArr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If


                            AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, 1, 1, 1, 0)

                            tmpLI1 = New ListViewItem(TmpArr)
                            tmpLI1.ForeColor = Color.Chocolate
                            MastList.Items.Add(tmpLI1)

                            RS5.MoveNext()
                        Loop
                    End If

                    RS3.MoveNext()
                Loop
            End If

            If ReportFilters.Item(14) = "Y" Then

                ' MRP breakdown, matched on item, voucher and the sales voucher type within the
                ' date range, without an srno condition.
                Dim qry2 As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & RS1.Fields("mastercode1").Value & " and vchtype=" & VoucherType.Sales & " and vchcode=" & RS1.Fields("vchcode").Value & " "

                qry2 = qry2 + "  and dated >= " & FormatDateTime(ReportFilters.Item(6), Microsoft.VisualBasic.DateFormat.GeneralDate, False) + "  and dated <= " & FormatDateTime(ReportFilters.Item(7), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  "

                Dim RS2 As Recordset
                RS2 = New Recordset
                RS2 = AppGlobals.RunSqlQueryReturn(qry2, 1)


                ' A heading titled MRP wise details is added only when MRP records exist, using
                ' the same layout and green colour as the other headings.
                If RS2.RecordCount > 0 Then

                    '******printing single row for braek down  ***

                    TmpArr(0) = ""
                    TmpArr(1) = ""
                    TmpArr(2) = ""
                    ColCnt = 3

                    If ReportFilters.Item(17) = "Y" Then
                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        'Count Column number

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If

                    TmpArr(ColCnt) = "***** MRP wise details *****"

                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(9) = "Y" Then
                        TmpArr(ColCnt) = ("")
                        ColCnt = ColCnt + 1
                    End If
                    TmpArr(ColCnt) = " "
                    ColCnt = ColCnt + 1

                    'Count Column number

                    TmpArr(ColCnt) = ""
                    ColCnt = ColCnt + 1

                    TmpArr(ColCnt) = ""
                    ColCnt = ColCnt + 1

                    If ReportFilters.Item(10) = "Y" Then
                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If
                    '******end   ***

                    AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, 1, 1, 1, 0)

                    tmpLI1 = New ListViewItem(TmpArr)
                    tmpLI1.ForeColor = Color.Green
                    MastList.Items.Add(tmpLI1)

                End If

                Do While Not RS2.EOF

                    ' MRP records whose vchtype is 0 produce no row, as in the serial and batch
                    ' breakdowns.
                    If RS2.Fields("vchtype").Value <> 0 Then

                        TmpArr(0) = ""
                        TmpArr(1) = ""
                        TmpArr(2) = ""
                        ColCnt = 3


                        If ReportFilters.Item(17) = "Y" Then

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            'Count Column number

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                        ' Each line starts with MRP: and the mrp value, followed by the unsigned
                        ' quantity and, with price on, v3 at 2 decimals. The sign test uses the
                        ' value formatted to the quantity decimals.
                        If CDbl(FormatNumber(RS2.Fields("mainqty").Value, InventorySettings.QtyDecimal)) >= 0 Then

                            If ReportFilters.Item(10) = "Y" Then
                                TmpArr(ColCnt) = "MRP:" & RS2.Fields("mrp").Value & " " & Space(5) & " " & FormatNumber(RS2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & FormatValue(RS2.Fields("v3").Value, 2)
                            Else
                                TmpArr(ColCnt) = "MRP:" & RS2.Fields("mrp").Value & " " & Space(5) & " " & FormatNumber(RS2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                            End If

                        Else

                            If ReportFilters.Item(10) = "Y" Then

                                TmpArr(ColCnt) = "MRP:" & RS2.Fields("mrp").Value & " " & Space(5) & " " & FormatNumber((RS2.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal) & " " & Space(5) & " " & FormatValue(RS2.Fields("v3").Value, 2)

                            Else
                                TmpArr(ColCnt) = "MRP:" & RS2.Fields("mrp").Value & " " & Space(5) & " " & FormatNumber((RS2.Fields("mainqty").Value * (-1)), InventorySettings.QtyDecimal)

                            End If

                        End If

                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(9) = "Y" Then
                            TmpArr(ColCnt) = ("")
                            ColCnt = ColCnt + 1
                        End If

                        TmpArr(ColCnt) = " "
                        ColCnt = ColCnt + 1


                        'Count Column number

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        TmpArr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        If ReportFilters.Item(10) = "Y" Then
                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            TmpArr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If


                        AddDRTR1TomasterList1(MastList, TmpArr, RS1.Fields("Vchcode").Value, 1, 1, 1, 0)

                        tmpLI1 = New ListViewItem(TmpArr)
                        tmpLI1.ForeColor = Color.Chocolate
                        MastList.Items.Add(tmpLI1)
                    End If
                    RS2.MoveNext()
                Loop

            End If

            ' Remembering vchcode only when filter 18 is Y is what switches grouping on. The
            ' comparison at the top of the loop then treats consecutive lines of one voucher as
            ' the same voucher and skips rewriting its voucher cells.
            If ReportFilters.Item(18) = "Y" Then DateOld = RS1.Fields("vchcode").Value
            RS1.MoveNext()

        Loop

        ' Reached only after every row has been read. AddLastLine receives the accumulated footer
        ' totals, and the array it returns replaces the caller's Throw_Total_Footer.
        Throw_Total_Footer = AddLastLine(MastList, Throw_Total_Footer)

' Shared exit for the refresh skip at the top, an abort inside the loop and the normal finish.
ExitProc:
        MastList.EndUpdate()
        ' Both globals end True on every exit, including the skip at the top. DoEvents then lets
        ' the hidden progress bar and the list repaint before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub

    End Sub

End Class
