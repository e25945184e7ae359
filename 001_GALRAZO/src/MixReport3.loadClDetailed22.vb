' Builds a closing-stock report on a form's ListView, broken down by item and by up to five item
' parameters, with opening, in, out and closing quantities and, optionally, amounts, MRP and sale
' prices. The method first picks a parameterconfig row set that decides the parameter column
' labels. For each of those rows it adds columns, fills the header labels, lists the items that
' match the filters, and groups each item's itemparameterdetails rows by parameter combination
' (and by mastercode1 when an MC filter is set). For each combination it runs three aggregate
' queries to get the figures and adds one ListView row. Column totals build up in the caller's
' Throw_Total_Footer array, and the AppGlobals reportAbort and tmpentercnt flags carry the abort
' and finished state to the rest of the form.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class MixReport3
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' ReportFilters is read by position: 0 item scope (ALL, GROUP, ONE, SELECTED, CATEGORY), 1
    ''' group name, 2 item or category name, 3 MC scope, 4 MC group name, 5 MC name, 6 bin scope, 7
    ''' under-MC name, 8 bin name, 9 from date, 10 to date, 11 SQL expression used as the item name,
    ''' 12 unit mode (All, Both, Main, Alternate, other), 13 amounts "Y", 14 MRP "Y", 15 sale prices
    ''' "Y". Throw_Total_Footer is indexed by column position and keeps running totals as text, so
    ''' it must have at least as many slots as there are columns.
    ''' </summary>
    Public Sub loadClDetailed22(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts the parameter-combination rows already shown for the current item, starting at 1,
        ' so the progress bar can show how far through that item's rows the loop has got.
        Dim tmpmixercnt As Integer
        ' Holds a WHERE fragment that leaves out the listed voucher types. Every
        ' itemparameterdetails query below includes it, so the item list, the combination list and
        ' the three figure queries all use the same voucher set.
        Dim gsqlMatchVchTypeInGodwnOS As String
        ' When the refresh box is ticked and the caller's ReportReload flag is already True from
        ' an earlier run, nothing is rebuilt. The method only sets the same end-of-report flags
        ' and hides the progress bar that a normal run leaves at SkipFormPrint, so the form ends
        ' in the same state either way.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' ReportReload is ByRef, so setting it here tells the caller that a build has started. A
        ' later call with the refresh box ticked then takes the early exit above.
        ReportReload = True
        ' Gets the group record that decides whether the selected group (or the item's parent
        ' group) has its own parameter configuration. It is loaded only for the ONE and GROUP
        ' scopes below.
        Dim udtMaster As MasterConfig.udtMasterItemGrp
        LableHading.Text = "Parameterized Closing Stock - Detailed"
        Dim Act_File As String
        ' Removes both rows and columns, because the column set depends on the unit mode, the
        ' amounts flag and the parameter count, and these can change between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Passes the header and footer labels and the footer totals array to the form's shared
        ' header routine before any row adds to Throw_Total_Footer.
        Header_create(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The two lists differ only in voucher type 39. With the job-work transfer setting on,
        ' rows of type 39 are kept in every query, and with it off they are left out.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            gsqlMatchVchTypeInGodwnOS = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            gsqlMatchVchTypeInGodwnOS = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        Header_create(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' For a single item, the code of its parent group is found through MasterCode2ParGrpCode;
        ' for a group scope, the group code comes straight from its name. The type argument is 6
        ' for the item, matching the mastertype=6 used in the item query later, and 5 for the
        ' group.
        If ReportFilters(0) = "ONE" Then
            udtMaster = gFxMaster.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0)))
        ElseIf ReportFilters(0) = "GROUP" Then
            udtMaster = gFxMaster.LoadItemGrpMaster(MasterData.MasterName2Code(CStr(ReportFilters(1)), 5, 0))
        End If
        ' Holds the stock value returned by the costing routines for the current combination. It
        ' is reset for each combination before the figure queries run.
        Dim CostingValue As Double = 0
        ' Builds the query for the parameter configuration. The ALL and SELECTED scopes always
        ' read the itemgrpcode -1 row. The group-based scopes read the -1 row unless their group
        ' has a non-zero ParameterConfigType, in which case they read that group's own row.
        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
            Act_File = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=" & -1
        ElseIf ReportFilters(0) = "GROUP" Then
            ' ParameterConfigType 0 means the group has no configuration of its own, so it falls
            ' back to the same -1 row that the ALL scope uses.
            If udtMaster.ParameterConfigType = 0 Then
                Act_File = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & -1 & ")"
            Else
                Act_File = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 5, 0) & ")"
            End If
        ElseIf ReportFilters(0) = "ONE" Then
            If udtMaster.ParameterConfigType = 0 Then
                Act_File = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & -1 & ")"
            Else
                ' For a single item, the subquery finds the item's parent group in master1, so the
                ' configuration of the group that owns the item is used.
                Act_File = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & ")"
            End If
        ElseIf ReportFilters(0) = "CATEGORY" Then
            If udtMaster.ParameterConfigType = 0 Then
                Act_File = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & -1 & ")"
            Else
                ' For a category, the configuration is taken from the parent groups of every item
                ' in that category. Several groups can match, which gives several configuration
                ' rows and so several passes of the outer loop.
                Act_File = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 121, 0) & "))"
            End If
        End If
        Dim RsTemp As New ADODB.Recordset
        ' The second argument, 1, is passed to every QueryExecutor call in this method. If this
        ' query returns no rows, the outer loop never runs: no columns are added and the list
        ' stays empty apart from the final view settings.
        RsTemp = QueryExecutor.RunSqlQueryReturn(Act_File, 1)
        ' Each configuration row drives one full pass. Columns are added, the header labels are
        ' set, and every matching item is listed. With two rows the columns are added twice and
        ' the items listed twice.
        Do While RsTemp.EOF = False
            ' The item name column exists only for scopes that can list more than one item. For
            ' ONE, the row starts directly with the parameter values, and the row builder below
            ' follows the same rule.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                MastList.Columns.Add("Item Details", 330, System.Windows.Forms.HorizontalAlignment.Left)
            End If
            ' For ALL and SELECTED, the number of parameter columns comes from the global
            ' inventory settings, while the labels p1..p5 still come from the configuration row.
            ' The row builder checks the same setting, so headers and cells line up.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
                ' Each branch adds P1 up to Pn. For example, a count of 3 adds "P1(x)", "P2(y)"
                ' and "P3(z)", where x, y and z are the stored labels. A count outside 1..5 adds
                ' no parameter columns.
                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & RsTemp.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & RsTemp.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & RsTemp.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & RsTemp.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & RsTemp.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P4" & "(" & RsTemp.Fields("p4").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & RsTemp.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & RsTemp.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P4" & "(" & RsTemp.Fields("p4").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P5" & "(" & RsTemp.Fields("p5").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                End If
            Else
                ' For the group-based scopes, the number of parameters comes from the
                ' configuration row itself. The row builder reads the same RsTemp field, so it
                ' relies on RsTemp still being on the same row while the items are listed.
                If RsTemp.Fields("numberofparameter").Value = 1 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                ElseIf RsTemp.Fields("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & RsTemp.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                ElseIf RsTemp.Fields("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & RsTemp.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & RsTemp.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                ElseIf RsTemp.Fields("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & RsTemp.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & RsTemp.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P4" & "(" & RsTemp.Fields("p4").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                ElseIf RsTemp.Fields("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1" & "(" & RsTemp.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & RsTemp.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & RsTemp.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P4" & "(" & RsTemp.Fields("p4").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P5" & "(" & RsTemp.Fields("p5").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                End If
            End If


            ' In "All" mode there are three unit blocks (main, alternate, sub), and each block
            ' repeats one fixed pattern. Any other mode gets a single block. The row builder
            ' writes cells in exactly this order, so any change here needs the same change there.
            If ReportFilters(12) = "All" Then
                'for main unit 
                MastList.Columns.Add("Main Unit", 70, System.Windows.Forms.HorizontalAlignment.Left)
                ' The pattern is: unit name, opening qty, [price, amount], qty in, [avg price,
                ' amount in], qty out, [avg price, amount out], closing qty, [price, closing
                ' amount]. The bracketed pairs appear only when ReportFilters(13) is "Y". That
                ' gives 13 columns per block with amounts, or 5 without.
                MastList.Columns.Add("Op. Qty. (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. In (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg. Price (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. Out (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg. Price (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cl. Qty. (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Cl. Amt. (MU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If

                'for Alt unit
                MastList.Columns.Add("Alt. Unit", 70, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Op. Qty. (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)

                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. In (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg. Price (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. Out (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg. Price (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cl. Qty. (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Cl. Amt. (AU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If

                'for Sub unit 
                MastList.Columns.Add("Sub Unit", 70, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Op. Qty. (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)

                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. In (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg. Price (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. Out (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg. Price (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cl. Qty. (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Cl. Amt. (SU)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
            Else
                ' In any mode other than "All" (including "Both"), a single unit block is used
                ' with unmarked labels. Its cells come from the plain Op_Qty, Qty_In, Qty_Out and
                ' Cl_Qty values.
                MastList.Columns.Add("Unit", 70, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Op. Qty.", 100, System.Windows.Forms.HorizontalAlignment.Right)

                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg. Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg. Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cl. Qty.", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Cl. Amt.", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
            End If
            ' The MRP column appears only when the report asks for it and the inventory settings
            ' keep MRP. The row builder checks the same two conditions before it writes rsP's mrp.
            If ReportFilters(14) = "Y" Then
                If InventorySettings.udtInvParameterDet.MaintainMRP = True Then
                    MastList.Columns.Add("MRP", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
            End If
            ' Sale price columns take their headers from the configured price names. A
            ' NumberofPriceFld of 1 or 2 adds that many columns, and any other value adds all
            ' three.
            If ReportFilters(15) = "Y" Then
                If InventorySettings.udtInvParameterDet.MaintainSalesPrice = True Then
                    If InventorySettings.udtInvParameterDet.NumberofPriceFld = 1 Then
                        MastList.Columns.Add(InventorySettings.udtInvParameterDet.ParameterSalePriceName1, 100, System.Windows.Forms.HorizontalAlignment.Right)
                    ElseIf InventorySettings.udtInvParameterDet.NumberofPriceFld = 2 Then
                        MastList.Columns.Add(InventorySettings.udtInvParameterDet.ParameterSalePriceName1, 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add(InventorySettings.udtInvParameterDet.ParameterSalePriceName2, 100, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(InventorySettings.udtInvParameterDet.ParameterSalePriceName1, 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add(InventorySettings.udtInvParameterDet.ParameterSalePriceName2, 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add(InventorySettings.udtInvParameterDet.ParameterSalePriceName3, 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                End If
            End If


            ' The header shows the start date of the range (ReportFilters(9)) as "As On". The
            ' queries, however, cover the whole range from ReportFilters(9) to ReportFilters(10).
            If AppGlobals.Comp_CompanyDateType = Company_AccountingDateType Then
                Lbl_Header2.Text = "Unit : " & ReportFilters(12) & ", Report Date As On : " & GetDisplayDate(CDate(ReportFilters(9)))
            Else
                Lbl_Header2.Text = "Unit : " & ReportFilters(12) & ", Report Date As On : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
            End If
            ' Describes the item scope in a header label. SELECTED matches none of these branches,
            ' so that label keeps whatever text it already had.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If

            ' Any MC scope other than ALL or GROUP, including ONE and SELECTED, is shown as "MC
            ' Name" with ReportFilters(5).
            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
            End If

            ' Any bin scope other than ALL or "Under MC" is labelled as a single bin. The queries,
            ' however, add a bin filter only for the exact value "ONE", and only when bins are
            ' enabled.
            If ReportFilters(6) = "ALL" Then
                Lbl_Header3.Text = "All Bin"
            ElseIf ReportFilters(6) = "Under MC" Then
                Lbl_Header3.Text = "Under MC Name : " & ReportFilters(7)
            Else
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(8)
            End If

            ' TempMod is the column cursor for the row being built. Every cell written to
            ' Item_Details (41 slots, index 0..40) and every footer total at
            ' Throw_Total_Footer(TempMod) uses it, so a cell's index is its column number.
            Dim TempMod As Integer = 0
            Dim Maincol As String = ""
            'initilizing the string for keeping item paramerter details
            Dim Item_Details(40) As String


            ' Starts at -1 so that the first row shown always differs from it and prints the item
            ' name.
            Dim LastItemCode As Long = -1
            ' The M_, A_ and S_ variables hold main, alternate and sub unit figures for "All" and
            ' "Both" modes. The plain names hold the one selected unit's figures for the other
            ' modes. Only one family is filled in any run.
            Dim M_Qty_In As Double = 0
            Dim A_Qty_In As Double = 0
            Dim S_Qty_In As Double = 0
            Dim Qty_In As Double = 0

            Dim M_Op_Qty As Double = 0
            Dim A_Op_Qty As Double = 0
            Dim S_Op_Qty As Double = 0
            Dim Op_Qty As Double = 0

            Dim M_Qty_Out As Double = 0
            Dim A_Qty_Out As Double = 0
            Dim S_Qty_Out As Double = 0
            Dim Qty_Out As Double = 0

            Dim M_Cl_Qty As Double = 0
            Dim A_Cl_Qty As Double = 0
            Dim S_Cl_Qty As Double = 0
            Dim Cl_Qty As Double = 0

            ' Decides whether a row is shown: a combination whose closing quantity is zero is
            ' skipped, so nothing is added to the list or to the footer totals for it.
            Dim TotalClQty As Double = 0

            ' Sums of v5 for the opening, in and out rows of the current combination. They feed
            ' the amount and average-price cells.
            Dim InAmt As Double = 0
            Dim OutAmt As Double = 0
            Dim OpAmt As Double = 0

            ' Adds a scalar subquery for each unit name (master1 columns v1, v4, v8) to the item
            ' query. The column names munit/aunit/sunit or unit that it produces are the ones read
            ' when the row is built.
            Dim GdnStr As String = ""
            Dim MCQuery As String
            MCQuery = ""
            ' Seeded with -1 so the comma list is never empty. For example, voucher codes 7 and 9
            ' give "-1,7,9".
            Dim TQry As String = "-1"
            Dim RsT As New ADODB.Recordset
            ' Selects vouchers with the listed adjrectype and vchtype values dated on or before
            ' the end date. The same adjrectype and vchtype pair is also used in the NOT IN
            ' subqueries that leave these vouchers out of every figure query.
            Dim SelectVchTrnfRcptAfterGdnOSDate As String = "select vchcode from tran2 where adjrectype in(" & 25 & "," & 8 & ") and vchtype in(" & 9 & "," & 2 & ") and dated<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & " "
            RsT = QueryExecutor.RunSqlQueryReturn(SelectVchTrnfRcptAfterGdnOSDate, 1)
            Do While RsT.EOF = False
                TQry = TQry & "," & RsT.Fields("vchcode").Value
                RsT.MoveNext()
            Loop
            ' When an MC filter is active, mastercode1 is added to the combination query's select
            ' and group by. Each combination is then split per MC, and the figure queries below
            ' are narrowed to that row's MC.
            If ReportFilters(3) = "ALL" Then
                MCQuery = ""
            Else
                MCQuery = ",mastercode1"
            End If
            ' "All" and "Both" return three sums (main, alternate, sub) named mqty1/aqty1/sqty1.
            ' The other modes return one sum named qty1. The readers below pick field names by the
            ' same test.
            If ReportFilters(12) = "All" Or ReportFilters(12) = "Both" Then
                Maincol = "sum(Mainqty) as mqty1,sum(Altqty) as aqty1,sum(Subqty) as sqty1,"
                GdnStr = "(select v1 from master1 as m where m.code=master1.code) as munit,(select v4 from master1 as m where m.code=master1.code) as aunit,(select v8 from master1 as m where m.code=master1.code) as sunit,"
            ElseIf ReportFilters(12) = "Main" Then
                Maincol = "sum(Mainqty) as qty1,"
                GdnStr = "(select v1 from master1 as m where m.code=master1.code) as unit,"
            ElseIf ReportFilters(12) = "Alternate" Then
                Maincol = "sum(Altqty) as qty1,"
                GdnStr = "(select v4 from master1 as m where m.code=master1.code) as unit,"
            Else
                Maincol = "sum(Subqty) as qty1,"
                GdnStr = "(select v8 from master1 as m where m.code=master1.code) as unit,"
            End If
            ' Lists active items: mastertype 6 with b6 = -1. ReportFilters(11) is placed into the
            ' SQL as-is as the Iname column, so it must be a valid column expression on master1.
            Dim Str As String = "select code," & GdnStr & ReportFilters(11) & " as Iname from master1 where mastertype=6 and b6=-1"
            If ReportFilters(0) = "ALL" Then
                Str = Str & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The text from GetSubOfGrp is followed directly by "-1". It is expected to end
                ' with a comma or be empty, in which case the clause becomes "in (-1)".
                Str = Str & " and code in (select code from master1 where parentgrp in (" & GetSubOfGrp(CStr(ReportFilters(1))) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                Str = Str & " and code = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' For SELECTED, the item codes come from AppGlobals.TempSelectedItem. It must hold
                ' a comma-separated list of codes for this clause to be valid SQL.
                Str = Str & " and code in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Str = Str & " and code in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 121, 0) & "))"
            End If
            Dim rsI As New ADODB.Recordset
            Dim CostingDate As Date
            rsI = QueryExecutor.RunSqlQueryReturn(Str, 1)
            ' If the item query finds nothing, this configuration pass ends with only its columns
            ' and header labels set.
            If rsI.RecordCount > 0 Then
                Do While rsI.EOF = False

                    ' The two branches build the same combination query with different SQL syntax.
                    ' This branch uses the FIRST() aggregate to pick one sale price per group, and
                    ' the other uses first_value window functions inside a derived table.
                    If gUseAccountModel = "Acc_Model" Then
                        ' The costing date is the report's end date. In this branch it goes
                        ' through GetDateFormat and back through CDate, while the other branch
                        ' converts ReportFilters(10) directly.
                        CostingDate = CDate(GetDateFormat(CDate(ReportFilters(10)), 0, False))
                        ' One row per distinct para1..para5 and mrp (and mastercode1 when MCQuery
                        ' is set) for the current item. It keeps the voucher-type rule and leaves
                        ' out the excluded transfer vouchers.
                        Str = "select para1,para2,para3,para4,para5,mrp" & MCQuery & ",first(saleprice1) as saleprice11,first(saleprice2) as saleprice21,first(saleprice3) as saleprice31 from itemparameterdetails where " & gsqlMatchVchTypeInGodwnOS & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and itemcode=" & rsI.Fields("code").Value & " "
                        ' Both ends of the range are inclusive. The same from/to bounds appear in
                        ' every figure query, so the opening, in and out sums cover the same
                        ' period as the combination list.
                        Str = Str & " and vchdate>=" & GetDateFormat(CDate(ReportFilters(9)), 0, False) & " and vchdate<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & ""
                        ' Bin filters apply only when bins are enabled. "Under MC" narrows by
                        ' mastercode1 to the named MC (type 11), and "ONE" narrows by Bincode
                        ' (type 130). Any other value adds nothing.
                        If InventorySettings.EnableBin = True Then
                            If ReportFilters(6) = "ALL" Then
                                Str = Str & ""
                            ElseIf ReportFilters(6) = "Under MC" Then
                                Str = Str & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0) & " "
                            ElseIf ReportFilters(6) = "ONE" Then
                                Str = Str & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0) & " "
                            End If
                        End If

                        ' The MC filter here decides which combinations appear. The figure queries
                        ' later do not repeat it. They rely instead on mastercode1 from each rsP
                        ' row, which exists only when the MC scope is not ALL.
                        If ReportFilters(3) = "ALL" Then
                            Str = Str & ""
                        ElseIf ReportFilters(3) = "GROUP" Then
                            Str = Str & " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & GetSubOfMCGrp(CStr(ReportFilters(4))) & "-1))"
                        ElseIf ReportFilters(3) = "ONE" Then
                            ' Single quotes in the MC name are doubled so the value stays inside
                            ' the SQL literal; for example, Bay's becomes Bay''s. The MC matches
                            ' on either its name or its alias.
                            Str = Str & " and mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )"
                        ElseIf ReportFilters(3) = "SELECTED" Then
                            Str = Str & " and mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
                        End If
                        ' Grouping by the parameters, mrp and optionally mastercode1 gives one row
                        ' for each distinct stock combination of the item.
                        Str = Str & " group by para1,para2,para3,para4,para5,mrp" & MCQuery & ""
                    Else
                        CostingDate = CDate(ReportFilters(10))
                        ' first_value over each partition gives every row of the partition the
                        ' same sale prices. The inner query then groups by those computed prices
                        ' as well, so each combination still ends up as a single row.
                        Str = "select para1,para2,para3,para4,para5,mrp" & MCQuery & ",saleprice11,saleprice21,saleprice31 from(select para1,para2,para3,para4,para5,mrp" & MCQuery & ",first_value(saleprice1) over (partition by para1,para2,para3,para4,para5,mrp" & MCQuery & " order by para1,para2,para3,para4,para5,mrp) as saleprice11,first_value(saleprice2) over (partition by para1,para2,para3,para4,para5,mrp" & MCQuery & " order by para1,para2,para3,para4,para5,mrp) as saleprice21,first_value(saleprice3) over (partition by para1,para2,para3,para4,para5,mrp" & MCQuery & " order by para1,para2,para3,para4,para5,mrp) as saleprice31 from itemparameterdetails where " & gsqlMatchVchTypeInGodwnOS & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and itemcode=" & rsI.Fields("code").Value & " "
                        Str = Str & " and vchdate>=" & GetDateFormat(CDate(ReportFilters(9)), 0, False) & " and vchdate<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & ""
                        If InventorySettings.EnableBin = True Then
                            If ReportFilters(6) = "ALL" Then
                                Str = Str & ""
                            ElseIf ReportFilters(6) = "Under MC" Then
                                Str = Str & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0) & " "
                            ElseIf ReportFilters(6) = "ONE" Then
                                Str = Str & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0) & " "
                            End If
                        End If

                        If ReportFilters(3) = "ALL" Then
                            Str = Str & ""
                        ElseIf ReportFilters(3) = "GROUP" Then
                            Str = Str & " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & GetSubOfMCGrp(CStr(ReportFilters(4))) & "-1))"
                        ElseIf ReportFilters(3) = "ONE" Then
                            Str = Str & " and mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )"
                        ElseIf ReportFilters(3) = "SELECTED" Then
                            Str = Str & " and mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
                        End If
                        ' The inner GROUP BY includes the raw sale prices and the outer one the
                        ' computed ones. Rows that differ only in sale price fold back into one
                        ' row per combination.
                        Str = Str & " group by para1,para2,para3,para4,para5,mrp" & MCQuery & ",saleprice1,saleprice2,saleprice3) as v group by para1,para2,para3,para4,para5,mrp" & MCQuery & ",saleprice11,saleprice21,saleprice31"
                    End If


                    Dim rsP As New ADODB.Recordset
                    ' Holds the combinations for the current item. Each rsP row becomes at most
                    ' one ListView row.
                    rsP = QueryExecutor.RunSqlQueryReturn(Str, 1)
                    ' The counter restarts for each item, so the progress bar runs from low to
                    ' full once per item, not once over the whole report.
                    tmpmixercnt = 1
                    Do While rsP.EOF = False
                        ' The abort flag is global and is checked once per combination. A set flag
                        ' jumps straight to SkipFormPrint, which keeps the rows already added and
                        ' still applies the view settings and end flags.
                        If AppGlobals.reportAbort = True Then
                            GoTo SkipFormPrint
                        End If
                        ' With 4 combinations the bar reads 25, 50, 75 and 100. With Option Strict
                        ' Off, a fractional result such as 66.67 is rounded when assigned to the
                        ' integer Value.
                        PrgressBar.Value = (tmpmixercnt / rsP.RecordCount) * 100
                        tmpmixercnt = tmpmixercnt + 1

                        ' All totals are cleared for each combination. A figure query that returns
                        ' NULL then leaves its value at zero instead of carrying over the last
                        ' combination's figure.
                        M_Qty_In = 0
                        A_Qty_In = 0
                        S_Qty_In = 0
                        Qty_In = 0

                        M_Op_Qty = 0
                        A_Op_Qty = 0
                        S_Op_Qty = 0
                        Op_Qty = 0

                        M_Qty_Out = 0
                        A_Qty_Out = 0
                        S_Qty_Out = 0
                        Qty_Out = 0

                        M_Cl_Qty = 0
                        A_Cl_Qty = 0
                        S_Cl_Qty = 0
                        Cl_Qty = 0

                        CostingValue = 0

                        OpAmt = 0
                        InAmt = 0
                        OutAmt = 0

                        Dim tstr As String
                        ' An empty MCQuery means the MC scope is ALL. Each combination then stands
                        ' for the item's stock across all MCs, and the figure queries filter only
                        ' by item, parameters, dates, voucher rules and bin.
                        If Len(MCQuery) = 0 Then
                            tstr = "select " & Maincol & "sum(v5) as amtin "
                            ' Opening stock is the sum of rows with vchcode 0 for this item and
                            ' parameter set. Parameter values are matched as quoted text, with
                            ' their quotes doubled, and rectype 16 rows are left out.
                            tstr = tstr & " from itemparameterdetails where vchcode=0 and itemcode=" & rsI.Fields("code").Value & " and para1='" & Replace(rsP.Fields("para1").Value & "", "'", "''") & "' and para2='" & Replace(rsP.Fields("para2").Value & "", "'", "''") & "' and para3='" & Replace(rsP.Fields("para3").Value & "", "'", "''") & "' and para4='" & Replace(rsP.Fields("para4").Value & "", "'", "''") & "' and para5='" & Replace(rsP.Fields("para5").Value & "", "'", "''") & "' and " & gsqlMatchVchTypeInGodwnOS & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and rectype<>16 "
                            tstr = tstr & " and vchdate>=" & GetDateFormat(CDate(ReportFilters(9)), 0, False) & " and vchdate<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & ""
                            If InventorySettings.EnableBin = True Then
                                If ReportFilters(6) = "ALL" Then
                                    tstr = tstr & ""
                                ElseIf ReportFilters(6) = "Under MC" Then
                                    tstr = tstr & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0) & " "
                                ElseIf ReportFilters(6) = "ONE" Then
                                    tstr = tstr & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0) & " "
                                End If
                            End If
                            Dim rsT2com As New ADODB.Recordset
                            rsT2com = QueryExecutor.RunSqlQueryReturn(tstr, 1)
                            ' With no matching rows, SUM returns NULL and the opening figures stay
                            ' 0. The mqty1 null test guards aqty1 and sqty1 as well, since all
                            ' three are sums over the same rows.
                            If rsT2com.RecordCount > 0 Then
                                If ReportFilters(12) = "All" Or ReportFilters(12) = "Both" Then
                                    If Not IsDBNull(rsT2com.Fields.Item("mqty1").Value) Then
                                        M_Op_Qty = rsT2com.Fields.Item("mqty1").Value
                                        A_Op_Qty = rsT2com.Fields.Item("aqty1").Value
                                        S_Op_Qty = rsT2com.Fields.Item("sqty1").Value
                                    End If
                                Else
                                    If Not IsDBNull(rsT2com.Fields.Item("qty1").Value) Then
                                        Op_Qty = rsT2com.Fields.Item("qty1").Value
                                    End If
                                End If

                                If Not IsDBNull(rsT2com.Fields.Item("amtin").Value) Then
                                    OpAmt = rsT2com.Fields.Item("amtin").Value
                                End If
                            End If
                            ' Quantity in is the sum of rows whose mainqty is zero or positive.
                            ' The direction is always judged by mainqty, even when the alternate
                            ' or sub unit column is the one being summed.
                            tstr = "select " & Maincol & "sum(v5) as amtin "
                            tstr = tstr & " from itemparameterdetails where mainqty>=0 and itemcode=" & rsI.Fields("code").Value & " and para1='" & Replace(rsP.Fields("para1").Value & "", "'", "''") & "' and para2='" & Replace(rsP.Fields("para2").Value & "", "'", "''") & "' and para3='" & Replace(rsP.Fields("para3").Value & "", "'", "''") & "' and para4='" & Replace(rsP.Fields("para4").Value & "", "'", "''") & "' and para5='" & Replace(rsP.Fields("para5").Value & "", "'", "''") & "' and " & gsqlMatchVchTypeInGodwnOS & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and rectype<>16 "
                            tstr = tstr & " and vchdate>=" & GetDateFormat(CDate(ReportFilters(9)), 0, False) & " and vchdate<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & ""
                            If InventorySettings.EnableBin = True Then
                                If ReportFilters(6) = "ALL" Then
                                    tstr = tstr & ""
                                ElseIf ReportFilters(6) = "Under MC" Then
                                    tstr = tstr & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0) & " "
                                ElseIf ReportFilters(6) = "ONE" Then
                                    tstr = tstr & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0) & " "
                                End If
                            End If
                            Dim rsT2com1 As New ADODB.Recordset
                            rsT2com1 = QueryExecutor.RunSqlQueryReturn(tstr, 1)
                            If rsT2com1.RecordCount > 0 Then
                                If ReportFilters(12) = "All" Or ReportFilters(12) = "Both" Then
                                    If Not IsDBNull(rsT2com1.Fields.Item("mqty1").Value) Then
                                        M_Qty_In = rsT2com1.Fields.Item("mqty1").Value
                                        A_Qty_In = rsT2com1.Fields.Item("aqty1").Value
                                        S_Qty_In = rsT2com1.Fields.Item("sqty1").Value
                                    End If
                                Else
                                    If Not IsDBNull(rsT2com1.Fields.Item("qty1").Value) Then
                                        Qty_In = rsT2com1.Fields.Item("qty1").Value
                                    End If
                                End If

                                If Not IsDBNull(rsT2com1.Fields.Item("amtin").Value) Then
                                    InAmt = rsT2com1.Fields.Item("amtin").Value
                                End If
                            End If

                            ' Quantity out is the sum of rows whose mainqty is negative, so the
                            ' main-unit out figure is negative or zero. The row builder flips its
                            ' sign for display.
                            tstr = "select " & Maincol & "sum(v5) as amtin "
                            tstr = tstr & " from itemparameterdetails where mainqty<0 and itemcode=" & rsI.Fields("code").Value & " and para1='" & Replace(rsP.Fields("para1").Value & "", "'", "''") & "' and para2='" & Replace(rsP.Fields("para2").Value & "", "'", "''") & "' and para3='" & Replace(rsP.Fields("para3").Value & "", "'", "''") & "' and para4='" & Replace(rsP.Fields("para4").Value & "", "'", "''") & "' and para5='" & Replace(rsP.Fields("para5").Value & "", "'", "''") & "' and " & gsqlMatchVchTypeInGodwnOS & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and rectype<>16 "
                            tstr = tstr & " and vchdate>=" & GetDateFormat(CDate(ReportFilters(9)), 0, False) & " and vchdate<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & ""
                            If InventorySettings.EnableBin = True Then
                                If ReportFilters(6) = "ALL" Then
                                    tstr = tstr & ""
                                ElseIf ReportFilters(6) = "Under MC" Then
                                    tstr = tstr & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0) & " "
                                ElseIf ReportFilters(6) = "ONE" Then
                                    tstr = tstr & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0) & " "
                                End If
                            End If
                            Dim rsT2com2 As New ADODB.Recordset
                            rsT2com2 = QueryExecutor.RunSqlQueryReturn(tstr, 1)
                            If rsT2com2.RecordCount > 0 Then
                                If ReportFilters(12) = "All" Or ReportFilters(12) = "Both" Then
                                    If Not IsDBNull(rsT2com2.Fields.Item("mqty1").Value) Then
                                        M_Qty_Out = rsT2com2.Fields.Item("mqty1").Value
                                        A_Qty_Out = rsT2com2.Fields.Item("aqty1").Value
                                        S_Qty_Out = rsT2com2.Fields.Item("sqty1").Value
                                    End If
                                Else
                                    If Not IsDBNull(rsT2com2.Fields.Item("qty1").Value) Then
                                        Qty_Out = rsT2com2.Fields.Item("qty1").Value
                                    End If
                                End If


                                If Not IsDBNull(rsT2com2.Fields.Item("amtin").Value) Then
                                    OutAmt = rsT2com2.Fields.Item("amtin").Value
                                End If
                            End If
                            ' The three aggregate recordsets are closed once their values have
                            ' been copied into the local variables. rsP and rsI stay open because
                            ' the loops still use them.
                            rsT2com.Close()
                            rsT2com1.Close()
                            rsT2com2.Close()

                            ' The closing quantity adds the signed parts. For example, opening 10,
                            ' in 5 and out -3 give closing 12.
                            M_Cl_Qty = M_Op_Qty + M_Qty_In + M_Qty_Out
                            A_Cl_Qty = A_Op_Qty + A_Qty_In + A_Qty_Out
                            S_Cl_Qty = S_Op_Qty + S_Qty_In + S_Qty_Out
                            Cl_Qty = Op_Qty + Qty_In + Qty_Out

                            ' Without an MC split, the stock value comes from the costing routine
                            ' that takes no MC, using the item code, the end date and the five
                            ' parameter values. The trailing constant arguments are passed the
                            ' same way in every costing call here.
                            CostingValue = MasterData.ItemParamCostingValueWithoutMC(CLng(rsI.Fields("code").Value), CostingDate, 0, CStr(rsP.Fields("para1").Value), CStr(rsP.Fields("para2").Value), CStr(rsP.Fields("para3").Value), CStr(rsP.Fields("para4").Value), CStr(rsP.Fields("para5").Value), 0, "", "", "", "", "", "", "", "", "", "")
                        Else
                            ' With an MC split, each figure query also filters on this
                            ' combination's mastercode1. Opening, in and out are then per MC,
                            ' matching the MC column in rsP.
                            tstr = "select " & Maincol & "sum(v5) as amtin "
                            tstr = tstr & " from itemparameterdetails where vchcode=0 and mastercode1=" & rsP.Fields("mastercode1").Value & " and itemcode=" & rsI.Fields("code").Value & " and para1='" & Replace(rsP.Fields("para1").Value & "", "'", "''") & "' and para2='" & Replace(rsP.Fields("para2").Value & "", "'", "''") & "' and para3='" & Replace(rsP.Fields("para3").Value & "", "'", "''") & "' and para4='" & Replace(rsP.Fields("para4").Value & "", "'", "''") & "' and para5='" & Replace(rsP.Fields("para5").Value & "", "'", "''") & "' and " & gsqlMatchVchTypeInGodwnOS & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and rectype<>16 "
                            tstr = tstr & " and vchdate>=" & GetDateFormat(CDate(ReportFilters(9)), 0, False) & " and vchdate<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & ""
                            If InventorySettings.EnableBin = True Then
                                If ReportFilters(6) = "ALL" Then
                                    tstr = tstr & ""
                                ElseIf ReportFilters(6) = "Under MC" Then
                                    tstr = tstr & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0) & " "
                                ElseIf ReportFilters(6) = "ONE" Then
                                    tstr = tstr & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0) & " "
                                End If
                            End If
                            Dim rsT2com As New ADODB.Recordset
                            rsT2com = QueryExecutor.RunSqlQueryReturn(tstr, 1)
                            If rsT2com.RecordCount > 0 Then
                                ' An aggregate query without GROUP BY returns exactly one row, so
                                ' this loop runs once. The loop form just reads that single row.
                                Do While rsT2com.EOF = False
                                    If ReportFilters(12) = "All" Or ReportFilters(12) = "Both" Then
                                        If Not IsDBNull(rsT2com.Fields.Item("mqty1").Value) Then
                                            M_Op_Qty = rsT2com.Fields.Item("mqty1").Value
                                            A_Op_Qty = rsT2com.Fields.Item("aqty1").Value
                                            S_Op_Qty = rsT2com.Fields.Item("sqty1").Value
                                        End If
                                    Else
                                        If Not IsDBNull(rsT2com.Fields.Item("qty1").Value) Then
                                            Op_Qty = rsT2com.Fields.Item("qty1").Value
                                        End If
                                    End If

                                    If Not IsDBNull(rsT2com.Fields.Item("amtin").Value) Then
                                        OpAmt = rsT2com.Fields.Item("amtin").Value
                                    End If
                                    ' The costing call is repeated in each of the three loops with
                                    ' the same arguments, including the row's MC. The last call
                                    ' sets CostingValue, and it receives the same inputs as the
                                    ' first.
                                    CostingValue = MasterData.ItemParamCostingValue(CLng(rsI.Fields("code").Value), CLng(rsP.Fields("mastercode1").Value), CostingDate, 0, CStr(rsP.Fields("para1").Value), CStr(rsP.Fields("para2").Value), CStr(rsP.Fields("para3").Value), CStr(rsP.Fields("para4").Value), CStr(rsP.Fields("para5").Value), 0, "", "", "", "", "", "", "", "", "", "")
                                    rsT2com.MoveNext()
                                Loop
                            End If
                            tstr = "select " & Maincol & "sum(v5) as amtin "
                            tstr = tstr & " from itemparameterdetails where mainqty>=0 and mastercode1=" & rsP.Fields("mastercode1").Value & " and itemcode=" & rsI.Fields("code").Value & " and para1='" & Replace(rsP.Fields("para1").Value & "", "'", "''") & "' and para2='" & Replace(rsP.Fields("para2").Value & "", "'", "''") & "' and para3='" & Replace(rsP.Fields("para3").Value & "", "'", "''") & "' and para4='" & Replace(rsP.Fields("para4").Value & "", "'", "''") & "' and para5='" & Replace(rsP.Fields("para5").Value & "", "'", "''") & "' and " & gsqlMatchVchTypeInGodwnOS & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and rectype<>16 "
                            tstr = tstr & " and vchdate>=" & GetDateFormat(CDate(ReportFilters(9)), 0, False) & " and vchdate<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & ""
                            If InventorySettings.EnableBin = True Then
                                If ReportFilters(6) = "ALL" Then
                                    tstr = tstr & ""
                                ElseIf ReportFilters(6) = "Under MC" Then
                                    tstr = tstr & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0) & " "
                                ElseIf ReportFilters(6) = "ONE" Then
                                    tstr = tstr & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0) & " "
                                End If
                            End If
                            Dim rsT2com1 As New ADODB.Recordset
                            rsT2com1 = QueryExecutor.RunSqlQueryReturn(tstr, 1)
                            If rsT2com1.RecordCount > 0 Then
                                Do While rsT2com1.EOF = False
                                    If ReportFilters(12) = "All" Or ReportFilters(12) = "Both" Then
                                        If Not IsDBNull(rsT2com1.Fields.Item("mqty1").Value) Then
                                            M_Qty_In = rsT2com1.Fields.Item("mqty1").Value
                                            A_Qty_In = rsT2com1.Fields.Item("aqty1").Value
                                            S_Qty_In = rsT2com1.Fields.Item("sqty1").Value
                                        End If
                                    Else
                                        If Not IsDBNull(rsT2com1.Fields.Item("qty1").Value) Then
                                            Qty_In = rsT2com1.Fields.Item("qty1").Value
                                        End If
                                    End If

                                    If Not IsDBNull(rsT2com1.Fields.Item("amtin").Value) Then
                                        InAmt = rsT2com1.Fields.Item("amtin").Value
                                    End If
                                    CostingValue = MasterData.ItemParamCostingValue(CLng(rsI.Fields("code").Value), CLng(rsP.Fields("mastercode1").Value), CostingDate, 0, CStr(rsP.Fields("para1").Value), CStr(rsP.Fields("para2").Value), CStr(rsP.Fields("para3").Value), CStr(rsP.Fields("para4").Value), CStr(rsP.Fields("para5").Value), 0, "", "", "", "", "", "", "", "", "", "")
                                    rsT2com1.MoveNext()
                                Loop
                            End If
                            tstr = "select " & Maincol & "sum(v5) as amtin "
                            tstr = tstr & " from itemparameterdetails where mainqty<0 and mastercode1=" & rsP.Fields("mastercode1").Value & " and itemcode=" & rsI.Fields("code").Value & " and para1='" & Replace(rsP.Fields("para1").Value & "", "'", "''") & "' and para2='" & Replace(rsP.Fields("para2").Value & "", "'", "''") & "' and para3='" & Replace(rsP.Fields("para3").Value & "", "'", "''") & "' and para4='" & Replace(rsP.Fields("para4").Value & "", "'", "''") & "' and para5='" & Replace(rsP.Fields("para5").Value & "", "'", "''") & "' and " & gsqlMatchVchTypeInGodwnOS & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and rectype<>16 "
                            tstr = tstr & " and vchdate>=" & GetDateFormat(CDate(ReportFilters(9)), 0, False) & " and vchdate<=" & GetDateFormat(CDate(ReportFilters(10)), 0, False) & ""
                            If InventorySettings.EnableBin = True Then
                                If ReportFilters(6) = "ALL" Then
                                    tstr = tstr & ""
                                ElseIf ReportFilters(6) = "Under MC" Then
                                    tstr = tstr & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0) & " "
                                ElseIf ReportFilters(6) = "ONE" Then
                                    tstr = tstr & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0) & " "
                                End If
                            End If
                            Dim rsT1com1 As New ADODB.Recordset
                            rsT1com1 = QueryExecutor.RunSqlQueryReturn(tstr, 1)
                            If rsT1com1.RecordCount > 0 Then
                                Do While rsT1com1.EOF = False
                                    If ReportFilters(12) = "All" Or ReportFilters(12) = "Both" Then
                                        If Not IsDBNull(rsT1com1.Fields.Item("mqty1").Value) Then
                                            M_Qty_Out = rsT1com1.Fields.Item("mqty1").Value
                                            A_Qty_Out = rsT1com1.Fields.Item("aqty1").Value
                                            S_Qty_Out = rsT1com1.Fields.Item("sqty1").Value
                                        End If
                                    Else
                                        If Not IsDBNull(rsT1com1.Fields.Item("qty1").Value) Then
                                            Qty_Out = rsT1com1.Fields.Item("qty1").Value
                                        End If
                                    End If


                                    If Not IsDBNull(rsT1com1.Fields.Item("amtin").Value) Then
                                        OutAmt = rsT1com1.Fields.Item("amtin").Value
                                    End If
                                    CostingValue = MasterData.ItemParamCostingValue(CLng(rsI.Fields("code").Value), CLng(rsP.Fields("mastercode1").Value), CostingDate, 0, CStr(rsP.Fields("para1").Value), CStr(rsP.Fields("para2").Value), CStr(rsP.Fields("para3").Value), CStr(rsP.Fields("para4").Value), CStr(rsP.Fields("para5").Value), 0, "", "", "", "", "", "", "", "", "", "")
                                    rsT1com1.MoveNext()
                                Loop
                            End If
                            ' rsT1com1 holds the out figures in this branch. It is closed together
                            ' with the opening and in recordsets.
                            rsT2com.Close()
                            rsT2com1.Close()
                            rsT1com1.Close()

                            M_Cl_Qty = M_Op_Qty + M_Qty_In + M_Qty_Out
                            A_Cl_Qty = A_Op_Qty + A_Qty_In + A_Qty_Out
                            S_Cl_Qty = S_Op_Qty + S_Qty_In + S_Qty_Out
                            Cl_Qty = Op_Qty + Qty_In + Qty_Out
                        End If
                        ' Row visibility follows the main-unit closing quantity in "All" and
                        ' "Both" modes. The other modes use the single unit's closing quantity.
                        If ReportFilters(12) = "All" Or ReportFilters(12) = "Both" Then
                            TotalClQty = M_Cl_Qty
                        Else
                            TotalClQty = Cl_Qty
                        End If
                        ' Only slots 0 to 15 are blanked here. Each shown row writes its own cells
                        ' from slot 0 up to its last column anyway.
                        Item_Details(0) = ""
                        Item_Details(1) = ""
                        Item_Details(2) = ""
                        Item_Details(3) = ""
                        Item_Details(4) = ""
                        Item_Details(5) = ""
                        Item_Details(6) = ""
                        Item_Details(7) = ""
                        Item_Details(8) = ""
                        Item_Details(9) = ""
                        Item_Details(10) = ""
                        Item_Details(11) = ""
                        Item_Details(12) = ""
                        Item_Details(13) = ""
                        Item_Details(14) = ""
                        Item_Details(15) = ""

                        TempMod = 0
                        ' A zero closing quantity skips the row entirely. Its quantities are not
                        ' shown and are not added to the footer totals, and LastItemCode is left
                        ' unchanged.
                        If TotalClQty <> 0 Then
                            ' put the item name only when the item code changes
                            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                                ' The item name appears only on the first shown row of each item.
                                ' For example, item 101 with two non-zero combinations shows its
                                ' name on the first row and a blank cell on the second, so the
                                ' column positions stay the same.
                                If LastItemCode <> rsI.Fields("code").Value Then
                                    Item_Details(TempMod) = rsI.Fields("Iname").Value
                                    TempMod = TempMod + 1
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1
                                End If
                                LastItemCode = rsI.Fields("code").Value
                            End If
                            ' Parameter codes are turned into display names. The number of cells
                            ' written follows the same rule that was used to add the parameter
                            ' columns.
                            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
                                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para2").Value)
                                    TempMod = TempMod + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para2").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para3").Value)
                                    TempMod = TempMod + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para2").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para3").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para4").Value)
                                    TempMod = TempMod + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para2").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para3").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para4").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para5").Value)
                                    TempMod = TempMod + 1
                                End If
                            Else
                                ' RsTemp is still on the configuration row that built the columns,
                                ' because the items are listed inside that row's pass. Its
                                ' numberofparameter therefore matches the header count.
                                If RsTemp.Fields("numberofparameter").Value = 1 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                ElseIf RsTemp.Fields("numberofparameter").Value = 2 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para2").Value)
                                    TempMod = TempMod + 1
                                ElseIf RsTemp.Fields("numberofparameter").Value = 3 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para2").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para3").Value)
                                    TempMod = TempMod + 1
                                ElseIf RsTemp.Fields("numberofparameter").Value = 4 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para2").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para3").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para4").Value)
                                    TempMod = TempMod + 1
                                ElseIf RsTemp.Fields("numberofparameter").Value = 5 Then
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para1").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para2").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para3").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para4").Value)
                                    TempMod = TempMod + 1
                                    Item_Details(TempMod) = MasterData.MasterParameterCode2Name(rsP.Fields("para5").Value)
                                    TempMod = TempMod + 1
                                End If
                            End If

                            ' In "All" mode, the main-unit name comes from the munit code, and
                            ' then opening, in, out and closing cells follow in the same order as
                            ' the column headers.
                            If ReportFilters(12) = "All" Then
                                '''''''''''''''''''''''''Start of Main Unit'''''''''''''''''''''''
                                Item_Details(TempMod) = MasterData.MasterCode2Name(CLng(rsI.Fields("munit").Value))
                                TempMod = TempMod + 1

                                ' Writes the opening quantity and adds it to the footer total for
                                ' the same column index. The alternate and sub blocks repeat this
                                ' for their own columns.
                                If Not IsDBNull(M_Op_Qty) Then
                                    Item_Details(TempMod) = FormatDecimal(M_Op_Qty, 2)
                                    ' A footer slot that is blank or whitespace starts at 0. The
                                    ' total is kept as formatted text and parsed again each time;
                                    ' for example, "12.50" plus 3 is stored as "15.50".
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + M_Op_Qty, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        ' The price is amount divided by quantity; for example,
                                        ' OpAmt 500 over 25 units gives 20.00. A zero quantity
                                        ' gives a Double NaN or infinity instead of an exception,
                                        ' and FormatDecimal receives that value.
                                        Item_Details(TempMod) = FormatDecimal(OpAmt / M_Op_Qty, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(OpAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + OpAmt, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                ' Writes the quantity in, which is already zero or positive, and
                                ' adds it to this column's footer total.
                                If Not IsDBNull(M_Qty_In) Then
                                    Item_Details(TempMod) = FormatDecimal(M_Qty_In, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + M_Qty_In, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        ' The average price in is InAmt divided by the quantity
                                        ' in; for example, 300 over 15 gives 20.00.
                                        Item_Details(TempMod) = FormatDecimal(InAmt / M_Qty_In, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(InAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + InAmt, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                ' The out figure is negative, so it is multiplied by -1 for the
                                ' cell and for the footer. For example, -3 is shown and totalled
                                ' as 3.
                                If Not IsDBNull(M_Qty_Out) Then
                                    Item_Details(TempMod) = FormatDecimal(M_Qty_Out * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + M_Qty_Out * -1, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        ' The out price divides the two raw sums. If both are
                                        ' negative, for example -60 and -3, it shows 20.00, while
                                        ' the amount cell next to it flips -60 to 60.
                                        Item_Details(TempMod) = FormatDecimal(OutAmt / M_Qty_Out, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(OutAmt * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + OutAmt * -1, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                ' A positive closing quantity is shown as it is, together with its
                                ' price and value from CostingValue. For example, 12 units and
                                ' CostingValue 240 give price 20.00 and amount 240.00.
                                If M_Cl_Qty > 0 Then
                                    Item_Details(TempMod) = FormatDecimal(M_Cl_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + M_Cl_Qty, 2)
                                    TempMod = TempMod + 1
                                    If ReportFilters(13) = "Y" Then
                                        ' A negative CostingValue is shown as a positive amount.
                                        ' For example, 12 units with CostingValue -240 show price
                                        ' 20.00 and amount 240.00, and the footer adds 240.
                                        If CostingValue < 0 Then
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / M_Cl_Qty * -1, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue * -1, 2)
                                            TempMod = TempMod + 1
                                        Else
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / M_Cl_Qty, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue, 2)
                                            TempMod = TempMod + 1
                                        End If
                                    End If
                                Else
                                    ' A zero or negative closing quantity is shown as its
                                    ' magnitude. For example, -4 is shown and totalled as 4.
                                    Item_Details(TempMod) = FormatDecimal(M_Cl_Qty * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + M_Cl_Qty * -1, 2)
                                    TempMod = TempMod + 1
                                    If ReportFilters(13) = "Y" Then
                                        ' With both values negative, for example -4 units and
                                        ' CostingValue -80, the price is -80 / -4 = 20.00 and the
                                        ' amount is shown as 80.00.
                                        If CostingValue < 0 Then
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / M_Cl_Qty, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue * -1, 2)
                                            TempMod = TempMod + 1
                                        Else
                                            ' With a negative quantity and a positive
                                            ' CostingValue, for example -4 and 80, the price is 80
                                            ' / -4 * -1 = 20.00 and the amount is 80.00 as it is.
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / M_Cl_Qty * -1, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue, 2)
                                            TempMod = TempMod + 1
                                        End If
                                    End If
                                End If
                                '''''''''''''''''''''''''End of Main Unit'''''''''''''''''''''''''''''''''''


                                '''''''''''''''''''''''Start of Alt Unit''''''''''''''''''''''''''''''''''''
                                Item_Details(TempMod) = MasterData.MasterCode2Name(CLng(rsI.Fields("aunit").Value))
                                TempMod = TempMod + 1

                                ' The alternate-unit block uses the same formulas as the main
                                ' block. The amounts stay the same (OpAmt, InAmt, OutAmt,
                                ' CostingValue), while the quantities divided by are the alternate
                                ' ones, so the prices are per alternate unit.
                                If Not IsDBNull(A_Op_Qty) Then
                                    Item_Details(TempMod) = FormatDecimal(A_Op_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + A_Op_Qty, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(OpAmt / A_Op_Qty, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(OpAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + OpAmt, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                If Not IsDBNull(A_Qty_In) Then
                                    Item_Details(TempMod) = FormatDecimal(A_Qty_In, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + A_Qty_In, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(InAmt / A_Qty_In, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(InAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + InAmt, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                If Not IsDBNull(A_Qty_Out) Then
                                    Item_Details(TempMod) = FormatDecimal(A_Qty_Out * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + A_Qty_Out * -1, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(OutAmt / A_Qty_Out, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(OutAmt * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + OutAmt * -1, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                ' Alternate closing uses the same sign rules as the main unit.
                                ' Only the displayed value depends on A_Cl_Qty; whether the row is
                                ' shown was already decided by M_Cl_Qty.
                                If A_Cl_Qty > 0 Then
                                    Item_Details(TempMod) = FormatDecimal(A_Cl_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + A_Cl_Qty, 2)
                                    TempMod = TempMod + 1
                                    If ReportFilters(13) = "Y" Then
                                        If CostingValue < 0 Then
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / A_Cl_Qty * -1, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue * -1, 2)
                                            TempMod = TempMod + 1
                                        Else
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / A_Cl_Qty, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue, 2)
                                            TempMod = TempMod + 1
                                        End If
                                    End If
                                Else
                                    Item_Details(TempMod) = FormatDecimal(A_Cl_Qty * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + A_Cl_Qty * -1, 2)
                                    TempMod = TempMod + 1
                                    If ReportFilters(13) = "Y" Then
                                        If CostingValue < 0 Then
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / A_Cl_Qty, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue * -1, 2)
                                            TempMod = TempMod + 1
                                        Else
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / A_Cl_Qty * -1, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue, 2)
                                            TempMod = TempMod + 1
                                        End If
                                    End If
                                End If
                                '''''''''''''''''''''''''''End Alt Unit''''''''''''''''''''''''''''

                                '''''''''''''''''''''''''''Start Sub Unit''''''''''''''''''''''''''''
                                Item_Details(TempMod) = MasterData.MasterCode2Name(CLng(rsI.Fields("sunit").Value))
                                TempMod = TempMod + 1

                                ' The sub-unit block reuses the same amounts divided by S_
                                ' quantities. For example, OpAmt 500 over 250 sub units gives a
                                ' price of 2.00.
                                If Not IsDBNull(S_Op_Qty) Then
                                    Item_Details(TempMod) = FormatDecimal(S_Op_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + S_Op_Qty, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(OpAmt / S_Op_Qty, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(OpAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + OpAmt, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                If Not IsDBNull(S_Qty_In) Then
                                    Item_Details(TempMod) = FormatDecimal(S_Qty_In, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + S_Qty_In, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(InAmt / S_Qty_In, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(InAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + InAmt, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                If Not IsDBNull(S_Qty_Out) Then
                                    Item_Details(TempMod) = FormatDecimal(S_Qty_Out * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + S_Qty_Out * -1, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(OutAmt / S_Qty_Out, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(OutAmt * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + OutAmt * -1, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                ' Sub-unit closing uses the same sign handling. The footer totals
                                ' at these indexes build up separately from the main and alternate
                                ' columns.
                                If S_Cl_Qty > 0 Then
                                    Item_Details(TempMod) = FormatDecimal(S_Cl_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + S_Cl_Qty, 2)
                                    TempMod = TempMod + 1
                                    If ReportFilters(13) = "Y" Then
                                        If CostingValue < 0 Then
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / S_Cl_Qty * -1, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue * -1, 2)
                                            TempMod = TempMod + 1
                                        Else
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / S_Cl_Qty, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue, 2)
                                            TempMod = TempMod + 1
                                        End If
                                    End If
                                Else
                                    Item_Details(TempMod) = FormatDecimal(S_Cl_Qty * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + S_Cl_Qty * -1, 2)
                                    TempMod = TempMod + 1
                                    If ReportFilters(13) = "Y" Then
                                        If CostingValue < 0 Then
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / S_Cl_Qty, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue * -1, 2)
                                            TempMod = TempMod + 1
                                        Else
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / S_Cl_Qty * -1, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue, 2)
                                            TempMod = TempMod + 1
                                        End If
                                    End If
                                End If
                                '''''''''''''''''''''''''''End Sub Unit'''''''''''''''''''''''''''''
                            Else
                                ' In single-unit modes the unit name comes from the "unit" column
                                ' that GdnStr added for Main, Alternate or the sub unit, followed
                                ' by one block of cells.
                                Item_Details(TempMod) = MasterData.MasterCode2Name(CLng(rsI.Fields("unit").Value))
                                TempMod = TempMod + 1

                                ' Uses the same cell pattern as the main-unit block, with the
                                ' plain variables. The price cells again divide the amount by that
                                ' mode's quantity.
                                If Not IsDBNull(Op_Qty) Then
                                    Item_Details(TempMod) = FormatDecimal(Op_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + Op_Qty, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(OpAmt / Op_Qty, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(OpAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + OpAmt, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                If Not IsDBNull(Qty_In) Then
                                    Item_Details(TempMod) = FormatDecimal(Qty_In, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + Qty_In, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(InAmt / Qty_In, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(InAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + InAmt, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                If Not IsDBNull(Qty_Out) Then
                                    Item_Details(TempMod) = FormatDecimal(Qty_Out * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + Qty_Out * -1, 2)
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = FormatDecimal(OutAmt / Qty_Out, 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(OutAmt * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                        Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + OutAmt * -1, 2)
                                        TempMod = TempMod + 1
                                    End If
                                Else
                                    Item_Details(TempMod) = ""
                                    TempMod = TempMod + 1

                                    If ReportFilters(13) = "Y" Then
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                        Item_Details(TempMod) = ""
                                        TempMod = TempMod + 1
                                    End If
                                End If

                                ' The closing cell follows the same sign rules as the three-unit
                                ' blocks, using Cl_Qty, which also decided whether the row is
                                ' shown.
                                If Cl_Qty > 0 Then
                                    Item_Details(TempMod) = FormatDecimal(Cl_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + Cl_Qty, 2)
                                    TempMod = TempMod + 1
                                    If ReportFilters(13) = "Y" Then
                                        If CostingValue < 0 Then
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / Cl_Qty * -1, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue * -1, 2)
                                            TempMod = TempMod + 1
                                        Else
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / Cl_Qty, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue, 2)
                                            TempMod = TempMod + 1
                                        End If
                                    End If
                                Else
                                    Item_Details(TempMod) = FormatDecimal(Cl_Qty * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                    Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + Cl_Qty * -1, 2)
                                    TempMod = TempMod + 1
                                    If ReportFilters(13) = "Y" Then
                                        If CostingValue < 0 Then
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / Cl_Qty, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue * -1, 2)
                                            TempMod = TempMod + 1
                                        Else
                                            Item_Details(TempMod) = FormatDecimal(CostingValue / Cl_Qty * -1, 2)
                                            TempMod = TempMod + 1
                                            Item_Details(TempMod) = FormatDecimal(CostingValue, 2)
                                            If Len(Trim(Throw_Total_Footer(TempMod))) = 0 Then Throw_Total_Footer(TempMod) = CStr(0)
                                            Throw_Total_Footer(TempMod) = FormatDecimal(CDbl(Throw_Total_Footer(TempMod)) + CostingValue, 2)
                                            TempMod = TempMod + 1
                                        End If
                                    End If
                                End If
                            End If

                            ' The MRP cell comes from the combination's own mrp value. This column
                            ' is written under the same two conditions that added its header.
                            If ReportFilters(14) = "Y" Then
                                If InventorySettings.udtInvParameterDet.MaintainMRP = True Then
                                    Item_Details(TempMod) = FormatDecimal(CDbl(rsP.Fields("mrp").Value), 2)
                                    TempMod = TempMod + 1
                                End If
                            End If
                            ' Sale prices come from saleprice11/21/31 produced by the combination
                            ' query. The count rule (1, 2, or otherwise 3) matches the header
                            ' code.
                            If ReportFilters(15) = "Y" Then
                                If InventorySettings.udtInvParameterDet.MaintainSalesPrice = True Then
                                    If InventorySettings.udtInvParameterDet.NumberofPriceFld = 1 Then
                                        Item_Details(TempMod) = FormatDecimal(CDbl(rsP.Fields("saleprice11").Value), 2)
                                        TempMod = TempMod + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofPriceFld = 2 Then
                                        Item_Details(TempMod) = FormatDecimal(CDbl(rsP.Fields("saleprice11").Value), 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(CDbl(rsP.Fields("saleprice21").Value), 2)
                                        TempMod = TempMod + 1
                                    Else
                                        Item_Details(TempMod) = FormatDecimal(CDbl(rsP.Fields("saleprice11").Value), 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(CDbl(rsP.Fields("saleprice21").Value), 2)
                                        TempMod = TempMod + 1

                                        Item_Details(TempMod) = FormatDecimal(CDbl(rsP.Fields("saleprice31").Value), 2)
                                        TempMod = TempMod + 1
                                    End If
                                End If
                            End If

                            ' The cell array becomes the row; the first entry is the item text and
                            ' the rest are subitems, in column order.
                            Dim insertlist As ListViewItem = New ListViewItem(Item_Details)

                            ' The Tag carries a semicolon-separated record for this row: "abc",
                            ' item name, filters 3, 4, 5, 9, 10, 11, 12, three Y/N unit flags,
                            ' filter 13, "N", "N", para1..para5, filter 12 again, and five Y/N
                            ' flags. Splitting it on ";" gives 26 values and an empty trailing
                            ' entry.
                            If InventorySettings.SerialNoWiseDetails = True Then
                                If ReportFilters(12) = "All" Then
                                    ' The three unit flags follow the unit mode: All gives Y,Y,Y,
                                    ' Main Y,N,N, Alternate N,Y,N, and any other mode, including
                                    ' "Both", N,N,Y. Here the five trailing flags are Y,N,N,N,Y.
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                ElseIf ReportFilters(12) = "Main" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                ElseIf ReportFilters(12) = "Alternate" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                Else
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                End If
                            End If

                            ' This block sets the whole Tag again, not just part of it, so when
                            ' several detail settings are on, the last matching block wins. Its
                            ' trailing flags are N,Y,N,N,Y.
                            If InventorySettings.ParameterDetails = True Then
                                If ReportFilters(12) = "All" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                ElseIf ReportFilters(12) = "Main" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                ElseIf ReportFilters(12) = "Alternate" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                Else
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                End If
                            End If


                            ' Batch detail writes trailing flags N,N,Y,N,Y and overrides the
                            ' serial-number and parameter-detail tags when those settings are also
                            ' on.
                            If InventorySettings.EnableBatch = True Then
                                If ReportFilters(12) = "All" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";"
                                ElseIf ReportFilters(12) = "Main" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";"
                                ElseIf ReportFilters(12) = "Alternate" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";"
                                Else
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";"
                                End If
                            End If

                            ' The MRP-wise check runs last, so its trailing flags N,N,N,Y,Y take
                            ' priority over every other detail setting. If none of the four
                            ' settings is on, the row has no Tag.
                            If InventorySettings.MRPWiseDetails = True Then
                                If ReportFilters(12) = "All" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";"
                                ElseIf ReportFilters(12) = "Main" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";"
                                ElseIf ReportFilters(12) = "Alternate" Then
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";"
                                Else
                                    insertlist.Tag = "abc" & ";" & rsI.Fields.Item("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & rsP.Fields.Item("para1").Value & ";" & rsP.Fields.Item("para2").Value & ";" & rsP.Fields.Item("para3").Value & ";" & rsP.Fields.Item("para4").Value & ";" & rsP.Fields.Item("para5").Value & ";" & ReportFilters(12) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";"
                                End If
                            End If

                            ' Only rows with a non-zero closing quantity reach this point, one per
                            ' combination, in item order and then combination order.
                            MastList.Items.Add(insertlist)
                        End If
                        ' Moves to the next combination of the same item. The progress counter
                        ' keeps counting up until rsP runs out.
                        rsP.MoveNext()
                    Loop
                    ' Moves to the next item. rsP is created fresh for it, and LastItemCode
                    ' decides whether its first shown row prints the item name.
                    rsI.MoveNext()
                Loop
            End If
            ' Moves to the next configuration row. A further row repeats the column setup and the
            ' whole item listing under its own parameter labels.
            RsTemp.MoveNext()
        Loop
' Both the normal end and an abort arrive here. The list gets its view settings and the global
' flags are set in either case.
SkipFormPrint:
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Passes the filled list to the form's shared list setup under the "ClDetailed" key after
        ' all columns and rows exist.
        SetListViewProperty("ClDetailed", MastList)
        ' Leaves reportAbort set to True at the end of every run, the same state the early exit
        ' leaves, so other code reading these globals sees the report as finished.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Hides the progress bar and lets the message loop run, so the form repaints the hidden
        ' bar and the finished list before control returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
