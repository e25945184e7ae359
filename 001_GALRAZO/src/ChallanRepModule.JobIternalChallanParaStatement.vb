' Builds the internal challan parameter-wise statement in a ListView: one row per method 1 line of
' vchtype 40 that passes the filters, and, when adjustments are requested, red rows under it for
' the adjustments recorded against the same refcode. ReportFilters is a positional list of strings
' that controls three things which must stay in step: the columns added, the SQL text assembled
' and the cells written into the reused MastString1 buffer for each row. Each numeric cell also
' adds into Throw_Total_Footer at the same index as its column, so the footer totals line up with
' the headings. The ByRef ReportReload flag and the RefreshReport checkbox decide whether the list
' is rebuilt or the call only raises the abort flags. Both paths end by hiding the progress bar.
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' The whole report is built in this one call. ReportFilters is read by position: item 0 is the
    ''' series, items 1 to 12 are the account, party, item and process selections, 13 and 14 the
    ''' date range, 16 the quantity set (All, Main or Alternate), 17 amounts, 18 adjustment rows, 19
    ''' pending-only, 21 job details, 22 tracking ID, 23 the twenty Op fields and 24 the
    ''' MatIssRecType choice. Items 15 and 20 are only copied into each row's Tag.
    ''' Throw_Total_Footer needs an element at every column index that receives a total, which can
    ''' be as high as 51.
    ''' </summary>
    Public Sub JobIternalChallanParaStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                             ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                             ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                             ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Position of the record being processed, counted from 1. It is used only to work out the
        ' progress bar percentage.
        Dim tmp_PCommon As Long
        ' Parameter layout for the chosen item group. It is loaded once per build and read in
        ' three places: when the headings are added, when the SQL columns are chosen and when each
        ' row's cells are written.
        Dim udtParameter As ConfigurationInfo.udtInvParameterSetting
        ' The list is rebuilt only when this test is false. Once a build has started, ReportReload
        ' is True. A later call with RefreshReport checked therefore takes this branch: it raises
        ' the abort flags and hides the progress bar, and the current rows stay on screen
        ' untouched. When the box is unchecked, every call rebuilds.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint the hidden progress bar before control returns. The
            ' same flags are set again by the cleanup at the end of the method.
            Application.DoEvents()
        Else
            ' Set at the start of the build, so the caller's flag is already True when the next
            ' call arrives. If RefreshReport is checked at that point, the next call skips the
            ' rebuild.
            ReportReload = True
            LableHading.Text = "Internal Challan Parameter Wise Statements"
            ' Both the items and the columns are cleared because the set of columns depends on
            ' this run's filters and parameter count. Columns left over from a previous run would
            ' shift every cell under the wrong heading.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            HeadingInfo(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim Gridstring As String
            Dim GridRs As ADODB.Recordset
            Dim m As Integer
            ' Decides for each record whether its line is shown. It is reset to False for every
            ' record and becomes True unless the pending-only filter rejects the line.
            Dim ProgCntr As Boolean = False
            Dim MastString1() As String
            ' Stays -1 whenever the item selection is not tied to a single item group. That value
            ' is then the key passed to both lookups below.
            Dim ItemValue As Long = -1
            Dim udtMastConfig As MasterConfig.udtMasterItemGrp

            ' For a single item, the lookup goes from item name to item code to the code of the
            ' item's parent group, so the parameter layout comes from the group the item belongs
            ' to. For a group selection, the group name is converted directly. Both branches read
            ' ReportFilters items 3 to 5, the item part of the selection.
            If ReportFilters.Item(3) = "ONE" Then
                ItemValue = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(5), 6, 0))
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                ItemValue = MasterData.MasterName2Code(ReportFilters.Item(4), 5, 0)
            End If
            ' Loads the item group record for ItemValue. When item 3 is neither ONE nor GROUP, the
            ' record for -1 is loaded, and only its ParameterConfigType is looked at.
            udtMastConfig = ItemGrpSrv.LoadItemGrpMaster(ItemValue)
            ' A group whose ParameterConfigType is 0 falls back to key -1, and so do the ALL,
            ' SELECTED and CATEGORY selections just below. Only a group with its own parameter
            ' configuration therefore reaches LoadConfigParameter with its real code. These checks
            ' run after the group lookup, so they override its result.
            If udtMastConfig.ParameterConfigType = 0 Then ItemValue = -1
            If ReportFilters.Item(3) = "ALL" Or ReportFilters.Item(3) = "SELECTED" Or ReportFilters.Item(3) = "CATEGORY" Then
                ItemValue = -1
            End If
            ' SrNo is read as the number of parameter columns, 1 to 5, and ParaCaption1 to
            ' ParaCaption5 as their headings. Any other SrNo adds no parameter column, leaves
            ' param1 empty and writes no parameter cell, so the three places stay consistent.
            udtParameter = ConfigParaSrv.LoadConfigParameter(ItemValue)


            ' The columns added from here on and the cells written for each record into
            ' MastString1 must keep the same order and the same conditions. These are filters 16,
            ' 17, 18, 21, 22 and 23, udtParameter.SrNo and DefaultInfoSettings.EnableProcessManagement. The cell
            ' index m is also the index into Throw_Total_Footer. A change made on one side only
            ' moves both the cells and the footer totals under the wrong headings.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            ' Job Id and Job Card No are always added together. Under the same filter the row
            ' filling writes exactly two cells: one from the query and one from a separate lookup
            ' per record.
            If ReportFilters.Item(21) = "Y" Then
                MastList.Columns.Add("Job Id", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Job Card No", 200, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(22) = "Y" Then
                MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Party", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 240, HorizontalAlignment.Left)
            ' param1 is the SQL fragment that selects the para columns. For SrNo 3 it is
            ' ,para1,para2,para3. The row filling reads para1 up to paraN under the same SrNo
            ' test, and a field read there that was not selected here would not exist in the
            ' recordset.
            Dim param1 As String = ""
            ' Each heading is P1 to P5 with the configured caption in brackets. For example, SrNo
            ' 2 with captions Size and Colour adds P1(Size) and P2(Colour).
            If udtParameter.SrNo = 1 Then
                MastList.Columns.Add("P1(" & udtParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                param1 = ",para1"
            ElseIf udtParameter.SrNo = 2 Then
                MastList.Columns.Add("P1(" & udtParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                param1 = ",para1,para2"
            ElseIf udtParameter.SrNo = 3 Then
                MastList.Columns.Add("P1(" & udtParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                param1 = ",para1,para2,para3"
            ElseIf udtParameter.SrNo = 4 Then
                MastList.Columns.Add("P1(" & udtParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                param1 = ",para1,para2,para3,para4"
            ElseIf udtParameter.SrNo = 5 Then
                MastList.Columns.Add("P1(" & udtParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameter.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                param1 = ",para1,para2,para3,para4,para5"
            End If
            MastList.Columns.Add("Narration", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            ' Quantities come in groups of three for each unit: issued, cleared and pending. All
            ' shows both the main and the alternate group, six columns in total. Main or Alternate
            ' shows one group of three.
            If ReportFilters.Item(16) = "All" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt.Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Alt.Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Alt.Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(16) = "Main" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(16) = "Alternate" Then
                MastList.Columns.Add("Alt.Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Alt.Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Alt.Qty", 100, HorizontalAlignment.Right)
            End If
            ' Price and Amount follow the quantity columns. Amount receives a footer total; Price
            ' does not.
            If ReportFilters.Item(17) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' This column depends on a global inventory setting, not on a report filter. The
            ' main-row and adjustment-row writers below test the same InventorySettings flag so
            ' their cells stay aligned with it.
            If InventorySettings.EnableProcessManagement = True Then MastList.Columns.Add("Process", 240, HorizontalAlignment.Left)
            ' The adjustment columns stay empty on the main line and are filled on each red
            ' adjustment row below it. All gives four quantity columns here (adjusted and waste,
            ' for both units); Main or Alternate gives two. With every option on, the headings add
            ' up to 52, which is exactly the size of MastString1.
            If ReportFilters.Item(18) = "Y" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                If ReportFilters.Item(16) = "All" Then
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Waste Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Alt.Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Waste Alt.Qty", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(16) = "Main" Then
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Waste Qty", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(16) = "Alternate" Then
                    MastList.Columns.Add("Adj. Alt.Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Waste Alt.Qty", 100, HorizontalAlignment.Right)
                End If

                If ReportFilters.Item(17) = "Y" Then
                    MastList.Columns.Add("Adj. Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Left)
            End If
            ' Twenty Op columns. They are filled from the opp1 to opp20 subqueries, which are
            ' added to the SQL only under this same filter.
            If ReportFilters.Item(23) = "Y" Then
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
            ' Lbl_Header2 describes the account selection from items 1 to 3. At most one of the
            ' mode strings can match; a mode that matches none leaves the label's earlier text in
            ' place.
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
            ' Lbl_Header3 describes the item selection from items 3 to 5. These are the same items
            ' that chose the parameter layout above.
            If ReportFilters.Item(3) = "ALL" Then
                Lbl_Header3.Text = "All Items"
            End If
            If ReportFilters.Item(3) = "SELECTED" Then
                Lbl_Header3.Text = "Selected Items"
            End If
            If ReportFilters.Item(3) = "GROUP" Then
                Lbl_Header3.Text = "Group Name : " & ReportFilters.Item(4)
            End If
            If ReportFilters.Item(3) = "ONE" Then
                Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(5)
            End If
            If ReportFilters.Item(3) = "CATEGORY" Then
                Lbl_Header3.Text = "Category Name : " & ReportFilters.Item(5)
            End If
            ' Item 9 is shown as the unit heading. When item 7 is ONE, the SQL below also uses
            ' item 9 as the item name.
            Lbl_Header4.Text = "Unit : " & ReportFilters.Item(9) & ""
            ' The range uses the company date style: GetEnglishDate when Comp_CompanyDateType is
            ' ENGLISH_DATE, otherwise day-month-year with dashes. Each row's date cell makes the
            ' same choice.
            If AppGlobals.Comp_CompanyDateType = ENGLISH_DATE Then
                Lbl_Header5.Text = "From : " & GetEnglishDate(CDate(ReportFilters.Item(13))) & " To : " & GetEnglishDate(CDate(ReportFilters.Item(14)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(13)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(14)), "dd-MM-yyyy")
            End If
            ' 52 slots, index 0 to 51, hold the cells of one row, enough for every column the
            ' filters can add, so m must stay below 52.
            ReDim MastString1(51)
            Dim Date1 As String = ""
            Dim vchtype As String = ""
            Dim vchno As String = ""
            Dim JobId As String = ""
            Dim JobCardNo As String = ""
            Dim Trackingid As String = ""
            Dim PartyName As String = ""
            Dim ItemName As String = ""
            Dim Para1Name As String = ""
            Dim Para2Name As String = ""
            Dim Para3Name As String = ""
            Dim Para4Name As String = ""
            Dim Para5Name As String = ""
            Dim Narration As String = ""
            Dim UnitName As String = ""
            Dim MActQty As String = ""
            Dim MAltQty As String = ""
            Dim MadjAmt As String = ""
            Dim ProcessName As String = ""
            ' Details view is needed for the columns and subitems to appear at all. FullRowSelect
            ' makes a click select the whole row rather than only its first cell.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim RecType As String
            ' Item 24 chooses which MatIssRecType values of the Tran1 voucher qualify. The text is
            ' placed straight after MatIssRecType in the series filter further down, so it must be
            ' a complete in (...) clause. ALL covers the three values that the other choices
            ' select one at a time.
            If ReportFilters.Item(24) = "ALL" Then
                RecType = "in (0,19,18)"
            ElseIf ReportFilters.Item(24) = "Fixed Mode" Then
                RecType = "in (0)"
            ElseIf ReportFilters.Item(24) = "Consumption" Then
                RecType = "in (19)"
            ElseIf ReportFilters.Item(24) = "Job Issue" Then
                RecType = "in (18)"
            End If
            ' Holds the adjustment query result for each shown line when item 18 is Y. Each query
            ' replaces the previous recordset.
            Dim localRs3 As ADODB.Recordset
            localRs3 = New ADODB.Recordset()

            ' The inner select returns one row per line, with names resolved by subqueries on
            ' master1. The outer select * exists only so the result can be ordered. Every column
            ' read later by name must be produced here: refcode, vchcode, dated, vchno, jobid,
            ' trackingid, the para fields, Processname, ItemName, PartyName, UnitName, the sums,
            ' narr and the opp fields.
            Gridstring = "select  * from (select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid " & param1 & " "
            Gridstring = Gridstring + " ,processid,(select name from master1 where code=vchjobdetails.processid) as Processname"
            Gridstring = Gridstring & " ,mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
            ' Each of the twenty subqueries fetches one Op field of vchotherinfo for the same
            ' vchcode. The first carries the leading comma and the last has no trailing comma,
            ' because the next fragment starts with its own comma. Any field added or removed has
            ' to keep that pattern.
            If ReportFilters.Item(23) = "Y" Then
                Gridstring = Gridstring & " , (select op1 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp1,"
                Gridstring = Gridstring & "  (select op2 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp2,"
                Gridstring = Gridstring & "  (select op3 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp3,"
                Gridstring = Gridstring & "  (select op4 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp4,"
                Gridstring = Gridstring & "  (select op5 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp5,"
                Gridstring = Gridstring & "  (select op6 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp6,"
                Gridstring = Gridstring & "  (select op7 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp7,"
                Gridstring = Gridstring & "  (select op8 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp8,"
                Gridstring = Gridstring & "  (select op9 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp9,"
                Gridstring = Gridstring & "  (select op10 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp10,"
                Gridstring = Gridstring & "  (select op11 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp11,"
                Gridstring = Gridstring & "  (select op12 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp12,"
                Gridstring = Gridstring & "  (select op13 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp13,"
                Gridstring = Gridstring & "  (select op14 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp14,"
                Gridstring = Gridstring & "  (select op15 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp15,"
                Gridstring = Gridstring & "  (select op16 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp16,"
                Gridstring = Gridstring & "  (select op17 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp17,"
                Gridstring = Gridstring & "  (select op18 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp18,"
                Gridstring = Gridstring & "  (select op19 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp19,"
                Gridstring = Gridstring & "  (select op20 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp20"
            End If
            Gridstring = Gridstring & " ,mastercode2,mastercode3,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName"
            Gridstring = Gridstring & " ,v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
            ' Quantities are summed over all rows with the same refcode and rectype 801: method 1
            ' rows for the issued quantity, method 2 rows for adjustments, and both for pending.
            ' Waste (v17) is subtracted in the adjusted and pending sums. Example: method 1 with
            ' v3 10 and v17 0, and method 2 with v3 -4 and v17 1, give MActQty 10, MAdjQty -4 + -1
            ' = -5 and MPenQty 6 + -1 = 5. When no row matches, the sums are NULL.
            Gridstring = Gridstring & " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (" & 801 & "))  as MActQty"
            Gridstring = Gridstring & " ,(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (" & 801 & "))  as MAdjQty"
            Gridstring = Gridstring & " ,(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (" & 801 & "))  as MPenQty"
            ' The alternate-unit sums follow the same pattern on v8, and still subtract v17 for
            ' waste.
            Gridstring = Gridstring & " ,(select sum(vjd.v8) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (" & 801 & "))  as AltActQty"
            Gridstring = Gridstring & " ,(select sum(vjd.v8)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (" & 801 & "))  as AltAdjQty"
            Gridstring = Gridstring & " ,(select sum(vjd.v8)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (" & 801 & "))  as AltPenQty"
            ' MActAmt and MadjAmt are the v15 sums for the method 1 and method 2 rows. The price
            ' cell combines them further down.
            Gridstring = Gridstring & " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1) and rectype in (" & 801 & "))  as MActAmt"
            Gridstring = Gridstring & " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (2) and rectype in (" & 801 & "))  as MadjAmt"
            ' Narration comes from the first itemparameterdetails row matching the same voucher,
            ' item serial and serial. top 1 keeps the subquery to a single value when several rows
            ' match.
            Gridstring = Gridstring & "  ,(select top 1 narration from itemparameterdetails as i where i.vchcode=vchjobdetails.vchcode and i.itemsrno=vchjobdetails.itemsrno and i.srno=vchjobdetails.srno)  as narr"
            ' The outer rows are only method 1 lines of vchtype 40 with rectype 801 inside the
            ' date range. Method 2 lines appear only through the sums above and through the
            ' adjustment query further down.
            Gridstring = Gridstring & "  from vchjobdetails where vchtype in (40) and method=1 "
            ' Dates are concatenated into the SQL as text produced by FormatDateTime. The same
            ' range is applied again inside the Tran1 subquery.
            Gridstring = Gridstring & " and dated>=" & FormatDateTime(CDate(ReportFilters.Item(13)), 0, False) & ""
            Gridstring = Gridstring & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(14)), 0, False) & " "
            Gridstring = Gridstring + " and rectype in (" & 801 & ")"
            ' Items 7 to 9 restrict mastercode1, the item of the line; ALL adds nothing. SELECTED
            ' inserts the comma list in AppGlobals.TempSelectedItem as it stands, so that list
            ' must hold numeric codes and must not be empty for the IN clause to parse.
            If ReportFilters.Item(7) = "ALL" Then
                Gridstring = Gridstring & ""
            End If
            If ReportFilters.Item(7) = "GROUP" Then
                ' The text from GetItemCode is written directly in front of -1 inside the list, so
                ' it must be empty or end with a comma. For example, a return of 5,6, gives in
                ' (5,6,-1), and an empty return still leaves a list that parses.
                Gridstring = Gridstring & " and  mastercode1 in (select code from master1 where parentgrp in (" & GetItemCode(ReportFilters.Item(6)) & "-1))"
            End If
            If ReportFilters.Item(7) = "ONE" Then
                Gridstring = Gridstring & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(9), 6, 0) & ""
            End If
            If ReportFilters.Item(7) = "SELECTED" Then
                Gridstring = Gridstring & " and mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
            End If
            If ReportFilters.Item(7) = "CATEGORY" Then
                Gridstring = Gridstring & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(8), 121, 0) & "))"
            End If
            ' Items 1 to 3 restrict mastercode3 with the same modes. GROUP limits master1 to
            ' mastertype 11 and appends -1 after the WriteAccountCode text, in the same way as the
            ' item group filter.
            If ReportFilters.Item(1) = "ALL" Then
                Gridstring = Gridstring & ""
            End If
            If ReportFilters.Item(1) = "GROUP" Then
                Gridstring = Gridstring & " and mastercode3 in (select code from master1 where mastertype=11 and parentgrp in (" & WriteAccountCode(ReportFilters.Item(2), False) & "-1))"
            End If
            If ReportFilters.Item(1) = "ONE" Then
                Gridstring = Gridstring & " and mastercode3 = " & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & ""
            End If
            If ReportFilters.Item(1) = "SELECTED" Then
                Gridstring = Gridstring & " and mastercode3 in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            If ReportFilters.Item(1) = "CATEGORY" Then
                Gridstring = Gridstring & " and mastercode3 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"
            End If
            ' Items 4 to 6 restrict mastercode2, whose name fills the Party column. SELECTED here
            ' reads the same AppGlobals.TempSelectedAccount list as the mastercode3 filter, so
            ' choosing SELECTED in both places applies one list to both codes.
            If ReportFilters.Item(4) = "ALL" Then
                Gridstring = Gridstring & ""
            End If

            If ReportFilters.Item(4) = "GROUP" Then
                Gridstring = Gridstring & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & WriteAccountCode(ReportFilters.Item(5), False) & "-1))"
            End If
            If ReportFilters.Item(4) = "ONE" Then
                Gridstring = Gridstring & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & ""
            End If
            If ReportFilters.Item(4) = "SELECTED" Then
                Gridstring = Gridstring & " and mastercode2 in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            If ReportFilters.Item(4) = "CATEGORY" Then
                Gridstring = Gridstring & " and mastercode2 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(5), 101, 0) & "))"
            End If
            ' Items 10 to 12 restrict processid. GROUP matches processes whose parentgrp is the
            ' named group, which is a single level below it.
            If ReportFilters.Item(10) = "ALL" Then
                Gridstring = Gridstring & ""
            End If
            If ReportFilters.Item(10) = "GROUP" Then
                Gridstring = Gridstring & " and processid in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(ReportFilters.Item(11), 207, 0) & "))"
            End If
            If ReportFilters.Item(10) = "ONE" Then
                Gridstring = Gridstring & " and processid=" & MasterData.MasterName2Code(ReportFilters.Item(12), 206, 0) & ""
            End If
            ' A line is kept only if its voucher has a Tran1 row with vchtype 40, a MatIssRecType
            ' in RecType and a date in range. A named series also adds the seriescode found by
            ' MasterSeriesName2Code; the literal --All Series-- leaves out that test. Both
            ' branches close the Tran1 subquery with the final bracket.
            If ReportFilters.Item(0) = "--All Series--" Then
                Gridstring = Gridstring & " and Vchcode in (select Vchcode from Tran1 where vchtype = 40 and MatIssRecType " & RecType
                Gridstring = Gridstring & " and dated>=" & FormatDateTime(CDate(ReportFilters.Item(13)), 0, False) & ""
                Gridstring = Gridstring & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(14)), 0, False) & ")"
            Else
                Gridstring = Gridstring & " and Vchcode in (select Vchcode from Tran1 where vchtype = 40 and MatIssRecType " & RecType
                Gridstring = Gridstring & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 40)
                Gridstring = Gridstring & "   and dated>=" & FormatDateTime(CDate(ReportFilters.Item(13)), 0, False) & ""
                Gridstring = Gridstring & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(14)), 0, False) & ")"
            End If
            ' Ordering by date, then voucher number, then vchcode keeps the lines of one voucher
            ' together and gives a fixed order when two vouchers share a date and a number.
            Gridstring = Gridstring & " ) as v order by dated,vchno,vchcode "
            GridRs = New ADODB.Recordset()
            ' The loop below runs only when RecordCount is above zero, so the recordset returned
            ' by RunSqlQueryReturn has to report its count. An empty result leaves the list with
            ' headings only, and the cleanup at the end still runs.
            GridRs = QueryExecutor.RunSqlQueryReturn(Gridstring, 1)
            tmp_PCommon = 1
            m = 0
            ProgCntr = False
            If GridRs.RecordCount > 0 Then
                Do While Not GridRs.EOF
                    ' Checked once per record, before any cell is written. An abort leaves the
                    ' rows added so far in the list and still reaches the cleanup at the end.
                    If AppGlobals.reportAbort Then Exit Do
                    ' tmp_PCommon counts from 1, so the bar reaches 100 on the last record. With 3
                    ' records the values are 33.3, 66.7 and 100, stored as 33, 67 and 100 in the
                    ' Integer Value property. RecordCount is above zero here, so the division
                    ' always has a non-zero divisor.
                    PrgressBar.Value = (tmp_PCommon / GridRs.RecordCount) * 100
                    tmp_PCommon = tmp_PCommon + 1
                    ' Every slot is cleared because the ListViewItem is built from the whole
                    ' buffer. A slot not written for this row would otherwise carry the previous
                    ' record's text into a column shown for this one.
                    For i As Integer = 0 To UBound(MastString1)
                        MastString1(i) = ""
                    Next
                    ' m is the running cell index for this row. Each cell advances it by one
                    ' whether or not a value was found, and that is what keeps every cell under
                    ' its heading.
                    m = 0
                    Dim Mpenqty As Double = 0
                    Dim AltPenQty As Double = 0
                    ProgCntr = False
                    Mpenqty = Val(0)
                    ' MPenQty is rounded to two decimals through FormatNumber and converted back
                    ' to Double on assignment; for example, 7.126 becomes 7.13. A NULL sum leaves
                    ' the value at 0.
                    If IsDBNull(GridRs.Fields("MPenQty").Value) = False Then
                        Mpenqty = FormatNumber(CDbl(GridRs.Fields("MPenQty").Value), 2, TriState.UseDefault, TriState.UseDefault)
                    End If
                    AltPenQty = Val(0)
                    If IsDBNull(GridRs.Fields("AltPenQty").Value) = False Then
                        AltPenQty = FormatNumber(CDbl(GridRs.Fields("AltPenQty").Value), 2, TriState.UseDefault, TriState.UseDefault)
                    End If
                    ' With item 19 set to Y, only lines with something pending are listed. An
                    ' Mpenqty of 5 shows the line; 0 or -2 leaves ProgCntr False, so neither the
                    ' line nor its adjustment rows are added. Any other value of item 19 lists
                    ' every line.
                    If ReportFilters.Item(19) = "Y" Then
                        If Mpenqty > 0 Then
                            ProgCntr = True
                        Else
                            If Mpenqty = 0 Then
                                ProgCntr = False
                            End If
                        End If
                    Else
                        ProgCntr = True
                    End If
                    If ProgCntr = True Then
                        ' A NULL date leaves the cell empty but still advances m, as does every
                        ' cell below.
                        If IsDBNull(GridRs.Fields("dated").Value) = False Then
                            If AppGlobals.Comp_CompanyDateType = ENGLISH_DATE Then
                                MastString1(m) = GetEnglishDate(CDate(GridRs.Fields("dated").Value))
                            Else
                                MastString1(m) = Format(GridRs.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                        End If
                        m = m + 1
                        If Not IsDBNull(GridRs.Fields("vchno").Value) Then MastString1(m) = Trim(GridRs.Fields("vchno").Value)
                        m = m + 1

                        ' Job Id comes from the line itself. Job Card No needs a second query for
                        ' each shown record.
                        If ReportFilters.Item(21) = "Y" Then
                            If Not IsDBNull(GridRs.Fields("jobid").Value) Then MastString1(m) = GridRs.Fields("jobid").Value
                            m = m + 1
                            ' Lists the distinct vchno values of vchtype 40 rows in vchitemref
                            ' whose refcode matches any vchitemref row of this line's vchcode.
                            Dim strsql As String = "select distinct vchno from vchitemref where refcode in (select refcode from vchitemref where vchcode=" & GridRs.Fields("vchcode").Value & ") and vchtype=40"
                            Dim rst As ADODB.Recordset = New ADODB.Recordset
                            Dim JobCardNo1 As String = ""
                            rst = QueryExecutor.RunSqlQueryReturn(strsql, 1)
                            If rst.RecordCount > 0 Then
                                Do While Not rst.EOF
                                    ' Each number is followed by " ; ", and Trim removes only the
                                    ' final space, so A and B give "A ; B ;". When nothing
                                    ' matches, the cell is empty.
                                    JobCardNo1 = JobCardNo1 & rst.Fields("vchno").Value & " ; "
                                    rst.MoveNext()
                                Loop
                            End If
                            MastString1(m) = Trim(JobCardNo1)
                            m = m + 1
                        End If
                        If ReportFilters.Item(22) = "Y" Then
                            If Not IsDBNull(GridRs.Fields("trackingid").Value) Then MastString1(m) = GridRs.Fields("trackingid").Value
                            m = m + 1
                        End If

                        ' Party shows the name of mastercode2 and Item the name of mastercode1,
                        ' both resolved in the SQL. mastercode3 is used only in the filter and in
                        ' the Tag.
                        If Not IsDBNull(GridRs.Fields("PartyName").Value) Then MastString1(m) = GridRs.Fields("PartyName").Value
                        m = m + 1
                        If Not IsDBNull(GridRs.Fields("ItemName").Value) Then MastString1(m) = GridRs.Fields("ItemName").Value
                        m = m + 1
                        ' par1 to par5 keep the raw parameter codes for the Tag, while the cells
                        ' show the names from MasterParameterCode2Name. A NULL parameter leaves
                        ' both the cell and the code empty.
                        Dim par1, par2, par3, par4, par5 As String
                        par1 = ""
                        par2 = ""
                        par3 = ""
                        par4 = ""
                        par5 = ""
                        ' Each SrNo branch writes as many cells as the header added parameter
                        ' columns, in order P1 to P5, and reads only the fields that param1 put
                        ' into the SQL.
                        If udtParameter.SrNo = 1 Then
                            If Not IsDBNull(GridRs.Fields("para1").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para1").Value)
                                par1 = GridRs.Fields("para1").Value
                            End If
                            m = m + 1
                        ElseIf udtParameter.SrNo = 2 Then
                            If Not IsDBNull(GridRs.Fields("para1").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para1").Value)
                                par1 = GridRs.Fields("para1").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para2").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para2").Value)
                                par2 = GridRs.Fields("para2").Value
                            End If
                            m = m + 1
                        ElseIf udtParameter.SrNo = 3 Then
                            If Not IsDBNull(GridRs.Fields("para1").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para1").Value)
                                par1 = GridRs.Fields("para1").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para2").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para2").Value)
                                par2 = GridRs.Fields("para2").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para3").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para3").Value)
                                par3 = GridRs.Fields("para3").Value
                            End If
                            m = m + 1
                        ElseIf udtParameter.SrNo = 4 Then
                            If Not IsDBNull(GridRs.Fields("para1").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para1").Value)
                                par1 = GridRs.Fields("para1").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para2").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para2").Value)
                                par2 = GridRs.Fields("para2").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para3").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para3").Value)
                                par3 = GridRs.Fields("para3").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para4").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para4").Value)
                                par4 = GridRs.Fields("para4").Value
                            End If
                            m = m + 1
                        ElseIf udtParameter.SrNo = 5 Then
                            If Not IsDBNull(GridRs.Fields("para1").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para1").Value)
                                par1 = GridRs.Fields("para1").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para2").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para2").Value)
                                par2 = GridRs.Fields("para2").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para3").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para3").Value)
                                par3 = GridRs.Fields("para3").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para4").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para4").Value)
                                par4 = GridRs.Fields("para4").Value
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("para5").Value) Then
                                MastString1(m) = MasterData.MasterParameterCode2Name(GridRs.Fields("para5").Value)
                                par5 = GridRs.Fields("para5").Value
                            End If
                            m = m + 1
                        End If
                        ' Narration and Unit always take the two cells right after the parameters,
                        ' matching the two headings that are always added there.
                        If Not IsDBNull(GridRs.Fields("narr").Value) Then MastString1(m) = GridRs.Fields("narr").Value
                        m = m + 1
                        If Not IsDBNull(GridRs.Fields("UnitName").Value) Then MastString1(m) = GridRs.Fields("UnitName").Value
                        m = m + 1
                        ' In All order the cells are issued, cleared and pending for the main
                        ' unit, then the same three for the alternate unit. Main and Alternate
                        ' each write one group of three. Every cell also adds its value to
                        ' Throw_Total_Footer at the same index.
                        If ReportFilters.Item(16) = "All" Then
                            If Not IsDBNull(GridRs.Fields("MActQty").Value) Then
                                MastString1(m) = GetRound((CDbl(GridRs.Fields("MActQty").Value)), 2)
                                ' A total starts from whatever Throw_Total_Footer already holds.
                                ' An empty or blank entry is first set to 0, because CDbl of an
                                ' empty string would throw. The sum is rounded to two decimals
                                ' after each addition; for example, 10.25 plus 3.1 is stored as
                                ' 13.35.
                                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + CDbl(GridRs.Fields("MActQty").Value)), 2)
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("MAdjQty").Value) Then
                                ' The adjusted sum is shown negated, so the MAdjQty of -5 from the
                                ' query example appears as a cleared quantity of 5 and adds 5 to
                                ' the total.
                                MastString1(m) = GetRound(CDbl(GridRs.Fields("MAdjQty").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + CDbl(GridRs.Fields("MAdjQty").Value * -1), 2)
                            End If
                            m = m + 1
                            ' Pending is always written, even when the query returned NULL, using
                            ' the rounded Mpenqty, which is 0 in that case.
                            MastString1(m) = GetRound(Mpenqty, 2)
                            If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                            Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + Mpenqty, 2)
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("AltActQty").Value) Then
                                MastString1(m) = GetRound(CDbl(GridRs.Fields("AltActQty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + CDbl(GridRs.Fields("AltActQty").Value), 2)
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("AltAdjQty").Value) Then
                                MastString1(m) = GetRound(CDbl(GridRs.Fields("AltAdjQty").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + CDbl(GridRs.Fields("AltAdjQty").Value * -1), 2)
                            End If
                            m = m + 1
                            MastString1(m) = GetRound(AltPenQty, 2)
                            If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                            Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + AltPenQty, 2)
                            m = m + 1
                        ElseIf ReportFilters.Item(16) = "Main" Then
                            If Not IsDBNull(GridRs.Fields("MActQty").Value) Then
                                MastString1(m) = GetRound(CDbl(GridRs.Fields("MActQty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + CDbl(GridRs.Fields("MActQty").Value), 2)
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("MAdjQty").Value) Then
                                MastString1(m) = GetRound(CDbl(GridRs.Fields("MAdjQty").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + CDbl(GridRs.Fields("MAdjQty").Value * -1), 2)
                            End If
                            m = m + 1
                            MastString1(m) = GetRound(Mpenqty, 2)
                            If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                            Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + Mpenqty, 2)
                            m = m + 1
                        ElseIf ReportFilters.Item(16) = "Alternate" Then
                            If Not IsDBNull(GridRs.Fields("AltActQty").Value) Then
                                MastString1(m) = GetRound(CDbl(GridRs.Fields("AltActQty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + CDbl(GridRs.Fields("AltActQty").Value), 2)
                            End If
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("AltAdjQty").Value) Then
                                MastString1(m) = GetRound(CDbl(GridRs.Fields("AltAdjQty").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + CDbl(GridRs.Fields("AltAdjQty").Value * -1), 2)
                            End If
                            m = m + 1
                            MastString1(m) = GetRound(AltPenQty, 2)
                            If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                            Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + AltPenQty, 2)
                            m = m + 1
                        End If

                        ' The amount is the issued amount reduced by the size of the adjustment
                        ' amount: MActAmt 1000 with MadjAmt 400 or -400 gives 600 either way.
                        ' Price is that amount divided by the pending quantity, so Mpenqty 6 shows
                        ' 100. A pending quantity of 0 shows a price of 0 rather than dividing.
                        ' Only the amount is totalled.
                        If ReportFilters.Item(17) = "Y" Then
                            Dim MActRate As Double = 0
                            If Not IsDBNull(GridRs.Fields("MActAmt").Value) Then
                                MActRate = CDbl(GridRs.Fields("MActAmt").Value)
                            End If
                            If IsDBNull(GridRs.Fields("MadjAmt").Value) = False Then
                                If GridRs.Fields("MadjAmt").Value > 0 Then
                                    MActRate = MActRate + (GridRs.Fields("MadjAmt").Value * -1)
                                End If
                                If GridRs.Fields("MadjAmt").Value < 0 Then
                                    MActRate = MActRate + GridRs.Fields("MadjAmt").Value
                                End If
                            End If
                            If Not Mpenqty = 0 Then
                                MastString1(m) = GetRound(CDbl(MActRate / Mpenqty), 2)
                            Else
                                MastString1(m) = GetRound(0, 2)
                            End If
                            m = m + 1
                            MastString1(m) = GetRound(MActRate, 2)
                            If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                            Throw_Total_Footer(m) = GetRound(CDbl(Throw_Total_Footer(m)) + CDbl(MActRate), 2)
                            m = m + 1
                        End If
                        ' The process name cell, written under the same InventorySettings flag
                        ' that added its heading.
                        If InventorySettings.EnableProcessManagement = True Then
                            If Not IsDBNull(GridRs.Fields("Processname").Value) Then MastString1(m) = GridRs.Fields("Processname").Value
                            m = m + 1
                        End If
                        ' On the main line the adjustment cells stay empty. The number of blanks
                        ' follows the header: four always, covering Date, Adj. By and two quantity
                        ' headings; two more for All; two for price and amount when item 17 is Y;
                        ' and one for Remarks.
                        If ReportFilters.Item(18) = "Y" Then
                            MastString1(m) = "" 'Date
                            m = m + 1
                            MastString1(m) = ""
                            m = m + 1
                            MastString1(m) = ""
                            m = m + 1
                            MastString1(m) = ""
                            m = m + 1
                            If ReportFilters.Item(16) = "All" Then
                                MastString1(m) = ""
                                m = m + 1
                                MastString1(m) = ""
                                m = m + 1
                            End If

                            If ReportFilters.Item(17) = "Y" Then
                                MastString1(m) = ""
                                m = m + 1
                                MastString1(m) = ""
                                m = m + 1
                            End If
                            MastString1(m) = ""
                            m = m + 1
                        End If
                        ' Op values fill the twenty Op cells in order. They are read only under
                        ' the same filter that added opp1 to opp20 to the SQL and to the headings.
                        If ReportFilters.Item(23) = "Y" Then
                            If Not IsDBNull(GridRs.Fields("opp1").Value) Then MastString1(m) = GridRs.Fields("opp1").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp2").Value) Then MastString1(m) = GridRs.Fields("opp2").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp3").Value) Then MastString1(m) = GridRs.Fields("opp3").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp4").Value) Then MastString1(m) = GridRs.Fields("opp4").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp5").Value) Then MastString1(m) = GridRs.Fields("opp5").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp6").Value) Then MastString1(m) = GridRs.Fields("opp6").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp7").Value) Then MastString1(m) = GridRs.Fields("opp7").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp8").Value) Then MastString1(m) = GridRs.Fields("opp8").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp9").Value) Then MastString1(m) = GridRs.Fields("opp9").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp10").Value) Then MastString1(m) = GridRs.Fields("opp10").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp11").Value) Then MastString1(m) = GridRs.Fields("opp11").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp12").Value) Then MastString1(m) = GridRs.Fields("opp12").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp13").Value) Then MastString1(m) = GridRs.Fields("opp13").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp14").Value) Then MastString1(m) = GridRs.Fields("opp14").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp15").Value) Then MastString1(m) = GridRs.Fields("opp15").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp16").Value) Then MastString1(m) = GridRs.Fields("opp16").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp17").Value) Then MastString1(m) = GridRs.Fields("opp17").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp18").Value) Then MastString1(m) = GridRs.Fields("opp18").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp19").Value) Then MastString1(m) = GridRs.Fields("opp19").Value
                            m = m + 1
                            If Not IsDBNull(GridRs.Fields("opp20").Value) Then MastString1(m) = GridRs.Fields("opp20").Value
                            m = m + 1

                        End If
                        ' The first string becomes the item text and the rest become subitems,
                        ' with their values taken now. MastString1 can therefore be refilled for
                        ' the next row without changing this one. All 52 slots become subitems,
                        ' and those beyond the last column are not displayed.
                        Dim Stmd As New ListViewItem(MastString1)
                        ' Lines with nothing pending, or with more cleared than issued, are drawn
                        ' red. The adjustment rows below are always red.
                        If Mpenqty <= 0 Then
                            Stmd.ForeColor = Color.Red
                        End If

                        ' Tag holds 24 fields, each followed by a semicolon: the marker
                        ' IntChallanParaStatementdet; the names of mastercode2, mastercode1,
                        ' mastercode3 and processid; the refcode; ReportFilters items 12 to 24;
                        ' and the raw codes par1 to par5. Split on semicolons, par1 is at index 19
                        ' and the last element is empty. The adjustment rows reuse the same Tag,
                        ' so they carry the refcode of their main line.
                        Stmd.Tag = "IntChallanParaStatementdet" & ";" & MasterData.MasterCode2Name(CLng(GridRs.Fields("mastercode2").Value)) & ";" & MasterData.MasterCode2Name(CLng(GridRs.Fields("mastercode1").Value)) & ";" & MasterData.MasterCode2Name(CLng(GridRs.Fields("mastercode3").Value)) & ";" & MasterData.MasterCode2Name(CLng(GridRs.Fields("processid").Value)) & ";" & GridRs.Fields("refcode").Value & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(16) & ";" & ReportFilters.Item(17) & ";" & ReportFilters.Item(18) & ";" & ReportFilters.Item(19) & ";" & ReportFilters.Item(20) & ";" & ReportFilters.Item(21) & ";" & ReportFilters.Item(22) & ";" & ReportFilters.Item(23) & ";" & ReportFilters.Item(24) & ";" & par1 & ";" & par2 & ";" & par3 & ";" & par4 & ";" & par5 & ";"
                        MastList.Items.Add(Stmd)


                        ' for Remarks
                        If ReportFilters.Item(18) = "Y" Then

                            ' The method 2 rows of the same refcode and rectype 801 are summed per
                            ' date, voucher type, voucher number and remarks. Each group becomes
                            ' one adjustment row directly under its line. The text reuses
                            ' Gridstring; GridRs was already produced from the earlier text, so
                            ' this does not affect it.
                            Gridstring = "select dated,vchtype,vchno,sum(v3) as qty,sum(v8) as Altqty,sum(v13) as Subqty,sum(v17) as Wqty,sum(v15) as amt,remarks"
                            Gridstring = Gridstring + " from vchjobdetails where method=2  and refcode=" & GridRs.Fields("refcode").Value & " and rectype in (" & 801 & ") "
                            Gridstring = Gridstring + " group by dated,vchtype,vchno,remarks"
                            localRs3 = QueryExecutor.RunSqlQueryReturn(Gridstring, 1)
                            ' An empty result adds no rows. MastString1 is not cleared between
                            ' these rows; instead the leading cells are rewritten below, starting
                            ' again from index 0.
                            Do While localRs3.EOF = False
                                ' m restarts at 0 so the adjustment row lines up with the same
                                ' headings as its main line.
                                m = 0
                                MastString1(m) = ""
                                m = m + 1
                                MastString1(m) = ""
                                m = m + 1

                                If ReportFilters.Item(21) = "Y" Then

                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                End If
                                If ReportFilters.Item(22) = "Y" Then
                                    MastString1(m) = ""
                                    m = m + 1
                                End If
                                MastString1(m) = ""
                                m = m + 1
                                MastString1(m) = ""
                                m = m + 1
                                If udtParameter.SrNo = 1 Then
                                    MastString1(m) = ""
                                    m = m + 1
                                ElseIf udtParameter.SrNo = 2 Then
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                ElseIf udtParameter.SrNo = 3 Then
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                ElseIf udtParameter.SrNo = 4 Then
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                ElseIf udtParameter.SrNo = 5 Then
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                End If
                                MastString1(m) = ""
                                m = m + 1
                                MastString1(m) = ""
                                m = m + 1
                                ' Blanks under the main quantity headings: six for All, three for
                                ' any other value of item 16.
                                If ReportFilters.Item(16) = "All" Then
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                Else
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                End If

                                If ReportFilters.Item(17) = "Y" Then
                                    MastString1(m) = ""
                                    m = m + 1
                                    MastString1(m) = ""
                                    m = m + 1
                                End If
                                ' After the blanks for price and process, m points at the
                                ' adjustment Date column, the first heading of the item 18 block.
                                If InventorySettings.EnableProcessManagement = True Then
                                    MastString1(m) = ""
                                    m = m + 1
                                End If
                                ' The adjustment date uses the same company date style as the main
                                ' line's date.
                                If IsDBNull(localRs3.Fields("dated").Value) = False Then
                                    If AppGlobals.Comp_CompanyDateType = ENGLISH_DATE Then
                                        MastString1(m) = GetEnglishDate(CDate(localRs3.Fields("dated").Value))
                                    Else
                                        MastString1(m) = Format(localRs3.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                End If
                                m = m + 1
                                ' Adj. By shows the voucher type's short name and the voucher
                                ' number; for example, X and 12 give "X ; 12". It is written only
                                ' when vchno is not NULL.
                                If Not IsDBNull(localRs3.Fields("vchno").Value) Then MastString1(m) = MasterData.Vchtype2ShortName(CLng(localRs3.Fields("vchtype").Value)) & " ; " & Trim(localRs3.Fields("vchno").Value)
                                m = m + 1
                                ' These four values start at 0 for each adjustment row, so a NULL
                                ' sum shows as 0 and adds nothing to the totals.
                                Dim QtyOP As Double = Val(0)
                                Dim WqtyOP As Double = Val(0)
                                Dim AltQtyOp As Double = Val(0)
                                Dim wAlt As Double = Val(0)
                                ' Adjusted quantities are shown negated; waste is shown as stored.
                                ' Each value goes into the totals at its own column index. In All
                                ' order the cells are Adj. Qty, Waste Qty, Adj. Alt.Qty and Waste
                                ' Alt.Qty.
                                If ReportFilters.Item(16) = "All" Then
                                    If IsDBNull(localRs3.Fields("qty").Value) = False Then
                                        QtyOP = CDbl(GetRound(CDbl(localRs3.Fields("qty").Value * -1), 2))
                                    End If
                                    MastString1(m) = GetRound(QtyOP, 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + QtyOP), 2)
                                    m = m + 1
                                    If Not IsDBNull(localRs3.Fields("Wqty").Value) Then
                                        WqtyOP = CDbl(GetRound(CDbl(localRs3.Fields("Wqty").Value), 2))
                                    End If
                                    MastString1(m) = GetRound(WqtyOP, 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + WqtyOP), 2)
                                    m = m + 1
                                    If Not IsDBNull(localRs3.Fields("altqty").Value) Then
                                        AltQtyOp = CDbl(GetRound(CDbl(localRs3.Fields("altqty").Value * -1), 2))
                                    End If
                                    MastString1(m) = GetRound(AltQtyOp, 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + AltQtyOp), 2)
                                    m = m + 1
                                    ' Both waste cells come from the same Wqty sum, since the
                                    ' query sums only one waste field.
                                    If Not IsDBNull(localRs3.Fields("Wqty").Value) Then
                                        wAlt = CDbl(GetRound(CDbl(localRs3.Fields("Wqty").Value), 2))
                                    End If
                                    MastString1(m) = GetRound(wAlt, 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + wAlt), 2)
                                    m = m + 1
                                ElseIf ReportFilters.Item(16) = "Main" Then
                                    If IsDBNull(localRs3.Fields("qty").Value) = False Then
                                        QtyOP = CDbl(GetRound(CDbl(localRs3.Fields("qty").Value * -1), 2))
                                    End If
                                    MastString1(m) = GetRound(QtyOP, 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + QtyOP), 2)
                                    m = m + 1
                                    If Not IsDBNull(localRs3.Fields("Wqty").Value) Then
                                        WqtyOP = CDbl(GetRound(CDbl(localRs3.Fields("Wqty").Value), 2))
                                    End If
                                    MastString1(m) = GetRound(WqtyOP, 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + WqtyOP), 2)
                                    m = m + 1
                                ElseIf ReportFilters.Item(16) = "Alternate" Then
                                    If Not IsDBNull(localRs3.Fields("altqty").Value) Then
                                        AltQtyOp = CDbl(GetRound(CDbl(localRs3.Fields("altqty").Value * -1), 2))
                                    End If
                                    MastString1(m) = GetRound(AltQtyOp, 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + AltQtyOp), 2)
                                    m = m + 1
                                    If Not IsDBNull(localRs3.Fields("Wqty").Value) Then
                                        wAlt = CDbl(GetRound(CDbl(localRs3.Fields("Wqty").Value), 2))
                                    End If
                                    MastString1(m) = GetRound(wAlt, 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + wAlt), 2)
                                    m = m + 1
                                End If

                                ' The amount cell shows the size of the summed v15, so -250 and
                                ' 250 both show 250. Price divides it by QtyOP, the negated
                                ' main-unit quantity, so amt -250 with qty -5 gives 50. When item
                                ' 16 is Alternate, QtyOP stays 0 and the price shows 0. Only the
                                ' amount is totalled.
                                If ReportFilters.Item(17) = "Y" Then
                                    Dim IRate As Double = 0
                                    If IsDBNull(localRs3.Fields("amt").Value) = False Then
                                        If localRs3.Fields("amt").Value > 0 Then
                                            IRate = CDbl(localRs3.Fields("amt").Value * 1)
                                        End If
                                        If localRs3.Fields("amt").Value < 0 Then
                                            IRate = CDbl(localRs3.Fields("amt").Value * -1)
                                        End If
                                    End If
                                    If Not QtyOP = 0 Then
                                        MastString1(m) = GetRound(CDbl(IRate / QtyOP), 2)
                                    Else
                                        MastString1(m) = GetRound(0, 2)
                                    End If
                                    m = m + 1
                                    MastString1(m) = GetRound(CDbl(IRate), 2)
                                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                                    Throw_Total_Footer(m) = GetRound((CDbl(Throw_Total_Footer(m)) + CDbl(IRate)), 2)
                                    m = m + 1
                                End If
                                ' A NULL remark writes nothing and only advances m.
                                If Not IsDBNull(localRs3.Fields("remarks").Value) Then
                                    MastString1(m) = localRs3.Fields("remarks").Value
                                End If
                                m = m + 1
                                ' The Op blanks are counted from msOpFields.OptFld, not from the
                                ' twenty Op headings. A value from 1 to 20 writes that many empty
                                ' cells; any other value writes none.
                                If ReportFilters.Item(23) = "Y" Then
                                    If msOpFields.OptFld = 1 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 2 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 3 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 4 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 5 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 6 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 7 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 8 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 9 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 10 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 11 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 12 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 13 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 14 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 15 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 16 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 17 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 18 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 19 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    ElseIf msOpFields.OptFld = 20 Then
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                        MastString1(m) = ""
                                        m = m + 1
                                    End If
                                End If
                                ' A new ListViewItem is built from the current buffer for each
                                ' adjustment row. The Stmd variable is reused, but the item
                                ' already added for the main line keeps its own values.
                                Stmd = New ListViewItem(MastString1)
                                Stmd.Tag = "IntChallanParaStatementdet" & ";" & MasterData.MasterCode2Name(CLng(GridRs.Fields("mastercode2").Value)) & ";" & MasterData.MasterCode2Name(CLng(GridRs.Fields("mastercode1").Value)) & ";" & MasterData.MasterCode2Name(CLng(GridRs.Fields("mastercode3").Value)) & ";" & MasterData.MasterCode2Name(CLng(GridRs.Fields("processid").Value)) & ";" & GridRs.Fields("refcode").Value & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(16) & ";" & ReportFilters.Item(17) & ";" & ReportFilters.Item(18) & ";" & ReportFilters.Item(19) & ";" & ReportFilters.Item(20) & ";" & ReportFilters.Item(21) & ";" & ReportFilters.Item(22) & ";" & ReportFilters.Item(23) & ";" & ReportFilters.Item(24) & ";" & par1 & ";" & par2 & ";" & par3 & ";" & par4 & ";" & par5 & ";"
                                Stmd.ForeColor = Color.Red
                                MastList.Items.Add(Stmd)
                                ' Moves to the next adjustment group. Without this, the loop
                                ' testing EOF would never end.
                                localRs3.MoveNext()
                            Loop

                        End If
                    End If

                    ' Advances for every record, including those the pending filter skipped.
                    ' Without this, the outer loop would never end.
                    GridRs.MoveNext()
                Loop
            End If
        End If
        ' Runs after both branches. The abort flag is left True, the progress bar is hidden, and
        ' DoEvents lets the form handle pending messages so the final state is drawn.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
