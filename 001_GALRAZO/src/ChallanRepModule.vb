Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data.OleDb
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' Entry point for the report. Only "Summary" and "Voucher" in ReportFilters(9) produce rows;
    ''' any other value leaves the list cleared, with headers but no columns.
    ''' </summary>
    Public Sub loadInternalChallanConsumption(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' With Refresh checked, a call after a load has started only raises the abort flags and
        ' hides the progress bar. The row loop below checks reportAbort and stops.
        If RefreshReport.Checked = True And ReportReload = True Then
            GlobalVars.tmpentercnt = True
            GlobalVars.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Set before loading, so the next call made while Refresh is checked takes the abort path
        ' above.
        ReportReload = True
        LableHading.Text = "Internal Challan Consumption"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        CallingReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        If ReportFilters(9) = "Summary" Then
            loadInternalChallanSummary(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        ElseIf ReportFilters(9) = "Voucher" Then
            loadInternalChallanDetailed(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If


    End Sub

    ''' <summary>
    ''' Summary view: one row per source centre, target centre, item and unit, with quantity and
    ''' amount totals added into Throw_Total_Footer.
    ''' </summary>
    Public Sub loadInternalChallanSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ParameterGrpCode As Long
        Dim EnablePref As Boolean
        Dim EnableSize As Boolean
        Dim EnableDesn As Boolean
        Dim EnableLTC As Boolean
        Dim EnableBatch As Boolean
        Dim SelectedMasterItemGrpCallingFrom As String
        Dim ItemGrpObj As MasterConfig.udtMasterItemGrp

        ' The same guard is repeated here, so a direct call to this method also honours a running
        ' refresh.
        If RefreshReport.Checked = True And ReportReload = True Then
            GlobalVars.tmpentercnt = True
            GlobalVars.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' The Integer -1 becomes the string "-1". If no tag-series row is found, the series
            ' filter becomes "in (-1)".
            Dim grp1 As String = -1
            If companyOpt.GeneralDetails.EnableTagSeriesGroup = True Then
                Dim rssett As New ADODB.Recordset
                rssett.CursorLocation = CursorLocationEnum.adUseClient
                ' p1 is spliced into "seriescode in (...)", so it must hold a comma-separated list
                ' of series codes.
                Dim tempsetttt As String = "select top 1 p1 from master1  where mastertype=51 and code =" & companyOpt.GeneralDetails.TagSeriesGroup & " "
                rssett = objGPrinting.RunSqlQueryReturn(tempsetttt, 1)
                If rssett.RecordCount > 0 Then
                    grp1 = rssett.Fields("p1").Value
                End If
            End If


            ReportReload = True

            ParameterGrpCode = -1
            ParameterGrpCode = obj.MasterCode2ParGrpCode(obj.MasterName2Code(ReportFilters(2), lbnotypes.ItemGrp, 0))
            ItemGrpObj = objItemGrpMaster.LoadItemGrpMaster(ParameterGrpCode)
            If ItemGrpObj.ParameterConfigType = ParameterType.Voucher Then
                ParameterGrpCode = -1
            End If

            Company_Parameters = objParConfig.LoadConfigParameter(ParameterGrpCode)


            ' Levels are cumulative: SrNo 3 enables Pref, Size and Desn. A value outside 1 to 5
            ' leaves every flag False.
            If Company_Parameters.SrNo = 1 Then

                EnablePref = True

            ElseIf Company_Parameters.SrNo = 2 Then

                EnablePref = True
                EnableSize = True
            ElseIf Company_Parameters.SrNo = 3 Then

                EnablePref = True
                EnableSize = True
                EnableDesn = True
            ElseIf Company_Parameters.SrNo = 4 Then

                EnablePref = True
                EnableSize = True
                EnableDesn = True
                EnableLTC = True
            ElseIf Company_Parameters.SrNo = 5 Then

                EnablePref = True
                EnableSize = True
                EnableDesn = True
                EnableLTC = True
                EnableBatch = True
            End If


            LableHading.Text = "Internal Challan Consumption"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            CallingReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            MastList.Columns.Add("Source MC", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Target MC", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 130, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)


            Dim count As Double = 0

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim SourceMC As String = ""
            Dim TargetMC As String = ""
            Dim mcopening As Double = -9.999
            Call loadcolumnsetting("InternalChallanSummary", MastList)

            Dim aryitem(20) As String
            Dim value As Double = -9.9999


            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Lbl_Header2.Text = "Series Name : " & ReportFilters(0)

            If GlobalVars.Comp_CompanyDateType = gcdateformatUK Then
                Lbl_Header3.Text = "From : " & FormatDateUK(CDate(ReportFilters(1))) & " To : " & FormatDateUK(CDate(ReportFilters(2)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            If ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = " Source MC Group Name : " & ReportFilters(4)
            Else
                Lbl_Header4.Text = " Source MC Name : " & ReportFilters(5)
            End If

            If ReportFilters(6) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(6) = "GROUP" Then
                Lbl_Header5.Text = " Target MC Group Name : " & ReportFilters(7)
            Else
                Lbl_Header5.Text = " Target MC Name : " & ReportFilters(8)
            End If

            Dim Query As String

            ' The inner query groups tran2 rows per voucher line (srno is in its GROUP BY) and
            ' looks up the names. The outer query sums those lines again by centre pair, item and
            ' unit.
            Query = "     select mastercode2,target,sourcemc,Targetmc,iname,sum(qty1) as qty,sum(amt) as amt1,"
            Query = Query & " munit from(Select dated,vchno,vchcode,vchtype,seriescode,mastercode2,mastercode1, "
            ' These scalar subqueries expect at most one tran1 row per vchcode; more than one
            ' makes the statement fail.
            Query = Query & "  (select v1 from tran1 as t where t.vchcode=tran2.vchcode) as target,"
            Query = Query & "(select name from master1 where code in(select v2 from tran1 as t where t.vchcode=tran2.vchcode)) as sourcemc,"
            Query = Query & "(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as Targetmc"
            Query = Query & ",(select name from master1 as m where m.code=tran2.mastercode1) as iname, Sum(v145) as qty1,Sum(v151) as amt,"
            Query = Query & "(select name from master1 as m where m.code=tran2.v4) as munit from tran2 where trantype=1 "
            Query = Query & " and vchtype=40 and MatIssRecType=19  "
            ' Both ends of the date range are inclusive.
            Query = Query & " and dated >= " & funChangeDateFormat(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & funChangeDateFormat(CDate(ReportFilters(2)), 0, False) & ""

            ' "--All Series--" adds a series filter only when tag series groups are enabled.
            If ReportFilters(0) = "--All Series--" Then
                If companyOpt.GeneralDetails.EnableTagSeriesGroup = True Then
                    Query = Query & " and seriescode in (" & grp1 & ") "
                End If
            Else
                Query = Query & " and seriescode = " & obj.MasterSeriesName2Code(ReportFilters(0), 40) & "  "
            End If

            Query = Query & " group by dated,vchno,vchcode,seriescode,mastercode1,mastercode2,v4,vchtype,srno  ) as v "

            ' The source filter opens the WHERE clause. The target filter below uses WHERE only
            ' when the source mode is ALL, and AND otherwise. A new mode must keep this pairing.
            If ReportFilters(3) = "ALL" Then
                Query = Query & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ' The trailing -1 closes the list, so the group string must end in a comma. For
                ' example, "5,7," gives "in (5,7,-1)", and an empty group gives "in (-1)".
                Query = Query & "  where v.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & CreateGroupString(ReportFilters(4)) & "-1))"

            ElseIf ReportFilters(3) = "ONE" Then
                Query = Query & "  where v.mastercode2 = " & obj.MasterName2Code(ReportFilters(5), lbnotypes.MasterMC, 0) & ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                ' TempSelectedMC must be a non-empty comma list; an empty one produces "in ()",
                ' which is invalid SQL.
                Query = Query & " where  v.mastercode2 in (" & GlobalVars.TempSelectedMC & ")"
            End If

            If ReportFilters(3) = "ALL" Then
                If ReportFilters(6) = "ONE" Then
                    Query = Query & " where v.target = " & obj.MasterName2Code(ReportFilters(8), lbnotypes.MasterMC, 0) & ""
                ElseIf ReportFilters(6) = "GROUP" Then
                    Query = Query & " where v.target in (select code from master1 as m where m.parentgrp in (" & CreateGroupString(ReportFilters(7)) & "-1)) "
                ElseIf ReportFilters(6) = "ALL" Then
                    Query = Query & ""
                ElseIf ReportFilters(6) = "SELECTED" Then
                    Query = Query & " where v.target in (" & GlobalVars.TempSelectedItem & ") "
                End If
            Else
                If ReportFilters(6) = "ONE" Then
                    Query = Query & " and v.target = " & obj.MasterName2Code(ReportFilters(8), lbnotypes.MasterMC, 0) & ""
                ElseIf ReportFilters(6) = "GROUP" Then
                    Query = Query & " and v.target in (select code from master1 as m where m.parentgrp in (" & CreateGroupString(ReportFilters(7)) & "-1)) "
                ElseIf ReportFilters(6) = "ALL" Then
                    Query = Query & ""
                ElseIf ReportFilters(6) = "SELECTED" Then
                    Query = Query & " and v.target in (" & GlobalVars.TempSelectedItem & ") "
                End If
            End If

            Query = Query & " group by  mastercode2,target,sourcemc,Targetmc,iname,munit"

            ' This order is required by the loop, which blanks a centre name that repeats the
            ' previous row's.
            Query = Query & "  order by sourcemc,Targetmc"

            Dim rsCompany As New ADODB.Recordset

            rsCompany = objGPrinting.RunSqlQueryReturn(Query, 1)

            ' The counter starts at 1 and is used before it is incremented. With 4 rows the bar
            ' shows 25, 50, 75, 100. An empty result never enters the loop, so there is no
            ' division by zero.
            ReportRowCounter = 1
            While rsCompany.EOF = False
                ' An abort stops before the current row is added, so the footer totals cover only
                ' the rows already shown.
                If GlobalVars.reportAbort = True Then
                    Exit While
                Else

                    PrgressBar.Value = ReportRowCounter / rsCompany.RecordCount * 100
                    ReportRowCounter = ReportRowCounter + 1
                End If

                Dim lstitm As System.Windows.Forms.ListViewItem


                ' aryitem has 21 slots and the row fills only 0 to 5. All 21 slots are passed to
                ' the ListViewItem.
                aryitem(0) = ""
                aryitem(1) = ""
                aryitem(2) = ""
                aryitem(3) = ""
                aryitem(4) = ""
                aryitem(5) = ""
                aryitem(6) = ""
                aryitem(7) = ""
                aryitem(8) = ""
                aryitem(9) = ""
                aryitem(10) = ""

                ' count is both the column index and the index into Throw_Total_Footer. Totals
                ' therefore land in slot 3 (Quantity) and slot 5 (Amount).
                count = 0

                ' Source and target are compared independently. A target name is blanked whenever
                ' it matches the previous row's, even if the source changed.
                If SourceMC <> rsCompany.Fields("sourcemc").Value Then
                    If Not IsDBNull(rsCompany.Fields("sourcemc").Value) Then aryitem(count) = rsCompany.Fields("sourcemc").Value
                    count = count + 1
                Else
                    aryitem(count) = ""
                    count = count + 1
                End If

                SourceMC = rsCompany.Fields("sourcemc").Value

                If TargetMC <> rsCompany.Fields("Targetmc").Value Then
                    If Not IsDBNull(rsCompany.Fields("Targetmc").Value) Then aryitem(count) = rsCompany.Fields("Targetmc").Value
                    count = count + 1
                Else
                    aryitem(count) = ""
                    count = count + 1
                End If

                TargetMC = rsCompany.Fields("Targetmc").Value

                If Not IsDBNull(rsCompany.Fields("iname").Value) Then aryitem(count) = rsCompany.Fields("iname").Value
                count = count + 1

                If Not IsDBNull(rsCompany.Fields("qty").Value) Then
                    ' The sign is flipped for the cell and the footer: a stored -12.5 shows as
                    ' 12.50.
                    aryitem(count) = frmt(rsCompany.Fields("qty").Value * -1, 2)
                    ' An empty footer cell is seeded with 0 because CDbl("") throws. The total is
                    ' re-rounded to 2 places after each addition.
                    If Len(Trim(Throw_Total_Footer(count))) = 0 Then
                        Throw_Total_Footer(count) = 0
                    End If

                    Throw_Total_Footer(count) = frmt(CDbl(Throw_Total_Footer(count)) + CDbl(rsCompany.Fields("qty").Value * -1), 2)
                End If
                count = count + 1
                If Not IsDBNull(rsCompany.Fields("munit").Value) Then aryitem(count) = rsCompany.Fields("munit").Value
                count = count + 1
                If Not IsDBNull(rsCompany.Fields("amt1").Value) Then
                    aryitem(count) = frmt(rsCompany.Fields("amt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(count))) = 0 Then
                        Throw_Total_Footer(count) = 0
                    End If

                    Throw_Total_Footer(count) = frmt(CDbl(Throw_Total_Footer(count)) + CDbl(rsCompany.Fields("amt1").Value), 2)
                End If
                count = count + 1

                lstitm = New System.Windows.Forms.ListViewItem(aryitem)
                ' The fields after the report name follow ReportFilters order (0 to 10). Source
                ' and target are set to "ONE" by name, with the group slots empty, and the view is
                ' set to "Voucher" for drill-down.
                lstitm.Tag = "InternalChallanDetailed" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "ONE" & ";;" & rsCompany.Fields("sourcemc").Value & ";" & "ONE" & ";;" & rsCompany.Fields("Targetmc").Value & ";" & "Voucher" & ";" & ReportFilters(10) & ";"
                MastList.Items.Add(lstitm)
                rsCompany.MoveNext()
            End While
        End If

        ' This runs after both a full load and a refresh abort. reportAbort is never cleared in
        ' this method, so the row loop of a later run exits at its first row while the flag stays
        ' True.
        GlobalVars.tmpentercnt = True
        GlobalVars.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub
    End Sub

End Class
