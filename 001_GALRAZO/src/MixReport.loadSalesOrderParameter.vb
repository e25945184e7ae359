' Fills a ListView with a pending sale order statement. It first builds the column headers and
' header labels from the filter list and the stored configuration. It then queries VchItemRef for
' order lines of voucher type 12, using correlated subqueries that total the ordered, cleared and
' planned quantities sharing each line's reference code. Each line becomes one row, optionally
' followed by one row per clearing voucher. Filter choices arrive by position in the ReportFilters
' ArrayList, and the same positions steer both header and row building, so the cells a row writes
' must line up with the headers added earlier. Running column totals build up as two-decimal text
' in Throw_Total_Footer, and all exits pass through the label L6, which ends the ListView update
' and raises the abort flag.
Partial Public Class MixReport

    ''' <summary>
    ''' Builds the whole report in one pass: headers, labels, SQL text, then rows. ReportFilters is
    ''' read by index: 0 party scope, 3 item scope, 6 MC scope, 9 bin scope, 12 series, 13 and 14
    ''' the date range, 15 the party name column, 17 unit mode, 18 price and amount, 19 adjustment
    ''' rows, 20 pending only, 21 order type, 22 parameters, 23 salesmen, 24 voucher grouping, 25
    ''' planned quantities, 26 due date. The list must therefore hold at least 27 entries, or
    ''' ArrayList.Item throws for the missing index.
    ''' </summary>
    Public Sub loadSalesOrderParameter(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                                       ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                       ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                       ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                       ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Record type values of the rectype column for fixed and open orders. The order type
        ' filter selects one or both of them, and a row's Type cell reads Fixed only when rectype
        ' equals 3; any other value reads Open.
        Const RecType_Fixed As Integer = 3
        Const RecType_Open As Integer = 5
        ' Company date type that switches on the month start conversion. Each date cell compares
        ' AppGlobals.Comp_CompanyDateType with this value and, on a match, passes the date through
        ' CompanyMStartDate2CurrentMonthStartDate instead of formatting it as dd-MM-yyyy.
        Const PRD_MonthStartDate As String = CompanyDateTypeAD
        ' Rows reached so far, counted from 1 so the progress value hits 100 on the last row. With
        ' 4 records the bar shows 25, 50, 75 and then 100.
        Dim ReportRowCount As Long
        ' These configuration objects are read throughout the run. Salesman count, alternate and
        ' sub unit switches, bin support and the open order switch all come from them and decide
        ' both which headers exist and which cells a row writes.
        Dim objAccountConfig As GALRAZO.ConfigurationInfo.udtAccountConfiguration = AppGlobals.AccountSettings
        Dim objItemGroup As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim objParameter As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim udtItemMasterConfigDetail As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim udtParameterConfig As GALRAZO.ConfigurationInfo.udtInvParameterSetting
        ' Flags for parameter slots 1 to 12. The SrNo ladder below turns on the first N of them,
        ' and the same flags decide both the P columns in the header and the parameter cells in
        ' each order row.
        Dim bytpara1 As Boolean
        Dim bytpara2 As Boolean
        Dim bytpara3 As Boolean
        Dim bytpara4 As Boolean
        Dim bytpara5 As Boolean
        Dim bytpara6 As Boolean
        Dim bytpara7 As Boolean
        Dim bytpara8 As Boolean
        Dim bytpara9 As Boolean
        Dim bytpara10 As Boolean
        Dim bytpara11 As Boolean
        Dim bytpara12 As Boolean

        ' Order type condition built from filter item 21 and spliced into the main WHERE clause.
        Dim StrTempSql As String

        ' Item group whose parameter setup supplies the P column captions; -1 is passed when no
        ' single group applies.
        Dim CriteriaItemGrp As Long
        Dim udtItemGrpDet As MasterConfig.udtMasterItemGrp

        Dim Records As ADODB.Recordset

        ' Text of the clearing query, rebuilt for each order line that lists adjustment rows.
        Dim StrSubTotalSql As String

        ' Per row result of the voucher grouping test, which decides whether date, voucher number,
        ' type and party are written or left blank.
        Dim NewGroupLine As Boolean = False

        'For Item Parameter
        Dim StrPara1 As String = ""
        Dim StrPara2 As String = ""
        Dim StrPara3 As String = ""
        Dim StrPara4 As String = ""
        Dim StrPara5 As String = ""
        Dim StrPara6 As String = ""
        Dim StrPara7 As String = ""
        Dim StrPara8 As String = ""
        Dim StrPara9 As String = ""
        Dim StrPara10 As String = ""
        Dim StrPara11 As String = ""
        Dim StrPara12 As String = ""

        Dim LabelHeading As String

        ' When the refresh box is ticked and an earlier call already set ReportReload, nothing is
        ' rebuilt. The abort flags are raised, the bar is hidden, waiting window messages are
        ' handled by DoEvents, and control jumps to L6, leaving the existing items in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo L6
        End If
        ' Marks the reload as done for the caller. The parameter is ByRef, so the caller's
        ' variable becomes True and a later call with the refresh box ticked takes the early exit
        ' above.
        ReportReload = True

        ' Report title shown in the heading label passed in by the caller.
        LabelHeading = "Pending Sale Order Statement"
        LableHading.Text = LabelHeading

        ' Items and columns are both cleared because Columns.Add appends; without this the new
        ' headers would sit after the previous run's columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' ReportHeading gets the header and footer labels and the total footer array before any
        ' column is added. Totals in this method are added on top of whatever Throw_Total_Footer
        ' holds after that call.
        Call ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Order type (item 21) becomes an IN list over the record types. Both gives rectype
        ' in(3,5), Fixed Order gives rectype in( 3), and any other text falls through to the open
        ' type, rectype in( 5).
        If ReportFilters.Item(21) = "Both" Then
            StrTempSql = "rectype in(" & RecType_Fixed & "," & RecType_Open & ")"
        ElseIf ReportFilters.Item(21) = "Fixed Order" Then
            StrTempSql = "rectype in( " & RecType_Fixed & ")"
        Else
            StrTempSql = "rectype in( " & RecType_Open & ")"
        End If
        ' Group lookup for the parameter setup starts at -1, meaning no single group.
        CriteriaItemGrp = -1
        If ReportFilters.Item(0) = "ONE" Then
            ' With scope ONE, the name in item 2 is looked up as an item master and that item's
            ' parent group is used.
            CriteriaItemGrp = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), EnumMasterType.Item, 0))
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' With scope GROUP, the name in item 1 is looked up directly as an item group.
            CriteriaItemGrp = MasterData.MasterName2Code(ReportFilters.Item(1), EnumMasterType.ItemGroup, 0)
        End If

        ' The group master decides whether the group has its own parameter setup;
        ' LoadItemGrpMaster is called even when the code is still -1.
        udtItemGrpDet = objItemGroup.LoadItemGrpMaster(CriteriaItemGrp)
        ' A group whose parameter setup type is PONone falls back to -1.
        If udtItemGrpDet.ParameterConfigType = EnumParameterConfig.PONone Then CriteriaItemGrp = -1

        ' These scopes never pin one group, so the parameter setup is loaded for -1 whatever the
        ' lookups above produced.
        If ReportFilters.Item(0) = "ALL" Or ReportFilters.Item(0) = "SELECTED" Or ReportFilters.Item(0) = "CATEGORY" Then
            CriteriaItemGrp = -1
        End If
        ' Parameter configuration for the chosen group or for -1. SrNo tells how many of the
        ' twelve slots are in use, and ParaCaption1 to ParaCaption12 give their captions.
        udtParameterConfig = objParameter.LoadConfigParameter(CriteriaItemGrp)
        ' Turns on slots 1 through SrNo. SrNo 3 sets bytpara1 to bytpara3 and leaves 4 to 12
        ' False. A SrNo of 0, a negative value or anything above 12 matches no branch, so no
        ' parameter column or cell appears.
        If udtParameterConfig.SrNo = 1 Then
            bytpara1 = True
        ElseIf udtParameterConfig.SrNo = 2 Then
            bytpara1 = True
            bytpara2 = True
        ElseIf udtParameterConfig.SrNo = 3 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
        ElseIf udtParameterConfig.SrNo = 4 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
        ElseIf udtParameterConfig.SrNo = 5 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
            bytpara5 = True
        ElseIf udtParameterConfig.SrNo = 6 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
            bytpara5 = True
            bytpara6 = True
        ElseIf udtParameterConfig.SrNo = 7 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
            bytpara5 = True
            bytpara6 = True
            bytpara7 = True
        ElseIf udtParameterConfig.SrNo = 8 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
            bytpara5 = True
            bytpara6 = True
            bytpara7 = True
            bytpara8 = True
        ElseIf udtParameterConfig.SrNo = 9 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
            bytpara5 = True
            bytpara6 = True
            bytpara7 = True
            bytpara8 = True
            bytpara9 = True
        ElseIf udtParameterConfig.SrNo = 10 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
            bytpara5 = True
            bytpara6 = True
            bytpara7 = True
            bytpara8 = True
            bytpara9 = True
            bytpara10 = True
        ElseIf udtParameterConfig.SrNo = 11 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
            bytpara5 = True
            bytpara6 = True
            bytpara7 = True
            bytpara8 = True
            bytpara9 = True
            bytpara10 = True
            bytpara11 = True
        ElseIf udtParameterConfig.SrNo = 12 Then
            bytpara1 = True
            bytpara2 = True
            bytpara3 = True
            bytpara4 = True
            bytpara5 = True
            bytpara6 = True
            bytpara7 = True
            bytpara8 = True
            bytpara9 = True
            bytpara10 = True
            bytpara11 = True
            bytpara12 = True
        End If


        ' Column order set here is the order every row builder must follow, because each
        ' ListViewItem is filled by position from TmpStr: date, voucher number, optional type,
        ' party, item, salesmen, parameters, unit blocks, due date, then the adjustment columns.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        ' The Type column exists only for Both, the same test the row code uses before writing
        ' Fixed or Open.
        If ReportFilters.Item(21) = "Both" Then
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
        End If
        MastList.Columns.Add("Party Name", 160, HorizontalAlignment.Left)

        MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)
        ' Salesman columns (item 23) follow the configured salesman count. Only counts 1, 2 and 3
        ' add columns, so any other count shows none even though the SQL still fetches saleman1 to
        ' saleman3.
        If ReportFilters.Item(23) = "Y" Then
            If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
            End If
            If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
            End If
            If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 3", 100, HorizontalAlignment.Left)
            End If
        End If
        ' Parameter columns (item 22) are titled with their slot number and the configured caption
        ' in parentheses. For example, slot 2 captioned Colour becomes P2(Colour).
        If ReportFilters.Item(22) = "Y" Then
            If bytpara1 = True Then
                MastList.Columns.Add("P1(" & udtParameterConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara2 = True Then

                MastList.Columns.Add("P2(" & udtParameterConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara3 = True Then
                MastList.Columns.Add("P3(" & udtParameterConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara4 = True Then
                MastList.Columns.Add("P4(" & udtParameterConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            End If

            If bytpara5 = True Then
                MastList.Columns.Add("P5(" & udtParameterConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara6 = True Then
                MastList.Columns.Add("P6(" & udtParameterConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara7 = True Then
                MastList.Columns.Add("P7(" & udtParameterConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara8 = True Then
                MastList.Columns.Add("P8(" & udtParameterConfig.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara9 = True Then
                MastList.Columns.Add("P9(" & udtParameterConfig.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara10 = True Then
                MastList.Columns.Add("P10(" & udtParameterConfig.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara11 = True Then
                MastList.Columns.Add("P11(" & udtParameterConfig.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
            End If
            If bytpara12 = True Then
                MastList.Columns.Add("P12(" & udtParameterConfig.ParaCaption12 & ")", 100, HorizontalAlignment.Left)
            End If
        End If

        ' Unit mode (item 17) picks the quantity block. Main, Alternate or Sub adds one block, and
        ' All adds the main block followed by the alternate and sub blocks when those units are
        ' enabled. A block is unit name, order quantity, optional planned quantity, cleared,
        ' pending, optional pending planned, then optional price and amount (item 18).
        If ReportFilters.Item(17) = "Main" Then
            MastList.Columns.Add(" Main Unit", 160, HorizontalAlignment.Left)
            MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
            ' Planned columns (item 25) show quantities reserved by planning, read from method 3
            ' rows of the same reference.
            If ReportFilters.Item(25) = "Y" Then
                MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(25) = "Y" Then
                MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
            End If
            ' Price and amount columns (item 18) close the main block.
            If ReportFilters.Item(18) = "Y" Then
                MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters.Item(17) = "Alternate" Then
            ' Alternate mode adds nothing when the alternate unit is switched off in the inventory
            ' settings, so such a report has no quantity columns at all.
            If udtItemMasterConfigDetail.AltUnit = True Then
                MastList.Columns.Add(" Alt Unit", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(25) = "Y" Then
                    MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(25) = "Y" Then
                    MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(18) = "Y" Then
                    MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Amount", 100, HorizontalAlignment.Right)
                End If
            End If
        ElseIf ReportFilters.Item(17) = "Sub" Then
            ' Sub mode depends on the sub unit switch in the same way. Its block adds Pending
            ' Planned Qty. without testing item 25.
            If udtItemMasterConfigDetail.SubUnit = True Then
                MastList.Columns.Add("Sub Unit", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(25) = "Y" Then
                    MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(18) = "Y" Then
                    MastList.Columns.Add("sub Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("sub Amount", 100, HorizontalAlignment.Right)
                End If
            End If
        ElseIf ReportFilters.Item(17) = "All" Then
            MastList.Columns.Add(" Main Unit", 160, HorizontalAlignment.Left)
            MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(25) = "Y" Then
                MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(25) = "Y" Then
                MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(18) = "Y" Then
                MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
            End If

            If udtItemMasterConfigDetail.AltUnit = True Then
                MastList.Columns.Add(" Alt Unit", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(25) = "Y" Then
                    MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(18) = "Y" Then
                    MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            If udtItemMasterConfigDetail.SubUnit = True Then
                MastList.Columns.Add("Sub Unit", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(25) = "Y" Then
                    MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(25) = "Y" Then
                    MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(18) = "Y" Then
                    MastList.Columns.Add("sub Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("sub Amount", 100, HorizontalAlignment.Right)
                End If
            End If
        End If
        ' Due date (item 26) comes after all unit blocks and before the adjustment columns.
        If ReportFilters.Item(26) = "Y" Then
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Right)
        End If
        ' Adjustment columns (item 19) hold the clearing vouchers listed under each order row:
        ' date, voucher number with its short type, party when open orders are enabled, quantity,
        ' amount and remarks.
        If ReportFilters.Item(19) = "Y" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Right)
            If udtItemMasterConfigDetail.udtInvSaleOrderDet.EnableSaleOrderOpenOrder = True Then
                MastList.Columns.Add("Adj. Party", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
        End If


        ' Header labels echo the filters. Lbl_Header2 shows the unit mode text as given, for
        ' example Unit : All.
        Lbl_Header2.Text = "Unit : " & ReportFilters.Item(17) & ""
        ' Header 4 describes the party scope. SELECTED has no branch here, so in that case this
        ' method does not set the label.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters.Item(2)
        End If
        ' MC label: any scope other than ALL and GROUP, including ONE and SELECTED, prints the
        ' single MC name from item 8.
        If ReportFilters.Item(6) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        ElseIf ReportFilters.Item(6) = "GROUP" Then
            Lbl_Header5.Text = "MC Group Name : " & ReportFilters.Item(7)
        Else
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(8)
        End If

        ' Bin label: text other than ALL and Under MC prints the bin name from item 11. The label
        ' is set even when bins are disabled and the bin condition is left out of the SQL.
        If ReportFilters.Item(9) = "ALL" Then
            Lbl_Header3.Text = "All Bin"
        ElseIf ReportFilters.Item(9) = "Under MC" Then
            Lbl_Header3.Text = "Under MC Name : " & ReportFilters.Item(10)
        Else
            Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11)
        End If

        ' Layout calls run after all columns exist, so SetListViewColumns and
        ' SetColumnDisplayIndex with the SalesOrder key see the final column set.
        SetListViewColumns(MastList)
        ' Details view is required for columns and subitems to show; grid lines and full row
        ' selection make the rows easier to read.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call SetColumnDisplayIndex("SalesOrder", MastList)


        ' Position of the next cell in TmpStr. The same index also selects the Throw_Total_Footer
        ' slot, so a row's totals land under the column its cell fills.
        Dim ColCnt As Integer
        ' Cell buffer for one row, with slots 0 to 100. It is reused for each order row and each
        ' clearing row.
        Dim TmpStr(100) As String

        Dim NewVchline As ListViewItem
        ' Voucher code of the last row that passed the heading check. Starting at -1 makes the
        ' first row count as a new voucher, as long as no voucher code is -1.
        Dim PreVchCode As Long = -1

        Dim StrParty As String = ""
        Dim StrItem As String = ""

        ' Unit names of the current row from the munit, aunit and sunit fields.
        Dim MainUnit As String = ""
        Dim AltUnit As String = ""
        Dim SubUnit As String = ""
        ' Per row quantities. M, A and S in the names mark main, alternate and sub unit values.
        ' Ordered, cleared and planned come from the query; pending (ordered minus cleared) and
        ' pending after planning are worked out in the loop.
        Dim MOrdQty As Double
        Dim AAorqty As Double
        Dim MclrQty As Double
        Dim AAclrqty As Double
        Dim PMainQty As Double
        Dim PALTQTY As Double

        Dim SOrdQty As Double
        Dim SClrQty As Double

        Dim AOrdQty As Double
        ' Line amount, with average rates derived from it per unit.
        Dim ItemAmt As Double
        Dim AvgRate As Double
        Dim Refcode As String = ""

        Dim PSUBQTY As Double
        Dim ASUBQTY As Double
        Dim MPenqty As Double
        Dim APenqty As Double
        Dim SPenqty As Double

        ' Planned quantity in the main unit, shown in the Planned Qty cell of the main block.
        Dim AdjQty As Double

        ' Text cells of one clearing row: formatted date, voucher number and voucher type.
        Dim StrNar As String = ""
        Dim Vchno As String = ""
        Dim VchType As String = ""
        ' Quantity and value of one clearing voucher in its adjustment row; both are shown
        ' negated.
        Dim ReceiptDCDPartyBal As Double
        Dim TReceiptDCDPartyBal As Double

        Dim StrTemp As String
        ' Main query returns one row per order line with its amount summed. Correlated subqueries
        ' keyed on refcode total all VchItemRef rows that share the reference: method 1 is the
        ' order itself, method 2 the clearings and method 3 the planned quantities.
        StrTemp = "    Select refcode,vchcode,vchno,vchtype,partycode,rectype,itemcode,sum(amount) as amt,"
        StrTemp = StrTemp & " mccode,bincode,dated,duedate,refno,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12,"
        ' Party name column comes from filter item 15 and is bracketed by QuoteSqlIdentifier, so
        ' any master1 column can be chosen by name while the SQL keeps it as a single identifier.
        StrTemp = StrTemp & " (select " & QuoteSqlIdentifier(CStr(ReportFilters.Item(15))) & " from master1 as m where m.code=VchItemRef.partycode) as partyname,"
        StrTemp = StrTemp & " (select name from master1 as m where m.code=VchItemRef.itemcode) as itemname,"
        ' Planned totals per unit add the method 3 rows of the reference. The loop negates them,
        ' so a stored total of -3 shows as 3 planned.
        StrTemp = StrTemp & "  (select sum(AltQty) from vchitemref as t where t.refcode=VchItemRef.refcode and t.method=3  ) as plannedaqty ,"
        StrTemp = StrTemp & "  (select sum(mainqty) from vchitemref as t where t.refcode=VchItemRef.refcode and t.method=3  ) as plannedmqty ,"
        StrTemp = StrTemp & " (select sum(SubQty) from vchitemref as t where t.refcode=VchItemRef.refcode and t.method=3  ) as plannedsqty ,"
        ' Salesman names come from tran2 fields v84, v85 and v86 of the matching item line (same
        ' serial number, item code and voucher code). Top 1 keeps each subquery to one name.
        StrTemp = StrTemp & " (select top 1 name from master1 where code in  (select v84 from tran2 as t where t.srno=ItemSrNo and t.mastercode1=itemcode and t.vchcode=vchcode  )) as saleman1,"
        StrTemp = StrTemp & " (select top 1 name from master1 where code in  (select v85 from tran2 as t where t.srno=ItemSrNo and t.mastercode1=itemcode and t.vchcode=vchcode  )) as saleman2,"
        StrTemp = StrTemp & " (select top 1 name from master1 where code in (select v86 from tran2 as t where t.srno=ItemSrNo and t.mastercode1=itemcode and t.vchcode=vchcode  )) as saleman3,"
        ' Per unit totals over the reference: mpenqty adds all methods, mclrqty only the clearings
        ' (method 2), and mordqty only the order (method 1). The alternate and sub triples below
        ' repeat this with AltQty and SubQty.
        StrTemp = StrTemp & " (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as mpenqty,"
        StrTemp = StrTemp & " (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as mclrqty,"
        StrTemp = StrTemp & " (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method= 1) as mordqty,"
        StrTemp = StrTemp & " (select sum(AltQty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as apenqty,"
        StrTemp = StrTemp & " (select sum(AltQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as aclrqty,"
        StrTemp = StrTemp & " (select sum(AltQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method= 1) as aordqty,"
        StrTemp = StrTemp & " (select sum(SubQty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as spenqty,"
        StrTemp = StrTemp & " (select sum(SubQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as sclrqty,"
        StrTemp = StrTemp & " (select sum(SubQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method= 1) as sordqty,"

        ' Unit names are looked up through the item's own master1 row (mastertype 6): field v1
        ' holds the main unit code, v4 the alternate and v8 the sub unit.
        StrTemp = StrTemp & " (select top 1 name from master1 as m where m.code in (select v1 from master1 as m where m.code=VchItemRef.itemcode and m.mastertype=6))as munit,"
        StrTemp = StrTemp & " (select top 1 name from master1 as m where m.code in (select v4 from master1 as m where m.code=VchItemRef.itemcode and m.mastertype=6))as aunit,"
        StrTemp = StrTemp & " (select top 1 name from master1 as m where m.code in (select v8 from master1 as m where m.code=VchItemRef.itemcode and m.mastertype=6))as sunit"
        ' Only method 1 rows become report rows. The vchtype is fixed in this text; the rectype
        ' condition is the order type filter (ReportFilters item 21) built above.
        StrTemp = StrTemp & " from VchItemRef where vchtype=12 and " & StrTempSql & " and method=1"
        ' Date range from items 13 and 14 includes both ends. The values pass through CDate before
        ' aDate formats them for SQL, so they must be text or values that CDate accepts.
        StrTemp = StrTemp & " and dated >= " & aDate(CDate(ReportFilters.Item(13)), 0, False) & "  and dated <= " & aDate(CDate(ReportFilters.Item(14)), 0, False) & " "
        ' The --All Series-- entry adds no condition. Any other series name limits the report to
        ' vouchers whose tran1 row carries that series code.
        If ReportFilters.Item(12) = "--All Series--" Then
            StrTemp = StrTemp & ""
        Else
            StrTemp = StrTemp & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(12), 12) & ")  "
        End If

        ' Item scope (item 3): GROUP matches items whose parent group is in the list from
        ' GetGroupCode2, ONE matches one item code, SELECTED inserts AppGlobals.TempSelectedItem
        ' as the IN list, and CATEGORY goes through mastercategory.
        If ReportFilters.Item(3) = "ALL" Then
            StrTemp = StrTemp & ""
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            ' The group list text runs straight into -1 inside the parentheses, so it has to end
            ' with a comma. A list of 12,15, gives parentgrp in (12,15,-1), and an empty list
            ' still forms valid SQL as in (-1).
            StrTemp = StrTemp & " and  itemcode in (select code from master1 where parentgrp in (" & GetGroupCode2((ReportFilters.Item(4))) & "-1))"
        ElseIf ReportFilters.Item(3) = "ONE" Then
            ' Single item: the code from MasterName2Code is placed as a bare number.
            StrTemp = StrTemp & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(5), EnumMasterType.Item, 0) & ""
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            ' TempSelectedItem must already hold a non-empty, comma separated list of item codes,
            ' since it is inserted as SQL text unchanged.
            StrTemp = StrTemp & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            ' Item category: items linked in mastercategory to the category code named in item 5.
            StrTemp = StrTemp & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(5), EnumMasterType.ItemCategory, 0) & "))"
        End If
        If ReportFilters.Item(0) = "ALL" Then
            StrTemp = StrTemp & ""
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' Party scope (item 0) limits partycode to account masters (mastertype 2) under the
            ' chosen groups, using the same trailing -1 pattern as the item group list.
            StrTemp = StrTemp & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & GetGroupCode(ReportFilters.Item(1), False) & "-1))"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            ' Single party matches by name or alias. Each apostrophe is doubled, so AB'C enters
            ' the SQL as 'AB''C'.
            StrTemp = StrTemp & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "') )"
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' TempSelectedAccount must hold a non-empty, comma separated list of party codes,
            ' inserted unchanged.
            StrTemp = StrTemp & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            ' Party category goes through mastercategory with the account category code named in
            ' item 2.
            StrTemp = StrTemp & " and partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(2), EnumMasterType.AccountCategory, 0) & "))"
        End If

        ' Bin and MC-under-bin conditions apply only when bins are enabled; with bins off, items 9
        ' to 11 affect only the header label.
        If udtItemMasterConfigDetail.EnableBin = True Then
            If ReportFilters.Item(9) = "ALL" Then
                StrTemp = StrTemp & ""
            ElseIf ReportFilters.Item(9) = "Under MC" Then
                ' Under MC compares mccode with the machine master named in item 10.
                StrTemp = StrTemp & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(10), EnumMasterType.AccountMachine, 0) & " "
            ElseIf ReportFilters.Item(9) = "ONE" Then
                ' Bin scope ONE compares bincode with the bin master named in item 11.
                StrTemp = StrTemp & " and Bincode = " & MasterData.MasterName2Code(ReportFilters.Item(11), EnumMasterType.Bin, 0) & " "
            End If
        End If


        ' MC scope (item 6) limits mccode to masters of type 11: by group with the trailing -1
        ' list, by name or alias with apostrophes doubled, or by the preselected list in
        ' AppGlobals.TempSelectedMC.
        If ReportFilters.Item(6) = "ALL" Then
            StrTemp = StrTemp & ""
        ElseIf ReportFilters.Item(6) = "GROUP" Then
            StrTemp = StrTemp & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & GetGroupCode3(ReportFilters.Item(7)) & "-1))"
        ElseIf ReportFilters.Item(6) = "ONE" Then
            StrTemp = StrTemp & " and mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters.Item(8), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(8), "'", "''") & "') )"
        ElseIf ReportFilters.Item(6) = "SELECTED" Then
            StrTemp = StrTemp & " and mccode in (" & AppGlobals.TempSelectedMC & ")"
        End If

        ' Grouping includes ItemSrNo, so two lines of the same item on one voucher stay separate
        ' rows. Ordering by date, voucher number and code keeps the lines of a voucher next to
        ' each other, which the PreVchCode test in the loop relies on.
        StrTemp = StrTemp & " group by refcode,vchcode,vchno,vchtype,partycode,rectype,ItemSrNo,itemcode,mccode,bincode,dated,duedate,refno,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12 order by dated,vchno,vchcode"

        Records = New ADODB.Recordset


        ' The query runs once. RecordCount of this recordset is read on each row for the progress
        ' bar.
        Records = QueryExecutor.RunSqlQueryReturn(StrTemp, 1)

        ' Row counter for the progress bar starts at 1 so the first row already shows progress.
        ReportRowCount = 1

        ' BeginUpdate holds back repainting while rows are added. The matching EndUpdate sits at
        ' L6, reached both when the loop ends and through the abort jumps.
        MastList.BeginUpdate()

        ' The loop stops before the first row once AppGlobals.reportAbort is True. This method only
        ' ever sets that flag to True, here at L6 and in the refresh guard at the top. The caller
        ' must therefore clear it before each run, or the columns are built and no rows are
        ' listed.
        While Not Records.EOF
            If AppGlobals.reportAbort Then Exit While


            ' Progress is the share of rows reached: row 3 of 12 gives 3 / 12 * 100 = 25. The
            ' Double result is converted to the bar's integer Value on assignment.
            PrgressBar.Value = ((ReportRowCount / Records.RecordCount()) * 100)

            ReportRowCount = ReportRowCount + 1

            ' Cell slots 0 to 67 are emptied before each row. Some cells, such as a salesman whose
            ' name is null, are skipped rather than written and would otherwise keep the previous
            ' row's text.
            TmpStr(0) = ""
            TmpStr(1) = ""
            TmpStr(2) = ""
            TmpStr(3) = ""
            TmpStr(4) = ""
            TmpStr(5) = ""
            TmpStr(6) = ""
            TmpStr(7) = ""
            TmpStr(8) = ""
            TmpStr(9) = ""
            TmpStr(10) = ""
            TmpStr(11) = ""
            TmpStr(12) = ""
            TmpStr(13) = ""
            TmpStr(14) = ""
            TmpStr(15) = ""
            TmpStr(16) = ""
            TmpStr(17) = ""
            TmpStr(18) = ""
            TmpStr(19) = ""
            TmpStr(20) = ""
            TmpStr(21) = ""
            TmpStr(22) = ""
            TmpStr(23) = ""
            TmpStr(24) = ""
            TmpStr(25) = ""
            TmpStr(26) = ""
            TmpStr(27) = ""
            TmpStr(28) = ""
            TmpStr(29) = ""
            TmpStr(30) = ""
            TmpStr(31) = ""
            TmpStr(32) = ""
            TmpStr(33) = ""
            TmpStr(34) = ""
            TmpStr(35) = ""
            TmpStr(36) = ""
            TmpStr(37) = ""
            TmpStr(38) = ""
            TmpStr(39) = ""
            TmpStr(40) = ""
            TmpStr(41) = ""
            TmpStr(42) = ""
            TmpStr(43) = ""
            TmpStr(44) = ""
            TmpStr(45) = ""
            TmpStr(46) = ""
            TmpStr(47) = ""
            TmpStr(48) = ""
            TmpStr(49) = ""
            TmpStr(50) = ""
            TmpStr(51) = ""
            TmpStr(52) = ""
            TmpStr(53) = ""
            TmpStr(54) = ""
            TmpStr(55) = ""
            TmpStr(56) = ""
            TmpStr(57) = ""
            TmpStr(58) = ""
            TmpStr(59) = ""
            TmpStr(60) = ""
            TmpStr(61) = ""
            TmpStr(62) = ""
            TmpStr(63) = ""
            TmpStr(64) = ""
            TmpStr(65) = ""
            TmpStr(66) = ""
            TmpStr(67) = ""

            ' The values reset here fall back to 0 or empty text when their field is null.
            ColCnt = 0
            AvgRate = 0
            StrParty = ""
            StrItem = ""
            MainUnit = ""

            MOrdQty = 0
            AAorqty = 0
            MclrQty = 0
            AAclrqty = 0
            PMainQty = 0
            PALTQTY = 0
            SOrdQty = 0
            SClrQty = 0

            AOrdQty = 0
            MPenqty = 0
            APenqty = 0
            SPenqty = 0

            PSUBQTY = 0
            ASUBQTY = 0
            AdjQty = 0
            ItemAmt = 0


            ' Null party or item names leave the empty text set above.
            If Not IsDBNull(Records.Fields("partyname").Value) Then
                StrParty = Records.Fields("partyname").Value
            End If
            If Not IsDBNull(Records.Fields("itemname").Value) Then
                StrItem = Records.Fields("itemname").Value
            End If

            If Not IsDBNull(Records.Fields("munit").Value) Then
                MainUnit = Records.Fields("munit").Value
            End If

            ' Alternate and sub unit names are assigned only when their field is not null.
            If Not IsDBNull(Records.Fields("aunit").Value) Then
                AltUnit = Records.Fields("aunit").Value
            End If

            If Not IsDBNull(Records.Fields("sunit").Value) Then
                SubUnit = Records.Fields("sunit").Value
            End If

            ' FormatNumber rounds to two decimals, and the text is turned back into a Double on
            ' assignment, so each quantity is rounded before any arithmetic below.
            If Not IsDBNull(Records.Fields("mordqty").Value) Then
                MOrdQty = FormatNumber(Records.Fields("mordqty").Value, 2)
            End If

            ' Clearing totals are negated, so a stored method 2 total of -4 reads as 4 cleared.
            ' The same applies to the alternate and sub clearings.
            If Not IsDBNull(Records.Fields("mclrqty").Value) Then
                MclrQty = FormatNumber(Records.Fields("mclrqty").Value * (-1), 2)
            End If

            If Not IsDBNull(Records.Fields("mpenqty").Value) Then
                PMainQty = FormatNumber(Records.Fields("mpenqty").Value * (-1), 2)
            End If

            If Not IsDBNull(Records.Fields("aordqty").Value) Then
                AAorqty = FormatNumber(Records.Fields("aordqty").Value, 2)
            End If

            If Not IsDBNull(Records.Fields("aclrqty").Value) Then
                AAclrqty = FormatNumber(Records.Fields("aclrqty").Value * (-1), 2)
            End If

            If Not IsDBNull(Records.Fields("apenqty").Value) Then
                PALTQTY = FormatNumber(Records.Fields("apenqty").Value * (-1), 2)
            End If

            If Not IsDBNull(Records.Fields("sordqty").Value) Then
                SOrdQty = FormatNumber(Records.Fields("sordqty").Value, 2)
            End If

            If Not IsDBNull(Records.Fields("sclrqty").Value) Then
                SClrQty = FormatNumber(Records.Fields("sclrqty").Value * (-1), 2)
            End If

            If Not IsDBNull(Records.Fields("spenqty").Value) Then
                PSUBQTY = FormatNumber(Records.Fields("spenqty").Value * (-1), 2)
            End If

            ' Line amount of the order row, the sum of amount over the grouped line.
            If Not IsDBNull(Records.Fields("amt").Value) Then
                ItemAmt = FormatNumber(Records.Fields("amt").Value, 2)
            End If


            ' Reference code tying the order line to its clearings and planned rows. It feeds the
            ' clearing query and the row Tag.
            If Not IsDBNull(Records.Fields("refcode").Value) Then
                Refcode = Records.Fields("refcode").Value
            End If

            ' Planned totals (method 3) are negated like the clearings. AdjQty receives the main
            ' unit planned quantity, AOrdQty the alternate and ASUBQTY the sub.
            If Not IsDBNull(Records.Fields("plannedmqty").Value) Then
                AdjQty = FormatNumber(Records.Fields("plannedmqty").Value * (-1), 2)
            End If
            If Not IsDBNull(Records.Fields("plannedaqty").Value) Then
                AOrdQty = FormatNumber(Records.Fields("plannedaqty").Value * (-1), 2)
            End If
            If Not IsDBNull(Records.Fields("plannedsqty").Value) Then
                ASUBQTY = FormatNumber(Records.Fields("plannedsqty").Value * (-1), 2)
            End If


            ' The pending values used from here on are computed rather than taken from the query.
            ' Pending = ordered - cleared, and pending after planning = ordered - planned -
            ' cleared. With 10 ordered, 3 planned and 4 cleared, PMainQty is 6 and MPenqty is 3.
            PMainQty = MOrdQty - MclrQty
            MPenqty = MOrdQty - AdjQty - MclrQty

            ' Same pair for the alternate unit: with 20 ordered, 6 planned and 8 cleared, PALTQTY
            ' is 12 and APenqty is 6.
            PALTQTY = AAorqty - AAclrqty
            APenqty = AAorqty - AOrdQty - AAclrqty

            ' Same pair for the sub unit, from SOrdQty, ASUBQTY and SClrQty.
            PSUBQTY = SOrdQty - SClrQty
            SPenqty = SOrdQty - ASUBQTY - SClrQty
            ' Average main unit rate = line amount / main ordered quantity, for example 500 / 10 =
            ' 50.00. It fills the Main Price cell, and the clearing rows value their quantities
            ' with the same ratio.
            AvgRate = FormatNumber(ItemAmt / MOrdQty, 2)
            ' Parameter codes are copied only when the field holds a value. They are turned into
            ' names by MasterParameterCode2Name for the enabled slots.
            If Not IsDBNull(Records.Fields("Para1").Value) Then StrPara1 = Records.Fields("Para1").Value
            If Not IsDBNull(Records.Fields("Para2").Value) Then StrPara2 = Records.Fields("Para2").Value
            If Not IsDBNull(Records.Fields("Para3").Value) Then StrPara3 = Records.Fields("Para3").Value
            If Not IsDBNull(Records.Fields("Para4").Value) Then StrPara4 = Records.Fields("Para4").Value
            If Not IsDBNull(Records.Fields("Para5").Value) Then StrPara5 = Records.Fields("Para5").Value
            If Not IsDBNull(Records.Fields("Para6").Value) Then StrPara6 = Records.Fields("Para6").Value
            If Not IsDBNull(Records.Fields("Para7").Value) Then StrPara7 = Records.Fields("Para7").Value
            If Not IsDBNull(Records.Fields("Para8").Value) Then StrPara8 = Records.Fields("Para8").Value
            If Not IsDBNull(Records.Fields("Para9").Value) Then StrPara9 = Records.Fields("Para9").Value
            If Not IsDBNull(Records.Fields("Para10").Value) Then StrPara10 = Records.Fields("Para10").Value
            If Not IsDBNull(Records.Fields("Para11").Value) Then StrPara11 = Records.Fields("Para11").Value
            If Not IsDBNull(Records.Fields("Para12").Value) Then StrPara12 = Records.Fields("Para12").Value


            ' With pending only on (item 20), a line appears only when at least one of the main,
            ' alternate or sub pending quantities is non-zero. A line with 10 ordered and 10
            ' cleared in every unit adds no row and nothing to the totals.
            If ReportFilters.Item(20) = "Y" Then
                If PMainQty <> 0 Or PALTQTY <> 0 Or PSUBQTY <> 0 Then

                    NewGroupLine = False

                    ' Voucher heading logic, traced for two lines of voucher 501 in a row. With
                    ' item 24 = N, NewGroupLine is True for both lines: the first writes date,
                    ' number, type and party, and the second finds PreVchCode already 501 and
                    ' writes blanks. With any other value, the second line finds PreVchCode equal,
                    ' NewGroupLine turns False, and the Else branch writes the full heading again,
                    ' so each line repeats it.
                    If ReportFilters.Item(24) = "N" Then
                        NewGroupLine = True
                    Else
                        If PreVchCode <> Records.Fields("Vchcode").Value Then
                            NewGroupLine = True
                        End If

                        If PreVchCode = Records.Fields("Vchcode").Value Then
                            NewGroupLine = False
                        End If
                    End If

                    If NewGroupLine = True Then
                        ' Only a change of voucher fills the heading cells here. A repeat of the
                        ' same voucher writes the same number of empty cells so the later cells
                        ' stay under their columns.
                        If PreVchCode <> Records.Fields("vchcode").Value Then
                            If AppGlobals.Comp_CompanyDateType = PRD_MonthStartDate Then
                                ' Date cell uses the company date type switch: month start
                                ' conversion, or dd-MM-yyyy.
                                TmpStr(ColCnt) = CompanyMStartDate2CurrentMonthStartDate(Records.Fields("dated").Value)
                            Else
                                TmpStr(ColCnt) = Format(CDate(Records.Fields("dated").Value), "dd-MM-yyyy")
                            End If
                            ColCnt = ColCnt + 1
                            ' Voucher number is trimmed of surrounding spaces before display.
                            TmpStr(ColCnt) = Trim(Records.Fields("vchno").Value)
                            ColCnt = ColCnt + 1
                            ' Fixed or Open is written only in Both mode, matching the optional
                            ' Type header.
                            If ReportFilters.Item(21) = "Both" Then
                                If Records.Fields("rectype").Value = RecType_Fixed Then
                                    TmpStr(ColCnt) = "Fixed"
                                    ColCnt = ColCnt + 1
                                Else
                                    TmpStr(ColCnt) = "Open"
                                    ColCnt = ColCnt + 1
                                End If
                            End If
                            TmpStr(ColCnt) = StrParty
                            ColCnt = ColCnt + 1

                        Else
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(21) = "Both" Then
                                If Records.Fields("rectype").Value = 18 Then
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                Else
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                        ' PreVchCode moves only on this path. The Else path below is reached only
                        ' when the voucher has not changed, so there is nothing to update there.
                        PreVchCode = Records.Fields("vchcode").Value
                    Else
                        ' Full heading for a line whose voucher was already seen, used when item
                        ' 24 is not N.
                        If AppGlobals.Comp_CompanyDateType = PRD_MonthStartDate Then
                            TmpStr(ColCnt) = CompanyMStartDate2CurrentMonthStartDate(Records.Fields("dated").Value)
                        Else
                            TmpStr(ColCnt) = Format(CDate(Records.Fields("dated").Value), "dd-MM-yyyy")
                        End If
                        ColCnt = ColCnt + 1

                        TmpStr(ColCnt) = Trim(Records.Fields("vchno").Value)

                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(21) = "Both" Then
                            If Records.Fields("rectype").Value = RecType_Fixed Then
                                TmpStr(ColCnt) = "Fixed"
                                ColCnt = ColCnt + 1
                            Else
                                TmpStr(ColCnt) = "Open"
                                ColCnt = ColCnt + 1
                            End If
                        End If
                        TmpStr(ColCnt) = StrParty

                        ColCnt = ColCnt + 1
                    End If

                    ' Item name always follows the heading cells.
                    TmpStr(ColCnt) = StrItem
                    ColCnt = ColCnt + 1
                    ' Salesman cells repeat the header test on the configured count. A null name
                    ' leaves the emptied slot blank but still advances ColCnt, keeping the next
                    ' cell aligned.
                    If ReportFilters.Item(23) = "Y" Then
                        If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                            If Not IsDBNull(Records.Fields("saleman1").Value) Then
                                TmpStr(ColCnt) = Records.Fields("saleman1").Value
                            End If
                            ColCnt = ColCnt + 1
                        End If
                        If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                            If Not IsDBNull(Records.Fields("saleman1").Value) Then
                                TmpStr(ColCnt) = Records.Fields("saleman1").Value
                            End If
                            ColCnt = ColCnt + 1
                            If Not IsDBNull(Records.Fields("saleman2").Value) Then
                                TmpStr(ColCnt) = Records.Fields("saleman2").Value
                            End If
                            ColCnt = ColCnt + 1
                        End If
                        If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                            If Not IsDBNull(Records.Fields("saleman1").Value) Then
                                TmpStr(ColCnt) = Records.Fields("saleman1").Value
                            End If
                            ColCnt = ColCnt + 1
                            If Not IsDBNull(Records.Fields("saleman2").Value) Then
                                TmpStr(ColCnt) = Records.Fields("saleman2").Value
                            End If
                            ColCnt = ColCnt + 1
                            If Not IsDBNull(Records.Fields("saleman3").Value) Then
                                TmpStr(ColCnt) = Records.Fields("saleman3").Value
                            End If
                            ColCnt = ColCnt + 1
                        End If
                    End If
                    ' Parameter cells follow the same flags as the P columns and hold the name
                    ' MasterParameterCode2Name returns for the row's code.
                    If ReportFilters.Item(22) = "Y" Then
                        If bytpara1 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara1)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara2 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara2)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara3 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara3)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara4 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara4)
                            ColCnt = ColCnt + 1
                        End If

                        If bytpara5 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara5)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara6 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara6)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara7 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara7)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara8 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara8)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara9 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara9)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara10 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara10)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara11 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara11)
                            ColCnt = ColCnt + 1
                        End If
                        If bytpara12 = True Then
                            TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara12)
                            ColCnt = ColCnt + 1
                        End If
                    End If

                    ' Main block cells, each quantity paired with its running total. A blank total
                    ' slot is first set to 0, then the row value is added and the sum stored back
                    ' as two-decimal text. With row values of 10 and then 5.5, the slot reads
                    ' 10.00 and then 15.50.
                    If ReportFilters.Item(17) = "Main" Then
                        TmpStr(ColCnt) = MainUnit
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = FormatNumber(MOrdQty, 2)
                        ' Len(Trim(...)) = 0 catches an empty or all-space slot before CDbl, which
                        ' cannot convert such text.
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (MOrdQty), 2)
                        ColCnt = ColCnt + 1
                        ' Planned quantity cell and total exist only with item 25, matching the
                        ' optional Planned Qty header.
                        If ReportFilters.Item(25) = "Y" Then
                            TmpStr(ColCnt) = FormatNumber(AdjQty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AdjQty), 2)
                            ColCnt = ColCnt + 1
                        End If
                        ' Cleared and pending quantities follow, each added to its own column
                        ' total.
                        TmpStr(ColCnt) = FormatNumber(MclrQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (MclrQty), 2)
                        ColCnt = ColCnt + 1

                        TmpStr(ColCnt) = FormatNumber(PMainQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PMainQty), 2)
                        ColCnt = ColCnt + 1

                        If ReportFilters.Item(25) = "Y" Then
                            ' A negative pending after planning, for example 10 - 8 - 4 = -2,
                            ' shows as 0.00 and is left out of the total. ColCnt still advances,
                            ' so the cell count matches the header.
                            If (MPenqty) < 0 Then
                                TmpStr(ColCnt) = FormatNumber(0, 2)

                            Else
                                TmpStr(ColCnt) = FormatNumber((MPenqty), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + ((MPenqty)), 2)
                            End If
                            ColCnt = ColCnt + 1
                        End If

                        ' The price total is a plain sum of row rates: two rows at 50.00 and 40.00
                        ' give 90.00 in the footer.
                        If ReportFilters.Item(18) = "Y" Then
                            TmpStr(ColCnt) = FormatNumber(AvgRate, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AvgRate), 2)
                            ColCnt = ColCnt + 1


                            ' Amount cell and its total use the line amount as summed by the
                            ' query.
                            TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                            ColCnt = ColCnt + 1
                        End If
                    ElseIf ReportFilters.Item(17) = "Alternate" Then
                        ' Alternate block is written only when the alternate unit is enabled, the
                        ' same test the header used.
                        If udtItemMasterConfigDetail.AltUnit = True Then
                            TmpStr(ColCnt) = AltUnit
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(AAorqty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AAorqty), 2)
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = FormatNumber(AOrdQty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AOrdQty), 2)
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = FormatNumber(AAclrqty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AAclrqty), 2)
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(PALTQTY, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PALTQTY), 2)
                            ColCnt = ColCnt + 1
                            If (APenqty) < 0 Then
                                TmpStr(ColCnt) = FormatNumber(0, 2)
                            Else
                                TmpStr(ColCnt) = FormatNumber(APenqty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (APenqty), 2)
                            End If
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                ' Alternate rate = amount / alternate ordered quantity, for
                                ' example 500 / 20 = 25.00. This rate is also summed into the
                                ' footer.
                                TmpStr(ColCnt) = FormatNumber(ItemAmt / AAorqty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt / AAorqty), 2)
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                                ColCnt = ColCnt + 1
                            End If
                        End If
                    ElseIf ReportFilters.Item(17) = "Sub" Then
                        ' Sub block is written only when the sub unit is enabled, with cells in
                        ' the same order as the Sub header.
                        If udtItemMasterConfigDetail.SubUnit = True Then
                            TmpStr(ColCnt) = SubUnit
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(SOrdQty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SOrdQty), 2)
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = FormatNumber(ASUBQTY, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ASUBQTY), 2)
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = FormatNumber(SClrQty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SClrQty), 2)
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(PSUBQTY, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PSUBQTY), 2)
                            ColCnt = ColCnt + 1

                            ' Sub pending after planning is written without testing item 25, like
                            ' the Sub header column; a negative value shows as 0.00 and is not
                            ' totalled.
                            If (SPenqty) < 0 Then
                                TmpStr(ColCnt) = FormatNumber(0, 2)

                            Else
                                TmpStr(ColCnt) = FormatNumber(SPenqty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SPenqty), 2)
                            End If
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                ' Sub rate = amount / sub ordered quantity, for example 500 / 100
                                ' = 5.00.
                                TmpStr(ColCnt) = FormatNumber(ItemAmt / SOrdQty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt / SOrdQty), 2)
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                                ColCnt = ColCnt + 1
                            End If
                        End If
                    ElseIf ReportFilters.Item(17) = "All" Then
                        TmpStr(ColCnt) = MainUnit
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = FormatNumber(MOrdQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (MOrdQty), 2)
                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(25) = "Y" Then
                            TmpStr(ColCnt) = FormatNumber(AdjQty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AdjQty), 2)
                            ColCnt = ColCnt + 1
                        End If
                        TmpStr(ColCnt) = FormatNumber(MclrQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (MclrQty), 2)
                        ColCnt = ColCnt + 1

                        TmpStr(ColCnt) = FormatNumber(PMainQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PMainQty), 2)
                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(25) = "Y" Then
                            If (MPenqty) < 0 Then
                                TmpStr(ColCnt) = FormatNumber(0, 2)

                            Else
                                TmpStr(ColCnt) = FormatNumber((MPenqty), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + ((MPenqty)), 2)
                            End If
                            ColCnt = ColCnt + 1
                        End If

                        If ReportFilters.Item(18) = "Y" Then
                            TmpStr(ColCnt) = FormatNumber(AvgRate, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AvgRate), 2)
                            ColCnt = ColCnt + 1


                            TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                            ColCnt = ColCnt + 1
                        End If

                        ' Alternate block inside All, in the same cell order as the alternate
                        ' header block.
                        If udtItemMasterConfigDetail.AltUnit = True Then
                            TmpStr(ColCnt) = AltUnit
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(AAorqty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AAorqty), 2)
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = FormatNumber(AOrdQty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AOrdQty), 2)
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = FormatNumber(AAclrqty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AAclrqty), 2)
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(PALTQTY, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PALTQTY), 2)
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                If (APenqty) < 0 Then
                                    TmpStr(ColCnt) = FormatNumber(0, 2)
                                Else
                                    TmpStr(ColCnt) = FormatNumber(APenqty, 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                        Throw_Total_Footer(ColCnt) = 0
                                    End If
                                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (APenqty), 2)
                                End If
                                ColCnt = ColCnt + 1
                            End If
                            If ReportFilters.Item(18) = "Y" Then
                                TmpStr(ColCnt) = FormatNumber(ItemAmt / AAorqty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt / AAorqty), 2)
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                                ColCnt = ColCnt + 1
                            End If
                        End If
                        ' Sub block inside All.
                        If udtItemMasterConfigDetail.SubUnit = True Then
                            TmpStr(ColCnt) = SubUnit
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(SOrdQty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SOrdQty), 2)
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = FormatNumber(ASUBQTY, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ASUBQTY), 2)
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = FormatNumber(SClrQty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SClrQty), 2)
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(PSUBQTY, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PSUBQTY), 2)
                            ColCnt = ColCnt + 1

                            If (SPenqty) < 0 Then
                                TmpStr(ColCnt) = FormatNumber(0, 2)
                            Else
                                TmpStr(ColCnt) = FormatNumber(SPenqty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SPenqty), 2)
                            End If
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                TmpStr(ColCnt) = FormatNumber(ItemAmt / SOrdQty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt / SOrdQty), 2)
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                                ColCnt = ColCnt + 1
                            End If
                        End If
                    End If
                    ' Due date cell uses the same date type switch as the voucher date and sits
                    ' after the unit blocks.
                    If ReportFilters.Item(26) = "Y" Then
                        If AppGlobals.Comp_CompanyDateType = PRD_MonthStartDate Then
                            TmpStr(ColCnt) = CompanyMStartDate2CurrentMonthStartDate(Records.Fields("duedate").Value)
                        Else
                            TmpStr(ColCnt) = Format(CDate(Records.Fields("duedate").Value), "dd-MM-yyyy")
                        End If
                        ColCnt = ColCnt + 1
                    End If

                    ' PopulateDetailHeadingsInList receives the cell array together with the
                    ' voucher and party codes before the array becomes the row.
                    PopulateDetailHeadingsInList(MastList, TmpStr, Records.Fields("Vchcode").Value, 1, 1, 1, Records.Fields("PartyCode").Value)
                    NewVchline = New ListViewItem(TmpStr)
                    ' Tag holds semicolon separated values: 0 the marker SalesOrderParadet, 1
                    ' party, 2 item, 3 MC, 4 bin name, 5 voucher code, 6 and 7 the date range, 8
                    ' the party name column, 9 unit mode, 10 price flag, 11 to 15 para1 to para5,
                    ' 16 the reference code, followed by an empty trailing field.
                    NewVchline.Tag = "SalesOrderParadet" & ";" & MasterData.MasterCode2Name(Records.Fields("partycode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("itemcode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("bincode").Value) & ";" & Records.Fields("vchcode").Value & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(17) & ";" & ReportFilters.Item(18) & ";" & Records.Fields("para1").Value & ";" & Records.Fields("para2").Value & ";" & Records.Fields("para3").Value & ";" & Records.Fields("para4").Value & ";" & Records.Fields("para5").Value & ";" & Records.Fields("refcode").Value & ";"
                    MastList.Items.Add(NewVchline)
                    ' In the pending only branch, clearing rows (item 19) are listed only when the
                    ' alternate pending quantity is non-zero.
                    If ReportFilters.Item(19) = "Y" Then
                        If (PALTQTY) <> 0 Then


                            ' Clearing query: method 2 rows of this reference grouped per clearing
                            ' voucher, with their main quantity summed as mclrqty. The reference
                            ' code is inserted from the current order row.
                            StrSubTotalSql = "    select refcode,vchcode,vchno,vchtype,partycode,itemcode,sum(amount) as amt,sum(mainqty) as mclrqty,"
                            StrSubTotalSql = StrSubTotalSql & " mccode,bincode,dated"
                            StrSubTotalSql = StrSubTotalSql & " from VchItemRef where refcode=" & Records.Fields("refcode").Value & " and method=2 "
                            StrSubTotalSql = StrSubTotalSql & "   group by refcode,vchcode,vchno,vchtype,partycode,itemcode,mccode,bincode,dated order by dated,vchno,vchcode"
                            Dim TmpRecords3 As ADODB.Recordset
                            TmpRecords3 = New ADODB.Recordset

                            ' A separate recordset is opened for each listed order line, inside
                            ' the outer loop.
                            TmpRecords3 = QueryExecutor.RunSqlQueryReturn(StrSubTotalSql, 1)
                            While Not TmpRecords3.EOF
                                ' An abort raised while clearing rows are listed jumps to L6 at
                                ' once, skipping the rest of this line and all later lines.
                                If AppGlobals.reportAbort Then GoTo L6


                                ' Clearing rows start from an empty buffer and a fresh column
                                ' counter. The cells before the adjustment columns stay blank so
                                ' the date, voucher, quantity and amount land under the Adj.
                                ' headers.
                                TmpStr(0) = ""
                                TmpStr(1) = ""
                                TmpStr(2) = ""
                                TmpStr(3) = ""
                                TmpStr(4) = ""
                                TmpStr(5) = ""
                                TmpStr(6) = ""
                                TmpStr(7) = ""
                                TmpStr(8) = ""
                                TmpStr(9) = ""
                                TmpStr(10) = ""
                                TmpStr(11) = ""
                                TmpStr(12) = ""
                                TmpStr(13) = ""
                                TmpStr(14) = ""
                                TmpStr(15) = ""
                                TmpStr(16) = ""
                                TmpStr(17) = ""
                                TmpStr(18) = ""
                                TmpStr(19) = ""
                                TmpStr(20) = ""
                                TmpStr(21) = ""
                                TmpStr(22) = ""
                                TmpStr(23) = ""
                                TmpStr(24) = ""
                                TmpStr(25) = ""
                                TmpStr(26) = ""
                                TmpStr(27) = ""
                                TmpStr(28) = ""
                                TmpStr(29) = ""
                                TmpStr(30) = ""
                                TmpStr(31) = ""
                                TmpStr(32) = ""
                                TmpStr(33) = ""
                                TmpStr(34) = ""
                                TmpStr(35) = ""
                                TmpStr(36) = ""
                                TmpStr(37) = ""
                                TmpStr(38) = ""
                                TmpStr(39) = ""
                                TmpStr(40) = ""
                                TmpStr(41) = ""
                                TmpStr(42) = ""
                                TmpStr(43) = ""
                                TmpStr(44) = ""
                                TmpStr(45) = ""
                                TmpStr(46) = ""
                                TmpStr(47) = ""
                                TmpStr(48) = ""
                                TmpStr(49) = ""
                                TmpStr(50) = ""
                                TmpStr(51) = ""
                                TmpStr(52) = ""
                                TmpStr(53) = ""
                                TmpStr(54) = ""
                                TmpStr(55) = ""
                                TmpStr(56) = ""
                                TmpStr(57) = ""
                                TmpStr(58) = ""
                                TmpStr(59) = ""
                                TmpStr(60) = ""
                                TmpStr(61) = ""
                                TmpStr(62) = ""
                                TmpStr(63) = ""
                                TmpStr(64) = ""
                                TmpStr(65) = ""
                                TmpStr(66) = ""
                                TmpStr(67) = ""

                                ColCnt = 0

                                StrNar = ""
                                Vchno = ""
                                VchType = ""
                                ReceiptDCDPartyBal = 0
                                TReceiptDCDPartyBal = 0
                                ' Clearing date is formatted here, through the month start
                                ' conversion or as dd-MM-yyyy; a null date leaves the cell empty.
                                If AppGlobals.Comp_CompanyDateType = PRD_MonthStartDate Then
                                    If Not IsDBNull(TmpRecords3.Fields("dated").Value) Then StrNar = CompanyMStartDate2CurrentMonthStartDate(TmpRecords3.Fields("dated").Value)
                                Else
                                    If Not IsDBNull(TmpRecords3.Fields("dated").Value) Then StrNar = Format(TmpRecords3.Fields("dated").Value, "dd-MM-yyyy")
                                End If

                                If Not IsDBNull(TmpRecords3.Fields("vchno").Value) Then Vchno = TmpRecords3.Fields("vchno").Value
                                ' Voucher type code is turned into a short name when the cell is
                                ' written.
                                If Not IsDBNull(TmpRecords3.Fields("vchtype").Value) Then VchType = TmpRecords3.Fields("vchtype").Value
                                ' Cleared main quantity of this voucher, rounded to two decimals
                                ' and kept with its stored sign.
                                If Not IsDBNull(TmpRecords3.Fields("mclrqty").Value) Then ReceiptDCDPartyBal = FormatNumber(TmpRecords3.Fields("mclrqty").Value, 2)
                                ' The clearing is valued at the order line's rate, not at the
                                ' clearing voucher's own amount: amount / ordered * cleared. With
                                ' 500 for 10 ordered and a clearing of -4, this gives -200, shown
                                ' as 200.00 after negation. The amt field only decides whether the
                                ' value is worked out.
                                If Not IsDBNull(TmpRecords3.Fields("amt").Value) Then TReceiptDCDPartyBal = ItemAmt / MOrdQty * ReceiptDCDPartyBal

                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                ' Blank Type cell only in Both mode, matching the header.
                                If ReportFilters.Item(21) = "Both" Then
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If


                                ' Blank party and item cells.
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                                ' Blank salesman cells, one per configured salesman column.
                                If ReportFilters.Item(23) = "Y" Then
                                    If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                                        TmpStr(ColCnt) = ""

                                        ColCnt = ColCnt + 1
                                    End If
                                    If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                                        TmpStr(ColCnt) = ""

                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""

                                        ColCnt = ColCnt + 1
                                    End If
                                    If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                                        TmpStr(ColCnt) = ""

                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""

                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""

                                        ColCnt = ColCnt + 1
                                    End If
                                End If


                                ' Blank parameter cells, one per enabled slot.
                                If ReportFilters.Item(22) = "Y" Then
                                    If bytpara1 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara2 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara3 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    If bytpara4 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara5 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    If bytpara6 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara7 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara8 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara9 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara10 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara11 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                    If bytpara12 = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                    End If
                                End If
                                ' Blank cells for the unit block of the chosen mode, so the
                                ' adjustment cells start at the right column.
                                If ReportFilters.Item(17) = "Main" Then
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    If ReportFilters.Item(25) = "Y" Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    If ReportFilters.Item(18) = "Y" Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                ElseIf ReportFilters.Item(17) = "Alternate" Then
                                    If udtItemMasterConfigDetail.AltUnit = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters.Item(25) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters.Item(25) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                        If ReportFilters.Item(18) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                ElseIf ReportFilters.Item(17) = "Sub" Then
                                    If udtItemMasterConfigDetail.SubUnit = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters.Item(25) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters.Item(18) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                ElseIf ReportFilters.Item(17) = "All" Then

                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    If ReportFilters.Item(25) = "Y" Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    If ReportFilters.Item(25) = "Y" Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    If ReportFilters.Item(18) = "Y" Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    If udtItemMasterConfigDetail.AltUnit = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters.Item(25) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters.Item(25) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                        If ReportFilters.Item(18) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                    If udtItemMasterConfigDetail.SubUnit = True Then
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters.Item(25) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        TmpStr(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters.Item(25) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                        If ReportFilters.Item(18) = "Y" Then
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                            TmpStr(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                End If

                                ' Blank due date cell when that column exists.
                                If ReportFilters.Item(26) = "Y" Then
                                    TmpStr(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If

                                ' Adjustment cells: clearing date, then voucher number and short
                                ' type joined by a slash, so number 1023 with short name X reads
                                ' 1023/X.
                                TmpStr(ColCnt) = StrNar

                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = Trim(Vchno) & "/" & MasterData.Vchtype2ShortName(VchType)
                                ColCnt = ColCnt + 1
                                ' Cleared quantity is negated for display and totalled under the
                                ' Adj. Qty. column: a stored -4 shows as 4.00.
                                TmpStr(ColCnt) = FormatNumber(ReceiptDCDPartyBal * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ReceiptDCDPartyBal * (-1)), 2)
                                ColCnt = ColCnt + 1

                                ' Valued amount is negated the same way and totalled under Adj.
                                ' Amt.
                                TmpStr(ColCnt) = FormatNumber(TReceiptDCDPartyBal * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (TReceiptDCDPartyBal * (-1)), 2)
                                ColCnt = ColCnt + 1
                                ' Remarks cell left empty.
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1


                                NewVchline = New ListViewItem(TmpStr)
                                MastList.Items.Add(NewVchline)

                                ' The clearing row carries the order line's Tag, built from the
                                ' main recordset rather than from the clearing recordset.
                                NewVchline.Tag = "SalesOrderParadet" & ";" & MasterData.MasterCode2Name(Records.Fields("partycode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("itemcode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("bincode").Value) & ";" & Records.Fields("vchcode").Value & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(17) & ";" & ReportFilters.Item(18) & ";" & Records.Fields("para1").Value & ";" & Records.Fields("para2").Value & ";" & Records.Fields("para3").Value & ";" & Records.Fields("para4").Value & ";" & Records.Fields("para5").Value & ";" & Records.Fields("refcode").Value & ";"

                                ' Next clearing voucher of the same reference.
                                TmpRecords3.MoveNext()

                            End While
                        End If

                    End If
                End If
            Else

                ' Without pending only, each order line becomes a row, fully cleared ones
                ' included. The heading logic repeats the branch above.
                NewGroupLine = False

                If ReportFilters.Item(24) = "N" Then
                    NewGroupLine = True
                Else
                    If PreVchCode <> Records.Fields("Vchcode").Value Then
                        NewGroupLine = True
                    End If

                    If PreVchCode = Records.Fields("Vchcode").Value Then
                        NewGroupLine = False
                    End If
                End If

                ' Heading cells on a change of voucher, blanks for a repeat; the same trace as in
                ' the pending only branch applies.
                If NewGroupLine = True Then
                    If PreVchCode <> Records.Fields("vchcode").Value Then
                        If AppGlobals.Comp_CompanyDateType = PRD_MonthStartDate Then
                            TmpStr(ColCnt) = CompanyMStartDate2CurrentMonthStartDate(Records.Fields("dated").Value)
                        Else
                            TmpStr(ColCnt) = Format(CDate(Records.Fields("dated").Value), "dd-MM-yyyy")
                        End If
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = Trim(Records.Fields("vchno").Value)
                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(21) = "Both" Then
                            If Records.Fields("rectype").Value = RecType_Fixed Then
                                TmpStr(ColCnt) = "Fixed"
                                ColCnt = ColCnt + 1
                            Else
                                TmpStr(ColCnt) = "Open"
                                ColCnt = ColCnt + 1
                            End If
                        End If
                        TmpStr(ColCnt) = StrParty
                        ColCnt = ColCnt + 1

                    Else
                        TmpStr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(21) = "Both" Then
                            If Records.Fields("rectype").Value = 18 Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            Else
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        End If
                        TmpStr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If

                    ' PreVchCode advances only when NewGroupLine is True.
                    PreVchCode = Records.Fields("vchcode").Value
                Else
                    ' Full heading for lines of an already seen voucher when item 24 is not N.
                    If AppGlobals.Comp_CompanyDateType = PRD_MonthStartDate Then
                        TmpStr(ColCnt) = CompanyMStartDate2CurrentMonthStartDate(Records.Fields("dated").Value)
                    Else
                        TmpStr(ColCnt) = Format(CDate(Records.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    ColCnt = ColCnt + 1

                    TmpStr(ColCnt) = Trim(Records.Fields("vchno").Value)

                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(21) = "Both" Then
                        If Records.Fields("rectype").Value = RecType_Fixed Then
                            TmpStr(ColCnt) = "Fixed"
                            ColCnt = ColCnt + 1
                        Else
                            TmpStr(ColCnt) = "Open"
                            ColCnt = ColCnt + 1
                        End If
                    End If
                    TmpStr(ColCnt) = StrParty

                    ColCnt = ColCnt + 1
                End If

                TmpStr(ColCnt) = StrItem

                ColCnt = ColCnt + 1
                ' Salesman cells follow the configured count; null names stay blank but take their
                ' slot.
                If ReportFilters.Item(23) = "Y" Then
                    If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                        If Not IsDBNull(Records.Fields("saleman1").Value) Then
                            TmpStr(ColCnt) = Records.Fields("saleman1").Value
                        End If
                        ColCnt = ColCnt + 1
                    End If
                    If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                        If Not IsDBNull(Records.Fields("saleman1").Value) Then
                            TmpStr(ColCnt) = Records.Fields("saleman1").Value
                        End If
                        ColCnt = ColCnt + 1
                        If Not IsDBNull(Records.Fields("saleman2").Value) Then
                            TmpStr(ColCnt) = Records.Fields("saleman2").Value
                        End If
                        ColCnt = ColCnt + 1
                    End If
                    If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                        If Not IsDBNull(Records.Fields("saleman1").Value) Then
                            TmpStr(ColCnt) = Records.Fields("saleman1").Value
                        End If
                        ColCnt = ColCnt + 1
                        If Not IsDBNull(Records.Fields("saleman2").Value) Then
                            TmpStr(ColCnt) = Records.Fields("saleman2").Value
                        End If
                        ColCnt = ColCnt + 1
                        If Not IsDBNull(Records.Fields("saleman3").Value) Then
                            TmpStr(ColCnt) = Records.Fields("saleman3").Value
                        End If
                        ColCnt = ColCnt + 1
                    End If
                End If
                ' Parameter cells follow the same slot flags as the headers.
                If ReportFilters.Item(22) = "Y" Then
                    If bytpara1 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara1)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara2 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara2)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara3 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara3)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara4 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara4)
                        ColCnt = ColCnt + 1
                    End If

                    If bytpara5 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara5)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara6 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara6)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara7 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara7)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara8 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara8)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara9 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara9)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara10 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara10)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara11 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara11)
                        ColCnt = ColCnt + 1
                    End If
                    If bytpara12 = True Then
                        TmpStr(ColCnt) = MasterData.MasterParameterCode2Name(StrPara12)
                        ColCnt = ColCnt + 1
                    End If
                End If

                ' Main block with running totals; the blank-to-0 step comes before each addition,
                ' as above.
                If ReportFilters.Item(17) = "Main" Then
                    TmpStr(ColCnt) = MainUnit
                    ColCnt = ColCnt + 1
                    TmpStr(ColCnt) = FormatNumber(MOrdQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (MOrdQty), 2)
                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(25) = "Y" Then
                        TmpStr(ColCnt) = FormatNumber(AdjQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AdjQty), 2)
                        ColCnt = ColCnt + 1
                    End If
                    TmpStr(ColCnt) = FormatNumber(MclrQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (MclrQty), 2)
                    ColCnt = ColCnt + 1
                    TmpStr(ColCnt) = FormatNumber(PMainQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PMainQty), 2)
                    ColCnt = ColCnt + 1

                    ' Negative main pending after planning shows as 0.00 and is left out of the
                    ' total.
                    If ReportFilters.Item(25) = "Y" Then
                        If (MPenqty) < 0 Then
                            TmpStr(ColCnt) = FormatNumber(0, 2)

                        Else
                            TmpStr(ColCnt) = FormatNumber((MPenqty), 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + ((MPenqty)), 2)
                        End If
                        ColCnt = ColCnt + 1
                    End If
                    ' Main price is the average rate, summed in the footer like a quantity.
                    If ReportFilters.Item(18) = "Y" Then
                        TmpStr(ColCnt) = FormatNumber(AvgRate, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AvgRate), 2)
                        ColCnt = ColCnt + 1


                        TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                        ColCnt = ColCnt + 1
                    End If
                ElseIf ReportFilters.Item(17) = "Alternate" Then

                    TmpStr(ColCnt) = AltUnit
                    ColCnt = ColCnt + 1
                    TmpStr(ColCnt) = FormatNumber(AAorqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AAorqty), 2)
                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(25) = "Y" Then
                        TmpStr(ColCnt) = FormatNumber(AOrdQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AOrdQty), 2)
                        ColCnt = ColCnt + 1
                    End If
                    TmpStr(ColCnt) = FormatNumber(AAclrqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AAclrqty), 2)
                    ColCnt = ColCnt + 1
                    TmpStr(ColCnt) = FormatNumber(PALTQTY, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PALTQTY), 2)
                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(25) = "Y" Then
                        If (APenqty) < 0 Then
                            TmpStr(ColCnt) = FormatNumber(0, 2)

                        Else
                            TmpStr(ColCnt) = FormatNumber(APenqty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (APenqty), 2)
                        End If
                        ColCnt = ColCnt + 1
                    End If
                    If ReportFilters.Item(18) = "Y" Then
                        TmpStr(ColCnt) = FormatNumber(ItemAmt / AAorqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt / AAorqty), 2)
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                        ColCnt = ColCnt + 1
                    End If

                ElseIf ReportFilters.Item(17) = "Sub" Then
                    ' Sub block only when the sub unit is enabled.
                    If udtItemMasterConfigDetail.SubUnit = True Then
                        TmpStr(ColCnt) = SubUnit
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = FormatNumber(SOrdQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SOrdQty), 2)
                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(25) = "Y" Then
                            TmpStr(ColCnt) = FormatNumber(ASUBQTY, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ASUBQTY), 2)
                            ColCnt = ColCnt + 1
                        End If
                        TmpStr(ColCnt) = FormatNumber(SClrQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SClrQty), 2)
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = FormatNumber(PSUBQTY, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PSUBQTY), 2)
                        ColCnt = ColCnt + 1

                        If ReportFilters.Item(25) = "Y" Then
                            If (SPenqty) < 0 Then
                                TmpStr(ColCnt) = FormatNumber(0, 2)

                            Else
                                TmpStr(ColCnt) = FormatNumber(SPenqty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SPenqty), 2)
                            End If
                            ColCnt = ColCnt + 1
                        End If
                        If ReportFilters.Item(18) = "Y" Then
                            ' Sub rate from amount / sub ordered quantity.
                            TmpStr(ColCnt) = FormatNumber(ItemAmt / SOrdQty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt / SOrdQty), 2)
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                            ColCnt = ColCnt + 1
                        End If
                    End If
                ElseIf ReportFilters.Item(17) = "All" Then
                    ' All mode starts with the main block.
                    TmpStr(ColCnt) = MainUnit
                    ColCnt = ColCnt + 1
                    TmpStr(ColCnt) = FormatNumber(MOrdQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (MOrdQty), 2)
                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(25) = "Y" Then
                        TmpStr(ColCnt) = FormatNumber(AdjQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AdjQty), 2)
                        ColCnt = ColCnt + 1
                    End If
                    TmpStr(ColCnt) = FormatNumber(MclrQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (MclrQty), 2)
                    ColCnt = ColCnt + 1

                    TmpStr(ColCnt) = FormatNumber(PMainQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PMainQty), 2)
                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(25) = "Y" Then
                        If (MPenqty) < 0 Then
                            TmpStr(ColCnt) = FormatNumber(0, 2)

                        Else
                            TmpStr(ColCnt) = FormatNumber((MPenqty), 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + ((MPenqty)), 2)
                        End If
                        ColCnt = ColCnt + 1
                    End If

                    ' Main price and amount inside All.
                    If ReportFilters.Item(18) = "Y" Then
                        TmpStr(ColCnt) = FormatNumber(AvgRate, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AvgRate), 2)
                        ColCnt = ColCnt + 1


                        TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                        ColCnt = ColCnt + 1
                    End If

                    TmpStr(ColCnt) = AltUnit
                    ColCnt = ColCnt + 1
                    TmpStr(ColCnt) = FormatNumber(AAorqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AAorqty), 2)
                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(25) = "Y" Then
                        TmpStr(ColCnt) = FormatNumber(AOrdQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AOrdQty), 2)
                        ColCnt = ColCnt + 1
                    End If
                    TmpStr(ColCnt) = FormatNumber(AAclrqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (AAclrqty), 2)
                    ColCnt = ColCnt + 1
                    TmpStr(ColCnt) = FormatNumber(PALTQTY, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PALTQTY), 2)
                    ColCnt = ColCnt + 1
                    If ReportFilters.Item(25) = "Y" Then
                        If (APenqty) < 0 Then
                            TmpStr(ColCnt) = FormatNumber(0, 2)

                        Else
                            TmpStr(ColCnt) = FormatNumber(APenqty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (APenqty), 2)
                        End If
                        ColCnt = ColCnt + 1
                    End If
                    If ReportFilters.Item(18) = "Y" Then
                        TmpStr(ColCnt) = FormatNumber(ItemAmt / AAorqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt / AAorqty), 2)
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                        ColCnt = ColCnt + 1
                    End If


                    ' Sub block inside All, gated by SubUnit.
                    If udtItemMasterConfigDetail.SubUnit = True Then
                        TmpStr(ColCnt) = SubUnit
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = FormatNumber(SOrdQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SOrdQty), 2)
                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(25) = "Y" Then
                            TmpStr(ColCnt) = FormatNumber(ASUBQTY, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ASUBQTY), 2)
                            ColCnt = ColCnt + 1
                        End If
                        TmpStr(ColCnt) = FormatNumber(SClrQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SClrQty), 2)
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = FormatNumber(PSUBQTY, 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (PSUBQTY), 2)
                        ColCnt = ColCnt + 1

                        If ReportFilters.Item(25) = "Y" Then
                            If (SPenqty) < 0 Then
                                TmpStr(ColCnt) = FormatNumber(0, 2)
                            Else
                                TmpStr(ColCnt) = FormatNumber(SPenqty, 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (SPenqty), 2)
                            End If
                            ColCnt = ColCnt + 1
                        End If
                        If ReportFilters.Item(18) = "Y" Then
                            TmpStr(ColCnt) = FormatNumber(ItemAmt / SOrdQty, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt / SOrdQty), 2)
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = FormatNumber(ItemAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                Throw_Total_Footer(ColCnt) = 0
                            End If
                            Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ItemAmt), 2)
                            ColCnt = ColCnt + 1
                        End If
                    End If

                End If
                ' Due date cell with the same date type switch.
                If ReportFilters.Item(26) = "Y" Then

                    If AppGlobals.Comp_CompanyDateType = PRD_MonthStartDate Then
                        TmpStr(ColCnt) = CompanyMStartDate2CurrentMonthStartDate(Records.Fields("duedate").Value)
                    Else
                        TmpStr(ColCnt) = Format(CDate(Records.Fields("duedate").Value), "dd-MM-yyyy")
                    End If
                    ColCnt = ColCnt + 1
                End If

                ' Order row is added with the same Tag layout as in the pending only branch.
                PopulateDetailHeadingsInList(MastList, TmpStr, Records.Fields("Vchcode").Value, 1, 1, 1, Records.Fields("PartyCode").Value)
                NewVchline = New ListViewItem(TmpStr)
                NewVchline.Tag = "SalesOrderParadet" & ";" & MasterData.MasterCode2Name(Records.Fields("partycode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("itemcode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("bincode").Value) & ";" & Records.Fields("vchcode").Value & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(17) & ";" & ReportFilters.Item(18) & ";" & Records.Fields("para1").Value & ";" & Records.Fields("para2").Value & ";" & Records.Fields("para3").Value & ";" & Records.Fields("para4").Value & ";" & Records.Fields("para5").Value & ";" & Records.Fields("refcode").Value & ";"
                MastList.Items.Add(NewVchline)

                ' In this branch clearing rows follow each line when item 19 is on, with no
                ' pending test.
                If ReportFilters.Item(19) = "Y" Then
                    ' Clearing query: method 2 rows of this reference, one group per clearing
                    ' voucher.
                    StrSubTotalSql = "    select refcode,vchcode,vchno,vchtype,partycode,itemcode,sum(amount) as amt,sum(mainqty) as mclrqty,"
                    StrSubTotalSql = StrSubTotalSql & " mccode,bincode,dated"
                    StrSubTotalSql = StrSubTotalSql & " from VchItemRef where refcode=" & Records.Fields("refcode").Value & " and method=2 "
                    StrSubTotalSql = StrSubTotalSql & "   group by refcode,vchcode,vchno,vchtype,partycode,itemcode,mccode,bincode,dated order by dated,vchno,vchcode"
                    Dim TmpRecords3 As ADODB.Recordset
                    TmpRecords3 = New ADODB.Recordset

                    TmpRecords3 = QueryExecutor.RunSqlQueryReturn(StrSubTotalSql, 1)
                    While Not TmpRecords3.EOF
                        ' Abort check inside the clearing loop, leaving through L6.
                        If AppGlobals.reportAbort Then GoTo L6

                        TmpStr(0) = ""
                        TmpStr(1) = ""
                        TmpStr(2) = ""
                        TmpStr(3) = ""
                        TmpStr(4) = ""
                        TmpStr(5) = ""
                        TmpStr(6) = ""
                        TmpStr(7) = ""
                        TmpStr(8) = ""
                        TmpStr(9) = ""
                        TmpStr(10) = ""
                        TmpStr(11) = ""
                        TmpStr(12) = ""
                        TmpStr(13) = ""
                        TmpStr(14) = ""
                        TmpStr(15) = ""
                        TmpStr(16) = ""
                        TmpStr(17) = ""
                        TmpStr(18) = ""
                        TmpStr(19) = ""
                        TmpStr(20) = ""
                        TmpStr(21) = ""
                        TmpStr(22) = ""
                        TmpStr(23) = ""
                        TmpStr(24) = ""
                        TmpStr(25) = ""
                        TmpStr(26) = ""
                        TmpStr(27) = ""
                        TmpStr(28) = ""
                        TmpStr(29) = ""
                        TmpStr(30) = ""
                        TmpStr(31) = ""
                        TmpStr(32) = ""
                        TmpStr(33) = ""
                        TmpStr(34) = ""
                        TmpStr(35) = ""
                        TmpStr(36) = ""
                        TmpStr(37) = ""
                        TmpStr(38) = ""
                        TmpStr(39) = ""
                        TmpStr(40) = ""
                        TmpStr(41) = ""
                        TmpStr(42) = ""
                        TmpStr(43) = ""
                        TmpStr(44) = ""
                        TmpStr(45) = ""
                        TmpStr(46) = ""
                        TmpStr(47) = ""
                        TmpStr(48) = ""
                        TmpStr(49) = ""
                        TmpStr(50) = ""
                        TmpStr(51) = ""
                        TmpStr(52) = ""
                        TmpStr(53) = ""
                        TmpStr(54) = ""
                        TmpStr(55) = ""
                        TmpStr(56) = ""
                        TmpStr(57) = ""
                        TmpStr(58) = ""
                        TmpStr(59) = ""
                        TmpStr(60) = ""
                        TmpStr(61) = ""
                        TmpStr(62) = ""
                        TmpStr(63) = ""
                        TmpStr(64) = ""
                        TmpStr(65) = ""
                        TmpStr(66) = ""
                        TmpStr(67) = ""

                        ' Fresh column counter and values for each clearing row.
                        ColCnt = 0

                        StrNar = ""
                        Vchno = ""
                        VchType = ""
                        ReceiptDCDPartyBal = 0
                        TReceiptDCDPartyBal = 0

                        ' StrNar keeps the raw date as text here and is parsed back with CDate
                        ' when the date cell is written below.
                        If Not IsDBNull(TmpRecords3.Fields("dated").Value) Then StrNar = TmpRecords3.Fields("dated").Value
                        If Not IsDBNull(TmpRecords3.Fields("vchno").Value) Then Vchno = TmpRecords3.Fields("vchno").Value
                        If Not IsDBNull(TmpRecords3.Fields("vchtype").Value) Then VchType = TmpRecords3.Fields("vchtype").Value
                        ' Cleared main quantity of this voucher, kept with its stored sign until
                        ' display.
                        If Not IsDBNull(TmpRecords3.Fields("mclrqty").Value) Then ReceiptDCDPartyBal = FormatNumber(TmpRecords3.Fields("mclrqty").Value, 2)
                        ' Clearing valued at the order's rate: amount / ordered * cleared, for
                        ' example 500 / 10 * -4 = -200.
                        If Not IsDBNull(TmpRecords3.Fields("amt").Value) Then TReceiptDCDPartyBal = ItemAmt / MOrdQty * ReceiptDCDPartyBal

                        TmpStr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        TmpStr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        If ReportFilters.Item(21) = "Both" Then
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If


                        TmpStr(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        TmpStr(ColCnt) = ""
                        ColCnt = ColCnt + 1

                        ' Blank salesman cells matching the configured count.
                        If ReportFilters.Item(23) = "Y" Then
                            If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                                TmpStr(ColCnt) = ""

                                ColCnt = ColCnt + 1
                            End If
                            If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                                TmpStr(ColCnt) = ""

                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""

                                ColCnt = ColCnt + 1
                            End If
                            If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                                TmpStr(ColCnt) = ""

                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""

                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""

                                ColCnt = ColCnt + 1
                            End If
                        End If


                        ' Blank parameter cells for each enabled slot.
                        If ReportFilters.Item(22) = "Y" Then
                            If bytpara1 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara2 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara3 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            If bytpara4 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara5 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            If bytpara6 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara7 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara8 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara9 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara10 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara11 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                            If bytpara12 = True Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If
                        End If
                        ' Blank unit block cells for the chosen mode.
                        If ReportFilters.Item(17) = "Main" Then
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        ElseIf ReportFilters.Item(17) = "Alternate" Then
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        ElseIf ReportFilters.Item(17) = "Sub" Then
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        ElseIf ReportFilters.Item(17) = "All" Then

                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(25) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters.Item(18) = "Y" Then
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                TmpStr(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        End If

                        ' Blank due date cell when that column exists.
                        If ReportFilters.Item(26) = "Y" Then
                            TmpStr(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                        ' Date text from above is parsed with CDate and formatted under the date
                        ' type switch.
                        If AppGlobals.Comp_CompanyDateType = PRD_MonthStartDate Then
                            TmpStr(ColCnt) = CompanyMStartDate2CurrentMonthStartDate(CDate(StrNar))
                        Else
                            TmpStr(ColCnt) = Format(CDate(StrNar), "dd-MM-yyyy")
                        End If
                        ColCnt = ColCnt + 1
                        ' Voucher number and short type joined by a slash.
                        TmpStr(ColCnt) = Trim(Vchno) & "/" & MasterData.Vchtype2ShortName(VchType)
                        ColCnt = ColCnt + 1
                        ' Adj. Party cell appears under the same open order switch as its header.
                        ' The name comes from the clearing voucher's own party code, which can
                        ' differ from the order's party.
                        If udtItemMasterConfigDetail.udtInvSaleOrderDet.EnableSaleOrderOpenOrder = True Then
                            TmpStr(ColCnt) = MasterData.MasterCode2Name(TmpRecords3.Fields("Partycode").Value)
                            ColCnt = ColCnt + 1
                        End If
                        ' Cleared quantity shown negated and added to the Adj. Qty. total.
                        TmpStr(ColCnt) = FormatNumber(ReceiptDCDPartyBal * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (ReceiptDCDPartyBal * (-1)), 2)
                        ColCnt = ColCnt + 1

                        ' Valued amount shown negated and added to the Adj. Amt total.
                        TmpStr(ColCnt) = FormatNumber(TReceiptDCDPartyBal * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = FormatNumber(CDbl(Throw_Total_Footer(ColCnt)) + (TReceiptDCDPartyBal * (-1)), 2)
                        ColCnt = ColCnt + 1
                        ' Remarks cell left empty.
                        TmpStr(ColCnt) = ""
                        ColCnt = ColCnt + 1


                        ' Clearing rows here also pass through PopulateDetailHeadingsInList, with
                        ' the order line's voucher and party codes.
                        PopulateDetailHeadingsInList(MastList, TmpStr, Records.Fields("Vchcode").Value, 1, 1, 1, Records.Fields("PartyCode").Value)
                        NewVchline = New ListViewItem(TmpStr)
                        MastList.Items.Add(NewVchline)

                        ' Tag repeats the order line's values, so the clearing row points to the
                        ' same reference.
                        NewVchline.Tag = "SalesOrderParadet" & ";" & MasterData.MasterCode2Name(Records.Fields("partycode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("itemcode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(Records.Fields("bincode").Value) & ";" & Records.Fields("vchcode").Value & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(17) & ";" & ReportFilters.Item(18) & ";" & Records.Fields("para1").Value & ";" & Records.Fields("para2").Value & ";" & Records.Fields("para3").Value & ";" & Records.Fields("para4").Value & ";" & Records.Fields("para5").Value & ";" & Records.Fields("refcode").Value & ";"

                        ' Next clearing voucher.
                        TmpRecords3.MoveNext()

                    End While
                End If

            End If

            ' Next order line, after the line and any clearing rows are done.
            Records.MoveNext()
        End While


' Common exit for normal completion, the abort jumps and the refresh guard. It ends the ListView
' update, sets tmpentercnt and reportAbort, hides the bar and lets the window repaint through
' DoEvents.
L6:     MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Trims a column name, wraps it in square brackets and doubles any closing bracket inside it.
    ''' A name of print name becomes [print name], and a]b becomes [a]]b]. Its caller uses it for
    ''' the party name column chosen in filter item 15.
    ''' </summary>
    Private Function QuoteSqlIdentifier(ByVal ColumnName As String) As String
        Return "[" & Replace(Trim(ColumnName), "]", "]]") & "]"
    End Function

End Class
