' Builds the internal challan consumption report in a ListView. loadInternalChallanConsumption
' clears the list and labels, then sends ReportFilters(9) "Summary" to loadInternalChallanSummary
' and "Voucher" to loadInternalChallanDetailed. The summary runs one query that totals consumption
' per source centre, target, item and unit, and tags each row with a filter string in the voucher
' layout. The voucher view lists each line with a parameterised query. Both read the same
' ReportFilters positions (0 series, 1 and 2 the period, 3 to 5 the source choice, 6 to 8 the
' target choice), add quantity and amount into Throw_Total_Footer, and end by setting
' AppGlobals.tmpentercnt and reportAbort to True and hiding the progress bar.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data.OleDb
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' Entry point for the report. The RefreshReport and ReportReload pair works as a stop switch:
    ''' when the box is checked and an earlier call left ReportReload True, this call only stops the
    ''' report and returns. Otherwise it marks the load, clears the list and labels, and dispatches
    ''' on ReportFilters(9). A value other than "Summary" or "Voucher" leaves the list empty with
    ''' only the heading set.
    ''' </summary>
    Public Sub loadInternalChallanConsumption(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' Setting reportAbort makes the summary and voucher loops stop before their next row.
        ' DoEvents lets pending window messages run, so the hidden progress bar is repainted
        ' before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Set before any work, so a second call made with the box checked takes the stop path
        ' above.
        ReportReload = True
        LableHading.Text = "Internal Challan Consumption"
        ' Both rows and columns are removed, so whichever view is chosen starts from an empty
        ' list.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        ' CallingReportHeader hands all nine arguments, the footer array included, to
        ' ClearReportLabels (see the helper region).
        CallingReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' The summary has the same stop check on entry, so ReportReload is dropped to False first.
        ' Without that, the checked-box case would abort the summary before it loaded anything.
        ' The voucher view has no such check and is called with the flag still True.
        If ReportFilters(9) = "Summary" Then
            ReportReload = False
            loadInternalChallanSummary(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        ElseIf ReportFilters(9) = "Voucher" Then
            loadInternalChallanDetailed(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If


    End Sub

    ''' <summary>
    ''' Loads the summary view. Unless stopped on entry, it reads the series group and parameter
    ''' settings, writes the column layout and header labels, and builds one SQL text totalling
    ''' consumption lines per source centre, target, item and unit. It then adds one list row per
    ''' result row, with running totals in Throw_Total_Footer. Both paths end in the same flag and
    ''' progress-bar reset below the If.
    ''' </summary>
    Public Sub loadInternalChallanSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' CompanyDateTypeAD is also CalenderType.ShortDate; the header takes the FormatDateUK path
        ' only when the company date type equals it.
        Const gcdateformatUK As String = CompanyDateTypeAD
        Dim Company_Parameters As ConfigurationInfo.udtInvParameterSetting
        Dim ReportRowCounter As Long
        Dim ParameterGrpCode As Long
        Dim EnablePref As Boolean
        Dim EnableSize As Boolean
        Dim EnableDesn As Boolean
        Dim EnableLTC As Boolean
        Dim EnableBatch As Boolean
        Dim SelectedMasterItemGrpCallingFrom As String
        Dim ItemGrpObj As MasterConfig.udtMasterItemGrp

        ' Same stop check as the entry method. It fires here only when the caller left
        ' ReportReload True, since the entry method sets it False before calling.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' With Option Strict Off the -1 is stored as the text "-1". It remains the series list
            ' when the lookup below finds no row, and the All Series filter then becomes
            ' seriescode in (-1).
            Dim grp1 As String = -1
            ' When the company limits series to a tag group, p1 of the master1 row with mastertype
            ' 51 and that group code becomes the series list. It is written later inside IN (...),
            ' so p1 has to hold comma-separated codes.
            If companyOpt.GeneralDetails.EnableTagSeriesGroup = True Then
                Dim rssett As New ADODB.Recordset
                rssett.CursorLocation = CursorLocationEnum.adUseClient
                Dim tempsetttt As String = "select top 1 p1 from master1  where mastertype=51 and code =" & companyOpt.GeneralDetails.TagSeriesGroup & " "
                rssett = objGPrinting.RunSqlQueryReturn(tempsetttt, 1)
                ' Only one row is asked for (top 1); RecordCount is read just to test whether it
                ' came back.
                If rssett.RecordCount > 0 Then
                    grp1 = rssett.Fields("p1").Value
                End If
            End If


            ' Set again, so the flag stays True through the load and a checked-box call arriving
            ' meanwhile takes the stop path.
            ReportReload = True

            ' MasterName2Code turns ReportFilters(2) into an item group code, and
            ' MasterCode2ParGrpCode gives its parameter group. The loaded group then decides
            ' whether that group's settings or the common -1 settings are read.
            ParameterGrpCode = -1
            ParameterGrpCode = obj.MasterCode2ParGrpCode(obj.MasterName2Code(ReportFilters(2), lbnotypes.ItemGrp, 0))
            ItemGrpObj = objItemGrpMaster.LoadItemGrpMaster(ParameterGrpCode)
            ' A group whose ParameterConfigType is ParameterType.Voucher (DefaultConfig) takes the
            ' company-wide parameters, loaded as group -1.
            If ItemGrpObj.ParameterConfigType = ParameterType.Voucher Then
                ParameterGrpCode = -1
            End If

            ' The SrNo of the loaded settings drives the flag ladder below.
            Company_Parameters = objParConfig.LoadConfigParameter(ParameterGrpCode)


            ' SrNo sets a cumulative ladder: each level turns on every flag of the level below
            ' plus one more. For example, SrNo 3 sets Pref, Size and Desn, while LTC and Batch
            ' stay False. Any SrNo outside 1 to 5 leaves all five False.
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


            ' Rows and columns are cleared again before the six summary columns are added, so no
            ' earlier column stays in front of them.
            LableHading.Text = "Internal Challan Consumption"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            CallingReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' Column order fixes the cell indexes used below: 0 source, 1 target, 2 item, 3
            ' quantity, 4 unit, 5 amount. The totals use the same indexes 3 and 5 in
            ' Throw_Total_Footer.
            MastList.Columns.Add("Source MC", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Target MC", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 130, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)


            ' count is the running cell index inside each row; it is reset to 0 per row and
            ' stepped once per column.
            Dim count As Double = 0

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim SourceMC As String = ""
            Dim TargetMC As String = ""
            Dim mcopening As Double = -9.999
            ' loadcolumnsetting passes the layout name InternalChallanSummary to LoadColumnWidths,
            ' after the six columns have been added.
            Call loadcolumnsetting("InternalChallanSummary", MastList)

            ' Holds 21 cells, though only 0 to 5 carry values. Cells 0 to 10 are blanked on each
            ' row, so no text carries over from the row before.
            Dim aryitem(20) As String
            Dim value As Double = -9.9999


            ' Set again after loadcolumnsetting, so these three settings are the ones in force
            ' once the layout has loaded.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' ReportFilters(0) is either a series name or "--All Series--".
            Lbl_Header2.Text = "Series Name : " & ReportFilters(0)

            ' When the company date type equals CompanyDateTypeAD, the dates go through
            ' FormatDateUK, which the helper region maps to FormatCompanyDate. Otherwise they
            ' print with the fixed dd-MM-yyyy pattern.
            If AppGlobals.Comp_CompanyDateType = gcdateformatUK Then
                Lbl_Header3.Text = "From : " & FormatDateUK(CDate(ReportFilters(1))) & " To : " & FormatDateUK(CDate(ReportFilters(2)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            ' Header4 describes the source choice in ReportFilters(3). GROUP shows the group name
            ' from (4); ONE, SELECTED and any other mode show the name from (5).
            If ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = " Source MC Group Name : " & ReportFilters(4)
            Else
                Lbl_Header4.Text = " Source MC Name : " & ReportFilters(5)
            End If

            ' Header5 does the same for the target choice, using (6), (7) and (8).
            If ReportFilters(6) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(6) = "GROUP" Then
                Lbl_Header5.Text = " Target MC Group Name : " & ReportFilters(7)
            Else
                Lbl_Header5.Text = " Target MC Name : " & ReportFilters(8)
            End If

            Dim Query As String

            ' The query has two levels. The inner select, aliased v, yields one row per voucher
            ' line. The outer select sums those per mastercode2, target code, source and target
            ' names, item name and unit. Each list row therefore totals one item moved between one
            ' source and one target over the period.
            Query = "     select mastercode2,target,sourcemc,Targetmc,iname,sum(qty1) as qty,sum(amt) as amt1,"
            Query = Query & " munit from(Select dated,vchno,vchcode,vchtype,seriescode,mastercode2,mastercode1, "
            ' target is the v1 code of the line's tran1 header and is what the target filters
            ' compare. sourcemc and Targetmc are the master1 names of that header's v2 and v1, the
            ' text that is shown and sorted on. Each subquery matches on vchcode, so it expects
            ' one tran1 row per voucher.
            Query = Query & "  (select v1 from tran1 as t where t.vchcode=tran2.vchcode) as target,"
            Query = Query & "(select name from master1 where code in(select v2 from tran1 as t where t.vchcode=tran2.vchcode)) as sourcemc,"
            Query = Query & "(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as Targetmc"
            ' Quantity and amount sum v145 and v151 of the line; munit is the master1 name of v4.
            Query = Query & ",(select name from master1 as m where m.code=tran2.mastercode1) as iname, Sum(v145) as qty1,Sum(v151) as amt,"
            Query = Query & "(select name from master1 as m where m.code=tran2.v4) as munit from tran2 where trantype=1 "
            ' Only lines with trantype 1, vchtype 40 and MatIssRecType 19 are read.
            Query = Query & " and vchtype=40 and MatIssRecType=19  "
            ' funChangeDateFormat maps to FormatDateLiteral with style 0 and no time, which writes
            ' each bound straight into the SQL text. Both bounds are inclusive.
            Query = Query & " and dated >= " & funChangeDateFormat(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & funChangeDateFormat(CDate(ReportFilters(2)), 0, False) & ""

            ' All Series adds a series condition only when the tag series group is on, using grp1
            ' from the lookup above. A named series is resolved with MasterSeriesName2Code for
            ' voucher type 40.
            If ReportFilters(0) = "--All Series--" Then
                If companyOpt.GeneralDetails.EnableTagSeriesGroup = True Then
                    Query = Query & " and seriescode in (" & grp1 & ") "
                End If
            Else
                Query = Query & " and seriescode = " & obj.MasterSeriesName2Code(ReportFilters(0), 40) & "  "
            End If

            ' Grouping on srno as well keeps separate lines of one voucher apart, even when item,
            ' unit and centre match.
            Query = Query & " group by dated,vchno,vchcode,seriescode,mastercode1,mastercode2,v4,vchtype,srno  ) as v "

            ' The source filter on mastercode2 opens the WHERE of the outer select for GROUP, ONE
            ' and SELECTED; ALL adds nothing.
            If ReportFilters(3) = "ALL" Then
                Query = Query & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ' GROUP takes mastertype 11 masters whose parentgrp is in the group list.
                ' CreateGroupString's text is written directly before -1, so a result such as
                ' "12,15," reads as IN (12,15,-1), and an empty result reads as IN (-1).
                Query = Query & "  where v.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & CreateGroupString(ReportFilters(4)) & "-1))"

            ElseIf ReportFilters(3) = "ONE" Then
                Query = Query & "  where v.mastercode2 = " & obj.MasterName2Code(ReportFilters(5), lbnotypes.MasterMC, 0) & ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                ' SELECTED writes in the code list held in AppGlobals.TempSelectedMC.
                Query = Query & " where  v.mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
            End If

            ' The target filter starts with WHERE only when the source mode is ALL, and with AND
            ' otherwise. It therefore relies on the source block having written WHERE for every
            ' other mode, so ReportFilters(3) is expected to be ALL, GROUP, ONE or SELECTED.
            If ReportFilters(3) = "ALL" Then
                If ReportFilters(6) = "ONE" Then
                    Query = Query & " where v.target = " & obj.MasterName2Code(ReportFilters(8), lbnotypes.MasterMC, 0) & ""
                ElseIf ReportFilters(6) = "GROUP" Then
                    ' The target group subquery selects by parentgrp alone, without the mastertype
                    ' condition of the source group filter.
                    Query = Query & " where v.target in (select code from master1 as m where m.parentgrp in (" & CreateGroupString(ReportFilters(7)) & "-1)) "
                ElseIf ReportFilters(6) = "ALL" Then
                    Query = Query & ""
                ElseIf ReportFilters(6) = "SELECTED" Then
                    ' Selected targets come from AppGlobals.TempSelectedItem, not from
                    ' TempSelectedMC.
                    Query = Query & " where v.target in (" & AppGlobals.TempSelectedItem & ") "
                End If
            Else
                If ReportFilters(6) = "ONE" Then
                    Query = Query & " and v.target = " & obj.MasterName2Code(ReportFilters(8), lbnotypes.MasterMC, 0) & ""
                ElseIf ReportFilters(6) = "GROUP" Then
                    Query = Query & " and v.target in (select code from master1 as m where m.parentgrp in (" & CreateGroupString(ReportFilters(7)) & "-1)) "
                ElseIf ReportFilters(6) = "ALL" Then
                    Query = Query & ""
                ElseIf ReportFilters(6) = "SELECTED" Then
                    Query = Query & " and v.target in (" & AppGlobals.TempSelectedItem & ") "
                End If
            End If

            ' Outer grouping: two inner rows with the same source, target, item and unit and qty
            ' -5 and -3 merge into one row with qty -8, shown as 8.00.
            Query = Query & " group by  mastercode2,target,sourcemc,Targetmc,iname,munit"

            ' Sorting by source and then target is what lets the loop blank repeated source names.
            Query = Query & "  order by sourcemc,Targetmc"

            Dim rsCompany As New ADODB.Recordset

            rsCompany = objGPrinting.RunSqlQueryReturn(Query, 1)

            ' Starts at 1 so the bar reaches 100 on the last row; with 4 rows it shows 25, 50, 75
            ' and 100.
            ReportRowCounter = 1
            While rsCompany.EOF = False
                ' Checked before each row. When reportAbort is True at that point, the loop ends
                ' without adding the row.
                If AppGlobals.reportAbort = True Then
                    Exit While
                Else

                    ' The quotient is a Double; with Option Strict Off it is rounded into the
                    ' Integer Value, so row 1 of 3 gives 33.
                    PrgressBar.Value = ReportRowCounter / rsCompany.RecordCount * 100
                    ReportRowCounter = ReportRowCounter + 1
                End If

                Dim lstitm As System.Windows.Forms.ListViewItem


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

                count = 0

                ' A source name is written only when it differs from the previous row's. With rows
                ' sorted by source, each source appears on its first row and the rows under it are
                ' blank. Null names count as empty text.
                If SourceMC <> IIf(IsDBNull(rsCompany.Fields("sourcemc").Value), "", rsCompany.Fields("sourcemc").Value) Then
                    If Not IsDBNull(rsCompany.Fields("sourcemc").Value) Then aryitem(count) = rsCompany.Fields("sourcemc").Value
                    count = count + 1
                Else
                    aryitem(count) = ""
                    count = count + 1
                End If

                ' Saved after the comparison, so the next row compares against this one.
                SourceMC = IIf(IsDBNull(rsCompany.Fields("sourcemc").Value), "", rsCompany.Fields("sourcemc").Value)

                ' The target is compared independently of the source, so a new source whose first
                ' target equals the last target shown also gets a blank target. Rows (A,X), (A,Y),
                ' (B,Y) display as A X, blank Y, B blank.
                If TargetMC <> IIf(IsDBNull(rsCompany.Fields("Targetmc").Value), "", rsCompany.Fields("Targetmc").Value) Then
                    If Not IsDBNull(rsCompany.Fields("Targetmc").Value) Then aryitem(count) = rsCompany.Fields("Targetmc").Value
                    count = count + 1
                Else
                    aryitem(count) = ""
                    count = count + 1
                End If

                TargetMC = IIf(IsDBNull(rsCompany.Fields("Targetmc").Value), "", rsCompany.Fields("Targetmc").Value)

                If Not IsDBNull(rsCompany.Fields("iname").Value) Then aryitem(count) = rsCompany.Fields("iname").Value
                count = count + 1

                ' Quantities are shown with the sign flipped, so -12.5 shows as 12.50. The footer
                ' slot at the same index is started at 0 when blank, then the value is added to
                ' its text read back with CDbl. Throw_Total_Footer(3) thus ends as the sum of the
                ' shown quantities.
                If Not IsDBNull(rsCompany.Fields("qty").Value) Then
                    aryitem(count) = frmt(rsCompany.Fields("qty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(count))) = 0 Then
                        Throw_Total_Footer(count) = 0
                    End If

                    Throw_Total_Footer(count) = frmt(CDbl(Throw_Total_Footer(count)) + CDbl(rsCompany.Fields("qty").Value * -1), 2)
                End If
                ' count steps even when qty is null, so the unit always lands in cell 4 and the
                ' quantity cell stays blank.
                count = count + 1
                If Not IsDBNull(rsCompany.Fields("munit").Value) Then aryitem(count) = rsCompany.Fields("munit").Value
                count = count + 1
                ' Amounts keep their sign, and their running total goes to Throw_Total_Footer(5).
                If Not IsDBNull(rsCompany.Fields("amt1").Value) Then
                    aryitem(count) = frmt(rsCompany.Fields("amt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(count))) = 0 Then
                        Throw_Total_Footer(count) = 0
                    End If

                    Throw_Total_Footer(count) = frmt(CDbl(Throw_Total_Footer(count)) + CDbl(rsCompany.Fields("amt1").Value), 2)
                End If
                count = count + 1

                ' The item receives the whole aryitem array, including the cells beyond 5.
                lstitm = New System.Windows.Forms.ListViewItem(aryitem)
                ' The tag carries a filter string for this row's voucher view. With its first
                ' field dropped, the rest line up with ReportFilters: (0) series, (1) and (2) the
                ' period, (3) ONE, (4) empty, (5) source name, (6) ONE, (7) empty, (8) target
                ' name, (9) Voucher and (10) copied as is. This matches how the voucher view reads
                ' a ONE choice from (5) and (8).
                lstitm.Tag = "InternalChallanDetailed" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "ONE" & ";;" & rsCompany.Fields("sourcemc").Value & ";" & "ONE" & ";;" & rsCompany.Fields("Targetmc").Value & ";" & "Voucher" & ";" & ReportFilters(10) & ";"
                MastList.Items.Add(lstitm)
                rsCompany.MoveNext()
            End While
        End If

        ' Reached both after the loop and when the stop check fired, leaving reportAbort and
        ' tmpentercnt True in either case.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub
    End Sub

    ''' <summary>
    ''' The voucher view of the internal challan consumption (ReportFilters(9) "Voucher", as the
    ''' summary rows open it): one row per consumption line (voucher type 40, MatIssRecType 19) in
    ''' the period ReportFilters(1) to (2), with the same series and source/target centre filters
    ''' as the summary; the quantity (shown positive) and the amount are totalled in
    ''' Throw_Total_Footer.
    ''' </summary>
    Private Sub loadInternalChallanDetailed(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The header h is joined on VchCode, so source and target come from h.V2 and h.V1 of each
        ' line's voucher. The two ? marks take the From and To dates as parameters, both
        ' inclusive.
        Dim Sql As String = "SELECT t.Dated, t.VchNo, t.VchCode, (SELECT Name FROM Master1 WHERE Code = h.V2) AS SourceMC, (SELECT Name FROM Master1 WHERE Code = h.V1) AS TargetMC, " &
            "(SELECT Name FROM Master1 WHERE Code = t.Mastercode1) AS IName, (SELECT Name FROM Master1 WHERE Code = t.V4) AS MUnit, t.V145 AS Qty, t.V151 AS Amt " &
            "FROM Tran2 AS t INNER JOIN Tran1 AS h ON h.VchCode = t.VchCode WHERE t.TranType = 1 AND t.VchType = 40 AND t.MatIssRecType = 19 AND t.Dated >= ? AND t.Dated <= ?"
        ' Values holds the parameters in the order their ? marks appear in Sql. Every condition
        ' that adds a ? must add its value right after it, or the bindings shift.
        Dim Values As New List(Of Object) From {CDate(ReportFilters(1)), CDate(ReportFilters(2))}
        ' All Series adds no series condition here, whether or not the tag series group is on.
        If ReportFilters(0) <> "--All Series--" Then
            Sql = Sql & " AND t.SeriesCode = ?"
            Values.Add(obj.MasterSeriesName2Code(ReportFilters(0), 40))
        End If
        ' Each pair is the column to filter and the ReportFilters index of its mode. The source
        ' uses t.Mastercode2 with mode (3), group (4) and name (5); the target uses h.V1 with (6),
        ' (7) and (8). ALL, or any mode not listed, adds no condition.
        For Each Side As Object() In {New Object() {"t.Mastercode2", 3}, New Object() {"h.V1", 6}}
            Select Case ReportFilters(Side(1))
                Case "ONE"
                    Sql = Sql & " AND " & Side(0) & " = ?"
                    ' ONE binds the code found by name, so only this case adds a parameter.
                    Values.Add(obj.MasterName2Code(ReportFilters(Side(1) + 2), lbnotypes.MasterMC, 0))
                Case "GROUP"
                    ' The group list is written into the text rather than bound. Both sides use
                    ' the same ParentGrp subquery, with -1 appended after CreateGroupString's
                    ' result.
                    Sql = Sql & " AND " & Side(0) & " IN (SELECT Code FROM Master1 WHERE ParentGrp IN (" & CreateGroupString(ReportFilters(Side(1) + 1)) & "-1))"
                Case "SELECTED"
                    ' Side 3 (source) reads TempSelectedMC and side 6 (target) reads
                    ' TempSelectedItem, as in the summary; these codes are also written in as
                    ' text.
                    Sql = Sql & " AND " & Side(0) & " IN (" & If(Side(1) = 3, AppGlobals.TempSelectedMC, AppGlobals.TempSelectedItem) & ")"
            End Select
        Next
        ' Lines come out in date, voucher and line order.
        Sql = Sql & " ORDER BY t.Dated, t.VchCode, t.SrNo"

        LableHading.Text = "Internal Challan Consumption"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        ' Date and voucher number come first, which moves quantity to column 5 and amount to
        ' column 7.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Source MC", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Target MC", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 130, HorizontalAlignment.Left)
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        ApplyListViewStyle(MastList)
        Lbl_Header2.Text = "Series Name : " & ReportFilters(0)
        ' Always formats through FormatCompanyDate, with no separate dd-MM-yyyy branch. Header4
        ' and Header5 are not set here and keep whatever the caller left.
        Lbl_Header3.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(1))) & " To : " & FormatCompanyDate(CDate(ReportFilters(2)))
        ' The totals sit in slots 5 and 7 to match those columns, and both are reset to 0 before
        ' any row. Slot 3, used by the summary, is not touched.
        Throw_Total_Footer(5) = 0 : Throw_Total_Footer(7) = 0

        Dim Rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery(Sql, Values.ToArray())
        ' One 8-cell buffer is refilled for every row. Each cell is written on every pass, so
        ' nothing from the previous row remains.
        Dim Cells(7) As String
        ' The abort flag is tested before each row; if it is already True when the loop starts, no
        ' row is added.
        Do Until Rs.EOF Or AppGlobals.reportAbort
            ' Appending "" turns each field into text before Trim, Val or display, so a null name
            ' shows as an empty cell.
            Cells(0) = FormatCompanyDate(Rs.Fields("Dated").Value) : Cells(1) = Trim(Rs.Fields("VchNo").Value & "")
            Cells(2) = Rs.Fields("SourceMC").Value & "" : Cells(3) = Rs.Fields("TargetMC").Value & "" : Cells(4) = Rs.Fields("IName").Value & ""
            ' As in the summary, quantity is shown negated while amount keeps its sign; Val gives
            ' 0 for empty text.
            Cells(5) = FormatAmount(-Val("" & Rs.Fields("Qty").Value), 2) : Cells(6) = Rs.Fields("MUnit").Value & "" : Cells(7) = FormatAmount(Val("" & Rs.Fields("Amt").Value), 2)
            ' The total subtracts the raw quantity, matching the shown positive value: lines with
            ' Qty -4 and -6 show 4.00 and 6.00 and leave 10.00 in slot 5.
            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) - Val("" & Rs.Fields("Qty").Value), 2)
            Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + Val("" & Rs.Fields("Amt").Value), 2)
            ' Each row's Tag is the voucher code of its line, whereas the summary's tag is a
            ' filter string.
            MastList.Items.Add(New ListViewItem(Cells) With {.Tag = Rs.Fields("VchCode").Value})
            Rs.MoveNext()
        Loop
        ' Same closing flags as the summary, without the DoEvents call.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
    End Sub

#Region "Helpers under the names this report class calls them"
    ' Each hands on to the one helper or instance that does the step: the MasterService, query,
    ' master and configuration instances and the settings of AppGlobals, its ClearReportLabels,
    ' ApplyListViewStyle, LoadColumnWidths, FillListValues, ShowListTotal, GetGroupMemberCodes and
    ' GetBranchSeriesCodes, NumberToWords.FormatAmount, SqlFormatter's FormatDateLiteral,
    ' FormatCompanyDate, GetMonthNo and GetMonthName, or StockValuationReport.GroupCodeWithUnderGroup.
    Private ReadOnly aMasterService As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' Every MasterService field is initialised from AppGlobals.MasterData when an instance of this
    ''' class is built. All of them refer to what that property held at that moment, and obj is the
    ''' one the report methods call.
    ''' </summary>
    Private ReadOnly gMasters As MasterService = AppGlobals.MasterData
    Private ReadOnly masterFromService As MasterService = AppGlobals.MasterData
    Private ReadOnly MasterInfo As MasterService = AppGlobals.MasterData
    Private ReadOnly MasterMod As MasterService = AppGlobals.MasterData
    Private ReadOnly MastFunc As MasterService = AppGlobals.MasterData
    Private ReadOnly mastg As MasterService = AppGlobals.MasterData
    Private ReadOnly mCore As MasterService = AppGlobals.MasterData
    Private ReadOnly mobjMasterService As MasterService = AppGlobals.MasterData
    Private ReadOnly obj As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' The ExecuteQuery names likewise read AppGlobals.QueryExecutor once at construction; the
    ''' summary queries through objGPrinting.
    ''' </summary>
    Private ReadOnly aExecuteQuery As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly DbaseZZCon As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly exe As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly GetRecordSet As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly mExecQuery As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly mobjExecuteQuery As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly objGPrinting As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly RsSqlQueryReturn As ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' The MasterConfig names read AppGlobals.MasterSettings; objItemGrpMaster supplies
    ''' LoadItemGrpMaster for the summary.
    ''' </summary>
    Private ReadOnly aModMasterFunc As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly ItemGroupSrv As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly ItemGrpSrv As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly mItemGroup As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly objItemGrpMaster As MasterConfig = AppGlobals.MasterSettings
    ''' <summary>
    ''' The ConfigurationInfo names read AppGlobals.Configuration; objParConfig loads the parameter
    ''' settings behind the SrNo ladder.
    ''' </summary>
    Private ReadOnly ConfigParaSrv As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly mParameter As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly objParConfig As ConfigurationInfo = AppGlobals.Configuration
    ''' <summary>
    ''' Unlike the fields above, these properties read AppGlobals.InventorySettings on every access,
    ''' so they follow any change made to it after the class is built.
    ''' </summary>
    Private ReadOnly Property BPrtInfoOptions As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property con As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property CurrentCompany As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property CurrFyCode As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property FeatureFlags As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property gCompSettings As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property gProgramSetting As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' These properties read AppGlobals.DefaultInfoSettings on every access in the same way.
    ''' </summary>
    Private ReadOnly Property ComSettObjAcc As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property CurrCompany As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property DefaultCurrency As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property ResultantCurrRec As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property udtCurrency As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    ''' <summary>
    ''' Every header and footer name below forwards its whole argument list, unchanged, to
    ''' ClearReportLabels. Each behaves the same whatever its name, and CallingReportHeader, used by
    ''' both report methods, is one of them.
    ''' </summary>
    Private Sub Assign_Additional_Feature_Labeltexts(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AssignValuesToLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankHeaderFooetr(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub CallingReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ChangeReportLabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clear_Labels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearfooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearLable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub CLEARREPORTAMOUNT(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearReportHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clr_Report_Heading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub controlVishisheader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Display_header_footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Footerclear(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FormatHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub funcAccFooterTextReset(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub HeadingInfo(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub killFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub

    Private Sub PopulateForHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Reset_Footer_Header(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub RptHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Send2Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Set_Header_Footer_Label(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetVisibilityHeadersFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub subGetCaption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Window_Caption_change(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' The ListView names all call ApplyListViewStyle with the list and nothing else.
    ''' </summary>
    Private Sub columnsort(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ColumnWidthAdjust(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub FrmSel_Enlager(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ListViewHead(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub LVLayout(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub purview(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetFontSize(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setListHeight(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetLvwHdrText(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetReportColumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setWindowSorter(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SizeList(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub UnHideColumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' Each of these passes the report name and list to LoadColumnWidths, whatever the name says;
    ''' loadcolumnsetting is the one the summary uses.
    ''' </summary>
    Private Sub clears(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub createColomonFile(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateFieldCustomise(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub createTmptable(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillColHD(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillMasterListViewHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ItemColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LedgerColumnsFormatting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub list_columns1(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Load_SelectedMastersInListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadcolumnsetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadlistviewColor(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub PopRepView_Report(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub RsetIdx(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SaveColumnInDB(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub showHideColHdr(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub sortGroupingInvoiceNoWiseReport(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub StoreGridToDataTable(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub TableName(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub UnlockLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' The row-adding names pass only the list and cells to FillListValues; the Flags array is
    ''' accepted and dropped.
    ''' </summary>
    Private Sub AddInColumns(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub addItemInListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddItemsListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub addItemToList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddListItem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddRecordListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub CallToAddTotals(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub createRowinReportGrid(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub filler(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub GetOrderWise_SubTotal(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub ListFill(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub PopRepView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub SetReportReportFilterToLineArray(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub UpdatetoTempTable(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' The total names return whatever ShowListTotal gives for the list and the totals array.
    ''' </summary>
    Private Function AddThrowTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function addTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function CalculateFromListView(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function FooterCol(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function funcNewLVColumnWidth(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function SetLvwFtrText(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function subshowTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function Total_Footer(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function TotalTitleDecilerList(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function updateTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' The number-formatting names all forward to FormatAmount with the same amount and decimals.
    ''' </summary>
    Private Function AccountDisplay(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvertToString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function curFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function CurrencyDecimals(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function fcurrency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function fgShowQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Format2Decimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatNumberDown(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funcGetCurrency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GCS(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetDecimalFromString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetFormattedStringForNumbers(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetQtyDeci(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetQtyString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function myFormatNumeric(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function roundDbl(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToStringMinimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The date-literal names forward value, style and includeTime to FormatDateLiteral;
    ''' funChangeDateFormat is the one the summary query uses.
    ''' </summary>
    Private Function DateSaver(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DateSerial2(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDateForSqlLite(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDateValueForSQLite(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatField(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatFieldData(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcCdate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcDateSaver(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funChangeDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funir(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' The display-date names forward to FormatCompanyDate; FormatDateUK is the one the summary
    ''' header calls.
    ''' </summary>
    Private Function ASTDATETOSTR(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDate_ForDisplay(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateTime(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Dayfmt(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function EntryDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FindReportingDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Format_Date_DateType(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateUK(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateWRTComp(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function funcConvertSystemDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function funcDateNew(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function gData2G(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetDenFromSQLDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' The group-list names ignore IsGroup and pass only the names to GroupCodeWithUnderGroup;
    ''' CreateGroupString, used in the GROUP filters, is one of them.
    ''' </summary>
    Private Function convertMasterString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ConvertSelectedAccountToUnits(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ConvertSelectedItemsToUnits(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function CreateGroupString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function cvrtMsytr2Text(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function delStr(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Filter4stringmaker(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function funcPassMastGroup(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGroupChildCodes(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getGroupCodes(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGrpAndSubgrp(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGrpCdStr(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetItemCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetLedgerGrpCdStr(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodeComma(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetSelectedGroup(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetSelectedGroupCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ImportSelectedRecord(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function WriteAccountCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' Unlike the group-list names above, these pass IsGroup through to GetGroupMemberCodes.
    ''' </summary>
    Private Function AccountGroupWiseAccountCode(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetGroupMemberCodes(GroupName, IsGroup)
    End Function
    Private Function cnvstrMultyAccId(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetGroupMemberCodes(GroupName, IsGroup)
    End Function
    Private Function convertVarToSelectionStr(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetGroupMemberCodes(GroupName, IsGroup)
    End Function
    Private Function guiReportGrpListStr(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetGroupMemberCodes(GroupName, IsGroup)
    End Function
    ' The company state and settings reached as one object (gCompInfo, Company.CompanyMDI), and the
    ' settings, series and helper objects the challan reports name.
    Private ReadOnly gCompInfo As New StockValuationReport.ReportOptions
    ''' <summary>
    ''' A separate new ReportOptions instance from gCompInfo, so a setting changed through one is
    ''' not seen through the other.
    ''' </summary>
    Private ReadOnly CompanyMDI As New StockValuationReport.ReportOptions
    ''' <summary>
    ''' Company, MainUnit, NumFormat and Global_Manipulations all return this instance, so a call
    ''' written as Company.X or NumFormat.X reaches a member of this class.
    ''' </summary>
    Private ReadOnly Property Company As ChallanRepModule
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Reads the same InventorySettings as the properties above, on every access.
    ''' </summary>
    Private ReadOnly Property udtCompany As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' udtInvParameterDet and ParameterDetails are read from InventorySettings each time they are
    ''' used.
    ''' </summary>
    Private ReadOnly Property udtInvParameterDet As ConfigurationInfo.udtInvParameter
        Get
            Return AppGlobals.InventorySettings.udtInvParameterDet
        End Get
    End Property
    Private ReadOnly Property ParameterDetails As Boolean
        Get
            Return AppGlobals.InventorySettings.ParameterDetails
        End Get
    End Property
    ''' <summary>
    ''' companyOpt is AppGlobals.UserRights; the summary reads GeneralDetails.EnableTagSeriesGroup
    ''' and TagSeriesGroup from it.
    ''' </summary>
    Private ReadOnly Property companyOpt As UserControl.udtUserControl
        Get
            Return AppGlobals.UserRights
        End Get
    End Property
    ''' <summary>
    ''' The optional fields of the voucher series these statements would read; they load no series,
    ''' so no optional field is counted and the Op cells stay as the rows left them.
    ''' </summary>
    Private msOpFields As ConfigurationInfo.udtVoucherSeriesConfig
    Private OtherInfoSettings As ConfigurationInfo.udtVoucherSeriesConfig
    Private ReadOnly Property MainUnit As ChallanRepModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property NumFormat As ChallanRepModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property Global_Manipulations As ChallanRepModule
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Like the formatting names above, these three forward to FormatAmount unchanged.
    ''' </summary>
    Private Function ConvQty2String(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Unit(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetStringFromDouble(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>The report filters' dates, which are the dates the queries compare with.</summary>
    Private Function ConverttoShortDate(ByVal value As Date) As Date
        Return value
    End Function
    ''' <summary>
    ''' Also returns the date unchanged.
    ''' </summary>
    Private Function ChangeDateFormatToAD(ByVal value As Date) As Date
        Return value
    End Function
    ''' <summary>
    ''' DateFormat.SavDate is FormatDateLiteral and DateFormat.GeneralDate the format of
    ''' Microsoft.VisualBasic.DateFormat, which SqlFormatter.DateFormat would hide here.
    ''' </summary>
    Private NotInheritable Class DateFormat
        Public Const GeneralDate As Integer = Microsoft.VisualBasic.DateFormat.GeneralDate
        Public Shared Function SavDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
            Return FormatDateLiteral(value, style, includeTime)
        End Function
    End Class
    ''' <summary>
    ''' ShortDate is the same CompanyDateTypeAD constant that the summary names gcdateformatUK, so
    ''' both compare the company date type against one value.
    ''' </summary>
    Private NotInheritable Class CalenderType
        Public Const ShortDate As String = CompanyDateTypeAD
    End Class
    ''' <summary>What MasterParaName2Code gives for a name no parameter has.</summary>
    Private Enum EnumMasterSeriesCode
        NotExists = 0
    End Enum
    ''' <summary>The rectype of a purchase challan return line (as ChallanRepModule.loadPurcReturnChallandet writes it, 25).</summary>
    Private Enum EnumRecType
        Purchase_Challan_Return = 25
    End Enum
    ''' <summary>
    ''' Supplier resolves to the account master type of MasterConfig.
    ''' </summary>
    Private Enum EnumMasterType
        Supplier = MasterConfig.eMasterType.Account
    End Enum
    ''' <summary>
    ''' The master types given to MasterName2Code above: ItemGrp for the item group lookup, MasterMC
    ''' for the source and target names.
    ''' </summary>
    Private Enum lbnotypes
        ItemGrp = MasterConfig.eMasterType.ItemGroup
        MasterMC = MasterConfig.eMasterType.Material_Center
    End Enum
    ''' <summary>An item group whose parameters follow the common configuration (group -1).</summary>
    Private Enum ParameterType
        Voucher = MasterConfig.EnumGrpCategory.DefaultConfig
    End Enum
    ''' <summary>
    ''' Another name that forwards only to ApplyListViewStyle.
    ''' </summary>
    Private Sub setListViewHeader(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
#End Region
End Class
