' Builds the outward internal challan register in a ListView: it rebuilds the columns from the
' report filter switches, writes the header labels, assembles one SQL query over vchjobdetails
' with filters for item, the two accounts, process, series, voucher type and date range, and then
' adds one row per record while keeping running quantity and amount totals in Throw_Total_Footer.
' ReportFilters is read by fixed position throughout. The columns and the values written for each
' row are chosen by the same switches in the same order, so cell positions match column positions.
' AppGlobals.reportAbort stops the row loop, and ReportReload with the RefreshReport checkbox
' makes a second call act as a stop.
Partial Public Class ChallanRepModule
    Public Sub loadInternalChallanStatementOutReg(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ParaConfig As ConfigurationInfo.udtInvParameterSetting
        ' Compared with AppGlobals.Comp_CompanyDateType in both the header and each row: a match
        ' formats dates with Format_Date_DateType, anything else uses a fixed dd-MM-yyyy pattern.
        Const CompDateType_FinancialDateType As String = CompanyDateTypeAD
        Dim rcnt As Long
        Dim ConfigType As MasterConfig.udtMasterItemGrp
        Dim ReportBaseGrp As Long
        Dim k As Integer
        Dim SqlStr As String, SqlStrHead As String, AddHeadField As String
        Dim RecordSet As ADODB.Recordset
        Dim vErrmessage As String
        Dim RecordSet1 As ADODB.Recordset
        Dim addfield1 As String
        Dim addfield2 As String
        Dim addfield3 As String
        Dim addfield4 As String
        Dim addfield5 As String
        Dim addfield6 As String
        Dim addfield7 As String
        Dim addfield8 As String
        Dim addfield9 As String
        Dim addfield10 As String
        Dim addfield11 As String
        Dim addfield12 As String
        Dim addfield13 As String
        Dim addfield14 As String
        Dim addfield15 As String
        Dim addfield16 As String
        Dim addfield17 As String
        Dim addfield18 As String
        Dim addfield19 As String
        Dim addfield20 As String
        Dim VchTypeCnd As String

        Dim ListItmX As ListViewItem

        ' With RefreshReport checked and a load already marked by ReportReload, this call does not
        ' rebuild anything; it raises the abort flag and hides the progress bar. A running loop
        ' that sees reportAbort then exits at its next row.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Marks that a load has started, so that the next call made with RefreshReport checked
            ' goes down the stop branch above.
            ReportReload = True
            '-----------------------------------------------------------------------------------------------
            'Header

            LableHading.Text = "Internal Challan Out Register"
            ' Rows and columns are both dropped because the column set depends on the current
            ' filters, and every cell index in the row loop assumes exactly these columns in this
            ' order.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before any totals are gathered, because the row loop adds each amount onto
            ' whatever Throw_Total_Footer already holds at that index.
            Call Reset_Footer_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Decides which parameter layout applies: a single item uses its parent group, an item
            ' group uses the group itself, and -1 is kept for every other item selection.
            ReportBaseGrp = -1
            AddHeadField = ""

            ' ReportFilters positions 7 to 9 describe the item selection: 7 is the mode (ALL,
            ' SELECTED, GROUP, ONE, CATEGORY), 8 is the group or category name and 9 is the item
            ' name.
            If ReportFilters.Item(7) = "ONE" Then
                ReportBaseGrp = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(9), 6, 0))
            ElseIf ReportFilters.Item(7) = "GROUP" Then
                ReportBaseGrp = MasterData.MasterName2Code(ReportFilters.Item(8), 5, 0)
            End If


            ' A group whose ParameterConfigType is 0 falls back to -1, the same setting the
            ' multi-item modes use.
            ConfigType = MasterSettings.LoadItemGrpMaster(ReportBaseGrp)
            If ConfigType.ParameterConfigType = 0 Then      'Not Defined
                ReportBaseGrp = -1
            End If

            ' Runs after the lookup above, so the ALL, SELECTED and CATEGORY modes always load the
            ' parameter setting for -1, whatever that lookup returned.
            If ReportFilters.Item(7) = "ALL" Or ReportFilters.Item(7) = "SELECTED" Or ReportFilters.Item(7) = "CATEGORY" Then ReportBaseGrp = -1

            ' ParaConfig.SrNo from this setting controls how many parameter columns (1 to 5) and
            ' SQL fields are used. Any other value adds none, and AddHeadField then stays empty.
            ParaConfig = ConfigParaSrv.LoadConfigParameter(ReportBaseGrp)

            ' Order of columns is Date, Vch. No., optional Job Id and Due Date, optional Tracking
            ' ID, Source, Target, Item, parameters, Unit, quantities, Price and Amount, Process,
            ' then Op1 to Op20. The row loop fills LineValue in this same order.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            ' Example: with Job Id and Tracking ID both on, Source Location moves from index 2 to
            ' index 5, and every later cell and footer index moves with it.
            If ReportFilters.Item(19) = "Y" Then        'Show Job Id
                MastList.Columns.Add("Job Id", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(20) = "Y" Then        'Tracking Id
                MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Source Location", 220, HorizontalAlignment.Left)
            MastList.Columns.Add("Target Location", 220, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 220, HorizontalAlignment.Left)

            ' Each SrNo case adds the first N parameter columns with their captions and sets
            ' AddHeadField to the matching para1..paraN list. The SELECT then returns exactly the
            ' fields the row loop reads for the same N.
            If ReportFilters.Item(18) = "Y" Then        'Parameter Information
                If ParaConfig.SrNo = 1 Then
                    MastList.Columns.Add("P1(" & ParaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    AddHeadField = ",para1"
                ElseIf ParaConfig.SrNo = 2 Then
                    MastList.Columns.Add("P1(" & ParaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & ParaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    AddHeadField = ",para1,para2"
                ElseIf ParaConfig.SrNo = 3 Then
                    MastList.Columns.Add("P1(" & ParaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & ParaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & ParaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    AddHeadField = ",para1,para2,para3"
                ElseIf ParaConfig.SrNo = 4 Then
                    MastList.Columns.Add("P1(" & ParaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & ParaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & ParaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & ParaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    AddHeadField = ",para1,para2,para3,para4"
                ElseIf ParaConfig.SrNo = 5 Then
                    MastList.Columns.Add("P1(" & ParaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & ParaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & ParaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & ParaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & ParaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    AddHeadField = ",para1,para2,para3,para4,para5"
                End If
            End If

            ' Unit always comes right after the item and any parameter columns. Its index is the
            ' one the quantity totals are counted from.
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

            ' Position 16 chooses the quantity columns: "All" adds both, "Main" adds only Qty. and
            ' "Alternate" adds only Alt. Qty. Any other value adds no quantity column.
            If ReportFilters.Item(16) = "All" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(16) = "Main" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(16) = "Alternate" Then
                MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
            End If

            If ReportFilters.Item(17) = "Y" Then            'Rate & Value
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Process column depends on a global inventory setting rather than on a report filter.
            ' The row loop checks the same setting, so both sides stay in step.
            If InventorySettings.EnableProcessManagement Then
                MastList.Columns.Add("Process", 220, HorizontalAlignment.Left)
            End If

            ' Adds twenty Op columns, which line up with the opp1..opp20 subquery fields that the
            ' same switch adds to the SELECT.
            If ReportFilters.Item(21) = "Y" Then        'Other information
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

            Call FrmSel_Enlager(MastList)

            ' ReportFilters positions 1 to 3 describe the first account selection (mode, group or
            ' category name, account name). The query applies it to mastercode3, which fills the
            ' Source Location column.
            If ReportFilters.Item(1) = "ALL" Then
                Lbl_Header2.Text = "All Accounts"
            End If
            If ReportFilters.Item(1) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Accounts"
            End If
            If ReportFilters.Item(1) = "GROUP" Then
                Lbl_Header2.Text = "Group Name : " & ReportFilters.Item(2)
            End If
            If ReportFilters.Item(1) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(3)
            End If

            If ReportFilters.Item(1) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(2)
            End If

            ' Item header uses the same mode at position 7 as the item filter in the query. For
            ' CATEGORY the text is taken from position 9.
            If ReportFilters.Item(7) = "ALL" Then
                Lbl_Header3.Text = "All Items"
            End If
            If ReportFilters.Item(7) = "SELECTED" Then
                Lbl_Header3.Text = "Selected Items"
            End If
            If ReportFilters.Item(7) = "GROUP" Then
                Lbl_Header3.Text = "Group Name : " & ReportFilters.Item(8)
            End If
            If ReportFilters.Item(7) = "ONE" Then
                Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(9)
            End If
            If ReportFilters.Item(7) = "CATEGORY" Then
                Lbl_Header3.Text = "Category Name : " & ReportFilters.Item(9)
            End If
            Lbl_Header4.Text = "Unit : " & ReportFilters.Item(9) & ""

            ' Range in positions 13 and 14 must convert with CDate. The same two values limit both
            ' vchjobdetails.dated and the Tran1 subquery further down.
            If AppGlobals.Comp_CompanyDateType = CompDateType_FinancialDateType Then
                Lbl_Header5.Text = "From : " & Format_Date_DateType(CDate(ReportFilters.Item(13))) & " To : " & Format_Date_DateType(CDate(ReportFilters.Item(14)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(13)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(14)), "dd-MM-yyyy")
            End If
            '-----------------------------------------------------------------------------------------------

            Dim LineValue(40) As String

            ' Detail view with full-row select makes each record one selectable line whose Tag
            ' identifies its voucher.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            addfield1 = ""
            addfield2 = ""
            addfield3 = ""
            addfield4 = ""
            addfield5 = ""
            addfield6 = ""
            addfield7 = ""
            addfield8 = ""
            addfield9 = ""
            addfield10 = ""
            addfield11 = ""
            addfield12 = ""
            addfield13 = ""
            addfield14 = ""
            addfield15 = ""
            addfield16 = ""
            addfield17 = ""
            addfield18 = ""
            addfield19 = ""
            addfield20 = ""

            RecordSet1 = New ADODB.Recordset

            ' Position 22 maps the voucher-type choice to a MatIssRecType list: "ALL" gives 0, 19
            ' and 18, "Fixed Mode" 0, "Consumption" 19 and "Job Issue" 18. The list is used in the
            ' Tran1 subquery.
            VchTypeCnd = ""
            If ReportFilters.Item(22) = "ALL" Then
                VchTypeCnd = "in (0,19,18)"
            ElseIf ReportFilters.Item(22) = "Fixed Mode" Then
                VchTypeCnd = "in (0)"
            ElseIf ReportFilters.Item(22) = "Consumption" Then
                VchTypeCnd = "in (19)"
            ElseIf ReportFilters.Item(22) = "Job Issue" Then
                VchTypeCnd = "in (18)"
            End If

            ' Both branches select the same base fields. The parameter branch only appends
            ' AddHeadField, which is empty unless SrNo is between 1 and 5.
            If ReportFilters.Item(18) = "Y" Then                                        'Parameter Information
                SqlStr = "select  * from (select V5, V3,V8,V13,V15, refcode,vchcode,vchtype,vchno,dated,jobid,trackingid " & AddHeadField & " "
            Else
                SqlStr = "select * from (select V5, V3,V8,V13,V15,refcode,vchcode,vchtype,vchno,dated,jobid,trackingid "
            End If

            ' Looks up names through correlated subqueries on master1 and tran1, so each result
            ' row already carries the process name and the voucher series the loop needs.
            SqlStr = SqlStr & " ,processid,duedated,(select name from master1 where code=vchjobdetails.processid) as Processname"
            SqlStr = SqlStr & " , (select SeriesCode From tran1 where  Tran1.vchcode = vchjobdetails.vchcode ) as Vseries"
            ' Position 15 is placed directly into the SQL as the master1 column used for the item
            ' text, so it has to be a valid column name of that table.
            SqlStr = SqlStr & " ,mastercode1,mastercode3,(select " & ReportFilters.Item(15) & "  from master1 where code=vchjobdetails.mastercode1) as ItemName" 'mastercode 3
            ' Each opp field is a separate subquery on vchotherinfo keyed by vchcode. The last one
            ' has no trailing comma because the next fragment starts with its own.
            If ReportFilters.Item(21) = "Y" Then        'Other information
                SqlStr = SqlStr & " , (select op1 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp1,"
                SqlStr = SqlStr & "  (select op2 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp2,"
                SqlStr = SqlStr & "  (select op3 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp3,"
                SqlStr = SqlStr & "  (select op4 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp4,"
                SqlStr = SqlStr & "  (select op5 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp5,"
                SqlStr = SqlStr & "  (select op6 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp6,"
                SqlStr = SqlStr & "  (select op7 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp7,"
                SqlStr = SqlStr & "  (select op8 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp8,"
                SqlStr = SqlStr & "  (select op9 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp9,"
                SqlStr = SqlStr & "  (select op10 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp10,"
                SqlStr = SqlStr & "  (select op11 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp11,"
                SqlStr = SqlStr & "  (select op12 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp12,"
                SqlStr = SqlStr & "  (select op13 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp13,"
                SqlStr = SqlStr & "  (select op14 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp14,"
                SqlStr = SqlStr & "  (select op15 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp15,"
                SqlStr = SqlStr & "  (select op16 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp16,"
                SqlStr = SqlStr & "  (select op17 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp17,"
                SqlStr = SqlStr & "  (select op18 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp18,"
                SqlStr = SqlStr & "  (select op19 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp19,"
                SqlStr = SqlStr & "  (select op20 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp20"
            End If
            ' mastercode2 gives PartyName (the Target Location column) and mastercode3 gives
            ' PartyName2 (the Source Location column). The unit name comes from v2.
            SqlStr = SqlStr & " ,mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName"
            SqlStr = SqlStr & " ,(select name from master1 where code=vchjobdetails.mastercode3) as PartyName2"
            SqlStr = SqlStr & " ,v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
            ' Restricts the inner query to vchtype 41 rows with method 2. Date and rectype limits
            ' follow, and then the selection filters are added one at a time.
            SqlStr = SqlStr & "  from vchjobdetails where vchtype in (41) and method=2  "
            SqlStr = SqlStr & " and dated>=" & FormatDateValueForSQLite(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & FormatDateValueForSQLite(CDate(ReportFilters.Item(14)), 0, False) & " "

            SqlStr = SqlStr & " and rectype in (" & 801 & ")"

            ' ALL adds no condition. Each other mode adds one AND clause on mastercode1, using a
            ' group list, a single code, AppGlobals.TempSelectedItem, or the item codes of a
            ' category.
            If ReportFilters.Item(7) = "ALL" Then SqlStr = SqlStr & ""

            If ReportFilters.Item(7) = "GROUP" Then
                SqlStr = SqlStr & " and  mastercode1 in (select code from master1 where parentgrp in (" & GetGrpCdStr(ReportFilters.Item(8)) & "-1))"
            End If

            If ReportFilters.Item(7) = "ONE" Then SqlStr = SqlStr & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(9), 6, 0) & ""
            If ReportFilters.Item(7) = "SELECTED" Then SqlStr = SqlStr & " and mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
            If ReportFilters.Item(7) = "CATEGORY" Then SqlStr = SqlStr & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(8), 121, 0) & "))"

            ' Filters the first account selection against mastercode3. SELECTED uses
            ' AppGlobals.TempSelectedAccount, the same list the second selection uses for
            ' mastercode2 below.
            If ReportFilters.Item(1) = "ALL" Then SqlStr = SqlStr & ""
            If ReportFilters.Item(1) = "GROUP" Then
                SqlStr = SqlStr & " and mastercode3 in (select code from master1 where mastertype=11 and parentgrp in (" & GetLedgerGrpCdStr(ReportFilters.Item(2), False) & "-1))"
            End If
            If ReportFilters.Item(1) = "ONE" Then SqlStr = SqlStr & " and mastercode3 = " & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & ""
            If ReportFilters.Item(1) = "SELECTED" Then SqlStr = SqlStr & " and mastercode3 in (" & AppGlobals.TempSelectedAccount & ")"
            If ReportFilters.Item(1) = "CATEGORY" Then SqlStr = SqlStr & " and mastercode3 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"

            ' ReportFilters positions 4 to 6 hold the second account selection (mode, group or
            ' category name, account name). It applies to mastercode2, which fills the Target
            ' Location column.
            If ReportFilters.Item(4) = "ALL" Then
                SqlStr = SqlStr & ""
            End If
            If ReportFilters.Item(4) = "GROUP" Then
                SqlStr = SqlStr & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetLedgerGrpCdStr(ReportFilters.Item(5), False) & "-1))"
            End If
            If ReportFilters.Item(4) = "ONE" Then
                SqlStr = SqlStr & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & ""
            End If
            If ReportFilters.Item(4) = "SELECTED" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            If ReportFilters.Item(4) = "CATEGORY" Then
                SqlStr = SqlStr & " and mastercode2 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(5), 101, 0) & "))"
            End If
            ' Positions 10 to 12 filter by process: GROUP matches processes whose parent is the
            ' named group, and ONE matches a single process code.
            If ReportFilters.Item(10) = "ALL" Then SqlStr = SqlStr & ""
            If ReportFilters.Item(10) = "GROUP" Then SqlStr = SqlStr & " and processid in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(ReportFilters.Item(11), 207, 0) & "))"
            If ReportFilters.Item(10) = "ONE" Then SqlStr = SqlStr & " and processid=" & MasterData.MasterName2Code(ReportFilters.Item(12), 206, 0) & ""

            ' Limits the rows to vouchers in Tran1 that match the voucher-type list and the date
            ' range. A specific series adds a seriescode condition; "--All Series--" leaves the
            ' series open.
            If ReportFilters.Item(0) = "--All Series--" Then
                SqlStr = SqlStr & " and Vchcode in (select Vchcode from Tran1 where vchtype = 41 and MatIssRecType " & VchTypeCnd & " and dated>=" & FormatDateValueForSQLite(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & FormatDateValueForSQLite(CDate(ReportFilters.Item(14)), 0, False) & ")"
            Else
                SqlStr = SqlStr & " and Vchcode in (select Vchcode from Tran1 where vchtype = 41 and MatIssRecType " & VchTypeCnd & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 41) & "   and dated>=" & FormatDateValueForSQLite(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & FormatDateValueForSQLite(CDate(ReportFilters.Item(14)), 0, False) & ")"
            End If

            ' Sorting by date, then voucher number, then voucher code keeps lines of one voucher
            ' together in date order.
            SqlStr = SqlStr & " ) as v order by dated,vchno,vchcode "

            RecordSet = New ADODB.Recordset
            RecordSet = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

            ' Starts at 1 so the first row already shows progress. With 4 records the bar reads
            ' 25, 50, 75 and 100.
            rcnt = 1

            ' Pauses repainting while rows are added. EndUpdate at the end of the method lets the
            ' list draw again.
            MastList.BeginUpdate()

            Dim bal As Double
            Dim RECIndex As Integer             'lineIndex position

            RECIndex = 0
            Dim recadd As Boolean
            recadd = False
            Do While Not RecordSet.EOF
                ' Checked before each row. This method never clears reportAbort before the loop,
                ' so it has to be False on entry or no rows are added.
                If AppGlobals.reportAbort = True Then Exit Do

                PrgressBar.Value = (rcnt / RecordSet.RecordCount) * 100
                rcnt = rcnt + 1

                ' Clears every cell so that values from the previous record do not remain in
                ' columns this record leaves empty, such as DBNull fields.
                For k = 0 To 39
                    LineValue(k) = ""
                Next k

                RECIndex = 0
                bal = 0
                recadd = False
                ' Every record is accepted, so the block below runs for each row.
                recadd = True

                If recadd = True Then
                    ' Position 0 is always the date and position 1 the voucher number. Every
                    ' optional column is placed after these, and RECIndex is moved on past each
                    ' column whether or not a value was written.
                    If AppGlobals.Comp_CompanyDateType = CompDateType_FinancialDateType Then
                        LineValue(RECIndex) = Format_Date_DateType(CDate(RecordSet.Fields("dated").Value))
                    Else
                        LineValue(RECIndex) = Format(RecordSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    RECIndex = RECIndex + 1
                    If Not IsDBNull(RecordSet.Fields("vchno").Value) Then LineValue(RECIndex) = Trim(RecordSet.Fields("vchno").Value)
                    RECIndex = RECIndex + 1

                    Dim styear As String = ""
                    Dim endyear As String = ""
                    ' Due date is written as the raw field value, unlike the row date above, which
                    ' is formatted.
                    If ReportFilters.Item(19) = "Y" Then        'Show Job ID
                        If Not IsDBNull(RecordSet.Fields("jobid").Value) Then LineValue(RECIndex) = RecordSet.Fields("jobid").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("duedated").Value) Then LineValue(RECIndex) = RecordSet.Fields("duedated").Value
                        RECIndex = RECIndex + 1
                    End If

                    If ReportFilters.Item(20) = "Y" Then        'Tracking Id
                        If Not IsDBNull(RecordSet.Fields("trackingid").Value) Then LineValue(RECIndex) = RecordSet.Fields("trackingid").Value
                        RECIndex = RECIndex + 1
                    End If

                    ' A mastercode3 of 0 leaves Source Location empty. The index is still moved on
                    ' so that later cells keep their column positions.
                    If RecordSet.Fields("mastercode3").Value <> 0 Then
                        If Not IsDBNull(RecordSet.Fields("PartyName2").Value) Then LineValue(RECIndex) = RecordSet.Fields("PartyName2").Value
                        RECIndex = RECIndex + 1
                    Else
                        LineValue(RECIndex) = ""
                        RECIndex = RECIndex + 1
                    End If

                    ' Target Location comes from mastercode2 through PartyName, followed by the
                    ' item text chosen with filter position 15.
                    If Not IsDBNull(RecordSet.Fields("PartyName").Value) Then LineValue(RECIndex) = RecordSet.Fields("PartyName").Value

                    RECIndex = RECIndex + 1
                    If Not IsDBNull(RecordSet.Fields("ItemName").Value) Then LineValue(RECIndex) = RecordSet.Fields("ItemName").Value
                    RECIndex = RECIndex + 1

                    ' Each para field holds a code that MasterParameterCode2Name turns into the
                    ' text shown in the cell. The SrNo branches mirror the column branches
                    ' exactly, so a DBNull value leaves its cell empty but still uses its slot.
                    If ReportFilters.Item(18) = "Y" Then        'Parameter Information
                        Dim Para1 As String = ""
                        Dim Para2 As String = ""
                        Dim Para3 As String = ""
                        Dim Para4 As String = ""
                        Dim Para5 As String = ""
                        If ParaConfig.SrNo = 1 Then
                            If Not IsDBNull(RecordSet.Fields("para1").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para1").Value)
                                Para1 = RecordSet.Fields("para1").Value
                            End If
                            RECIndex = RECIndex + 1
                        ElseIf ParaConfig.SrNo = 2 Then
                            If Not IsDBNull(RecordSet.Fields("para1").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para1").Value)
                                Para1 = RecordSet.Fields("para1").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para2").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para2").Value)
                                Para2 = RecordSet.Fields("para2").Value
                            End If
                            RECIndex = RECIndex + 1
                        ElseIf ParaConfig.SrNo = 3 Then
                            If Not IsDBNull(RecordSet.Fields("para1").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para1").Value)
                                Para1 = RecordSet.Fields("para1").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para2").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para2").Value)
                                Para2 = RecordSet.Fields("para2").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para3").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para3").Value)
                                Para3 = RecordSet.Fields("para3").Value
                            End If
                            RECIndex = RECIndex + 1
                        ElseIf ParaConfig.SrNo = 4 Then
                            If Not IsDBNull(RecordSet.Fields("para1").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para1").Value)
                                Para1 = RecordSet.Fields("para1").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para2").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para2").Value)
                                Para2 = RecordSet.Fields("para2").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para3").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para3").Value)
                                Para3 = RecordSet.Fields("para3").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para4").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para4").Value)
                                Para4 = RecordSet.Fields("para4").Value
                            End If
                            RECIndex = RECIndex + 1
                        ElseIf ParaConfig.SrNo = 5 Then
                            If Not IsDBNull(RecordSet.Fields("para1").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para1").Value)
                                Para1 = RecordSet.Fields("para1").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para2").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para2").Value)
                                Para2 = RecordSet.Fields("para2").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para3").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para3").Value)
                                Para3 = RecordSet.Fields("para3").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para4").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para4").Value)
                                Para4 = RecordSet.Fields("para4").Value
                            End If
                            RECIndex = RECIndex + 1
                            If Not IsDBNull(RecordSet.Fields("para5").Value) Then
                                LineValue(RECIndex) = MasterData.MasterParameterCode2Name(RecordSet.Fields("para5").Value)
                                Para5 = RecordSet.Fields("para5").Value
                            End If
                            RECIndex = RECIndex + 1
                        End If

                    End If

                    ' Unit cell comes next. After it, RECIndex points at the first quantity
                    ' column, and the same index is used in Throw_Total_Footer for that column's
                    ' total.
                    If Not IsDBNull(RecordSet.Fields("UnitName").Value) Then LineValue(RECIndex) = RecordSet.Fields("UnitName").Value

                    RECIndex = RECIndex + 1

                    ' Quantities are shown with their sign reversed. For example, V3 of -12.5 is
                    ' shown as 12.50 and adds 12.5 to that column's footer total.
                    If ReportFilters.Item(16) = "All" Then
                        If Not IsDBNull(RecordSet.Fields("V3").Value) Then
                            LineValue(RECIndex) = FormatAmount(RecordSet.Fields("V3").Value * -1, 2)
                            ' An empty footer slot is set to 0 before the first addition. The
                            ' total is stored as a formatted string and read back with CDbl on the
                            ' next row.
                            If Len(Trim(Throw_Total_Footer(RECIndex))) = 0 Then Throw_Total_Footer(RECIndex) = 0
                            Throw_Total_Footer(RECIndex) = FormatAmount(CDbl(Throw_Total_Footer(RECIndex)) + CDbl(RecordSet.Fields("V3").Value) * -1, 2)
                        End If
                        RECIndex = RECIndex + 1

                        If Not IsDBNull(RecordSet.Fields("V8").Value) Then
                            LineValue(RECIndex) = FormatAmount(RecordSet.Fields("V8").Value * -1, 2)       'Alt. Qty.
                            If Len(Trim(Throw_Total_Footer(RECIndex))) = 0 Then Throw_Total_Footer(RECIndex) = 0
                            Throw_Total_Footer(RECIndex) = FormatAmount(CDbl(Throw_Total_Footer(RECIndex)) + CDbl(RecordSet.Fields("V8").Value) * -1, 2)
                        End If
                        RECIndex = RECIndex + 1
                    ElseIf ReportFilters.Item(16) = "Main" Then
                        If Not IsDBNull(RecordSet.Fields("V3").Value) Then
                            LineValue(RECIndex) = FormatAmount(RecordSet.Fields("V3").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(RECIndex))) = 0 Then Throw_Total_Footer(RECIndex) = 0
                            Throw_Total_Footer(RECIndex) = FormatAmount(CDbl(Throw_Total_Footer(RECIndex)) + CDbl(RecordSet.Fields("V3").Value) * -1, 2)
                        End If
                        RECIndex = RECIndex + 1
                    ElseIf ReportFilters.Item(16) = "Alternate" Then
                        If Not IsDBNull(RecordSet.Fields("V8").Value) Then
                            LineValue(RECIndex) = FormatAmount(RecordSet.Fields("V8").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(RECIndex))) = 0 Then Throw_Total_Footer(RECIndex) = 0
                            Throw_Total_Footer(RECIndex) = FormatAmount(CDbl(Throw_Total_Footer(RECIndex)) + CDbl(RecordSet.Fields("V8").Value) * -1, 2)
                        End If
                        RECIndex = RECIndex + 1
                    End If

                    ' Price comes from V5 and Amount from V15, without a sign change. Only the
                    ' Amount column gets a footer total.
                    If ReportFilters.Item(17) = "Y" Then            'Rate & Value
                        Dim Amount As Double = 0
                        LineValue(RECIndex) = FormatAmount(RecordSet.Fields("V5").Value, 2)
                        RECIndex = RECIndex + 1
                        LineValue(RECIndex) = FormatAmount(RecordSet.Fields("V15").Value, 2)
                        If Len(Trim(Throw_Total_Footer(RECIndex))) = 0 Then Throw_Total_Footer(RECIndex) = 0
                        Throw_Total_Footer(RECIndex) = FormatAmount(CDbl(Throw_Total_Footer(RECIndex)) + CDbl(RecordSet.Fields("V15").Value), 2)
                        RECIndex = RECIndex + 1
                    End If

                    ' Same global setting that added the Process column, so the process name lands
                    ' in that column or is left out with it.
                    If InventorySettings.EnableProcessManagement Then
                        If Not IsDBNull(RecordSet.Fields("Processname").Value) Then LineValue(RECIndex) = RecordSet.Fields("Processname").Value
                        RECIndex = RECIndex + 1
                    End If

                    ' Takes opp1 to opp20 in order into the twenty Op cells, using one slot each
                    ' even when the value is DBNull.
                    If ReportFilters.Item(21) = "Y" Then        'Other information
                        If Not IsDBNull(RecordSet.Fields("opp1").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp1").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp2").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp2").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp3").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp3").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp4").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp4").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp5").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp5").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp6").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp6").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp7").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp7").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp8").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp8").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp9").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp9").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp10").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp10").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp11").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp11").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp12").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp12").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp13").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp13").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp14").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp14").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp15").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp15").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp16").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp16").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp17").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp17").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp18").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp18").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp19").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp19").Value
                        RECIndex = RECIndex + 1
                        If Not IsDBNull(RecordSet.Fields("opp20").Value) Then LineValue(RECIndex) = RecordSet.Fields("opp20").Value
                        RECIndex = RECIndex + 1
                    End If

                    ' Receives the finished cell array and the row's mastercode2 before the
                    ' ListViewItem is created from it.
                    Call SetReportReportFilterToLineArray(MastList, LineValue, 0, 1, 1, 1, CLng(RecordSet.Fields("masterCode2").Value))

                    ' Creates the row from all LineValue entries. The first becomes the item text
                    ' and the rest become subitems, in column order.
                    ListItmX = New ListViewItem(LineValue)
                    ' Tag holds vchcode, vchtype and the voucher series, each followed by a
                    ' semicolon (for example "120;41;3;"), so code that uses the selected row can
                    ' split it back into its three parts.
                    ListItmX.Tag = RecordSet.Fields("Vchcode").Value & ";" & RecordSet.Fields("Vchtype").Value & ";" & RecordSet.Fields("vseries").Value & ";"
                    MastList.Items.Add(ListItmX)

                End If


                ' Moves to the next record. Without this the loop would keep reading the same row
                ' until an abort.
                RecordSet.MoveNext()
            Loop
            ' Reached after the last record or after an abort. The footer keeps the totals of the
            ' rows that were added.
            RecordSet.Close()
        End If

        ' Runs on both the stop path and the load path. Afterwards reportAbort is left True and
        ' the progress bar is hidden.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
