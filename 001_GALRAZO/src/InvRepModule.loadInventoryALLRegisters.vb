' Builds a voucher-line register for purchase, sales, purchase return or sales return into a
' ListView, chosen by the MasterType string, and sets the heading, header labels, progress bar and
' footer totals around it. loadInventoryALLRegisters first lays out columns from the positional
' ReportFilters array. It then builds a matching SQL query and walks the recordset, writing each
' row into one reused string array through a running index. That index must advance in exactly the
' order the columns were added. For each main row it can append serial, batch, parameter and MRP
' detail rows from further queries. RequireColumnIdentifier checks the one filter value that is
' spliced into the query as a column name, and abort and reload state travel through
' AppGlobals.reportAbort and the ByRef ReportReload flag.
Partial Public Class InvRepModule

    ''' <summary>
    ''' Clears and rebuilds MastList for one run, reading its choices from ReportFilters by
    ''' position. Index 0 is item scope, 1 a group name, 2 an item or category name, 3 and 4 the
    ''' type scope and type name, 5 the series name, 6 and 7 the date range, and 8 the master1
    ''' column shown as item name. Indexes 9 to 18 are 'Y' switches for extra columns and detail
    ''' rows, and 20 is the unit mode. Throw_Total_Footer is indexed by column, accumulated per row
    ''' and finally replaced by the array printFooterTotals returns.
    ''' </summary>
    Public Sub loadInventoryALLRegisters(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, ByVal MasterType As String)
        ' One-based count of main rows visited, used only to compute the progress bar percentage.
        Dim ReportProgressCount As Long
        ' Voucher series settings loaded in the MasterType branch; only OptFld and
        ' udtMasterOptionalFld are read from it, to decide the optional-field columns when a
        ' single series is chosen.
        Dim gc_Voucher_Config As ConfigurationInfo.udtVoucherSeriesConfig

        ' One flag per optional field slot 1 to 20. A set flag adds a column, adds opN to the
        ' SELECT under the alias opfN, and makes the row loop fill a cell from that alias, so
        ' these three places must stay in step slot by slot.
        Dim ckbF1 As Boolean
        Dim ckbF2 As Boolean
        Dim ckbF3 As Boolean
        Dim ckbF4 As Boolean
        Dim ckbF5 As Boolean
        Dim ckbF6 As Boolean
        Dim ckbF7 As Boolean
        Dim ckbF8 As Boolean
        Dim ckbF9 As Boolean
        Dim ckbF10 As Boolean
        Dim ckbF11 As Boolean
        Dim ckbF12 As Boolean
        Dim ckbF13 As Boolean
        Dim ckbF14 As Boolean
        Dim ckbF15 As Boolean
        Dim ckbF16 As Boolean
        Dim ckbF17 As Boolean
        Dim ckbF18 As Boolean
        Dim ckbF19 As Boolean
        Dim ckbF20 As Boolean

        ' Column captions for the optional field slots: the fixed labels Op1 to Op20 when all
        ' series are shown, or the captions from the series configuration when one series is
        ' chosen.
        Dim cskF1 As String
        Dim cskF2 As String
        Dim cskF3 As String
        Dim cskF4 As String
        Dim cskF5 As String
        Dim cskF6 As String
        Dim cskF7 As String
        Dim cskF8 As String
        Dim cskF9 As String
        Dim cskF10 As String
        Dim cskF11 As String
        Dim cskF12 As String
        Dim cskF13 As String
        Dim cskF14 As String
        Dim cskF15 As String
        Dim cskF16 As String
        Dim cskF17 As String
        Dim cskF18 As String
        Dim cskF19 As String
        Dim cskF20 As String

        ' Early exit when the refresh box is checked and an earlier call already set ReportReload.
        ' The jump happens before the list is cleared, so MastList keeps its previous rows and
        ' columns, while the abort flag is raised and the progress bar hidden; cleanup at
        ' tmpskipReport then runs as on any other exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents processes pending window messages so the hidden progress bar is repainted
            ' before the method returns.
            Application.DoEvents()
            GoTo tmpskipReport
        End If
        ' Unit mode from ReportFilters(20) decides which quantity groups appear. 'All' always
        ' shows main and adds alternate and sub only when InventorySettings.AltUnit or SubUnit is
        ' on. 'Main', 'Alternate' and 'Sub' each pick exactly one group. Any other value leaves
        ' all three flags False, so no quantity cells are written for the rows.
        Dim tmpMainCheck As Boolean = False
        Dim tmpaltCheck As Boolean = False
        Dim tmpSubCheck As Boolean = False
        If ReportFilters(20) = "All" Then
            tmpMainCheck = True
            If InventorySettings.AltUnit = True Then
                tmpaltCheck = True
            End If
            If InventorySettings.SubUnit = True Then
                tmpSubCheck = True
            End If
        ElseIf ReportFilters(20) = "Main" Then
            tmpMainCheck = True
        ElseIf ReportFilters(20) = "Alternate" Then
            tmpaltCheck = True
        ElseIf ReportFilters(20) = "Sub" Then
            tmpSubCheck = True
        End If
        ' Set here, before any query runs, so that through ByRef the caller's flag records that a
        ' load has started; a later call with RefreshReport checked then takes the early exit
        ' above.
        ReportReload = True

        ' tmpStdSerCode is the vchtype comparison appended to the main WHERE clause. tmpVchType is
        ' used to resolve the series name and to filter the batch, parameter and MRP queries.
        Dim tmpStdSerCode As String = ""
        Dim tmpVchType As Integer = 0
        Dim tmpSrchSeriesCode As String = ""
        Dim tmpSrhSeriesCode As String = ""
        Dim Registername As String = ""
        Dim MagicNumber As String = ""
        ' Sign applied to every summed quantity before it is shown or totalled. Sales and purchase
        ' return set it to -1, so a summed v145 of -5 shows as 5 and adds 5 to its footer column;
        ' sales return and purchase keep 1.
        Dim tmptranpur As Integer = 1
        ' Passed as the second argument when the type name in ReportFilters(4) is resolved to
        ' codes. It also picks the header wording: 13 for the two sales registers and 14 for the
        ' two purchase registers.
        Dim StockJvAcTypeFilter As Integer = 0
        ' Each register branch resolves the series name in ReportFilters(5) with its own vchtype
        ' value (10, 9, 3 or 2). It fixes the vchtype comparison and quantity sign for that
        ' register, and loads the configuration for the resolved series code.
        If MasterType = "InvRegStdPurchaseReturnRegister" Then
            If ReportFilters(5) <> "--All Series--" Then
                tmpSrchSeriesCode = " and t2.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            ' This bare seriescode condition is the one appended to the main query after the date
            ' range; with '--All Series--' it stays empty and no series restriction comes from
            ' here.
            If ReportFilters(5) <> "--All Series--" Then
                tmpSrhSeriesCode = " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            tmpStdSerCode = " = 10 "
            MagicNumber = "* -1 "
            tmpVchType = 10
            tmptranpur = -1
            StockJvAcTypeFilter = 14
            Registername = "Purchase Return "
            ' The configuration is loaded even for '--All Series--', using whatever code the
            ' lookup returns for that name; in that case the optional-field block ignores it and
            ' uses generic captions.
            gc_Voucher_Config = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(5), 10), "", 0)
        ElseIf MasterType = "InvRegStdSalesRegister" Then

            If ReportFilters(5) <> "--All Series--" Then
                tmpSrchSeriesCode = " and t2.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 9) & "  "
            End If
            If ReportFilters(5) <> "--All Series--" Then
                tmpSrhSeriesCode = " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 9) & "  "
            End If
            tmpStdSerCode = " = 9 "
            tmpVchType = 9
            MagicNumber = "* -1 "
            tmptranpur = -1
            StockJvAcTypeFilter = 13
            Registername = "Sales "
            ' Same pattern as the purchase return branch, but with the value 9 for series lookup
            ' and vchtype, and the sales wording for the heading and header labels.
            gc_Voucher_Config = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(5), 9), "", 0)
        ElseIf MasterType = "InvRegStdSalesReturnRegister" Then
            If ReportFilters(5) <> "--All Series--" Then
                tmpSrchSeriesCode = " and t2.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 3) & "  "
            End If
            If ReportFilters(5) <> "--All Series--" Then
                tmpSrhSeriesCode = " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 3) & "  "
            End If
            tmpStdSerCode = " = 3 "
            StockJvAcTypeFilter = 13
            tmpVchType = 3
            Registername = "Sales Return "
            gc_Voucher_Config = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(5), 3), "", 0)
        ElseIf MasterType = "InvRegStdPurchaseRegister" Then
            If ReportFilters(5) <> "--All Series--" Then
                tmpSrchSeriesCode = " and t2.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 2) & "  "
            End If
            If ReportFilters(5) <> "--All Series--" Then
                tmpSrhSeriesCode = " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 2) & "  "
            End If
            tmpStdSerCode = " = 2 "
            tmpVchType = 2
            StockJvAcTypeFilter = 14
            Registername = "Purchase "
            gc_Voucher_Config = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(5), 2), "", 0)
        End If
        ' Branch restriction. Unless ReportBranchName is 'ALL', a seriescode IN list from
        ' ValueFetchBranchList is appended. Its second argument is False for a single branch
        ' ('ONE') and True for a branch group ('GROUP'), and any other ReportBranchGroup value
        ' adds nothing. The condition combines with the series filter by AND.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                tmpSrchSeriesCode = tmpSrchSeriesCode & " and t2.seriescode in (" & ValueFetchBranchList(AppGlobals.ReportBranchName, False) & " ) "
                tmpSrhSeriesCode = tmpSrhSeriesCode & " and seriescode in (" & ValueFetchBranchList(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                tmpSrhSeriesCode = tmpSrhSeriesCode & " and seriescode in (" & ValueFetchBranchList(AppGlobals.ReportBranchName, True) & " ) "
                tmpSrchSeriesCode = tmpSrchSeriesCode & " and t2.seriescode in (" & ValueFetchBranchList(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If
        ' Registername carries a trailing space, so the heading reads as the register word
        ' followed by ' Register'.
        LableHading.Text = Registername & " Register"
        ' Rows and columns are dropped before any column is added, because every later cell index
        ' assumes the header list starts empty.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Given the header and footer labels and the footer array before the columns are built.
        ReportHeaderLableShow(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim tmpSQLstring As String
        tmpSQLstring = "select * from (select mastercode1,srno,(select name from master1 where code=tran2.mastercode1) as pname"
        tmpSQLstring = tmpSQLstring & " from tran2 where trantype in (1,1001)  and vchtype=9 "
        If ReportFilters(0) = "ONE" Then
            tmpSQLstring = tmpSQLstring & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
            If ReportFilters(3) = "ONE" Then
                tmpSQLstring = tmpSQLstring & " and vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        ElseIf ReportFilters(0) = "ALL" Then
            tmpSQLstring = tmpSQLstring & " "
            If ReportFilters(3) = "ONE" Then
                tmpSQLstring = tmpSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        ElseIf ReportFilters(0) = "GROUP" Then
            tmpSQLstring = tmpSQLstring & " and mastercode1 in (select code from master1 as m where " & "m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")" & " and m.mastertype=6)"
            If ReportFilters(3) = "ONE" Then
                tmpSQLstring = tmpSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        ElseIf ReportFilters(0) = "SELECTED" Then
            tmpSQLstring = tmpSQLstring & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"
            If ReportFilters(3) = "ONE" Then
                tmpSQLstring = tmpSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        ElseIf ReportFilters(0) = "CATEGORY" Then
            tmpSQLstring = tmpSQLstring & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            If ReportFilters(3) = "ONE" Then
                tmpSQLstring = tmpSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        End If
        If ReportFilters(5) = "--All Series--" Then
            tmpSQLstring = tmpSQLstring & ""
        Else
            tmpSQLstring = tmpSQLstring & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 9) & "  "
        End If
        tmpSQLstring = tmpSQLstring & " and dated >= " & ConvertDateStringFormat(CDate(ReportFilters(6)), 0, False) & "  " & " and dated <= " & ConvertDateStringFormat(CDate(ReportFilters(7)), 0, False) & "  "
        tmpSQLstring = tmpSQLstring & " group by mastercode1,srno ) as v order by srno,pname"
        Dim rstB As New ADODB.Recordset
        rstB = QueryExecutor.RunSqlQueryReturn(tmpSQLstring, 1)

        Dim tmparray(rstB.RecordCount) As String
        Dim tmpArrycount As Integer = 0

        If rstB.RecordCount > 0 Then
            For tmpArrycount = 0 To rstB.RecordCount - 1
                tmparray(tmpArrycount) = rstB.Fields("pname").Value
                rstB.MoveNext()
            Next tmpArrycount
        End If

        ' Fixed leading columns are Date at 0, Vch No at 1 and Party Name at 2. The row loop
        ' writes these positions directly and starts its running index at 3.
        MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' Contact columns (ReportFilters(17)) sit between party and item and shift every later
        ' column by two. The SELECT, the row loop and every detail-row block test the same flag to
        ' stay aligned.
        If ReportFilters(17) = "Y" Then
            MastList.Columns.Add("Contact Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Contact No.", 150, HorizontalAlignment.Left)
        End If
        ' Item Name is the first column the row loop writes through the running index tmpbgcodein.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        If ReportFilters(9) = "Y" Then
            ' Location (ReportFilters(9)) follows the item; the row loop fills it from mcname, the
            ' master1 name of mastercode2.
            MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        End If
        ' Sales Type is always present and shows the name of the voucher's tran1.v3 code for every
        ' register type, whatever the header wording says.
        MastList.Columns.Add("Sales Type", 150, HorizontalAlignment.Left)
        '-------------------------Dynamic Column added ---------------------

        If ReportFilters(20) = "All" Then
            ' In 'All' mode each enabled unit gets its own quantity and unit pair, plus a price
            ' column when ReportFilters(10) is 'Y'. Example with AltUnit on, SubUnit off and
            ' prices on: Main Qty, Main Unit, Main Price, Alt Qty, Alt Unit, Alt Price.
            If tmpMainCheck = True Then
                MastList.Columns.Add("Main Qty", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 110, HorizontalAlignment.Left)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                End If
            End If
            If tmpaltCheck = True Then
                MastList.Columns.Add("Alt Qty", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 110, HorizontalAlignment.Left)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
                End If
            End If
            If tmpSubCheck = True Then
                MastList.Columns.Add("Sub Qty", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 110, HorizontalAlignment.Left)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                End If
            End If
        Else
            ' Single-unit modes share one Qty, Unit and Price set. The row loop fills it from qty,
            ' aqty or sqty, depending on which flag the mode set.
            MastList.Columns.Add("Qty", 170, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 110, HorizontalAlignment.Left)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If
        End If
        ' One Amount column follows all quantity groups and comes before the optional fields,
        ' however many unit groups are visible.
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' Optional field columns (ReportFilters(15)). With '--All Series--' all twenty slots are
        ' enabled under the captions Op1 to Op20, because no single series configuration applies.
        If ReportFilters(15) = "Y" Then
            If ReportFilters(5) = "--All Series--" Then
                ckbF1 = True
                ckbF2 = True
                ckbF3 = True
                ckbF4 = True
                ckbF5 = True
                ckbF6 = True
                ckbF7 = True
                ckbF8 = True
                ckbF9 = True
                ckbF10 = True
                ckbF11 = True
                ckbF12 = True
                ckbF13 = True
                ckbF14 = True
                ckbF15 = True
                ckbF16 = True
                ckbF17 = True
                ckbF18 = True
                ckbF19 = True
                ckbF20 = True

                cskF1 = "Op1"
                cskF2 = "Op2"
                cskF3 = "Op3"
                cskF4 = "Op4"
                cskF5 = "Op5"
                cskF6 = "Op6"
                cskF7 = "Op7"
                cskF8 = "Op8"
                cskF9 = "Op9"
                cskF10 = "Op10"
                cskF11 = "Op11"
                cskF12 = "Op12"
                cskF13 = "Op13"
                cskF14 = "Op14"
                cskF15 = "Op15"
                cskF16 = "Op16"
                cskF17 = "Op17"
                cskF18 = "Op18"
                cskF19 = "Op19"
                cskF20 = "Op20"
            Else
                ' For one series, OptFld acts as a count: a value N enables slots 1 to N. Example:
                ' OptFld = 3 sets ckbF1 to ckbF3, takes captions from udtMasterOptionalFld(0) to
                ' (2), and later selects op1 to op3. A value outside 1 to 20 enables none.
                If gc_Voucher_Config.OptFld = 1 Then
                    ckbF1 = True
                ElseIf gc_Voucher_Config.OptFld = 2 Then
                    ckbF1 = True
                    ckbF2 = True
                ElseIf gc_Voucher_Config.OptFld = 3 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                ElseIf gc_Voucher_Config.OptFld = 4 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                ElseIf gc_Voucher_Config.OptFld = 5 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                ElseIf gc_Voucher_Config.OptFld = 6 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                ElseIf gc_Voucher_Config.OptFld = 7 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                ElseIf gc_Voucher_Config.OptFld = 8 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                ElseIf gc_Voucher_Config.OptFld = 9 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                ElseIf gc_Voucher_Config.OptFld = 10 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                ElseIf gc_Voucher_Config.OptFld = 11 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                ElseIf gc_Voucher_Config.OptFld = 12 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                ElseIf gc_Voucher_Config.OptFld = 13 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                    ckbF13 = True
                ElseIf gc_Voucher_Config.OptFld = 14 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                    ckbF13 = True
                    ckbF14 = True
                ElseIf gc_Voucher_Config.OptFld = 15 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                    ckbF13 = True
                    ckbF14 = True
                    ckbF15 = True
                ElseIf gc_Voucher_Config.OptFld = 16 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                    ckbF13 = True
                    ckbF14 = True
                    ckbF15 = True
                    ckbF16 = True
                ElseIf gc_Voucher_Config.OptFld = 17 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                    ckbF13 = True
                    ckbF14 = True
                    ckbF15 = True
                    ckbF16 = True
                    ckbF17 = True
                ElseIf gc_Voucher_Config.OptFld = 18 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                    ckbF13 = True
                    ckbF14 = True
                    ckbF15 = True
                    ckbF16 = True
                    ckbF17 = True
                    ckbF18 = True
                ElseIf gc_Voucher_Config.OptFld = 19 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                    ckbF13 = True
                    ckbF14 = True
                    ckbF15 = True
                    ckbF16 = True
                    ckbF17 = True
                    ckbF18 = True
                    ckbF19 = True
                ElseIf gc_Voucher_Config.OptFld = 20 Then
                    ckbF1 = True
                    ckbF2 = True
                    ckbF3 = True
                    ckbF4 = True
                    ckbF5 = True
                    ckbF6 = True
                    ckbF7 = True
                    ckbF8 = True
                    ckbF9 = True
                    ckbF10 = True
                    ckbF11 = True
                    ckbF12 = True
                    ckbF13 = True
                    ckbF14 = True
                    ckbF15 = True
                    ckbF16 = True
                    ckbF17 = True
                    ckbF18 = True
                    ckbF19 = True
                    ckbF20 = True
                End If

                ' The caption for slot N comes from entry N - 1 of udtMasterOptionalFld, so each
                ' enabled slot reads one entry in order.
                If ckbF1 = True Then
                    cskF1 = gc_Voucher_Config.udtMasterOptionalFld(0).Caption
                End If
                If ckbF2 = True Then
                    cskF2 = gc_Voucher_Config.udtMasterOptionalFld(1).Caption
                End If
                If ckbF3 = True Then
                    cskF3 = gc_Voucher_Config.udtMasterOptionalFld(2).Caption
                End If
                If ckbF4 = True Then
                    cskF4 = gc_Voucher_Config.udtMasterOptionalFld(3).Caption
                End If
                If ckbF5 = True Then
                    cskF5 = gc_Voucher_Config.udtMasterOptionalFld(4).Caption
                End If
                If ckbF6 = True Then
                    cskF6 = gc_Voucher_Config.udtMasterOptionalFld(5).Caption
                End If
                If ckbF7 = True Then
                    cskF7 = gc_Voucher_Config.udtMasterOptionalFld(6).Caption
                End If
                If ckbF8 = True Then
                    cskF8 = gc_Voucher_Config.udtMasterOptionalFld(7).Caption
                End If
                If ckbF9 = True Then
                    cskF9 = gc_Voucher_Config.udtMasterOptionalFld(8).Caption
                End If
                If ckbF10 = True Then
                    cskF10 = gc_Voucher_Config.udtMasterOptionalFld(9).Caption
                End If
                If ckbF11 = True Then
                    cskF11 = gc_Voucher_Config.udtMasterOptionalFld(10).Caption
                End If
                If ckbF12 = True Then
                    cskF12 = gc_Voucher_Config.udtMasterOptionalFld(11).Caption
                End If
                If ckbF13 = True Then
                    cskF13 = gc_Voucher_Config.udtMasterOptionalFld(12).Caption
                End If
                If ckbF14 = True Then
                    cskF14 = gc_Voucher_Config.udtMasterOptionalFld(13).Caption
                End If
                If ckbF15 = True Then
                    cskF15 = gc_Voucher_Config.udtMasterOptionalFld(14).Caption
                End If
                If ckbF16 = True Then
                    cskF16 = gc_Voucher_Config.udtMasterOptionalFld(15).Caption
                End If
                If ckbF17 = True Then
                    cskF17 = gc_Voucher_Config.udtMasterOptionalFld(16).Caption
                End If
                If ckbF18 = True Then
                    cskF18 = gc_Voucher_Config.udtMasterOptionalFld(17).Caption
                End If
                If ckbF19 = True Then
                    cskF19 = gc_Voucher_Config.udtMasterOptionalFld(18).Caption
                End If
                If ckbF20 = True Then
                    cskF20 = gc_Voucher_Config.udtMasterOptionalFld(19).Caption
                End If
            End If
            ' Columns are added in slot order 1 to 20, the same order in which the row loop fills
            ' opf1 to opf20, which keeps each value under its own caption.
            If ckbF1 = True Then
                MastList.Columns.Add(cskF1, 100, HorizontalAlignment.Left)
            End If
            If ckbF2 = True Then
                MastList.Columns.Add(cskF2, 100, HorizontalAlignment.Left)
            End If
            If ckbF3 = True Then
                MastList.Columns.Add(cskF3, 100, HorizontalAlignment.Left)
            End If
            If ckbF4 = True Then
                MastList.Columns.Add(cskF4, 100, HorizontalAlignment.Left)
            End If
            If ckbF5 = True Then
                MastList.Columns.Add(cskF5, 100, HorizontalAlignment.Left)
            End If
            If ckbF6 = True Then
                MastList.Columns.Add(cskF6, 100, HorizontalAlignment.Left)
            End If
            If ckbF7 = True Then
                MastList.Columns.Add(cskF7, 100, HorizontalAlignment.Left)
            End If
            If ckbF8 = True Then
                MastList.Columns.Add(cskF8, 100, HorizontalAlignment.Left)
            End If
            If ckbF9 = True Then
                MastList.Columns.Add(cskF9, 100, HorizontalAlignment.Left)
            End If
            If ckbF10 = True Then
                MastList.Columns.Add(cskF10, 100, HorizontalAlignment.Left)
            End If
            If ckbF11 = True Then
                MastList.Columns.Add(cskF11, 100, HorizontalAlignment.Left)
            End If
            If ckbF12 = True Then
                MastList.Columns.Add(cskF12, 100, HorizontalAlignment.Left)
            End If
            If ckbF13 = True Then
                MastList.Columns.Add(cskF13, 100, HorizontalAlignment.Left)
            End If
            If ckbF14 = True Then
                MastList.Columns.Add(cskF14, 100, HorizontalAlignment.Left)
            End If
            If ckbF15 = True Then
                MastList.Columns.Add(cskF15, 100, HorizontalAlignment.Left)
            End If
            If ckbF16 = True Then
                MastList.Columns.Add(cskF16, 100, HorizontalAlignment.Left)
            End If
            If ckbF17 = True Then
                MastList.Columns.Add(cskF17, 100, HorizontalAlignment.Left)
            End If
            If ckbF18 = True Then
                MastList.Columns.Add(cskF18, 100, HorizontalAlignment.Left)
            End If
            If ckbF19 = True Then
                MastList.Columns.Add(cskF19, 100, HorizontalAlignment.Left)
            End If
            If ckbF20 = True Then
                MastList.Columns.Add(cskF20, 100, HorizontalAlignment.Left)
            End If
        End If
        '-------------------------------------------------------------------

        ListviewColumnSorter(MastList)
        ' Details view is needed for the columns to show; grid lines and full-row selection apply
        ' to every row added below.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Colours come from the setting stored under the sales register key, whatever MasterType
        ' was passed.
        setting_BackColorSetting("InvRegStdSalesRegister", MastList)
        ' The one buffer reused for every row the loop adds, main and detail alike; its 41 slots
        ' bound how many columns a row can fill. Each ListViewItem takes the array's strings at
        ' the moment it is built, so later writes do not change rows already added.
        Dim itmMast(40) As String
        ' Running column index: every write to itmMast is followed by an increment, so the order
        ' of writes must match the order of the columns added above.
        Dim tmpbgcodein As Integer
        Dim tmpPriceAmount As Double
        Dim rs As New ADODB.Recordset

        Dim newSQLstring As String
        ' One row per voucher-line group: v145, v146, v147 and v151 are summed as qty, aqty, sqty
        ' and amt. Correlated subqueries add the voucher account name through tran1.v1, the item
        ' text from the master1 column named by ReportFilters(8), and mcname for mastercode2. They
        ' also add the unit names for v4, v7 and v10. The column name is spliced into the SQL
        ' text, which is why it passes through RequireColumnIdentifier first.
        newSQLstring = "select dated,vchcode,vchno,mastercode1,sum(v145) as qty,sum(v146) as aqty,sum(v147) as sqty,sum(v151) as amt,seriescode,srno,(select name from master1 where code =(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName" & ",(select " & RequireColumnIdentifier(CStr(ReportFilters(8))) & " from master1 where code=tran2.mastercode1) as IName,(select name from master1 where code=tran2.mastercode2) as mcname,(select name from master1 as m where m.code=tran2.v4 and m.mastertype=8) as unit "
        newSQLstring = newSQLstring & ",(select name from master1 as m where m.code=tran2.v7 and m.mastertype=8) as Aunit,(select name from master1 as m where m.code=tran2.v10 and m.mastertype=8) as Sunit"
        ' SalePurType is the voucher's tran1.v3 code; the row loop turns it into the name shown
        ' under Sales Type.
        newSQLstring = newSQLstring & ",(select t.v3 from tran1 as t where t.vchcode=tran2.vchcode) as SalePurType"
        ' Contact name and number come from the master1 record of mastertype 109 whose code is the
        ' voucher's ContactCode, read from its name and t18 columns.
        If ReportFilters(17) = "Y" Then
            newSQLstring = newSQLstring & ",( select name from master1 where  mastertype = 109 and code = (select ContactCode from tran1 where vchcode = tran2.vchcode)) as Contactname"
            newSQLstring = newSQLstring & ",( select t18 from master1 where  mastertype = 109 and code = (select ContactCode from tran1 where vchcode = tran2.vchcode)) as Contactno"
        End If
        ' vchaproval is the voucher's tran1.v40; when ReportFilters(16) is 'Y' it decides whether
        ' a row is drawn in maroon.
        newSQLstring = newSQLstring & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"
        ' Each enabled slot adds a vchotherinfo subquery aliased opfN; the row loop reads an alias
        ' only when its slot flag is set, so the aliases it asks for always exist.
        If ckbF1 = True Then
            newSQLstring = newSQLstring & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
        End If
        If ckbF2 = True Then
            newSQLstring = newSQLstring & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
        End If
        If ckbF3 = True Then
            newSQLstring = newSQLstring & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
        End If
        If ckbF4 = True Then
            newSQLstring = newSQLstring & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
        End If
        If ckbF5 = True Then
            newSQLstring = newSQLstring & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
        End If
        If ckbF6 = True Then
            newSQLstring = newSQLstring & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
        End If
        If ckbF7 = True Then
            newSQLstring = newSQLstring & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
        End If
        If ckbF8 = True Then
            newSQLstring = newSQLstring & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
        End If
        If ckbF9 = True Then
            newSQLstring = newSQLstring & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
        End If
        If ckbF10 = True Then
            newSQLstring = newSQLstring & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
        End If
        If ckbF11 = True Then
            newSQLstring = newSQLstring & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
        End If
        If ckbF12 = True Then
            newSQLstring = newSQLstring & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
        End If
        If ckbF13 = True Then
            newSQLstring = newSQLstring & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
        End If
        If ckbF14 = True Then
            newSQLstring = newSQLstring & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
        End If
        If ckbF15 = True Then
            newSQLstring = newSQLstring & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
        End If
        If ckbF16 = True Then
            newSQLstring = newSQLstring & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
        End If
        If ckbF17 = True Then
            newSQLstring = newSQLstring & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
        End If
        If ckbF18 = True Then
            newSQLstring = newSQLstring & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
        End If
        If ckbF19 = True Then
            newSQLstring = newSQLstring & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
        End If
        If ckbF20 = True Then
            newSQLstring = newSQLstring & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
        End If
        ' tmpStdSerCode already carries the comparison operator, so for the sales register this
        ' reads 'vchtype  = 9 '.
        newSQLstring = newSQLstring & " from tran2 where trantype in (1,1001)  " & "" & " and vchtype " & tmpStdSerCode

        ' Unless ReportFilters(16) is 'Y', only vouchers whose tran1.v40 is non-zero are included.
        ' With 'Y' all vouchers are included, and those with v40 of zero are marked in the row
        ' loop instead.
        If ReportFilters(16) <> "Y" Then
            newSQLstring = newSQLstring & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
        End If

        ' Item scope from ReportFilters(0). 'ONE' restricts mastercode1 to the code of the name in
        ' ReportFilters(2), and 'GROUP' to codes whose parentgrp is the group in ReportFilters(1).
        ' 'SELECTED' uses the list in AppGlobals.TempSelectedItem, 'CATEGORY' uses mastercategory
        ' for ReportFilters(2), and 'ALL' adds nothing. In every scope, ReportFilters(3) = 'ONE'
        ' also keeps only vouchers whose tran1.v3 is the type named in ReportFilters(4).
        If ReportFilters(0) = "ONE" Then
            newSQLstring = newSQLstring & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
            If ReportFilters(3) = "ONE" Then
                newSQLstring = newSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        ElseIf ReportFilters(0) = "ALL" Then
            newSQLstring = newSQLstring & " "
            If ReportFilters(3) = "ONE" Then
                newSQLstring = newSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        ElseIf ReportFilters(0) = "GROUP" Then
            newSQLstring = newSQLstring & " and mastercode1 in (select code from master1 as m where " & "m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")" & " and m.mastertype=6)"
            If ReportFilters(3) = "ONE" Then
                newSQLstring = newSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        ElseIf ReportFilters(0) = "SELECTED" Then
            newSQLstring = newSQLstring & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"
            If ReportFilters(3) = "ONE" Then
                newSQLstring = newSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        ElseIf ReportFilters(0) = "CATEGORY" Then
            newSQLstring = newSQLstring & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            If ReportFilters(3) = "ONE" Then
                newSQLstring = newSQLstring & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), StockJvAcTypeFilter, 0) & "))"
            End If
        End If
        If ReportFilters(5) = "--All Series--" Then
            newSQLstring = newSQLstring & ""
        Else
            ' The series name is resolved with tmpVchType, the same value the MasterType branch
            ' used.
            newSQLstring = newSQLstring & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), tmpVchType) & "  "
        End If
        ' Both date bounds are inclusive and pass through CDate, so ReportFilters(6) and (7) must
        ' be parseable date strings; CDate throws on any other text before the query runs. The
        ' branch and series condition is appended directly after the upper bound.
        newSQLstring = newSQLstring & "  and dated >= " & ConvertDateStringFormat(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & ConvertDateStringFormat(CDate(ReportFilters(7)), 0, False) & tmpSrhSeriesCode
        ' mastercode2, v4, v7 and v10 are grouped because the mcname and unit subqueries refer to
        ' them. tran2 rows that share every grouped column are summed into one row, e.g. two rows
        ' with v145 of 2 and 3 give qty 5. Ordering by date, voucher number and code keeps the
        ' lines of one voucher adjacent, which the vchcode merge in the loop relies on.
        newSQLstring = newSQLstring & "    group by dated,vchcode,vchno,mastercode1,seriescode " & ",mastercode2,v4,v7,v10,srno " & " order by dated,vchno,vchcode"


        ' The header label texts below are assigned after this call.
        ReportHeaderLableShow(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Header 2 repeats the item scope and, for 'ONE', 'GROUP' and 'CATEGORY', the chosen name.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Item Name   : All"

        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)

        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item Name   : Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Item Category  : " & ReportFilters(2)

        End If
        ' StockJvAcTypeFilter picks the wording: 13 gives 'Sales Type' and 14 'Purchase Type'.
        ' ReportFilters(3) = 'ONE' shows the chosen type name, and any other value shows 'All'.
        If StockJvAcTypeFilter = 13 Then
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Sales Type : " & ReportFilters(4)
            Else
                Lbl_Header3.Text = "Sales Type : All"
            End If
        ElseIf StockJvAcTypeFilter = 14 Then
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Purchase Type : " & ReportFilters(4)
            Else
                Lbl_Header3.Text = "Purchase Type : All"
            End If
        End If

        ' Shows the series text exactly as chosen, including '--All Series--'.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(5)

        ' With the AD date type ConvertFormatDate formats the range; otherwise Format gives a
        ' two-digit day and month and a four-digit year joined by hyphens. Rows use the same rule
        ' for their Date cell.
        If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
            Lbl_Header5.Text = "From : " & ConvertFormatDate(CDate(ReportFilters(6))) & " To : " & ConvertFormatDate(CDate(ReportFilters(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If
        ' Holds the vchcode of the previous row when merging is on. Starting at -9999 makes the
        ' first row count as a new voucher unless a vchcode equals -9999.
        Dim idxPriority As Double = -9999
        rs = QueryExecutor.RunSqlQueryReturn(newSQLstring, 1)
        ' Starting at 1 lets the bar reach 100 on the last row: with four rows it reads 25, 50, 75
        ' and 100.
        ReportProgressCount = 1
        ' BeginUpdate suspends repainting while rows are added; EndUpdate at tmpskipReport resumes
        ' it on every exit from the loop, including an abort.
        MastList.BeginUpdate()
        While Not rs.EOF
            ' reportAbort is checked once per main row. This method only ever sets it True, and
            ' does so at the end of every run, so it must be reset to False before a call for the
            ' loop to pass the first row. An abort skips printFooterTotals and leaves the footer
            ' array with partial sums.
            If AppGlobals.reportAbort = True Then
                GoTo tmpskipReport
            End If
            ' The integer progress value receives the rounded percentage; for example, 1 / 3 * 100
            ' = 33.33 shows as 33.
            PrgressBar.Value = ReportProgressCount / rs.RecordCount * 100

            ReportProgressCount = ReportProgressCount + 1

            ' A row starts a new voucher when its vchcode differs from idxPriority. idxPriority
            ' only changes when ReportFilters(18) is 'Y', so without merging every row counts as
            ' new and gets its date, number and party. With merging, later lines of the same
            ' voucher skip those columns.
            If idxPriority <> rs.Fields("vchcode").Value Then
                ' New voucher: every cell up to the current column count is cleared before the
                ' date, voucher number and party are written.
                For SubScriptCntt As Integer = 0 To MastList.Columns.Count - 1
                    itmMast(SubScriptCntt) = ""
                Next
                If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                    itmMast(0) = ConvertFormatDate(CDate(rs.Fields("dated").Value))
                Else
                    itmMast(0) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ' Trim removes any padding around the stored voucher number.
                itmMast(1) = Trim(rs.Fields("vchno").Value)
                ' A null account name leaves the party cell blank from the clear above.
                If Not IsDBNull(rs.Fields("AccountName").Value) Then
                    itmMast(2) = rs.Fields("AccountName").Value
                End If
                ' Contact name and number take columns 3 and 4 when shown, which moves the item
                ' column to 5; a null value leaves its cell blank but the index still advances.
                tmpbgcodein = 3
                If ReportFilters(17) = "Y" Then
                    If Not IsDBNull(rs.Fields("Contactname").Value) Then
                        itmMast(tmpbgcodein) = rs.Fields("Contactname").Value
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                    If Not IsDBNull(rs.Fields("Contactno").Value) Then
                        itmMast(tmpbgcodein) = rs.Fields("Contactno").Value
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
            Else
                ' Repeated voucher: itmMast is not cleared here, so the cells before the item keep
                ' whatever the previous row left in them. Only the running index is reset to the
                ' item column, which is 3, or 5 with contacts.
                tmpbgcodein = 3
                If ReportFilters(17) = "Y" Then
                    tmpbgcodein = 5
                End If
            End If

            ' Recordset field names match without regard to case, so 'Iname' reads the IName alias
            ' built from ReportFilters(8).
            itmMast(tmpbgcodein) = rs.Fields("Iname").Value
            tmpbgcodein = tmpbgcodein + 1
            ' The location cell holds mcname, or a blank when it is null; both branches advance
            ' the index so that later cells stay aligned.
            If ReportFilters(9) = "Y" Then
                If Not IsDBNull(rs.Fields("mcname").Value) Then
                    itmMast(tmpbgcodein) = CStr(rs.Fields("mcname").Value)
                    tmpbgcodein = tmpbgcodein + 1
                Else
                    itmMast(tmpbgcodein) = ""
                    tmpbgcodein = tmpbgcodein + 1
                End If
            End If
            ' A voucher with no tran1.v3 shows '___' in place of a type name; otherwise
            ' MasterCode2Name turns the code into its display name.
            If IsDBNull(rs.Fields("SalePurType").Value) Then
                itmMast(tmpbgcodein) = "___"
                tmpbgcodein = tmpbgcodein + 1
            Else
                itmMast(tmpbgcodein) = MasterData.MasterCode2Name(rs.Fields("SalePurType").Value)
                tmpbgcodein = tmpbgcodein + 1
            End If
            ' Main quantity group: qty with the register sign applied, shown with QtyDecimal
            ' places and added to the footer entry at the same column index.
            If tmpMainCheck = True Then
                itmMast(tmpbgcodein) = ConvertwithDecimal((rs.Fields("qty").Value * tmptranpur), InventorySettings.QtyDecimal)
                ' A blank footer entry is set to 0 before adding, because CDbl of blank text would
                ' throw. Example: an entry of '' becomes 0, then 0 + 5 gives 5.
                If Len(Trim(Throw_Total_Footer(tmpbgcodein))) = 0 Then
                    Throw_Total_Footer(tmpbgcodein) = 0
                End If
                Throw_Total_Footer(tmpbgcodein) = GetToDecimal(CDbl(Throw_Total_Footer(tmpbgcodein)) + CDbl((rs.Fields("qty").Value * tmptranpur)), InventorySettings.QtyDecimal)
                tmpbgcodein = tmpbgcodein + 1
                ' A null unit name writes a blank, so a stale value from an earlier row cannot
                ' remain in this cell.
                If Not IsDBNull(rs.Fields("unit").Value) Then
                    itmMast(tmpbgcodein) = CStr(rs.Fields("unit").Value)
                Else
                    itmMast(tmpbgcodein) = ""
                End If
                tmpbgcodein = tmpbgcodein + 1
                If ReportFilters(10) = "Y" Then
                    ' Price is the amount divided by the signed quantity, each rounded first, and
                    ' the result is rounded to ItemPriceDecimal. Example: amt 250 with qty -5 on a
                    ' sales register gives 250 / 5 = 50.
                    tmpPriceAmount = GetToDecimal(CDbl(rs.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace) / GetToDecimal(CDbl((rs.Fields("qty").Value * tmptranpur)), InventorySettings.QtyDecimal)


                    itmMast(tmpbgcodein) = GetToDecimal(tmpPriceAmount, InventorySettings.ItemPriceDecimal)
                    tmpbgcodein = tmpbgcodein + 1
                End If
            End If
            ' The alternate group mirrors the main group using aqty and Aunit. Its price divides
            ' the same amt by the signed aqty, so amt 250 over an aqty of 10 gives 25.
            If tmpaltCheck = True Then
                itmMast(tmpbgcodein) = ConvertwithDecimal((rs.Fields("Aqty").Value * tmptranpur), InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(tmpbgcodein))) = 0 Then
                    Throw_Total_Footer(tmpbgcodein) = 0
                End If
                Throw_Total_Footer(tmpbgcodein) = GetToDecimal(CDbl(Throw_Total_Footer(tmpbgcodein)) + CDbl((rs.Fields("Aqty").Value * tmptranpur)), InventorySettings.QtyDecimal)
                tmpbgcodein = tmpbgcodein + 1
                If Not IsDBNull(rs.Fields("Aunit").Value) Then
                    itmMast(tmpbgcodein) = CStr(rs.Fields("Aunit").Value)
                Else
                    itmMast(tmpbgcodein) = ""
                End If
                tmpbgcodein = tmpbgcodein + 1
                If ReportFilters(10) = "Y" Then
                    tmpPriceAmount = GetToDecimal(CDbl(rs.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace) / GetToDecimal(CDbl((rs.Fields("aqty").Value * tmptranpur)), InventorySettings.QtyDecimal)

                    itmMast(tmpbgcodein) = GetToDecimal(tmpPriceAmount, InventorySettings.ItemPriceDecimal)
                    tmpbgcodein = tmpbgcodein + 1
                End If
            End If
            ' The sub group follows the same pattern with sqty and Sunit, and its price is amt
            ' over the signed sqty.
            If tmpSubCheck = True Then
                itmMast(tmpbgcodein) = ConvertwithDecimal((rs.Fields("Sqty").Value * tmptranpur), InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(tmpbgcodein))) = 0 Then
                    Throw_Total_Footer(tmpbgcodein) = 0
                End If
                Throw_Total_Footer(tmpbgcodein) = GetToDecimal(CDbl(Throw_Total_Footer(tmpbgcodein)) + CDbl((rs.Fields("Sqty").Value * tmptranpur)), InventorySettings.QtyDecimal)
                tmpbgcodein = tmpbgcodein + 1
                If Not IsDBNull(rs.Fields("Sunit").Value) Then
                    itmMast(tmpbgcodein) = CStr(rs.Fields("Sunit").Value)
                Else
                    itmMast(tmpbgcodein) = ""
                End If
                tmpbgcodein = tmpbgcodein + 1
                If ReportFilters(10) = "Y" Then
                    tmpPriceAmount = GetToDecimal(CDbl(rs.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace) / GetToDecimal(CDbl((rs.Fields("sqty").Value * tmptranpur)), InventorySettings.QtyDecimal)

                    itmMast(tmpbgcodein) = GetToDecimal(tmpPriceAmount, InventorySettings.ItemPriceDecimal)
                    tmpbgcodein = tmpbgcodein + 1
                End If
            End If


            ' Amount is shown and totalled as stored in v151, without the tmptranpur sign, rounded
            ' to the currency decimal places; its footer total uses the same rounding.
            If ReportFilters(10) = "Y" Then
                itmMast(tmpbgcodein) = GetToDecimal(rs.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(tmpbgcodein))) = 0 Then
                    Throw_Total_Footer(tmpbgcodein) = 0
                End If
                Throw_Total_Footer(tmpbgcodein) = GetToDecimal(CDbl(Throw_Total_Footer(tmpbgcodein)) + CDbl(rs.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                tmpbgcodein = tmpbgcodein + 1
            End If

            ' Optional field cells in slot order, each stored code turned into a name by
            ' MasterOptFldCode2Name. A null value writes nothing but still advances the index. The
            ' cell then keeps what the array held: a blank after a new-voucher clear, or the
            ' previous row's value on a merged row.
            If ReportFilters(15) = "Y" Then
                If ckbF1 = True Then
                    If Not IsDBNull(rs.Fields("opf1").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf1").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF2 = True Then
                    If Not IsDBNull(rs.Fields("opf2").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf2").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF3 = True Then
                    If Not IsDBNull(rs.Fields("opf3").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf3").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF4 = True Then
                    If Not IsDBNull(rs.Fields("opf4").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf4").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF5 = True Then
                    If Not IsDBNull(rs.Fields("opf5").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf5").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF6 = True Then
                    If Not IsDBNull(rs.Fields("opf6").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf6").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF7 = True Then
                    If Not IsDBNull(rs.Fields("opf7").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf7").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF8 = True Then
                    If Not IsDBNull(rs.Fields("opf8").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf8").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF9 = True Then
                    If Not IsDBNull(rs.Fields("opf9").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf9").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF10 = True Then
                    If Not IsDBNull(rs.Fields("opf10").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf10").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF11 = True Then
                    If Not IsDBNull(rs.Fields("opf11").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf11").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF12 = True Then
                    If Not IsDBNull(rs.Fields("opf12").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf12").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF13 = True Then
                    If Not IsDBNull(rs.Fields("opf13").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf13").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF14 = True Then
                    If Not IsDBNull(rs.Fields("opf14").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf14").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF15 = True Then
                    If Not IsDBNull(rs.Fields("opf15").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf15").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF16 = True Then
                    If Not IsDBNull(rs.Fields("opf16").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf16").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF17 = True Then
                    If Not IsDBNull(rs.Fields("opf17").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf17").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF18 = True Then
                    If Not IsDBNull(rs.Fields("opf18").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf18").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF19 = True Then
                    If Not IsDBNull(rs.Fields("opf19").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf19").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
                If ckbF20 = True Then
                    If Not IsDBNull(rs.Fields("opf20").Value) Then
                        itmMast(tmpbgcodein) = MasterData.MasterOptFldCode2Name(rs.Fields("opf20").Value)
                    End If
                    tmpbgcodein = tmpbgcodein + 1
                End If
            End If
            ' InsertDataIntoListView receives the finished row with its vchcode and srno before
            ' the ListViewItem is built from the same array.
            InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, rs.Fields("srno").Value, 1, 1, 0)
            ' Without ReportFilters(16) = 'Y' the query already excluded vouchers with a zero
            ' vchaproval, so every row is added plainly. With 'Y', zero-vchaproval rows are drawn
            ' in maroon and the rest plainly.
            If ReportFilters(16) <> "Y" Then
                Dim item As New ListViewItem(itmMast)
                ' The tag carries the voucher and series codes separated and ended by semicolons,
                ' e.g. '1205;3;' for voucher 1205 in series 3.
                item.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("seriescode").Value & ";"
                MastList.Items.Add(item)
            Else
                If rs.Fields("Vchaproval").Value <> 0 Then
                    Dim item As New ListViewItem(itmMast)
                    item.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("seriescode").Value & ";"
                    MastList.Items.Add(item)
                Else
                    Dim item As New ListViewItem(itmMast)
                    item.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("seriescode").Value & ";"
                    item.ForeColor = Color.Maroon
                    MastList.Items.Add(item)
                End If
            End If
            ' Serial detail rows (ReportFilters(11)) come from itemserialnumer, matched on this
            ' item and voucher but not on the line's srno. A green heading row is added only when
            ' the query returns rows. One chocolate row follows per serial entry whose vchtype is
            ' non-zero.
            If ReportFilters(11) = "Y" Then
                Dim SERIALstring As String
                SERIALstring = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rs.Fields("mastercode1").Value & " and vchcode=" & rs.Fields("vchcode").Value & ""
                Dim rsserial As New ADODB.Recordset
                rsserial = QueryExecutor.RunSqlQueryReturn(SERIALstring, 1)
                If rsserial.RecordCount > 0 Then
                    ' Heading and detail rows blank the fixed columns and any contacts and put
                    ' their text in the item column. They blank the location when shown, then the
                    ' sales type, quantity and unit cells, plus price and amount with prices on.
                    ' That covers a single-unit layout; further columns, such as extra unit groups
                    ' or optional fields, keep what the main row wrote.
                    itmMast(0) = ""
                    itmMast(1) = ""
                    itmMast(2) = ""
                    tmpbgcodein = 3
                    If ReportFilters(17) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If

                    itmMast(tmpbgcodein) = "***** serial no. wise details *****"
                    tmpbgcodein = tmpbgcodein + 1
                    If ReportFilters(9) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If

                    itmMast(tmpbgcodein) = " "
                    tmpbgcodein = tmpbgcodein + 1
                    itmMast(tmpbgcodein) = ""
                    tmpbgcodein = tmpbgcodein + 1
                    itmMast(tmpbgcodein) = ""
                    tmpbgcodein = tmpbgcodein + 1

                    If ReportFilters(10) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If

                    ' Heading rows pass 1 where the main row passed its srno.
                    InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                    Dim item As New ListViewItem(itmMast)
                    item.ForeColor = Color.Green
                    MastList.Items.Add(item)

                End If
                Do While Not rsserial.EOF
                    ' Serial entries with vchtype 0 are skipped and produce no row.
                    If rsserial.Fields("vchtype").Value <> 0 Then
                        itmMast(0) = ""
                        itmMast(1) = ""
                        itmMast(2) = ""
                        tmpbgcodein = 3
                        If ReportFilters(17) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If
                        ' Serial text is the serial number, five spaces with a space either side,
                        ' then the quantity shown as positive; a mainqty of -2 prints 2. With
                        ' prices on, v3 follows, rounded to QtyDecimal.
                        If rsserial.Fields("mainqty").Value >= 0 Then
                            If ReportFilters(10) = "Y" Then
                                itmMast(tmpbgcodein) = "" & rsserial.Fields("serialno").Value & " " & Space(5) & " " & GetToDecimal(rsserial.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & GetToDecimal(rsserial.Fields("v3").Value, InventorySettings.QtyDecimal) & ""
                            Else
                                itmMast(tmpbgcodein) = "" & rsserial.Fields("serialno").Value & " " & Space(5) & " " & GetToDecimal(rsserial.Fields("mainqty").Value, InventorySettings.QtyDecimal) & ""
                            End If
                        Else
                            If ReportFilters(10) = "Y" Then
                                itmMast(tmpbgcodein) = "" & rsserial.Fields("serialno").Value & " " & Space(5) & " " & GetToDecimal(rsserial.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & " " & Space(5) & " " & GetToDecimal(rsserial.Fields("v3").Value, InventorySettings.QtyDecimal) & ""
                            Else
                                itmMast(tmpbgcodein) = "" & rsserial.Fields("serialno").Value & " " & Space(5) & " " & GetToDecimal(rsserial.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & ""
                            End If
                        End If

                        tmpbgcodein = tmpbgcodein + 1
                        If ReportFilters(9) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If

                        itmMast(tmpbgcodein) = " "
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1

                        If ReportFilters(10) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If

                        InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim item As New ListViewItem(itmMast)
                        item.ForeColor = Color.Chocolate
                        MastList.Items.Add(item)

                    End If
                    rsserial.MoveNext()
                Loop
            End If
            ' Batch rows (ReportFilters(12)) come from batchdetails matched on the item as
            ' mastercode2, this register's vchtype, the voucher and the line's srno within the
            ' report dates, so each line lists only its own batches.
            If ReportFilters(12) = "Y" Then
                Dim BATCHstring As String
                BATCHstring = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rs.Fields("mastercode1").Value & " and vchtype=" & tmpVchType & " and vchcode=" & rs.Fields("vchcode").Value & "" & "  and itemsrno =  " & rs.Fields("srno").Value & ""
                BATCHstring = BATCHstring & "  and dated >= " & ConvertDateStringFormat(CDate(ReportFilters(6)), 0, False) & "  " & " and dated <= " & ConvertDateStringFormat(CDate(ReportFilters(7)), 0, False) & "  "
                Dim rsBATCH As New ADODB.Recordset
                rsBATCH = QueryExecutor.RunSqlQueryReturn(BATCHstring, 1)
                ' The green heading row is added only when at least one batch record matched.
                If rsBATCH.RecordCount > 0 Then
                    itmMast(0) = ""
                    itmMast(1) = ""
                    itmMast(2) = ""
                    tmpbgcodein = 3
                    If ReportFilters(17) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If

                    itmMast(tmpbgcodein) = "***** Batch wise details *****"
                    tmpbgcodein = tmpbgcodein + 1
                    If ReportFilters(9) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If

                    itmMast(tmpbgcodein) = " "
                    tmpbgcodein = tmpbgcodein + 1
                    itmMast(tmpbgcodein) = ""
                    tmpbgcodein = tmpbgcodein + 1
                    itmMast(tmpbgcodein) = ""
                    tmpbgcodein = tmpbgcodein + 1

                    If ReportFilters(10) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If
                    InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                    Dim item As New ListViewItem(itmMast)
                    item.ForeColor = Color.Green
                    MastList.Items.Add(item)
                End If
                Do While Not rsBATCH.EOF
                    ' Batch entries with vchtype 0 are skipped.
                    If rsBATCH.Fields("vchtype").Value <> 0 Then
                        itmMast(0) = ""
                        itmMast(1) = ""
                        itmMast(2) = ""
                        tmpbgcodein = 3
                        If ReportFilters(17) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If
                        ' The sign test uses the value after ConvertwithDecimal; negative
                        ' quantities print negated. v3 is rounded to two places in the batch text.
                        If ConvertwithDecimal(rsBATCH.Fields("mainqty").Value, InventorySettings.QtyDecimal) >= 0 Then
                            If ReportFilters(10) = "Y" Then
                                itmMast(tmpbgcodein) = "" & rsBATCH.Fields("batchno").Value & " " & Space(5) & " " & ConvertwithDecimal(rsBATCH.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & GetToDecimal(rsBATCH.Fields("v3").Value, 2) & ""
                            Else
                                itmMast(tmpbgcodein) = "" & rsBATCH.Fields("batchno").Value & " " & Space(5) & " " & ConvertwithDecimal(rsBATCH.Fields("mainqty").Value, InventorySettings.QtyDecimal) & ""
                            End If
                        Else
                            If ReportFilters(10) = "Y" Then
                                itmMast(tmpbgcodein) = "" & rsBATCH.Fields("batchno").Value & " " & Space(5) & " " & ConvertwithDecimal(rsBATCH.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & " " & Space(5) & " " & GetToDecimal(rsBATCH.Fields("v3").Value, 2) & ""
                            Else
                                itmMast(tmpbgcodein) = "" & rsBATCH.Fields("batchno").Value & " " & Space(5) & " " & ConvertwithDecimal(rsBATCH.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & ""
                            End If
                        End If

                        tmpbgcodein = tmpbgcodein + 1
                        If ReportFilters(9) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If

                        itmMast(tmpbgcodein) = " "
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        If ReportFilters(10) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If
                        InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim item As New ListViewItem(itmMast)
                        item.ForeColor = Color.Chocolate
                        MastList.Items.Add(item)
                    End If
                    rsBATCH.MoveNext()
                Loop
            End If
            ' Parameter rows (ReportFilters(13)). The item group's ParameterConfigType picks the
            ' configuration: 0 reads the parameterconfig row for itemgrpcode -1, and any other
            ' value reads the row for the item's parent group.
            If ReportFilters(13) = "Y" Then
                Dim tmpDimStr As String
                If MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rs.Fields("mastercode1").Value)).ParameterConfigType = 0 Then
                    tmpDimStr = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                Else
                    tmpDimStr = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")"
                End If
                Dim tmpparano As Object
                Dim rsDimStr As New ADODB.Recordset
                rsDimStr = QueryExecutor.RunSqlQueryReturn(tmpDimStr, 1)
                ' Each matching configuration row produces its own heading and detail block from
                ' the same detail query.
                Do While Not rsDimStr.EOF
                    ' Only the first eight cells are cleared here; the heading and detail code
                    ' below writes its own range.
                    itmMast(0) = ""
                    itmMast(1) = ""
                    itmMast(2) = ""
                    itmMast(3) = ""
                    itmMast(4) = ""
                    itmMast(5) = ""
                    itmMast(6) = ""
                    itmMast(7) = ""
                    ' numberofparameter sets how many parameters each detail row lists. Fields p1
                    ' to p12 of the configuration hold the labels and para1 to para12 of the
                    ' details hold the stored codes.
                    tmpparano = rsDimStr.Fields("numberofparameter").Value

                    ' Details for this item, voucher and vchtype within the report dates, with
                    ' munit as the name of the record that the item's master1 v1 points to.
                    tmpDimStr = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rs.Fields("mastercode1").Value & ""
                    tmpDimStr = tmpDimStr & " and vchcode=" & rs.Fields("Vchcode").Value & " and vchtype=" & tmpVchType & " "
                    tmpDimStr = tmpDimStr & "  and dated >= " & ConvertDateStringFormat(CDate(ReportFilters(6)), 0, False) & "  " & " and dated <= " & ConvertDateStringFormat(CDate(ReportFilters(7)), 0, False) & "  "
                    Dim rsDimStr2 As New ADODB.Recordset
                    rsDimStr2 = QueryExecutor.RunSqlQueryReturn(tmpDimStr, 1)
                    ' The heading row is added only when this configuration has detail rows.
                    If rsDimStr2.RecordCount > 0 Then
                        itmMast(0) = ""
                        itmMast(1) = ""
                        itmMast(2) = ""
                        tmpbgcodein = 3
                        If ReportFilters(17) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If
                        itmMast(tmpbgcodein) = "***** Parameter wise details *****"
                        tmpbgcodein = tmpbgcodein + 1
                        If ReportFilters(9) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If
                        itmMast(tmpbgcodein) = " "
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        If ReportFilters(10) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If
                        InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim item As New ListViewItem(itmMast)
                        item.ForeColor = Color.Green
                        MastList.Items.Add(item)

                        Do While Not rsDimStr2.EOF
                            itmMast(0) = ""
                            itmMast(1) = ""
                            itmMast(2) = ""
                            tmpbgcodein = 3
                            If ReportFilters(17) = "Y" Then
                                itmMast(tmpbgcodein) = ""
                                tmpbgcodein = tmpbgcodein + 1
                                itmMast(tmpbgcodein) = ""
                                tmpbgcodein = tmpbgcodein + 1
                            End If


                            ' The detail text lists the first N parameters as 'Pk(label) : name'
                            ' joined by ' , ', then ' , Qty : q(unit)'. Example with N = 2:
                            ' 'P1(Color) : Red , P2(Size) : L , Qty : 4(Pcs)'. For N outside 1 to
                            ' 12 the cell is not written; a negative quantity prints negated.
                            If ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) >= 0 Then
                                If tmpparano = 1 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 2 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 3 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"

                                ElseIf tmpparano = 4 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"

                                ElseIf tmpparano = 5 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 6 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 7 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 8 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 9 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , P9(" & rsDimStr.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para9").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 10 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , P9(" & rsDimStr.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para9").Value) & " , P10(" & rsDimStr.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para10").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"

                                ElseIf tmpparano = 11 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , P9(" & rsDimStr.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para9").Value) & " , P10(" & rsDimStr.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para10").Value) & " , P11(" & rsDimStr.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para11").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 12 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , P9(" & rsDimStr.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para9").Value) & " , P10(" & rsDimStr.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para10").Value) & " , P11(" & rsDimStr.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para11").Value) & " , P12(" & rsDimStr.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para12").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"

                                End If
                            Else
                                ' Negative quantities use the same layout with mainqty multiplied
                                ' by -1, so -4 prints as 4.
                                If tmpparano = 1 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"

                                ElseIf tmpparano = 2 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"

                                ElseIf tmpparano = 3 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 4 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"

                                ElseIf tmpparano = 5 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 6 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 7 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 8 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 9 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , P9(" & rsDimStr.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para9").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 10 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , P9(" & rsDimStr.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para9").Value) & " , P10(" & rsDimStr.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para10").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                ElseIf tmpparano = 11 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , P9(" & rsDimStr.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para9").Value) & " , P10(" & rsDimStr.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para10").Value) & " , P11(" & rsDimStr.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para11").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"

                                ElseIf tmpparano = 12 Then
                                    itmMast(tmpbgcodein) = "P1(" & rsDimStr.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para1").Value) & " , P2(" & rsDimStr.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para2").Value) & " , P3(" & rsDimStr.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para3").Value) & " , P4(" & rsDimStr.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para4").Value) & " , P5(" & rsDimStr.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para5").Value) & " , P6(" & rsDimStr.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para6").Value) & " , P7(" & rsDimStr.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para7").Value) & " , P8(" & rsDimStr.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para8").Value) & " , P9(" & rsDimStr.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para9").Value) & " , P10(" & rsDimStr.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para10").Value) & " , P11(" & rsDimStr.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para11").Value) & " , P12(" & rsDimStr.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsDimStr2.Fields("para12").Value) & " , Qty : " & ConvertwithDecimal(rsDimStr2.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & "(" & rsDimStr2.Fields("munit").Value & ")"
                                End If
                            End If


                            ' The index moves past the item column before the trailing blanks,
                            ' matching the layout of the heading row.
                            tmpbgcodein = tmpbgcodein + 1
                            If ReportFilters(9) = "Y" Then
                                itmMast(tmpbgcodein) = ""
                                tmpbgcodein = tmpbgcodein + 1
                            End If

                            itmMast(tmpbgcodein) = " "
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1

                            If ReportFilters(10) = "Y" Then
                                itmMast(tmpbgcodein) = ""
                                tmpbgcodein = tmpbgcodein + 1
                                itmMast(tmpbgcodein) = ""
                                tmpbgcodein = tmpbgcodein + 1
                            End If
                            InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim paraItem As New ListViewItem(itmMast)
                            paraItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(paraItem)
                            rsDimStr2.MoveNext()
                        Loop
                    End If

                    rsDimStr.MoveNext()
                Loop
            End If
            ' MRP rows (ReportFilters(14)) come from itemmrpwisedetails for this item, vchtype and
            ' voucher within the report dates. The heading row is added only when records exist,
            ' and entries with vchtype 0 are skipped.
            If ReportFilters(14) = "Y" Then
                Dim MRPstring As String
                MRPstring = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rs.Fields("mastercode1").Value & " and vchtype=" & tmpVchType & " and vchcode=" & rs.Fields("vchcode").Value & " "
                MRPstring = MRPstring & "  and dated >= " & ConvertDateStringFormat(CDate(ReportFilters(6)), 0, False) & "  " & " and dated <= " & ConvertDateStringFormat(CDate(ReportFilters(7)), 0, False) & "  "
                Dim rsmrp As New ADODB.Recordset
                rsmrp = QueryExecutor.RunSqlQueryReturn(MRPstring, 1)
                If rsmrp.RecordCount > 0 Then
                    itmMast(0) = ""
                    itmMast(1) = ""
                    itmMast(2) = ""
                    tmpbgcodein = 3
                    If ReportFilters(17) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If
                    itmMast(tmpbgcodein) = "***** MRP wise details *****"
                    tmpbgcodein = tmpbgcodein + 1
                    If ReportFilters(9) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If
                    itmMast(tmpbgcodein) = " "
                    tmpbgcodein = tmpbgcodein + 1
                    itmMast(tmpbgcodein) = ""
                    tmpbgcodein = tmpbgcodein + 1
                    itmMast(tmpbgcodein) = ""
                    tmpbgcodein = tmpbgcodein + 1
                    If ReportFilters(10) = "Y" Then
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                    End If
                    InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                    Dim item As New ListViewItem(itmMast)
                    item.ForeColor = Color.Green
                    MastList.Items.Add(item)
                End If
                While Not rsmrp.EOF
                    If rsmrp.Fields("vchtype").Value <> 0 Then
                        itmMast(0) = ""
                        itmMast(1) = ""
                        itmMast(2) = ""
                        tmpbgcodein = 3
                        If ReportFilters(17) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If

                        ' MRP text is 'MRP:' and the mrp value, then the quantity shown as
                        ' positive, then v3 rounded to two places when prices are on.
                        If ConvertwithDecimal(rsmrp.Fields("mainqty").Value, InventorySettings.QtyDecimal) >= 0 Then
                            If ReportFilters(10) = "Y" Then
                                itmMast(tmpbgcodein) = "" & "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & ConvertwithDecimal(rsmrp.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & GetToDecimal(rsmrp.Fields("v3").Value, 2) & ""
                            Else
                                itmMast(tmpbgcodein) = "" & "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & ConvertwithDecimal(rsmrp.Fields("mainqty").Value, InventorySettings.QtyDecimal) & ""
                            End If

                        Else
                            If ReportFilters(10) = "Y" Then
                                itmMast(tmpbgcodein) = "" & "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & ConvertwithDecimal(rsmrp.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & " " & Space(5) & " " & GetToDecimal(rsmrp.Fields("v3").Value, 2) & ""

                            Else
                                itmMast(tmpbgcodein) = "" & "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & ConvertwithDecimal(rsmrp.Fields("mainqty").Value * (-1), InventorySettings.QtyDecimal) & ""

                            End If
                        End If

                        tmpbgcodein = tmpbgcodein + 1
                        If ReportFilters(9) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If
                        itmMast(tmpbgcodein) = " "
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        itmMast(tmpbgcodein) = ""
                        tmpbgcodein = tmpbgcodein + 1
                        If ReportFilters(10) = "Y" Then
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                            itmMast(tmpbgcodein) = ""
                            tmpbgcodein = tmpbgcodein + 1
                        End If
                        InsertDataIntoListView(MastList, itmMast, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim item As New ListViewItem(itmMast)
                        item.ForeColor = Color.Chocolate
                        MastList.Items.Add(item)
                    End If
                    rsmrp.MoveNext()
                End While

            End If

            ' idxPriority changes only here, so lines of one voucher merge only with
            ' ReportFilters(18) = 'Y'.
            If ReportFilters(18) = "Y" Then
                idxPriority = rs.Fields("vchcode").Value
            End If
            ' The main recordset advances only after every detail query for this row has read its
            ' field values.
            rs.MoveNext()

        End While
        ' Totals reach the footer only on a normal finish; the array printFooterTotals returns
        ' replaces the caller's ByRef footer array.
        Throw_Total_Footer = printFooterTotals(MastList, Throw_Total_Footer)

' Shared exit for the early return, an abort and a normal finish. It resumes painting, sets both
' global flags True, hides the progress bar and processes pending messages.
tmpskipReport:
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns columnName unchanged when it is a bare identifier: a letter or underscore followed
    ''' by letters, digits or underscores, such as 'name' or 'alias_2'. Nothing, or text with a
    ''' space, dot or any other character, throws ArgumentException. The exception leaves
    ''' loadInventoryALLRegisters before the main query is run.
    ''' </summary>
    Private Shared Function RequireColumnIdentifier(ByVal columnName As String) As String
        If columnName Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(columnName, "^[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New ArgumentException("Invalid column name.", "columnName")
        End If
        Return columnName
    End Function

End Class
