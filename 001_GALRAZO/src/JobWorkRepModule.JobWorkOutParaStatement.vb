' Builds a job-work-out statement in a ListView. Each delivery line in the chosen date range that
' passes the filters becomes one row showing its delivered, cleared and pending quantities, and
' can be followed by red rows, one per adjustment voucher against it. The method first decides
' whether to rebuild at all, then picks a parameter configuration from the item filter. It lays
' out columns from the option flags in ReportFilters and builds one SQL statement whose subqueries
' total every line sharing a refcode. Rows are written cell by cell into a shared string array
' whose index, tmpsr, must follow the column layout; the same index drives the running totals in
' Throw_Total_Footer.
Imports ADODB
Partial Public Class JobWorkRepModule

    ''' <summary>
    ''' ReportFilters is read by fixed position: 0 to 2 for account scope and names, 3 to 5 for item
    ''' scope and names, 6 and 7 for the date range, 9 for unit, 10, 11, 12, 14, 15 and 19 for Y/N
    ''' options, and 16 to 18 for the process filter. The list, labels, footer array and
    ''' ReportReload are all written through their ByRef parameters.
    ''' </summary>
    Public Sub JobWorkOutParaStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comparing the company date type with this constant chooses between ConvertedEntered and
        ' a plain dd-MM-yyyy format, in the header and in every date cell below.
        Const EntryDateType As String = CompanyDateTypeAD
        Dim ConfigParameters As ConfigurationInfo.udtInvParameterSetting
        Dim tmpctr1 As Long
        ' With the refresh box checked, a call made after ReportReload is already True skips all
        ' work, runs the same cleanup as ReportEnd and leaves the list as it is. Otherwise
        ' ReportReload is set True here. A rebuild therefore happens only when the box is
        ' unchecked or ReportReload arrives False.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        Else
            ReportReload = True
        End If

        LableHading.Text = "Job Work Out Statements"
        ' Both items and columns are cleared because the column set depends on the current filter
        ' flags; old columns left in place would no longer match the cells built below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Runs before any row is built, so the footer totals added into Throw_Total_Footer below
        ' start from the state this call leaves. The blank-to-zero checks further down treat an
        ' empty slot as 0.
        Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' OType selects which parameter configuration to load. ONE turns the item name in Item(5)
        ' into its code and then into its parent group. GROUP turns the group name in Item(4) into
        ' a code. Every other scope keeps -1.
        Dim OType As Long = -1
        If ReportFilters.Item(3) = "ONE" Then
            OType = RsMaster1.MasterCode2ParGrpCode(RsMaster1.MasterName2Code(ReportFilters.Item(5), 6, 0))
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            OType = RsMaster1.MasterName2Code(ReportFilters.Item(4), 5, 0)
        End If

        Dim RsItemGrp As MasterConfig.udtMasterItemGrp = Rs_ItemGroup.LoadItemGrpMaster(OType)

        ' An item group whose ParameterConfigType is 0 falls back to -1, the same value used when
        ' no single item or group is chosen.
        If RsItemGrp.ParameterConfigType = 0 Then OType = -1

        ' These scopes never reach the ONE or GROUP lookups, so OType is already -1 for them. This
        ' check keeps it -1 whatever the item-group test returned.
        If ReportFilters.Item(3) = "ALL" Or ReportFilters.Item(3) = "SELECTED" Or ReportFilters.Item(3) = "CATEGORY" Then
            OType = -1
        End If

        ' SrNo of this configuration decides how many parameter columns, 1 to 5, appear in both
        ' the layout and the row builders, and the ParaCaption values become their headings. Any
        ' other SrNo gives no parameter columns and no para fields in the query.
        ConfigParameters = Rs_ConfigParameter.LoadConfigParameter(OType)


        ' Columns are added in a fixed order that the delivery-row and adjustment-row builders
        ' reproduce cell by cell. Adding, removing or reordering a column here needs the same
        ' change in both builders, because tmpsr also indexes Throw_Total_Footer.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)

        ' Item(14) = "Y" adds two columns. The row code fills Job Id from the jobid field and Job
        ' Card No from a separate lookup query run for each row.
        If ReportFilters.Item(14) = "Y" Then
            MastList.Columns.Add("Job Id", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Job Card No", 200, HorizontalAlignment.Left)
        End If

        ' Item(15) = "Y" adds Tracking ID. Both row builders test the same flag at the matching
        ' position.
        If ReportFilters.Item(15) = "Y" Then
            MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Party", 240, HorizontalAlignment.Left)
        MastList.Columns.Add("Item", 240, HorizontalAlignment.Left)

        Dim Strpara As String
        Strpara = ""

        ' Each branch adds SrNo parameter columns and sets Strpara to the matching comma-prefixed
        ' field list, which is spliced into the SQL select list so that only the configured paraN
        ' fields are requested. For example, SrNo = 3 adds P1 to P3 and sets Strpara to
        ' ",para1,para2,para3".
        If ConfigParameters.SrNo = 1 Then
            MastList.Columns.Add("P1(" & ConfigParameters.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            Strpara = ",para1"
        ElseIf ConfigParameters.SrNo = 2 Then
            MastList.Columns.Add("P1(" & ConfigParameters.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P2(" & ConfigParameters.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            Strpara = ",para1,para2"
        ElseIf ConfigParameters.SrNo = 3 Then
            MastList.Columns.Add("P1(" & ConfigParameters.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P2(" & ConfigParameters.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P3(" & ConfigParameters.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            Strpara = ",para1,para2,para3"
        ElseIf ConfigParameters.SrNo = 4 Then
            MastList.Columns.Add("P1(" & ConfigParameters.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P2(" & ConfigParameters.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P3(" & ConfigParameters.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P4(" & ConfigParameters.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            Strpara = ",para1,para2,para3,para4"
        ElseIf ConfigParameters.SrNo = 5 Then
            MastList.Columns.Add("P1(" & ConfigParameters.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P2(" & ConfigParameters.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P3(" & ConfigParameters.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P4(" & ConfigParameters.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P5(" & ConfigParameters.ParaCaption5 & ")", 100, HorizontalAlignment.Left)

            Strpara = ",para1,para2,para3,para4,para5"
        End If

        ' Narration and Unit always follow the parameter columns, in the same order the row
        ' builders write them.
        MastList.Columns.Add("Narration", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

        ' These three quantity columns are written on every delivery row and totalled into the
        ' footer at their own column index.
        MastList.Columns.Add("Delivery Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

        ' Item(10) = "Y" turns on money columns in two places: Price and Amount here, and Adj.
        ' Price and Adj. Amount inside the adjustment block. The row builders test the same flag
        ' at both spots.
        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' The Process column depends on a company-wide setting, not a report filter. Both row
        ' builders check Rs_Company.EnableProcessManagement again at the same position.
        If Rs_Company.EnableProcessManagement = True Then
            MastList.Columns.Add("Process", 240, HorizontalAlignment.Left)
        End If

        ' Item(11) = "Y" adds the adjustment columns. They stay blank on delivery rows and are
        ' filled only on the red adjustment rows placed under each delivery row.
        If ReportFilters.Item(11) = "Y" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Waste Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Adj. Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Left)
        End If

        ' Item(19) = "Y" adds twenty columns, filled on delivery rows from the opp1 to opp20
        ' subqueries of the main query.
        If ReportFilters.Item(19) = "Y" Then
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

        ' Lbl_Header2 describes the account scope in Item(0). GROUP takes its name from Item(1),
        ' and ONE and CATEGORY both take theirs from Item(2). This method leaves the label alone
        ' for any other value.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "All Accounts"
        End If
        If ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Selected Accounts"
        End If
        If ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters.Item(1)
        End If
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
        End If
        If ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(2)
        End If


        ' Lbl_Header3 does the same for the item scope in Item(3), reading Item(4) for a group and
        ' Item(5) for a single item or a category.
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

        ' Item(9) is shown here and copied into each row's Tag; the query below adds no condition
        ' on it.
        Lbl_Header4.Text = "Unit : " & ReportFilters.Item(9) & ""
        ' From and To pass through CDate, so Item(6) and Item(7) must parse as dates. The same two
        ' values bound the dated range in the query.
        If Comp_CompanyDateType = EntryDateType Then
            Lbl_Header5.Text = "From : " & ConvertedEntered(CDate(ReportFilters.Item(6))) & " To : " & ConvertedEntered(CDate(ReportFilters.Item(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If


        ' x holds one row's cells at indexes 0 to 46. With every option on and SrNo = 5, the
        ' layout has 2+2+1+2+5+2+3+2+1+7+20 = 47 columns, which fills the array exactly, so any
        ' added column needs a larger bound.
        Dim x(46) As String

        Dim OStrAdjs As String

        Dim itm As ListViewItem


        ' Details view, grid lines and full-row selection are set on every run, before any row is
        ' added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The inner select reads one row per delivery line and adds correlated subqueries.
        ' Wrapping it as the derived table v lets the final ORDER BY apply to the whole set.
        ' Strpara places the configured paraN fields right after trackingid.
        OStrAdjs = "select  * from (select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid " & Strpara & " "
        ' Process, item, party and unit names are each looked up in master1 by code through scalar
        ' subqueries, so a code with no master1 row yields a NULL name and a blank cell.
        OStrAdjs = OStrAdjs & " ,processid,(select name from master1 where code=vchjobdetails.processid) as Processname"
        OStrAdjs = OStrAdjs & " ,mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName,"
        ' Twenty scalar subqueries read op1 to op20 from vchotherinfo by vchcode and alias them
        ' opp1 to opp20. They are selected whatever Item(19) says and are read only when it is
        ' "Y".
        OStrAdjs = OStrAdjs & "  (select op1 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp1,"
        OStrAdjs = OStrAdjs & "  (select op2 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp2,"
        OStrAdjs = OStrAdjs & "  (select op3 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp3,"
        OStrAdjs = OStrAdjs & "  (select op4 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp4,"
        OStrAdjs = OStrAdjs & "  (select op5 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp5,"
        OStrAdjs = OStrAdjs & "  (select op6 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp6,"
        OStrAdjs = OStrAdjs & "  (select op7 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp7,"
        OStrAdjs = OStrAdjs & "  (select op8 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp8,"
        OStrAdjs = OStrAdjs & "  (select op9 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp9,"
        OStrAdjs = OStrAdjs & "  (select op10 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp10,"
        OStrAdjs = OStrAdjs & "  (select op11 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp11,"
        OStrAdjs = OStrAdjs & "  (select op12 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp12,"
        OStrAdjs = OStrAdjs & "  (select op13 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp13,"
        OStrAdjs = OStrAdjs & "  (select op14 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp14,"
        OStrAdjs = OStrAdjs & "  (select op15 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp15,"
        OStrAdjs = OStrAdjs & "  (select op16 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp16,"
        OStrAdjs = OStrAdjs & "  (select op17 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp17,"
        OStrAdjs = OStrAdjs & "  (select op18 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp18,"
        OStrAdjs = OStrAdjs & "  (select op19 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp19,"
        OStrAdjs = OStrAdjs & "  (select op20 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp20"
        OStrAdjs = OStrAdjs & " ,mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName"
        OStrAdjs = OStrAdjs & " ,v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
        ' MActQty totals v3 over all method 1 rows with this row's refcode and rectype 801.
        ' Several delivery lines that share a refcode therefore each report the same combined
        ' total.
        OStrAdjs = OStrAdjs & " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (" & 801 & "))  as MActQty"
        ' MAdjQty totals v3 minus v17 over the method 2 rows with the same refcode. For example,
        ' adjustment rows with v3 = -60 and v17 = 5 give -60 + (-5) = -65, which the row code
        ' negates to show 65 as Cleared Qty. With no method 2 rows the sums are NULL and the cell
        ' stays blank.
        OStrAdjs = OStrAdjs & " ,(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (" & 801 & "))  as MAdjQty"
        ' MPenQty applies the same v3-minus-v17 total to methods 1 and 2 together. Continuing the
        ' example with a delivery line of v3 = 100 and v17 = 0, it is 100 - 60 - 5 = 35, which
        ' becomes ClsStock and the Pending Qty cell.
        OStrAdjs = OStrAdjs & " ,(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (" & 801 & "))  as MPenQty"
        ' MActAmt and MadjAmt total v15 separately for method 1 and method 2 rows. The row code
        ' combines them into the Amount column.
        OStrAdjs = OStrAdjs & " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1) and rectype in (" & 801 & "))  as MActAmt"
        OStrAdjs = OStrAdjs & " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (2) and rectype in (" & 801 & "))  as MadjAmt"
        ' top 1 keeps narr a single value when itemparameterdetails has several rows for the same
        ' vchcode, itemsrno and srno. With no order by, which of those rows is used is not fixed.
        OStrAdjs = OStrAdjs & "  ,(select top 1 narration from itemparameterdetails as i where i.vchcode=vchjobdetails.vchcode and i.itemsrno=vchjobdetails.itemsrno and i.srno=vchjobdetails.srno)  as narr"
        ' Only method 1 rows of vchtype 11 or 39 become report rows. Method 2 rows enter only
        ' through the subqueries and the per-row adjustment query.
        OStrAdjs = OStrAdjs & "  from vchjobdetails where vchtype in (11,39) and method=1 "

        ' Both ends of the range are inclusive, dated >= from and dated <= to, with each bound
        ' rendered by FormatDateForSave.
        OStrAdjs = OStrAdjs & " and dated>=" & FormatDateForSave(CDate(ReportFilters.Item(6)), 0, False) & "  and dated<=" & FormatDateForSave(CDate(ReportFilters.Item(7)), 0, False) & " "
        OStrAdjs = OStrAdjs & " and rectype in (" & 801 & ")"


        ' The item scope in Item(3) adds at most one condition on mastercode1; ALL adds nothing.
        If ReportFilters.Item(3) = "ALL" Then
            OStrAdjs = OStrAdjs & ""
        End If
        If ReportFilters.Item(3) = "GROUP" Then
            ' Appending -1 after the list returned by GetMaster_Group_ItmGrpList keeps the IN list
            ' non-empty when the group yields no codes.
            OStrAdjs = OStrAdjs & " and  mastercode1 in (select code from master1 where parentgrp in (" & GetMaster_Group_ItmGrpList(ReportFilters.Item(4)) & "-1))"
        End If
        If ReportFilters.Item(3) = "ONE" Then
            OStrAdjs = OStrAdjs & " and mastercode1 = " & RsMaster1.MasterName2Code(ReportFilters.Item(5), 6, 0) & ""
        End If
        If ReportFilters.Item(3) = "SELECTED" Then
            ' tempSelectedItem is inserted as it stands, so it must already hold a comma-separated
            ' list of item codes.
            OStrAdjs = OStrAdjs & " and mastercode1 in ( " & tempSelectedItem & ") "
        End If

        If ReportFilters.Item(3) = "CATEGORY" Then
            ' CATEGORY keeps items linked in mastercategory to the category code resolved from the
            ' name in Item(5).
            OStrAdjs = OStrAdjs & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & RsMaster1.MasterName2Code(ReportFilters.Item(5), 121, 0) & "))"
        End If


        ' The account scope in Item(0) works the same way on mastercode2. It reads names from
        ' Item(1) and Item(2) and the selected list from tempSelectedAccount.
        If ReportFilters.Item(0) = "ALL" Then
            OStrAdjs = OStrAdjs & ""
        End If

        If ReportFilters.Item(0) = "GROUP" Then
            ' The group case also limits candidates to master1 rows with mastertype = 2 and uses
            ' the same -1 tail as the item group case.
            OStrAdjs = OStrAdjs & " and mastercode2 in (select code from master1 where mastertype=2 and parentgrp in (" & Get_Master_Group_LedgerList(ReportFilters.Item(1), False) & "-1))"
        End If
        If ReportFilters.Item(0) = "ONE" Then
            OStrAdjs = OStrAdjs & " and mastercode2 = " & RsMaster1.MasterName2Code(ReportFilters.Item(2), 2, 0) & ""
        End If
        If ReportFilters.Item(0) = "SELECTED" Then
            OStrAdjs = OStrAdjs & " and mastercode2 in (" & tempSelectedAccount & ")"
        End If

        If ReportFilters.Item(0) = "CATEGORY" Then
            OStrAdjs = OStrAdjs & " and mastercode2 in(select mastercode from mastercategory where catecode in (" & RsMaster1.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"
        End If

        ' Item(16) filters on processid. GROUP keeps processes whose parent group is the code
        ' resolved from Item(17), ONE matches the single process named in Item(18), and ALL or any
        ' other value adds no condition.
        If ReportFilters.Item(16) = "ALL" Then
            OStrAdjs = OStrAdjs & ""
        End If


        If ReportFilters.Item(16) = "GROUP" Then
            OStrAdjs = OStrAdjs & " and processid in (select code from master1 as m where m.parentgrp in (" & RsMaster1.MasterName2Code(ReportFilters.Item(17), 207, 0) & "))"
        End If
        If ReportFilters.Item(16) = "ONE" Then
            OStrAdjs = OStrAdjs & " and processid=" & RsMaster1.MasterName2Code(ReportFilters.Item(18), 206, 0) & ""
        End If

        ' Rows come back ordered by date, then voucher number, then vchcode, and are added to the
        ' list in that order.
        OStrAdjs = OStrAdjs & " ) as v order by dated,vchno,vchcode "


        Dim RsAdjp As ADODB.Recordset
        RsAdjp = New ADODB.Recordset
        ' The returned recordset replaces the one created on the line above.
        RsAdjp = RunSqlQueryReturn.RunSqlQueryReturn(OStrAdjs, 1)

        ' tmpctr1 starts at 1, so the progress after the first row is 1/RecordCount and not zero.
        tmpctr1 = 1
        Dim tmpsr As Integer
        tmpsr = 0
        Dim criteriaMatched As Boolean
        criteriaMatched = False
        ' An empty result skips the loop and falls through to the cleanup at ReportEnd.
        If RsAdjp.RecordCount > 0 Then
            Do While Not RsAdjp.EOF
                ' reportAbort is checked once per delivery row, so a stop takes effect before the
                ' next row and rows already added stay in the list. Because ReportEnd sets it
                ' True, rows load only if it is False when this loop starts.
                If reportAbort = True Then
                    Exit Do
                End If
                ' With 3 records the ratios 1/3, 2/3 and 3/3 times 100 become the Value settings
                ' 33, 67 and 100.
                PrgressBar.Value = (tmpctr1 / RsAdjp.RecordCount) * 100
                tmpctr1 = tmpctr1 + 1
                ' Every cell is cleared for each delivery row, so cells a row does not set
                ' stay blank rather than carrying over the previous row's values.
                For tmpi As Integer = 0 To UBound(x)
                    x(tmpi) = ""
                Next
                ' tmpsr restarts at 0 for each row. It is the column index for both x and
                ' Throw_Total_Footer.
                tmpsr = 0
                Dim ClsStock As Double
                ClsStock = 0
                criteriaMatched = False

                ClsStock = 0

                ' ClsStock is MPenQty passed through FormatNumber with two decimals, or 0 when
                ' that total is NULL. It drives the pending filter, the Pending Qty cell, the
                ' price divisor and the red colouring.
                If Not IsDBNull(RsAdjp.Fields("MPenQty").Value) Then ClsStock = FormatNumber(CDbl(RsAdjp.Fields("MPenQty").Value), 2)

                ' With Item(12) = "Y", only rows with a positive pending quantity are shown. Zero
                ' sets criteriaMatched False, and a negative value keeps the False set at the top
                ' of the iteration. Without the flag, every delivery row is shown.
                If ReportFilters(12) = "Y" Then
                    If ClsStock > 0 Then
                        criteriaMatched = True
                    Else
                        If ClsStock = 0 Then
                            criteriaMatched = False
                        End If
                    End If
                Else
                    criteriaMatched = True
                End If

                If criteriaMatched = True Then

                    ' A NULL date leaves cell 0 blank, but tmpsr still advances so later cells
                    ' keep their columns. Every cell below follows this advance-regardless
                    ' pattern.
                    If Not IsDBNull(RsAdjp.Fields("dated").Value) Then

                        If Comp_CompanyDateType = EntryDateType Then
                            x(tmpsr) = ConvertedEntered(RsAdjp.Fields("dated").Value)
                        Else
                            x(tmpsr) = Format(RsAdjp.Fields("dated").Value, "dd-MM-yyyy")
                        End If


                    End If
                    tmpsr = tmpsr + 1

                    If Not IsDBNull(RsAdjp.Fields("vchno").Value) Then x(tmpsr) = Trim(RsAdjp.Fields("vchno").Value)
                    tmpsr = tmpsr + 1

                    ' Job Id comes from the row. Job Card No comes from a separate query for each
                    ' row: the distinct vchno values of vchtype 30 in vchitemref that share a
                    ' refcode with this row's vchcode. This adds one database round trip per
                    ' delivery row.
                    If ReportFilters.Item(14) = "Y" Then
                        If Not IsDBNull(RsAdjp.Fields("jobid").Value) Then x(tmpsr) = RsAdjp.Fields("jobid").Value
                        tmpsr = tmpsr + 1
                        Dim strsqlpr As String
                        strsqlpr = "select distinct vchno from vchitemref where refcode in (select refcode from vchitemref where vchcode=" & RsAdjp.Fields("vchcode").Value & ") and vchtype=30"
                        Dim rspr As Recordset
                        rspr = New Recordset
                        rspr = RunSqlQueryReturn.RunSqlQueryReturn(strsqlpr, 1)
                        Dim strvchno As String
                        strvchno = ""
                        If rspr.RecordCount > 0 Then
                            Do While Not rspr.EOF
                                ' Each number is followed by " ; ", so two matches A1 and B2 build
                                ' "A1 ; B2 ; ". Trim removes only the final space, leaving "A1 ;
                                ' B2 ;".
                                strvchno = strvchno & rspr.Fields("vchno").Value & " ; "
                                rspr.MoveNext()
                            Loop
                        End If

                        x(tmpsr) = Trim(strvchno)
                        tmpsr = tmpsr + 1
                    End If

                    ' The Tracking ID cell is written only under the same Item(15) test that added
                    ' its column.
                    If ReportFilters.Item(15) = "Y" Then
                        If Not IsDBNull(RsAdjp.Fields("trackingid").Value) Then x(tmpsr) = RsAdjp.Fields("trackingid").Value
                        tmpsr = tmpsr + 1
                    End If

                    If Not IsDBNull(RsAdjp.Fields("PartyName").Value) Then x(tmpsr) = RsAdjp.Fields("PartyName").Value
                    tmpsr = tmpsr + 1

                    If Not IsDBNull(RsAdjp.Fields("ItemName").Value) Then x(tmpsr) = RsAdjp.Fields("ItemName").Value
                    tmpsr = tmpsr + 1

                    ' PARA1 to PARA5 keep the raw parameter codes, while the cells show the names
                    ' from MasterParameterCode2Name. The codes go into the Tag and stay empty for
                    ' unconfigured or NULL parameters.
                    Dim PARA1 As String
                    Dim PARA2 As String
                    Dim PARA3 As String
                    Dim PARA4 As String
                    Dim PARA5 As String
                    PARA1 = ""
                    PARA2 = ""
                    PARA3 = ""
                    PARA4 = ""
                    PARA5 = ""
                    ' Each branch reads only para1 to paraN for N = SrNo, matching the fields
                    ' Strpara added to the query. Reading a higher paraN here would ask for a
                    ' field the recordset does not contain.
                    If ConfigParameters.SrNo = 1 Then
                        If Not IsDBNull(RsAdjp.Fields("para1").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para1").Value)
                            PARA1 = RsAdjp.Fields("para1").Value
                        End If
                        tmpsr = tmpsr + 1
                    ElseIf ConfigParameters.SrNo = 2 Then
                        If Not IsDBNull(RsAdjp.Fields("para1").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para1").Value)
                            PARA1 = RsAdjp.Fields("para1").Value
                        End If
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para2").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para2").Value)
                            PARA2 = RsAdjp.Fields("para2").Value
                        End If
                        tmpsr = tmpsr + 1
                    ElseIf ConfigParameters.SrNo = 3 Then
                        If Not IsDBNull(RsAdjp.Fields("para1").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para1").Value)
                            PARA1 = RsAdjp.Fields("para1").Value
                        End If

                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para2").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para2").Value)
                            PARA2 = RsAdjp.Fields("para2").Value
                        End If

                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para3").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para3").Value)
                            PARA3 = RsAdjp.Fields("para3").Value
                        End If

                        tmpsr = tmpsr + 1
                    ElseIf ConfigParameters.SrNo = 4 Then
                        If Not IsDBNull(RsAdjp.Fields("para1").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para1").Value)
                            PARA1 = RsAdjp.Fields("para1").Value
                        End If
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para2").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para2").Value)
                            PARA2 = RsAdjp.Fields("para2").Value
                        End If

                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para3").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para3").Value)
                            PARA3 = RsAdjp.Fields("para3").Value
                        End If

                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para4").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para4").Value)
                            PARA4 = RsAdjp.Fields("para4").Value
                        End If

                        tmpsr = tmpsr + 1
                    ElseIf ConfigParameters.SrNo = 5 Then
                        If Not IsDBNull(RsAdjp.Fields("para1").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para1").Value)
                            PARA1 = RsAdjp.Fields("para1").Value
                        End If
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para2").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para2").Value)
                            PARA2 = RsAdjp.Fields("para2").Value

                        End If

                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para3").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para3").Value)
                            PARA3 = RsAdjp.Fields("para3").Value
                        End If

                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para4").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para4").Value)
                            PARA4 = RsAdjp.Fields("para4").Value
                        End If

                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("para5").Value) Then
                            x(tmpsr) = RsMaster1.MasterParameterCode2Name(RsAdjp.Fields("para5").Value)
                            PARA5 = RsAdjp.Fields("para5").Value
                        End If

                        tmpsr = tmpsr + 1
                    End If

                    ' Narration and Unit come next, in the same order as their columns; NULL
                    ' values leave the cells blank.
                    If Not IsDBNull(RsAdjp.Fields("narr").Value) Then x(tmpsr) = RsAdjp.Fields("narr").Value
                    tmpsr = tmpsr + 1

                    If Not IsDBNull(RsAdjp.Fields("UnitName").Value) Then x(tmpsr) = RsAdjp.Fields("UnitName").Value

                    tmpsr = tmpsr + 1
                    ' Quantity cells are also added into Throw_Total_Footer at the same index, so
                    ' each total sits under its column. With job and tracking columns off and SrNo
                    ' = 2, Delivery Qty is index 8, Cleared 9 and Pending 10. A blank footer slot
                    ' is set to 0 before adding.
                    If Not IsDBNull(RsAdjp.Fields("MActQty").Value) Then
                        x(tmpsr) = Fm2(RsAdjp.Fields("MActQty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(tmpsr))) = 0 Then Throw_Total_Footer(tmpsr) = 0
                        Throw_Total_Footer(tmpsr) = Fm2(Throw_Total_Footer(tmpsr) + RsAdjp.Fields("MActQty").Value, 2)
                    End If

                    tmpsr = tmpsr + 1

                    ' The adjustment total is negated for both the cell and the footer, so the -65
                    ' from the query example shows as 65.
                    If Not IsDBNull(RsAdjp.Fields("MAdjQty").Value) Then
                        x(tmpsr) = Fm2(RsAdjp.Fields("MAdjQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmpsr))) = 0 Then Throw_Total_Footer(tmpsr) = 0
                        Throw_Total_Footer(tmpsr) = Fm2(Throw_Total_Footer(tmpsr) + RsAdjp.Fields("MAdjQty").Value * -1, 2)
                    End If

                    tmpsr = tmpsr + 1
                    ' Pending Qty is written and totalled even when MPenQty was NULL; in that case
                    ' ClsStock is 0.
                    x(tmpsr) = Fm2(ClsStock, 2)
                    If Len(Trim(Throw_Total_Footer(tmpsr))) = 0 Then Throw_Total_Footer(tmpsr) = 0
                    Throw_Total_Footer(tmpsr) = Fm2(Throw_Total_Footer(tmpsr) + ClsStock, 2)

                    tmpsr = tmpsr + 1

                    ' presaleamt starts from MActAmt and subtracts the absolute size of MadjAmt,
                    ' whatever its sign. MActAmt 1000 with MadjAmt of either -600 or +600 gives
                    ' 400.
                    If ReportFilters.Item(10) = "Y" Then
                        Dim presaleamt As Double
                        presaleamt = 0
                        If Not IsDBNull(RsAdjp.Fields("MActAmt").Value) Then
                            presaleamt = RsAdjp.Fields("MActAmt").Value
                        End If


                        If Not IsDBNull(RsAdjp.Fields("MadjAmt").Value) Then

                            If RsAdjp.Fields("MadjAmt").Value > 0 Then
                                presaleamt = presaleamt + (RsAdjp.Fields("MadjAmt").Value * -1)
                            End If

                            If RsAdjp.Fields("MadjAmt").Value < 0 Then
                                presaleamt = presaleamt + (RsAdjp.Fields("MadjAmt").Value)
                            End If

                        End If


                        ' Price is the amount over the pending quantity, so 400 with ClsStock 35
                        ' gives 400 / 35, about 11.43. A zero pending quantity shows 0 instead of
                        ' dividing.
                        If ClsStock <> 0 Then
                            x(tmpsr) = Fm2(presaleamt / ClsStock, 2)
                        Else
                            x(tmpsr) = Fm2(0, 2)
                        End If
                        tmpsr = tmpsr + 1

                        ' Amount shows presaleamt and adds it to its own footer slot.
                        x(tmpsr) = Fm2(presaleamt, 2)

                        If Len(Trim(Throw_Total_Footer(tmpsr))) = 0 Then Throw_Total_Footer(tmpsr) = 0
                        Throw_Total_Footer(tmpsr) = Fm2(Throw_Total_Footer(tmpsr) + presaleamt, 2)
                        tmpsr = tmpsr + 1
                    End If

                    ' The Process cell uses the Processname subquery and sits at the position of
                    ' the company-level Process column.
                    If Rs_Company.EnableProcessManagement = True Then
                        If Not IsDBNull(RsAdjp.Fields("Processname").Value) Then x(tmpsr) = RsAdjp.Fields("Processname").Value
                        tmpsr = tmpsr + 1
                    End If


                    ' On a delivery row the adjustment cells (date, by, qty, waste, optional price
                    ' and amount, remarks) are written blank. This keeps tmpsr aligned with the Op
                    ' columns that follow.
                    If ReportFilters.Item(11) = "Y" Then
                        x(tmpsr) = ""
                        tmpsr = tmpsr + 1
                        x(tmpsr) = ""
                        tmpsr = tmpsr + 1
                        x(tmpsr) = ""
                        tmpsr = tmpsr + 1
                        x(tmpsr) = ""
                        tmpsr = tmpsr + 1
                        If ReportFilters.Item(10) = "Y" Then
                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1
                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1
                        End If

                        x(tmpsr) = ""
                        tmpsr = tmpsr + 1
                    End If

                    ' Op values are copied as stored from the opp subqueries; a NULL leaves the
                    ' cell blank.
                    If ReportFilters.Item(19) = "Y" Then
                        If Not IsDBNull(RsAdjp.Fields("opp1").Value) Then x(tmpsr) = RsAdjp.Fields("opp1").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp2").Value) Then x(tmpsr) = RsAdjp.Fields("opp2").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp3").Value) Then x(tmpsr) = RsAdjp.Fields("opp3").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp4").Value) Then x(tmpsr) = RsAdjp.Fields("opp4").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp5").Value) Then x(tmpsr) = RsAdjp.Fields("opp5").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp6").Value) Then x(tmpsr) = RsAdjp.Fields("opp6").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp7").Value) Then x(tmpsr) = RsAdjp.Fields("opp7").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp8").Value) Then x(tmpsr) = RsAdjp.Fields("opp8").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp9").Value) Then x(tmpsr) = RsAdjp.Fields("opp9").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp10").Value) Then x(tmpsr) = RsAdjp.Fields("opp10").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp11").Value) Then x(tmpsr) = RsAdjp.Fields("opp11").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp12").Value) Then x(tmpsr) = RsAdjp.Fields("opp12").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp13").Value) Then x(tmpsr) = RsAdjp.Fields("opp13").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp14").Value) Then x(tmpsr) = RsAdjp.Fields("opp14").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp15").Value) Then x(tmpsr) = RsAdjp.Fields("opp15").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp16").Value) Then x(tmpsr) = RsAdjp.Fields("opp16").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp17").Value) Then x(tmpsr) = RsAdjp.Fields("opp17").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp18").Value) Then x(tmpsr) = RsAdjp.Fields("opp18").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp19").Value) Then x(tmpsr) = RsAdjp.Fields("opp19").Value
                        tmpsr = tmpsr + 1
                        If Not IsDBNull(RsAdjp.Fields("opp20").Value) Then x(tmpsr) = RsAdjp.Fields("opp20").Value
                        tmpsr = tmpsr + 1
                    End If


                    ' The row is built from all 47 strings; cells beyond the last column have no
                    ' column to appear under.
                    itm = New ListViewItem(x)

                    ' Delivery rows with zero or negative pending quantity are red. Under the
                    ' pending-only filter such rows never reach this point.
                    If ClsStock <= 0.0 Then
                        itm.ForeColor = Color.Red
                    End If

                    ' The Tag is a semicolon-separated record: a fixed prefix; the party, item and
                    ' process names; Item(6) to Item(10); refcode; the five raw parameter codes;
                    ' and Item(15), ending in ";". Any code that splits it depends on this field
                    ' order.
                    itm.Tag = "JobWorkOutParaStatementdet;" & RsMaster1.MasterCode2Name(RsAdjp.Fields("mastercode2").Value) & ";" & RsMaster1.MasterCode2Name(RsAdjp.Fields("mastercode1").Value) & ";" & RsMaster1.MasterCode2Name(RsAdjp.Fields("processid").Value) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(10) & ";" & RsAdjp.Fields("refcode").Value & ";" & PARA1 & ";" & PARA2 & ";" & PARA3 & ";" & PARA4 & ";" & PARA5 & ";" & ReportFilters.Item(15) & ";"


                    MastList.Items.Add(itm)

                    ' With adjustments on, one more query per shown delivery row fetches its
                    ' method 2 rows by refcode. Each group becomes a red row placed directly under
                    ' that delivery row.
                    If ReportFilters.Item(11) = "Y" Then
                        Dim RsPidt As ADODB.Recordset
                        ' Grouping by dated, vchtype, vchno and remarks gives one row per
                        ' adjustment voucher and remark, with qty, Wqty and amt summed over its
                        ' lines. Two lines of one voucher with different remarks become two rows.
                        OStrAdjs = "select dated,vchtype,vchno,sum(v3) as qty,sum(v17) as Wqty,sum(v15) as amt,remarks"
                        OStrAdjs = OStrAdjs & " from vchjobdetails where method=2  and refcode=" & RsAdjp.Fields("refcode").Value & " and rectype in (" & 801 & ") "
                        OStrAdjs = OStrAdjs & " group by dated,vchtype,vchno,remarks"

                        RsPidt = New Recordset
                        RsPidt = RunSqlQueryReturn.RunSqlQueryReturn(OStrAdjs, 1)
                        Do While Not RsPidt.EOF
                            ' Cells before the adjustment block are blanked in the same sequence
                            ' the delivery row uses: date, voucher, optional job pair, optional
                            ' tracking, party, item, SrNo parameters, narration, unit, three
                            ' quantities, optional price and amount, and optional process. This
                            ' puts the adjustment values under the Adj columns.
                            tmpsr = 0
                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1
                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1
                            If ReportFilters.Item(14) = "Y" Then
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                            End If

                            If ReportFilters.Item(15) = "Y" Then
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                            End If

                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1

                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1

                            If ConfigParameters.SrNo = 1 Then
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                            ElseIf ConfigParameters.SrNo = 2 Then
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1

                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1

                            ElseIf ConfigParameters.SrNo = 3 Then
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1

                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1

                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1

                            ElseIf ConfigParameters.SrNo = 4 Then
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1

                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1

                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1

                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                            ElseIf ConfigParameters.SrNo = 5 Then
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                            End If


                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1

                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1

                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1
                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1
                            x(tmpsr) = ""
                            tmpsr = tmpsr + 1
                            If ReportFilters.Item(10) = "Y" Then
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                            End If
                            If Rs_Company.EnableProcessManagement = True Then

                                x(tmpsr) = ""
                                tmpsr = tmpsr + 1
                            End If

                            ' The adjustment date uses the same company date-type switch as the
                            ' header and the delivery rows; a NULL writes an empty cell.
                            If Not IsDBNull(RsPidt.Fields("dated").Value) Then

                                If Comp_CompanyDateType = EntryDateType Then
                                    x(tmpsr) = ConvertedEntered(RsPidt.Fields("dated").Value)
                                Else
                                    x(tmpsr) = Format(RsPidt.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                            Else
                                x(tmpsr) = ""
                            End If
                            tmpsr = tmpsr + 1

                            ' The Adj. By cell joins the short name from Vchtype2ShortName and the
                            ' trimmed voucher number with " ; ". A NULL vchno blanks the cell.
                            If Not IsDBNull(RsPidt.Fields("vchno").Value) Then x(tmpsr) = RsMaster1.Vchtype2ShortName(RsPidt.Fields("vchtype").Value) & " ; " & Trim(RsPidt.Fields("vchno").Value) Else x(tmpsr) = ""
                            tmpsr = tmpsr + 1

                            Dim Jworder As Double
                            Jworder = 0
                            ' Adj. Qty shows the negated quantity sum, so -60 appears as 60.
                            ' Jworder is also the divisor for Adj. Price.
                            If Not IsDBNull(RsPidt.Fields("qty").Value) Then Jworder = Fm2(RsPidt.Fields("qty").Value * -1, 2)
                            x(tmpsr) = Fm2(Jworder, 2)
                            If Len(Trim(Throw_Total_Footer(tmpsr))) = 0 Then Throw_Total_Footer(tmpsr) = 0
                            Throw_Total_Footer(tmpsr) = Fm2(Throw_Total_Footer(tmpsr) + Jworder, 2)

                            tmpsr = tmpsr + 1

                            Dim Process As Double
                            Process = 0
                            ' Waste Qty shows the Wqty sum unchanged and is totalled in its own
                            ' footer slot.
                            If Not IsDBNull(RsPidt.Fields("Wqty").Value) Then Process = Fm2(RsPidt.Fields("Wqty").Value, 2)
                            x(tmpsr) = Fm2(Process, 2)
                            If Len(Trim(Throw_Total_Footer(tmpsr))) = 0 Then Throw_Total_Footer(tmpsr) = 0
                            Throw_Total_Footer(tmpsr) = Fm2(Throw_Total_Footer(tmpsr) + Process, 2)
                            tmpsr = tmpsr + 1

                            ' pamt is the negative of the absolute amount: +600 and -600 both give
                            ' -600, and 0 or NULL give 0.
                            If ReportFilters.Item(10) = "Y" Then
                                Dim pamt As Double
                                pamt = 0
                                If Not IsDBNull(RsPidt.Fields("amt").Value) Then
                                    If RsPidt.Fields("amt").Value > 0 Then
                                        pamt = RsPidt.Fields("amt").Value * -1
                                    End If

                                    If RsPidt.Fields("amt").Value < 0 Then
                                        pamt = RsPidt.Fields("amt").Value
                                    End If
                                End If

                                ' Adj. Price is pamt / Jworder, for example -600 / 60 = -10. A
                                ' zero quantity shows 0 instead of dividing.
                                If Jworder <> 0 Then
                                    x(tmpsr) = Fm2(pamt / Jworder, 2)
                                Else
                                    x(tmpsr) = Fm2(0, 2)
                                End If
                                tmpsr = tmpsr + 1

                                x(tmpsr) = Fm2(pamt, 2)
                                If Len(Trim(Throw_Total_Footer(tmpsr))) = 0 Then Throw_Total_Footer(tmpsr) = 0
                                Throw_Total_Footer(tmpsr) = Fm2(Throw_Total_Footer(tmpsr) + pamt, 2)
                                tmpsr = tmpsr + 1
                            End If

                            ' Remarks is the last adjustment cell; a NULL writes an empty string.
                            If Not IsDBNull(RsPidt.Fields("remarks").Value) Then x(tmpsr) = RsPidt.Fields("remarks").Value Else x(tmpsr) = ""
                            tmpsr = tmpsr + 1

                            ' When Op columns exist, OptFld decides how many cells are blanked
                            ' here. The loop that follows then blanks every remaining cell from
                            ' tmpsr to the end, so the Op cells on adjustment rows are empty for
                            ' any OptFld value.
                            If ReportFilters.Item(19) = "Y" Then
                                If OptFld = 1 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 2 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 3 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 4 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 5 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 6 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 7 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 8 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 9 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 10 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 11 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 12 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 13 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 14 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 15 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 16 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 17 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 18 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 19 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                ElseIf OptFld = 20 Then
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                    x(tmpsr) = ""
                                    tmpsr = tmpsr + 1
                                End If
                                ' x is not reset at the start of an adjustment row, so this loop
                                ' is what keeps the delivery row's Op values out of the adjustment
                                ' row.
                                For tmpi As Integer = tmpsr To UBound(x)
                                    x(tmpi) = ""
                                Next
                            End If

                            itm = New ListViewItem(x)
                            ' Adjustment rows carry the same Tag as their delivery row, built from
                            ' the outer recordset's current fields.
                            itm.Tag = "JobWorkOutParaStatementdet;" & RsMaster1.MasterCode2Name(RsAdjp.Fields("mastercode2").Value) & ";" & RsMaster1.MasterCode2Name(RsAdjp.Fields("mastercode1").Value) & ";" & RsMaster1.MasterCode2Name(RsAdjp.Fields("processid").Value) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(10) & ";" & RsAdjp.Fields("refcode").Value & ";" & PARA1 & ";" & PARA2 & ";" & PARA3 & ";" & PARA4 & ";" & PARA5 & ";" & ReportFilters.Item(15) & ";"
                            ' Adjustment rows are red whatever their quantities.
                            itm.ForeColor = Color.Red
                            MastList.Items.Add(itm)
                            ' Advancing the inner cursor here ends the adjustment loop once every
                            ' grouped row has been added.
                            RsPidt.MoveNext()
                        Loop
                    End If

                End If

                ' The outer cursor also advances for rows the pending filter dropped, because this
                ' MoveNext sits outside the criteriaMatched block.
                RsAdjp.MoveNext()
            Loop
        End If

' The normal path and the skipped path both end here. tmpentercnt and reportAbort are set True,
' the progress bar is hidden, and DoEvents processes pending window messages.
ReportEnd:
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
