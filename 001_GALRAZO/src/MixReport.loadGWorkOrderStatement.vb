' Builds a production variance statement in a ListView from work-order voucher lines, the
' vchitemref rows with vchtype 30. The filter list sets the item and process scope, the date
' range, the parameter filters, the direction and which unit blocks appear. The same choices
' decide both the columns added first and the cells written for each row, so the two must change
' together. One grouped SQL query returns the totals plus correlated subqueries for the issued and
' variance quantities of each unit. Each result row becomes a ListViewItem, while
' Throw_Total_Footer keeps running column totals at matching indexes.
Imports System.Math
Imports ADODB
Imports System.Drawing.Printing
Partial Public Class MixReport

    '====================================SPR-25 Introduced

    Public Sub loadGWorkOrderStatement(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Filled from LoadConfigParameter further down. Its SrNo (1 to 5) says how many parameter
        ' columns to show, and ParaCaption1 to ParaCaption5 label them. The header code and the
        ' row code both branch on SrNo, so their column counts stay equal.
        Dim gCurAPARdefaultser As ConfigurationInfo.udtInvParameterSetting
        Dim G_CompanySetting As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim G_Master_Service As GALRAZO.MasterService = AppGlobals.MasterData
        Dim G_MasterConfig_Service As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim G_Report_Service As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        ' One-based row counter that drives the progress bar. It goes up once per result row,
        ' including rows that are later skipped.
        Dim Itr As Long

        Dim Tmp_Lst As System.Windows.Forms.ListViewItem
        Dim I As Integer
        Dim TmpStr() As String
        Dim FilterQRY As String
        Dim rsMain As ADODB.Recordset
        Dim mStr As String
        ' Denominator of the "Variance %" cell. Which quantity it holds depends on the unit
        ' layout, and it is only reset to zero in the Alternate and Sub layouts.
        Dim AddQty1 As Double
        ' Numerator of the "Variance %" cell. It is reset to zero in the Main, Alternate and Sub
        ' layouts. The All and Both layouts only assign it when the source field is not null.
        Dim AddQty2 As Double
        Dim Filterstring As String
        Dim Para1Code As Long
        Dim Para2Code As Long
        Dim Para3Code As Long
        Dim Para4Code As Long
        Dim Para5Code As Long
        Dim para1 As String
        Dim para2 As String
        Dim para3 As String
        Dim para4 As String
        Dim para5 As String
        ' Direction code spliced as text into the correlated subqueries: 1 for Output, 2 for
        ' Input. It stays Nothing when the direction is All, and then no subquery that uses it is
        ' built.
        Dim drid As Object
        Dim drinout As Object
        ' With the refresh box ticked and a report already loaded, the method rebuilds nothing. It
        ' only raises the same end-of-run flags and hides the progress bar, as the normal path
        ' does at its end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar is repainted before
            ' control returns.
            Application.DoEvents()
        Else
            ' Records that a report has been loaded, so the next call made while the refresh box
            ' is ticked takes the branch above instead of rebuilding.
            ReportReload = True


        LableHading.Text = "Production Variance"
        ' Items and columns are both cleared because the column set is rebuilt from the filters on
        ' every run. Old columns would shift every cell index written below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Runs before any totals are added here. Whatever it leaves in Throw_Total_Footer is the
        ' starting point for the running sums, and blank entries are treated as zero further down.
        Call LoadReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim MasterGroupCode As Long
        ' -1 stands for "no single item group". LoadConfigParameter then receives it for every
        ' scope that is not tied to one group.
        MasterGroupCode = -1
        If ReportFilters(0) = "ONE" Then
            ' For a single item, the item name is turned into a code with master type 6, and that
            ' code into its parent group code. The parameter setup then follows the item's own
            ' group.
            MasterGroupCode = G_Master_Service.MasterCode2ParGrpCode(G_Master_Service.MasterName2Code(ReportFilters(2), 6))
        ElseIf ReportFilters(0) = "GROUP" Then
            ' For a group scope, the group name is looked up directly with master type 5.
            MasterGroupCode = G_Master_Service.MasterName2Code(ReportFilters(1), 5)
        End If
        Dim ItemmasterDet As MasterConfig.udtMasterItemGrp
        ' The group master is loaded even when the code is still -1. Its ParameterConfigType
        ' decides whether the group keeps its own parameter setup.
        ItemmasterDet = G_MasterConfig_Service.LoadItemGrpMaster(MasterGroupCode)
        ' A group whose ParameterConfigType is 0 falls back to -1, the same as a report that is
        ' not tied to a group.
        If ItemmasterDet.ParameterConfigType = 0 Then
            MasterGroupCode = -1
        End If
        ' These scopes can cover items from many groups, so no single group's parameter setup can
        ' apply and -1 is forced whatever the earlier lookup returned.
        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
            MasterGroupCode = -1
        End If

        ' Loads the parameter captions and count for the chosen group code, or for -1. The column
        ' headers and the per-row parameter cells both read this one structure.
        gCurAPARdefaultser = G_Report_Service.LoadConfigParameter(MasterGroupCode)

        'Adding Column Header
        If ReportFilters(12) = "Y" Then
            ' The process column comes first when it is on, which shifts every later column by
            ' one. The row loop makes the same shift by writing ProcessName at index 0 and moving
            ' mRow on.
            MastList.Columns.Add("Process", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)

        ' One column per configured parameter, up to SrNo. An SrNo outside 1 to 5 adds no
        ' parameter columns, and the row loop then writes no parameter cells either, so the
        ' indexes still line up.
        If ReportFilters(10) = "Y" Then
            If gCurAPARdefaultser.SrNo = 1 Then
                MastList.Columns.Add("P1(" & gCurAPARdefaultser.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            ElseIf gCurAPARdefaultser.SrNo = 2 Then
                MastList.Columns.Add("P1(" & gCurAPARdefaultser.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & gCurAPARdefaultser.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            ElseIf gCurAPARdefaultser.SrNo = 3 Then
                MastList.Columns.Add("P1(" & gCurAPARdefaultser.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & gCurAPARdefaultser.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & gCurAPARdefaultser.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            ElseIf gCurAPARdefaultser.SrNo = 4 Then
                MastList.Columns.Add("P1(" & gCurAPARdefaultser.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & gCurAPARdefaultser.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & gCurAPARdefaultser.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & gCurAPARdefaultser.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            ElseIf gCurAPARdefaultser.SrNo = 5 Then
                MastList.Columns.Add("P1(" & gCurAPARdefaultser.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & gCurAPARdefaultser.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & gCurAPARdefaultser.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & gCurAPARdefaultser.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & gCurAPARdefaultser.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            End If
        End If
        ' The All layout always adds three five-column blocks (main, alternate, sub), each holding
        ' unit name, generated, consumed, issued and variance. The company AltUnit and SubUnit
        ' flags are ignored here, and the row loop fills all fifteen cells to match.
        If ReportFilters(9) = "All" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. as Per Bom Generated", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. as Per Bom Consumed", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Issued Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Variance Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. as Per Bom Generated", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. as Per Bom Consumed", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Issued Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Variance Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. as Per Bom Generated", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. as Per Bom Consumed", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Issued Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Variance Qty", 100, HorizontalAlignment.Right)

        ElseIf ReportFilters(9) = "Both" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. as Per Bom Generated", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. as Per Bom Consumed", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Issued Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Variance Qty", 100, HorizontalAlignment.Right)


            If G_CompanySetting.AltUnit = True Then
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty. as Per Bom Generated", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty. as Per Bom Consumed", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Issued Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Variance Qty", 100, HorizontalAlignment.Right)

            End If
            If G_CompanySetting.SubUnit = True Then
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty. as Per Bom Generated", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty. as Per Bom Consumed", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Issued Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Variance Qty", 100, HorizontalAlignment.Right)
            End If

        Else
            ' Any other layout value, meaning Main, Alternate or Sub, gets one block headed just
            ' "Unit". The row loop decides which unit's quantities fill it.
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. as Per Bom Generated", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. as Per Bom Consumed", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Issued Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Variance Qty", 100, HorizontalAlignment.Right)

        End If
        ' The percentage column is always last. Each row writes it after all unit blocks, at
        ' whatever index mRow has reached.
        MastList.Columns.Add("Variance %(per.)", 100, HorizontalAlignment.Right)
        ' Only Output and Input give drid a value. The same test is repeated where the outer WHERE
        ' clause gets its v6 condition, so the subqueries and the outer rows use the same
        ' direction.
        If ReportFilters(23) = "Output" Then
            drid = 1
        ElseIf ReportFilters(23) = "Input" Then
            drid = 2
        End If
        ' Applied after every column exists, so the saved settings for "WorkOrderStatement" see
        ' the final column set for these filters.
        Call ApplyReportSetting("WorkOrderStatement", MastList)


        Lbl_Header2.Text = "Unit : " & ReportFilters(9) & ""
        ' English-date companies use the shared Format_Date helper. Others get a fixed
        ' day-month-year pattern, for example 05-03-2024.
        If AppGlobals.Comp_CompanyDateType = ApplicationDateTypeEnglish Then

            Lbl_Header3.Text = "Date From : " & Format_Date(CDate(ReportFilters(6))) & " To : " & Format_Date(CDate(ReportFilters(7)))
        Else
            Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If
        ' Header 4 describes the item scope. Each scope sets it independently, and an unknown
        ' scope leaves the label unchanged.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Items"
        End If
        If ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Item GROUP : " & ReportFilters(1)
        End If
        If ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        End If
        If ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(2)
        End If
        If ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Items"
        End If
        ' Header 5 describes the process scope in the same way. GROUP shows the group name from
        ' index 4, and ONE shows the process name from index 5.
        If ReportFilters(3) = "ALL" Then
            Lbl_Header5.Text = "All Process"
        End If
        If ReportFilters(3) = "GROUP" Then
            Lbl_Header5.Text = "Process GROUP : " & ReportFilters(4)
        End If
        If ReportFilters(3) = "ONE" Then
            Lbl_Header5.Text = "Process Name : " & ReportFilters(5)
        End If


        ' Column cursor for the row being built. Each written cell and each blank placeholder
        ' advances it by one, so it always points at the next header position.
        Dim mRow As Integer

        ' 41 slots for one row's cells. The widest possible row is 23 columns: process, item, five
        ' parameters, fifteen unit cells and the percentage.
        Dim Throwstring(0 To 40) As String
        mRow = 0
        ' Starts with a space. Each parameter condition added below begins with " and ", so the
        ' whole string can be appended after the date condition without further joining.
        Filterstring = " "
        If ReportFilters(13) = "Y" Then
            ' Predefine1 = 0 means parameter 1 is free text. The typed value is compared as a
            ' quoted literal with single quotes doubled, so 5' pipe becomes '5'' pipe'.
            If G_CompanySetting.udtInvParameterDet.udtInvParameterSettingDet.Predefine1 = 0 Then
                Filterstring = Filterstring & " and para1 = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "' "
            Else
                ' For a predefined parameter, the filter value holds the parameter name and its
                ' group name separated by Æ. Element 1 is read, so the value must contain the
                ' separator.
                TmpStr = Split(ReportFilters(14), "Æ")

                ' A group named "Default" maps to -1. Any other group name is looked up as master
                ' type 5 before the parameter name is resolved within it.
                If Trim((TmpStr(1))) = "Default" Then
                    Para1Code = -1
                Else
                    Para1Code = G_Master_Service.MasterName2Code(Trim((TmpStr(1))), 5)
                End If
                ' The stored form of a predefined parameter is the "@#@#@#" prefix followed by the
                ' code MasterParaName2Code returns. The second argument, 1 here, selects which
                ' parameter slot is looked up.
                para1 = "@#@#@#" & G_Master_Service.MasterParaName2Code(Trim(TmpStr(0)), 1, 0, Para1Code)
                Filterstring = Filterstring & " and para1 = '" & para1 & "' "

            End If
        End If
        ' Same rule as parameter 1 for parameter 2, reading flag index 15 and value index 16, with
        ' Predefine2 choosing between free text and the name/group form.
        If ReportFilters(15) = "Y" Then
            If G_CompanySetting.udtInvParameterDet.udtInvParameterSettingDet.Predefine2 = 0 Then
                Filterstring = Filterstring & " and para2 = '" & Replace(CStr(ReportFilters(16)), "'", "''") & "' "
            Else
                TmpStr = Split(ReportFilters(16), "Æ")

                If Trim((TmpStr(1))) = "Default" Then
                    Para2Code = -1
                Else
                    Para2Code = G_Master_Service.MasterName2Code(Trim((TmpStr(1))), 5)
                End If
                para2 = "@#@#@#" & G_Master_Service.MasterParaName2Code(Trim(TmpStr(0)), 2, 0, Para2Code)
                Filterstring = Filterstring & " and para2 = '" & para2 & "' "
            End If
        End If
        ' Parameter 3, reading flag index 17 and value index 18, with Predefine3 choosing the
        ' form.
        If ReportFilters(17) = "Y" Then
            If G_CompanySetting.udtInvParameterDet.udtInvParameterSettingDet.Predefine3 = 0 Then
                Filterstring = Filterstring & " and para3 = '" & Replace(CStr(ReportFilters(18)), "'", "''") & "' "
            Else
                TmpStr = Split(ReportFilters(18), "Æ")

                If Trim((TmpStr(1))) = "Default" Then
                    Para3Code = -1
                Else
                    Para3Code = G_Master_Service.MasterName2Code(Trim((TmpStr(1))), 5)
                End If
                para3 = "@#@#@#" & G_Master_Service.MasterParaName2Code(Trim(TmpStr(0)), 3, 0, Para3Code)
                Filterstring = Filterstring & " and para3 = '" & para3 & "' "
            End If
        End If
        ' Parameter 4, reading flag index 19 and value index 20, with Predefine4 choosing the
        ' form.
        If ReportFilters(19) = "Y" Then
            If G_CompanySetting.udtInvParameterDet.udtInvParameterSettingDet.Predefine4 = 0 Then
                Filterstring = Filterstring & " and para4 = '" & Replace(CStr(ReportFilters(20)), "'", "''") & "' "
            Else
                TmpStr = Split(ReportFilters(20), "Æ")

                If Trim((TmpStr(1))) = "Default" Then
                    Para4Code = -1
                Else
                    Para4Code = G_Master_Service.MasterName2Code(Trim((TmpStr(1))), 5)
                End If
                para4 = "@#@#@#" & G_Master_Service.MasterParaName2Code(Trim(TmpStr(0)), 4, 0, Para4Code)
                Filterstring = Filterstring & " and para4 = '" & para4 & "' "

            End If
        End If


        ' Parameter 5, reading flag index 21 and value index 22, with Predefine5 choosing the
        ' form.
        If ReportFilters(21) = "Y" Then
            If G_CompanySetting.udtInvParameterDet.udtInvParameterSettingDet.Predefine5 = 0 Then
                Filterstring = Filterstring & " and para5 = '" & Replace(CStr(ReportFilters(22)), "'", "''") & "' "
            Else
                TmpStr = Split(ReportFilters(22), "Æ")

                If Trim((TmpStr(1))) = "Default" Then
                    Para5Code = -1
                Else
                    Para5Code = G_Master_Service.MasterName2Code(Trim((TmpStr(1))), 5)
                End If
                para5 = "@#@#@#" & G_Master_Service.MasterParaName2Code(Trim(TmpStr(0)), 5, 0, Para5Code)
                Filterstring = Filterstring & " and para5 = '" & para5 & "' "
            End If

        End If
        ' V6 is selected only when a direction is chosen. The GROUP BY adds V6 under the same
        ' condition, because a selected column must be grouped.
        If ReportFilters(23) = "All" Then
            FilterQRY = "select  Itemcode,para1,para2,para3,para4,para5,"
        Else
            FilterQRY = "select  Itemcode,V6,para1,para2,para3,para4,para5,"
        End If

        ' The item name comes from master1 through a correlated lookup on the grouped Itemcode.
        ' Top 1 keeps it to a single value even if several rows share the code.
        FilterQRY = FilterQRY & "(select Top 1 name from master1 where code=vchitemref.Itemcode) as IName,"
        If ReportFilters(12) = "Y" Then
            ' The process name is looked up from the grouped v4 column, which is why the GROUP BY
            ' includes V4 whenever this column is selected.
            FilterQRY = FilterQRY & "(select Top 1 name from master1 where code=vchitemref.v4) as ProcessName,"
        End If
        ' Plain sums over the group of lines. These totals fill the generated or consumed cell of
        ' each unit block.
        FilterQRY = FilterQRY & "sum(mainqty) as Amainqty,"
        FilterQRY = FilterQRY & "sum(AltQty) as AAltQty,"
        FilterQRY = FilterQRY & "sum(SubQty) as ASubQty,"

        If ReportFilters(12) = "Y" Then
            If ReportFilters(23) = "All" Then
                ' Each subquery first collects the Refcodes of method-1 lines for the same item
                ' and process with empty t3 inside the date range. It then sums quantities over
                ' every line carrying those Refcodes. Pending sums all methods, while Adj sums
                ' only method 2 with the sign flipped. If a ref holds a method-1 line of 100 and a
                ' method-2 line of 30, Pending is 130 and Adj is -30.
                FilterQRY = FilterQRY & "(select sum(VS2.SubQty) from vchitemref as VS2 where  VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V4 = vchitemref.V4 and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as SPendingQty,"
                ' The outer sum here is limited only to refs anchored by a qualifying method-1
                ' line. It is not limited by item, date, t3 or parameters, so every parameter
                ' group of one item and process gets the same value.
                FilterQRY = FilterQRY & "(select sum(VS2.mainqty *-1) from vchitemref as VS2 where VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.t3='' and V1.V4 = vchitemref.V4  and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as MAdjQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.mainqty) from vchitemref as VS2 where   VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V4 = vchitemref.V4 and V1.t3=''  and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as MPendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.AltQty *-1) from vchitemref as VS2 where VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.t3='' and V1.V4 = vchitemref.V4  and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as AAdjQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.AltQty) from vchitemref as VS2 where  VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V4 = vchitemref.V4 and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as APendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.SubQty *-1) from vchitemref as VS2 where VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V4 = vchitemref.V4 and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as SAdjQty,"

            Else
                ' With a direction chosen, both the anchoring method-1 line and the summed lines
                ' must carry V6 equal to drid. Output and Input therefore never mix inside one
                ' figure.
                FilterQRY = FilterQRY & "(select sum(VS2.SubQty) from vchitemref as VS2 where VS2.V6 = " & drid & " and  VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V6 = " & drid & " and V1.V4 = vchitemref.V4 and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as SPendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.mainqty *-1) from vchitemref as VS2 where VS2.V6 = " & drid & " and VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.V6 = " & drid & " and V1.Method = 1 and V1.t3='' and V1.V4 = vchitemref.V4  and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as MAdjQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.mainqty) from vchitemref as VS2 where VS2.V6 = " & drid & " and  VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V6 = " & drid & " and V1.V4 = vchitemref.V4 and V1.t3=''  and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as MPendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.AltQty *-1) from vchitemref as VS2 where VS2.V6 = " & drid & " and VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.V6 = " & drid & " and V1.Method = 1 and V1.t3='' and V1.V4 = vchitemref.V4  and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as AAdjQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.AltQty) from vchitemref as VS2 where VS2.V6 = " & drid & " and  VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and  V1.V6 = " & drid & " and  V1.V4 = vchitemref.V4 and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as APendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.SubQty *-1) from vchitemref as VS2 where VS2.V6 = " & drid & " and VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.V6 = " & drid & " and V1.Method = 1 and V1.V4 = vchitemref.V4 and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as SAdjQty,"

            End If
        Else
            ' Without the process column, the anchor is not tied to V4, so refs from all processes
            ' of the item are counted. This matches a GROUP BY that has no V4 either.
            If ReportFilters(23) = "All" Then
                FilterQRY = FilterQRY & "(select sum(VS2.SubQty) from vchitemref as VS2 where  VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1  and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as SPendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.mainqty *-1) from vchitemref as VS2 where VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as MAdjQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.mainqty) from vchitemref as VS2 where   VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1  and V1.t3=''  and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as MPendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.AltQty *-1) from vchitemref as VS2 where VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.t3=''   and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as AAdjQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.AltQty) from vchitemref as VS2 where  VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1  and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as APendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.SubQty *-1) from vchitemref as VS2 where VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1  and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as SAdjQty,"
            Else
                ' Direction without process: the anchor and summed lines are filtered on V6 only,
                ' with no V4 correlation.
                FilterQRY = FilterQRY & "(select sum(VS2.SubQty) from vchitemref as VS2 where  VS2.V6 = " & drid & " and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V6 = " & drid & " and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as SPendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.mainqty *-1) from vchitemref as VS2 where VS2.V6 = " & drid & " and VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V6 = " & drid & " and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as MAdjQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.mainqty) from vchitemref as VS2 where  VS2.V6 = " & drid & " and  VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1  and V1.V6 = " & drid & " and V1.t3=''  and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as MPendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.AltQty *-1) from vchitemref as VS2 where VS2.V6 = " & drid & " and VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V6 = " & drid & " and V1.t3=''   and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as AAdjQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.AltQty) from vchitemref as VS2 where  VS2.V6 = " & drid & " and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1 and V1.V6 = " & drid & "  and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as APendingQty,"
                FilterQRY = FilterQRY & "(select sum(VS2.SubQty *-1) from vchitemref as VS2 where VS2.V6 = " & drid & " and VS2.method = 2 and VS2.Refcode in  (select   V1.Refcode from vchitemref As V1 where V1.Itemcode = vchitemref.itemcode and V1.Method = 1  and V1.V6 = " & drid & " and V1.t3='' and V1.dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and V1.dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & ")) as SAdjQty,"
            End If
        End If


        ' The unit names are the masters whose codes are the item's V1 (main), V4 (alternate) and
        ' V8 (sub).
        FilterQRY = FilterQRY & " (select Top 1 M1.name from master1 as M1 where M1.code in (select Top 1 V1 from master1 where code=vchitemref.itemcode)) as MUnit"
        FilterQRY = FilterQRY & ", (select Top 1 M1.name from master1 as M1 where M1.code in (select Top 1 V4 from master1 where code=vchitemref.itemcode)) as AUnit"
        FilterQRY = FilterQRY & ", (select Top 1 M1.name from master1 as M1 where M1.code in (select Top 1 V8 from master1 where code=vchitemref.itemcode)) as SUnit"
        ' Outer rows use the same vchtype 30 and empty-t3 rules. The unit-name subqueries above
        ' read the units from the item's own master1 row, not from the voucher line.
        FilterQRY = FilterQRY & " from vchitemref where vchtype=30 and t3='' "
        ' Restricts the outer rows to the chosen direction. Every grouped row then has v6 equal to
        ' drid, so only one of the two v6 branches in the row loop ever runs for a given report.
        If ReportFilters(23) = "Output" Then
            FilterQRY = FilterQRY & " and v6 = 1 "
        ElseIf ReportFilters(23) = "Input" Then
            FilterQRY = FilterQRY & " and v6 = 2 "
        End If
        ' Both ends of the range are inclusive, the same bounds the anchoring subqueries use.
        FilterQRY = FilterQRY & "  and dated >= " & Format_SQLDate(CDate(ReportFilters(6))) & "  and dated <= " & Format_SQLDate(CDate(ReportFilters(7))) & "  "

        ' Parameter filters limit only the outer rows. The correlated subqueries do not repeat
        ' them.
        FilterQRY = FilterQRY & " " & Filterstring

        If ReportFilters(3) = "ALL" Then
            ' ALL adds no process condition.
            FilterQRY = FilterQRY & ""
        ElseIf ReportFilters(3) = "GROUP" Then
            ' Process group: keeps lines whose process code is a child of the group found by name
            ' with master type 207.
            FilterQRY = FilterQRY & " and  v4 in (select code from master1 as m where m.parentgrp=" & G_Master_Service.MasterName2Code(ReportFilters(4), 207) & ")"
        Else
            ' Any scope other than ALL or GROUP is treated as one process, looked up by name with
            ' master type 206.
            FilterQRY = FilterQRY & " and  v4 = " & G_Master_Service.MasterName2Code(ReportFilters(5), 206) & ""
        End If
        If ReportFilters(0) = "ALL" Then
            FilterQRY = FilterQRY & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The group code text from Fetch_MasterGRPCodeFromMaster is followed directly by -1
            ' inside the IN list. The items kept are those whose parent group is in that list.
            FilterQRY = FilterQRY & " and  itemcode in (select code from master1 where parentgrp in (" & Fetch_MasterGRPCodeFromMaster(ReportFilters(1)) & "-1))"

        ElseIf ReportFilters(0) = "ONE" Then
            FilterQRY = FilterQRY & " and  itemcode = " & G_Master_Service.MasterName2Code(ReportFilters(2), 6) & ""

        ElseIf ReportFilters(0) = "SELECTED" Then
            ' AppGlobals.TempSelectedItem is inserted as it stands into the IN list, so it must
            ' hold at least one comma-separated item code before this runs.
            FilterQRY = FilterQRY & " and  itemcode in ( " & AppGlobals.TempSelectedItem & ") "

        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' Categories link to items through mastercategory. The category is looked up by name
            ' with master type 121.
            FilterQRY = FilterQRY & " and  itemcode in(select mastercode from mastercategory where catecode in (" & G_Master_Service.MasterName2Code(ReportFilters(2), 121) & "))"
        End If


        ' Each selected non-aggregate column must appear here. V4 is grouped when ProcessName is
        ' selected, V6 when a direction is chosen, and the five parameters always are, so each
        ' parameter combination gets its own row.
        If ReportFilters(23) = "All" Then
            If ReportFilters(12) = "Y" Then
                FilterQRY = FilterQRY & " group by itemcode,V4,para1,para2,para3,para4,para5"
            Else
                FilterQRY = FilterQRY & " group by itemcode,para1,para2,para3,para4,para5"
            End If
        Else
            If ReportFilters(12) = "Y" Then
                FilterQRY = FilterQRY & " group by itemcode,V4,V6,para1,para2,para3,para4,para5"
            Else
                FilterQRY = FilterQRY & " group by itemcode,V6,para1,para2,para3,para4,para5"
            End If

        End If

        rsMain = New ADODB.Recordset
        ' Runs the finished SQL through the shared executor. rsMain is assigned the recordset that
        ' the executor returns.
        rsMain = QueryExecutor.RunSqlQueryReturn(FilterQRY, 1)

        ' Starting at 1 makes the bar reach 100 on the last row. With 4 rows it shows 25, 50, 75
        ' and 100.
        Itr = 1
        Dim RsLast30Purchase As ADODB.Recordset
        RsLast30Purchase = New ADODB.Recordset

        Dim AddData As Boolean
        AddData = False
        ' One pass per grouped result row. Skipped rows still move the cursor at the end of the
        ' pass.
        Do While rsMain.EOF = False

            ' The abort flag is checked before each row. It must be False when the loop starts,
            ' because this method sets it to True at the end and never back to False.
            If AppGlobals.reportAbort = True Then
                Exit Do
            End If
            ' ProgressBar.Value is an Integer, so the Double ratio is rounded. With 3 rows the
            ' values are 33, 67 and 100.
            PrgressBar.Value = (Itr / rsMain.RecordCount) * 100
            Itr = Itr + 1
            ' Only the first 32 slots are cleared, which is enough for the widest 23-column row.
            ' No cell from the previous row can leak into this one.
            For I = 0 To 31
                Throwstring(I) = ""
            Next

            AddData = False
            ' When parameter columns are off, every row is shown. When they are on, a row is shown
            ' only if its main-unit pending quantity is above zero.
            If ReportFilters(10) = "N" Then
                AddData = True
            Else
                If rsMain.Fields("MPendingQty").Value > 0 Then
                    AddData = True

                End If
            End If
            ' The cursor restarts at column 0 for every row, matching the header order built
            ' above.
            mRow = 0
            If AddData = False Then
            Else


                If ReportFilters(12) = "Y" Then
                    If IsDBNull(rsMain.Fields("ProcessName").Value) = False Then Throwstring(mRow) = rsMain.Fields("ProcessName").Value
                    mRow = mRow + 1
                End If
                ' The item cell is written after the optional process cell. The cursor moves on
                ' even when the name is null, so a null leaves a blank cell without shifting later
                ' columns.
                If IsDBNull(rsMain.Fields("IName").Value) = False Then Throwstring(mRow) = rsMain.Fields("IName").Value

                mRow = mRow + 1

                ' Parameter cells hold stored codes converted to names by
                ' MasterParameterCode2Name. A null parameter leaves its cell blank but still
                ' advances, keeping the columns aligned.
                If ReportFilters(10) = "Y" Then
                    If gCurAPARdefaultser.SrNo = 1 Then
                        If IsDBNull(rsMain.Fields("para1").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para1").Value)
                        mRow = mRow + 1
                    ElseIf gCurAPARdefaultser.SrNo = 2 Then
                        If IsDBNull(rsMain.Fields("para1").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para1").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para2").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para2").Value)
                        mRow = mRow + 1
                    ElseIf gCurAPARdefaultser.SrNo = 3 Then
                        If IsDBNull(rsMain.Fields("para1").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para1").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para2").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para2").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para3").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para3").Value)
                        mRow = mRow + 1
                    ElseIf gCurAPARdefaultser.SrNo = 4 Then
                        If IsDBNull(rsMain.Fields("para1").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para1").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para2").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para2").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para3").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para3").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para4").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para4").Value)
                        mRow = mRow + 1
                    ElseIf gCurAPARdefaultser.SrNo = 5 Then
                        If IsDBNull(rsMain.Fields("para1").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para1").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para2").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para2").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para3").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para3").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para4").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para4").Value)
                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("para5").Value) = False Then Throwstring(mRow) = G_Master_Service.MasterParameterCode2Name(rsMain.Fields("para5").Value)
                        mRow = mRow + 1
                    End If
                End If
                ' All layout: three unit blocks of five cells in the fixed order main, alternate,
                ' sub, matching the fifteen headers.
                If ReportFilters(9) = "All" Then

                    If IsDBNull(rsMain.Fields("MUnit").Value) = False Then Throwstring(mRow) = rsMain.Fields("MUnit").Value
                    mRow = mRow + 1
                    ' With a direction, v6 = 1 puts the quantity under "Generated" and leaves
                    ' "Consumed" blank, and v6 = 2 does the reverse. Either way the cursor moves
                    ' two places.
                    If ReportFilters(23) <> "All" Then
                        If rsMain.Fields("v6").Value = 1 Then
                            If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)

                                ' A blank footer entry is set to 0 before adding, because CDbl of
                                ' an empty string would fail. Example: blank plus 12.5 gives 12.5,
                                ' and a later 3 makes it 15.5, passed through RoundOff with 2.
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                            End If
                            mRow = mRow + 1

                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                        ElseIf rsMain.Fields("v6").Value = 2 Then
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                            If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)

                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                            End If
                            mRow = mRow + 1
                        End If
                    Else
                        ' Without a direction, the summed quantity always goes under "Generated"
                        ' and the "Consumed" cell is left blank.
                        If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                        End If
                        mRow = mRow + 1

                        Throwstring(mRow) = ""
                        mRow = mRow + 1
                    End If

                    ' MAdjQty already holds the negated method-2 sum, so multiplying by -1 shows
                    ' the plain sum. Method-2 lines of 30 and 20 give MAdjQty -50 and an issued
                    ' cell of 50.
                    If IsDBNull(rsMain.Fields("MAdjQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("MAdjQty").Value * -1, G_CompanySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("MAdjQty").Value * -1), 2)
                    End If

                    ' In this layout the denominator of the percentage is the main-unit issued
                    ' figure.
                    If IsDBNull(rsMain.Fields("MAdjQty").Value) = False Then
                        AddQty1 = Format_Qty(rsMain.Fields("MAdjQty").Value * -1, G_CompanySetting.QtyDecimal)
                    End If

                    mRow = mRow + 1
                    ' The variance cell shows MPendingQty, the sum over all lines of the anchored
                    ' refs, and it is totaled at the same index.
                    If IsDBNull(rsMain.Fields("MPendingQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("MPendingQty").Value, G_CompanySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("MPendingQty").Value), 2)
                    End If

                    ' The numerator is the pending figure, so the percentage is pending over
                    ' issued. Issued 50 and pending 60 give 120.
                    If IsDBNull(rsMain.Fields("MPendingQty").Value) = False Then
                        AddQty2 = Format_Qty(rsMain.Fields("MPendingQty").Value, G_CompanySetting.QtyDecimal)
                    End If

                    mRow = mRow + 1

                    ' The alternate unit name starts the second block. A null name leaves the cell
                    ' blank, but the cursor still moves.
                    If IsDBNull(rsMain.Fields("AUnit").Value) = False Then Throwstring(mRow) = rsMain.Fields("AUnit").Value


                    mRow = mRow + 1
                    ' The alternate block repeats the main block's generated/consumed split, using
                    ' AltQtyDecimal for formatting.
                    If ReportFilters(23) <> "All" Then
                        If rsMain.Fields("v6").Value = 1 Then
                            If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAltQty").Value), 2)
                            End If

                            mRow = mRow + 1
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                        ElseIf rsMain.Fields("v6").Value = 2 Then

                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                            If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAltQty").Value), 2)
                            End If

                            mRow = mRow + 1
                        End If
                    Else
                        If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAltQty").Value), 2)
                        End If

                        mRow = mRow + 1
                        Throwstring(mRow) = ""
                        mRow = mRow + 1
                    End If

                    ' The issued cell negates AAdjQty the same way the main block negates MAdjQty.
                    If IsDBNull(rsMain.Fields("AAdjQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("AAdjQty").Value * -1, G_CompanySetting.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAdjQty").Value * -1), 2)
                    End If
                    mRow = mRow + 1
                    ' The alternate variance cell and its footer total come from APendingQty.
                    If IsDBNull(rsMain.Fields("APendingQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("APendingQty").Value, G_CompanySetting.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("APendingQty").Value), 2)
                    End If
                    mRow = mRow + 1

                    ' The sub unit name starts the third block.
                    If IsDBNull(rsMain.Fields("SUnit").Value) = False Then
                        Throwstring(mRow) = rsMain.Fields("SUnit").Value
                    End If
                    mRow = mRow + 1

                    ' The sub block uses the same generated/consumed split, formatted with
                    ' SubUnitDecimal.
                    If ReportFilters(23) <> "All" Then
                        If rsMain.Fields("v6").Value = 1 Then
                            If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("ASubQty").Value), 2)
                            End If

                            mRow = mRow + 1
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                        ElseIf rsMain.Fields("v6").Value = 2 Then

                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                            If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("ASubQty").Value), 2)
                            End If

                            mRow = mRow + 1
                        End If
                    Else
                        If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("ASubQty").Value), 2)
                        End If
                        mRow = mRow + 1
                        Throwstring(mRow) = ""
                        mRow = mRow + 1
                    End If

                    ' The sub issued cell shows SAdjQty negated back to the plain method-2 sum.
                    If IsDBNull(rsMain.Fields("SAdjQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("SAdjQty").Value * -1, G_CompanySetting.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("SAdjQty").Value * -1), 2)
                    End If

                    mRow = mRow + 1
                    ' The sub variance cell closes the fifteen-cell All layout. The cursor then
                    ' points at the percentage column.
                    If IsDBNull(rsMain.Fields("SPendingQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("SPendingQty").Value, G_CompanySetting.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("SPendingQty").Value), 2)
                    End If
                    mRow = mRow + 1

                ElseIf ReportFilters(9) = "Both" Then
                    If IsDBNull(rsMain.Fields("MUnit").Value) = False Then Throwstring(mRow) = rsMain.Fields("MUnit").Value


                    mRow = mRow + 1


                    ' Same generated/consumed split as the All layout for the main unit.
                    If ReportFilters(23) <> "All" Then
                        If rsMain.Fields("v6").Value = 1 Then
                            If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                            End If

                            mRow = mRow + 1
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                        ElseIf rsMain.Fields("v6").Value = 2 Then
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                            If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                            End If

                            mRow = mRow + 1
                        End If
                    Else
                        If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                        End If

                        mRow = mRow + 1
                        Throwstring(mRow) = ""
                        mRow = mRow + 1
                    End If

                    ' The issued cell negates MAdjQty, as in the All layout.
                    If IsDBNull(rsMain.Fields("MAdjQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("MAdjQty").Value * -1, G_CompanySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("MAdjQty").Value * -1), 2)
                    End If

                    mRow = mRow + 1
                    ' The main variance cell comes from MPendingQty.
                    If IsDBNull(rsMain.Fields("MPendingQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("MPendingQty").Value, G_CompanySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("MPendingQty").Value), 2)
                    End If
                    mRow = mRow + 1

                    ' Written only when the company uses an alternate unit, matching the headers
                    ' added under the same flag.
                    If G_CompanySetting.AltUnit = True Then

                        If IsDBNull(rsMain.Fields("AUnit").Value) = False Then Throwstring(mRow) = rsMain.Fields("AUnit").Value

                        mRow = mRow + 1

                        If ReportFilters(23) <> "All" Then
                            If rsMain.Fields("v6").Value = 1 Then
                                If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                                    Throwstring(mRow) = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                        Throw_Total_Footer(mRow) = 0
                                    End If
                                    Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAltQty").Value), 2)
                                End If

                                ' The denominator becomes the alternate generated or consumed
                                ' quantity.
                                If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                                    AddQty1 = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                                End If
                                mRow = mRow + 1
                                Throwstring(mRow) = ""
                                mRow = mRow + 1
                            ElseIf rsMain.Fields("v6").Value = 2 Then
                                Throwstring(mRow) = ""
                                mRow = mRow + 1
                                If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                                    Throwstring(mRow) = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                        Throw_Total_Footer(mRow) = 0
                                    End If
                                    Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAltQty").Value), 2)
                                End If

                                If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                                    AddQty1 = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                                End If
                                mRow = mRow + 1
                            End If
                        Else
                            If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAltQty").Value), 2)
                            End If

                            If IsDBNull(rsMain.Fields("AAltQty").Value) = False Then
                                AddQty1 = Format_Qty(rsMain.Fields("AAltQty").Value, G_CompanySetting.AltQtyDecimal)
                            End If

                            mRow = mRow + 1
                            Throwstring(mRow) = ""
                            mRow = mRow + 1

                        End If

                        If IsDBNull(rsMain.Fields("AAdjQty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("AAdjQty").Value * -1, G_CompanySetting.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAdjQty").Value * -1), 2)
                        End If

                        ' The numerator becomes the alternate issued figure, so the percentage is
                        ' issued over generated. AAltQty 40 and AAdjQty -10 give 25.
                        If IsDBNull(rsMain.Fields("AAdjQty").Value) = False Then
                            AddQty2 = Format_Qty(rsMain.Fields("AAdjQty").Value * -1, G_CompanySetting.AltQtyDecimal)
                        End If

                        mRow = mRow + 1
                        If IsDBNull(rsMain.Fields("APendingQty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("APendingQty").Value, G_CompanySetting.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("APendingQty").Value), 2)
                        End If

                        mRow = mRow + 1


                    End If
                    ' Written only when the company uses a sub unit. Running after the alternate
                    ' block, it overwrites AddQty1 and AddQty2, so with both flags on the
                    ' percentage reflects the sub unit.
                    If G_CompanySetting.SubUnit = True Then
                        If IsDBNull(rsMain.Fields("SUnit").Value) = False Then Throwstring(mRow) = rsMain.Fields("SUnit").Value
                        mRow = mRow + 1

                        If ReportFilters(23) <> "All" Then
                            If rsMain.Fields("v6").Value = 1 Then
                                If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                                    Throwstring(mRow) = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                        Throw_Total_Footer(mRow) = 0
                                    End If
                                    Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("ASubQty").Value), 2)
                                End If

                                ' The denominator is replaced by the sub generated or consumed
                                ' quantity.
                                If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                                    AddQty1 = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                                End If
                                mRow = mRow + 1
                                Throwstring(mRow) = ""
                                mRow = mRow + 1
                            ElseIf rsMain.Fields("v6").Value = 2 Then
                                Throwstring(mRow) = ""
                                mRow = mRow + 1
                                If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                                    Throwstring(mRow) = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                        Throw_Total_Footer(mRow) = 0
                                    End If
                                    Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("ASubQty").Value), 2)
                                End If

                                If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                                    AddQty1 = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                                End If
                                mRow = mRow + 1
                            End If
                        Else
                            If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("ASubQty").Value), 2)
                            End If

                            If IsDBNull(rsMain.Fields("ASubQty").Value) = False Then
                                AddQty1 = Format_Qty(rsMain.Fields("ASubQty").Value, G_CompanySetting.SubUnitDecimal)
                            End If
                            mRow = mRow + 1
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                        End If

                        If IsDBNull(rsMain.Fields("SAdjQty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("SAdjQty").Value * -1, G_CompanySetting.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("SAdjQty").Value * -1), 2)
                        End If


                        ' The numerator is replaced by the negated SAdjQty.
                        If IsDBNull(rsMain.Fields("SAdjQty").Value) = False Then
                            AddQty2 = Format_Qty(rsMain.Fields("SAdjQty").Value * -1, G_CompanySetting.SubUnitDecimal)
                        End If

                        mRow = mRow + 1
                        ' The sub variance cell and its total come from SPendingQty.
                        If IsDBNull(rsMain.Fields("SPendingQty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("SPendingQty").Value, G_CompanySetting.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("SPendingQty").Value), 2)
                        End If
                        mRow = mRow + 1
                    End If


                ElseIf ReportFilters(9) = "Main" Then
                    If IsDBNull(rsMain.Fields("MUnit").Value) = False Then
                        Throwstring(mRow) = rsMain.Fields("MUnit").Value
                    End If
                    mRow = mRow + 1

                    If ReportFilters(23) <> "All" Then
                        If rsMain.Fields("v6").Value = 1 Then
                            If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                            End If

                            ' The denominator is the main generated or consumed quantity,
                            ' whichever v6 branch applies.
                            If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                                AddQty1 = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                            End If

                            mRow = mRow + 1
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                        ElseIf rsMain.Fields("v6").Value = 2 Then
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                            If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                            End If

                            If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                                AddQty1 = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                            End If
                            mRow = mRow + 1
                        End If
                    Else
                        If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Amainqty").Value), 2)
                        End If

                        If IsDBNull(rsMain.Fields("Amainqty").Value) = False Then
                            AddQty1 = Format_Qty(rsMain.Fields("Amainqty").Value, G_CompanySetting.QtyDecimal)
                        End If
                        mRow = mRow + 1

                        Throwstring(mRow) = ""
                        mRow = mRow + 1
                    End If

                    ' Unlike the All and Both layouts, the issued cell here keeps the sign the
                    ' query gave, which is the negated method-2 sum, and the footer adds it
                    ' unchanged.
                    If IsDBNull(rsMain.Fields("MAdjQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("MAdjQty").Value, G_CompanySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("MAdjQty").Value), 2)
                    End If


                    ' The numerator is cleared first so a null MAdjQty gives 0. Amainqty 200 and
                    ' MAdjQty -50 give a percentage of -25.
                    AddQty2 = 0
                    If IsDBNull(rsMain.Fields("MAdjQty").Value) = False Then
                        AddQty2 = Format_Qty(rsMain.Fields("MAdjQty").Value, G_CompanySetting.QtyDecimal)
                    End If
                    mRow = mRow + 1
                    If IsDBNull(rsMain.Fields("MPendingQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("MPendingQty").Value, G_CompanySetting.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("MPendingQty").Value), 2)
                    End If
                    mRow = mRow + 1

                ElseIf ReportFilters(9) = "Alternate" Then
                    If IsDBNull(rsMain.Fields("AUnit").Value) = False Then
                        Throwstring(mRow) = rsMain.Fields("AUnit").Value
                    End If
                    mRow = mRow + 1
                    If ReportFilters(23) <> "All" Then
                        If rsMain.Fields("v6").Value = 1 Then
                            If IsDBNull(rsMain.Fields("Aaltqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Aaltqty").Value, G_CompanySetting.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Aaltqty").Value), 2)
                            End If
                            mRow = mRow + 1
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                        ElseIf rsMain.Fields("v6").Value = 2 Then
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                            If IsDBNull(rsMain.Fields("Aaltqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Aaltqty").Value, G_CompanySetting.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Aaltqty").Value), 2)
                            End If
                            mRow = mRow + 1

                        End If
                    Else
                        If IsDBNull(rsMain.Fields("Aaltqty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("Aaltqty").Value, G_CompanySetting.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Aaltqty").Value), 2)
                        End If
                        mRow = mRow + 1
                        Throwstring(mRow) = ""
                        mRow = mRow + 1
                    End If

                    ' Both ratio inputs are cleared before use, so a null field counts as 0. The
                    ' ratio is AAdjQty over Aaltqty.
                    AddQty1 = 0
                    If IsDBNull(rsMain.Fields("Aaltqty").Value) = False Then
                        AddQty1 = Format_Qty(rsMain.Fields("Aaltqty").Value, G_CompanySetting.AltQtyDecimal)
                    End If
                    AddQty2 = 0
                    If IsDBNull(rsMain.Fields("AAdjQty").Value) = False Then
                        AddQty2 = Format_Qty(rsMain.Fields("AAdjQty").Value, G_CompanySetting.AltQtyDecimal)
                    End If
                    If IsDBNull(rsMain.Fields("AAdjQty").Value) = False Then
                        ' Multiplying by 1 leaves the query's sign unchanged, as in the Main
                        ' layout.
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("AAdjQty").Value * 1, G_CompanySetting.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("AAdjQty").Value * 1), 2)
                    End If
                    mRow = mRow + 1
                    ' The alternate variance cell comes from APendingQty.
                    If IsDBNull(rsMain.Fields("APendingQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("APendingQty").Value, G_CompanySetting.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("APendingQty").Value), 2)
                    End If
                    mRow = mRow + 1


                ElseIf ReportFilters(9) = "Sub" Then
                    If IsDBNull(rsMain.Fields("SUnit").Value) = False Then
                        Throwstring(mRow) = rsMain.Fields("SUnit").Value
                    End If
                    mRow = mRow + 1
                    If ReportFilters(23) <> "All" Then
                        If rsMain.Fields("v6").Value = 1 Then
                            If IsDBNull(rsMain.Fields("Asubqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Asubqty").Value, G_CompanySetting.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Asubqty").Value), 2)
                            End If
                            mRow = mRow + 1
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                        ElseIf rsMain.Fields("v6").Value = 2 Then
                            Throwstring(mRow) = ""
                            mRow = mRow + 1
                            If IsDBNull(rsMain.Fields("Asubqty").Value) = False Then
                                Throwstring(mRow) = Format_Qty(rsMain.Fields("Asubqty").Value, G_CompanySetting.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                    Throw_Total_Footer(mRow) = 0
                                End If
                                Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Asubqty").Value), 2)
                            End If
                            mRow = mRow + 1
                        End If
                    Else
                        If IsDBNull(rsMain.Fields("Asubqty").Value) = False Then
                            Throwstring(mRow) = Format_Qty(rsMain.Fields("Asubqty").Value, G_CompanySetting.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("Asubqty").Value), 2)
                        End If
                        mRow = mRow + 1
                        Throwstring(mRow) = ""
                        mRow = mRow + 1
                    End If
                    ' Both ratio inputs are cleared, then set from Asubqty and SAdjQty. The
                    ' percentage is SAdjQty over Asubqty.
                    AddQty1 = 0
                    If IsDBNull(rsMain.Fields("Asubqty").Value) = False Then
                        AddQty1 = Format_Qty(rsMain.Fields("Asubqty").Value, G_CompanySetting.SubUnitDecimal)
                    End If
                    AddQty2 = 0
                    If IsDBNull(rsMain.Fields("SAdjQty").Value) = False Then
                        AddQty2 = Format_Qty(rsMain.Fields("SAdjQty").Value, G_CompanySetting.SubUnitDecimal)
                    End If
                    If IsDBNull(rsMain.Fields("SAdjQty").Value) = False Then
                        ' The issued cell keeps the query's sign, matching the Main and Alternate
                        ' layouts.
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("SAdjQty").Value * 1, G_CompanySetting.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("SAdjQty").Value * 1), 2)
                    End If
                    mRow = mRow + 1
                    ' The sub variance cell comes from SPendingQty.
                    If IsDBNull(rsMain.Fields("SPendingQty").Value) = False Then
                        Throwstring(mRow) = Format_Qty(rsMain.Fields("SPendingQty").Value, G_CompanySetting.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = RoundOff(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsMain.Fields("SPendingQty").Value), 2)
                    End If
                    mRow = mRow + 1
                End If

                ' The percentage is numerator over denominator times 100, always formatted with
                ' SubUnitDecimal and not added to the footer. A zero denominator makes the Double
                ' division give infinity or NaN instead of raising an error.
                Throwstring(mRow) = Format_Qty(((AddQty2 / AddQty1) * 100), G_CompanySetting.SubUnitDecimal)

                mRow = mRow + 1

                ' The whole 41-slot array becomes the item's text and subitems. Only as many cells
                ' as there are columns are displayed.
                Tmp_Lst = New System.Windows.Forms.ListViewItem(Throwstring)
                ' The item code is kept on the list item, so a row can be traced back to its item
                ' without parsing the displayed name.
                Tmp_Lst.Tag = rsMain.Fields("Itemcode").Value


                MastList.Items.Add(Tmp_Lst)

            End If
            ' Advances for shown and skipped rows alike. Skipping this call would loop on the same
            ' row forever.
            rsMain.MoveNext()
        Loop
        ' Reached both after the last row and after an abort exit, so the recordset is closed
        ' either way.
        rsMain.Close()
        End If

        ' Marks the run as finished by raising the shared flags. The next run's loop will stop at
        ' once unless reportAbort is cleared to False before it starts.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    '================================================
End Class
