' Builds a list-view report of journal vouchers in a date range, with one row for each item and
' first-parameter value on a voucher that can be traced to a cutting-process record. The method
' first resets the list, the header and footer labels, and the columns. It then loads a parameter
' configuration chosen from the item filter, and that configuration's SrNo decides which caption
' columns and per-value quantity columns are added. Next it reads tran1 vouchers whose Vchitemref
' lines match the date, item and machine filters. For each voucher it walks the items and their
' distinct para1 values, fills the reusable stritem array and adds one ListViewItem per row, while
' adding quantities into the caller's Throw_Total_Footer array. If RefreshReport is checked on a
' later call, no rebuild happens; that call only raises the abort flag. Both paths end by setting
' the global flags and hiding the progress bar.
Option Strict Off
Option Explicit On
Partial Public Class MixReport
    '=========================== 1. STOCK JOURNAL MONTHLY REPORT ================
    Public Sub StockJournalParm(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Parameter configuration for the resolved group code. Its SrNo chooses the column layout
        ' here and again decides, during the row fill, whether per-para3 quantity cells are
        ' written.
        Dim udtCurConfigParaCode As ConfigurationInfo.udtInvParameterSetting
        ' One-based record counter for the outer voucher loop; it feeds the progress bar.
        Dim ind As Long

        '======== Local Variables =========

        Dim StrReportRecord1 As String
        Dim StrReportRecord As String

        ' Item-group code used to load the configuration and, later, to resolve predefined para3
        ' values. A value of -1 means no single group applies.
        Dim ParGrpCode As Long
        Dim ParGrpConfig As MasterConfig.udtMasterItemGrp
        Dim ProcessParaador As Double

        ' Counts the dynamic right-aligned quantity columns added for distinct parameter values;
        ' it sizes stritem.
        Dim NoOfPara1 As Long
        Dim SQLQueryParaGrp As String
        Dim SQLQueryParaGrpRs As ADODB.Recordset

        ' Upper bound for stritem: NoOfPara1 plus 10 slots for the fixed and caption columns.
        Dim NoOfInternalColumns As Long
        ' Cell texts for one list row. The array is reused across rows and handed to ListViewItem
        ' when a row is complete.
        Dim stritem() As String

        '======== Listview Variables ======
        Dim OneRecord As System.Windows.Forms.ListViewItem

        ' Quantity for one para3 value in the current row, stored as a positive number.
        Dim ProcessParaAsJWOutQty As Double
        '================================================================

        Dim RowIndex As Integer
        ' Position of the next cell in stritem. It goes up by one after each cell is filled and
        ' returns to 0 after a row is added.
        Dim ColIndex As Long

        ' processcode of the first matched itemparameterdetails record; it stays empty when
        ' nothing matched.
        Dim StichingProcess As String

        Dim CutCommonParaNo As Long
        Dim ContractPRQty As Double
        Dim ItemProcessCode As String
        Dim ParaGrpSet As String

        Dim AddDescriptionRs As ADODB.Recordset
        Dim Mastercode_Filter As String

        Dim JWOutQty_Filter As String
        ' vchcode of the matched cutting-process record. Zero means nothing matched, and then no
        ' row is produced for that para1 value.
        Dim JobNoset As Long
        Dim DataExistFlag As Boolean

        ' Running sum of the row's para3 quantities. It is written into the total cell, added to
        ' the footer, then zeroed for the next row.
        Dim ProcessTotal As Double

        Dim SQlqueryJournalCut As String
        Dim SQLQeryJournalLp As Object
        Dim SQlqueryStichingWIPDesignNo As Object
        ' Used only to check that the matched cutting voucher exists in tran1.
        Dim JournalMainRs1 As ADODB.Recordset
        Dim JournalCutRs As ADODB.Recordset
        ' master1 rows for the items that appear on the current journal voucher.
        Dim VchItemRefJournalCutRs As ADODB.Recordset
        ' The itemparameterdetails record that links a journal line to its cutting-process
        ' voucher; its vchcode, processcode and vchno fill the first cells of a row.
        Dim GrIdParentCode As ADODB.Recordset

        ' This is a repeat call after a build has started. It does not rebuild; it sets
        ' reportAbort instead. The build loop calls DoEvents, so this branch can run while that
        ' loop is still working, and the loop then exits at its next record.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Records that a build has begun, so that a later call with RefreshReport checked
            ' takes the abort branch above.
            ReportReload = True
            LableHading.Text = "Item Generated (in house Report)"

            ' Columns are cleared together with the items because the column set depends on the
            ' configuration loaded below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before any Throw_Total_Footer entry is written by the row fill further down.
            Call Support_Heading_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The two filter strings differ only in whether vchtype 39 is in the excluded list.
            If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                JWOutQty_Filter = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                JWOutQty_Filter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            'Needs to set variables before proceed
            'Filters only for Group Detailed
            ParGrpCode = -1
            ' ReportFilters layout as used here: 0 is the item mode, 1 the item group name, 2 the
            ' item or category name, 3 the machine mode, 4 the machine group name, 5 the machine
            ' name, and 6 and 7 the start and end dates. In ONE mode the group is the parameter
            ' group of the chosen item.
            If ReportFilters(0) = "ONE" Then
                'Selected Item  (Store Iteman Name only)
                ParGrpCode = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters(2), eMasterType.ItemName, 0))
            ElseIf ReportFilters(0) = "GROUP" Then
                'Selected Item Group(store. Item Group Name only)
                ParGrpCode = AppGlobals.MasterData.MasterName2Code(ReportFilters(1), eMasterType.ItemGrp, 0)
            End If

            ' These modes cover many groups, so no single group configuration applies. Any mode
            ' not handled above also keeps the initial -1.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                ParGrpCode = -1
            End If

            ' A ParameterConfigType of 0 means the group has no configuration of its own, so the
            ' -1 configuration is loaded instead.
            ParGrpConfig = AppGlobals.MasterSettings.LoadItemGrpMaster(ParGrpCode)
            If ParGrpConfig.ParameterConfigType = 0 Then
                ParGrpCode = -1
            End If

            udtCurConfigParaCode = AppGlobals.Configuration.LoadConfigParameter(ParGrpCode)

            ' Indices 0 to 3 are the fixed columns. The row fill writes the voucher date, the
            ' cutting voucher number, the item name and the process name into them in that order.
            MastList.Columns.Add("Date", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("W/O No", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("style", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Process", 100, HorizontalAlignment.Left)

            ' NoOfPara1 starts at zero so that only columns added in the branch below are counted.
            SQLQueryParaGrpRs = New ADODB.Recordset
            NoOfPara1 = 0
            StrReportRecord1 = ""

            ' Each layout first adds left-aligned caption columns for the parameters shown as
            ' text. It then adds one right-aligned column per distinct value of the remaining
            ' parameter, headed by that parameter's caption and value name, and counts each one in
            ' NoOfPara1.
            If udtCurConfigParaCode.SrNo = 1 Then
                StrReportRecord1 = ""
                ' With SrNo 1 there are no caption columns, and the para1 values are read without
                ' an ORDER BY, so their column order follows the query's return order.
                SQLQueryParaGrp = "select distinct para1 from itemparameterdetails"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)

                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop


            ElseIf udtCurConfigParaCode.SrNo = 2 Then
                StrReportRecord1 = ",para2"

                ' The caption column sits at index 4, right after the fixed columns.
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para1 from itemparameterdetails  order by para1"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)

                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop

            ElseIf udtCurConfigParaCode.SrNo = 2 Then
                StrReportRecord1 = ",para1"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                SQLQueryParaGrp = "select distinct para2 from itemparameterdetails  order by para2"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)

                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 3 Then

                ' With SrNo 3, captions 1 and 2 take indices 4 and 5, and the quantity columns
                ' start at index 6. The row fill writes the para1 name into 4 and the para2 name
                ' into 5, so its quantity cells line up from 6.
                StrReportRecord1 = ",para2,para3"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)

                ' When Predefine1 is 1, the values come from this group's predefineparameter rows
                ' ordered by alias; otherwise they are the distinct para3 values. The row fill
                ' repeats exactly this choice, so cell order matches column order.
                If udtCurConfigParaCode.Predefine1 = 1 Then
                    SQLQueryParaGrp = "select name as para3 from predefineparameter where ItemGrpCode =" & ParGrpCode & " and parametersrno=3 order by alias"
                Else
                    SQLQueryParaGrp = "select distinct para3 from itemparameterdetails order by para3 "
                End If
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)

                Do While (SQLQueryParaGrpRs.EOF = False)

                    ' A value whose name lookup is empty gets no column. The row fill applies the
                    ' same test, which keeps later cells under the right headers. Here the header
                    ' shows the raw para3 value, not the looked-up name.
                    If Len(AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para3").Value)) <> 0 Then
                        NoOfPara1 = NoOfPara1 + 1
                        MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3 & "(" & SQLQueryParaGrpRs.Fields("para3").Value & ")", 100, HorizontalAlignment.Right)
                    End If
                    SQLQueryParaGrpRs.MoveNext()
                Loop

            ElseIf udtCurConfigParaCode.SrNo = 3 Then

            ElseIf udtCurConfigParaCode.SrNo = 4 Then

                ' With SrNo 4, three caption columns fill indices 4 to 6, and the para1 quantity
                ' columns follow from index 7.
                StrReportRecord1 = ",para2,para3,para4"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para1 from itemparameterdetails order by para1"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 4 Then
                StrReportRecord1 = ",para1,para3,para4"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para2 from itemparameterdetails order by para2"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 4 Then
                StrReportRecord1 = ",para1,para2,para4"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para3 from itemparameterdetails order by para3"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para3").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 4 Then
                StrReportRecord1 = ",para1,para2,para3"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para4 from itemparameterdetails order by para4"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para4").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 5 Then

                ' With SrNo 5, four caption columns fill indices 4 to 7, and the para1 quantity
                ' columns follow from index 8.
                StrReportRecord1 = ",para2,para3,para4,para5"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption5, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para1 from itemparameterdetails order by para1"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 5 Then
                StrReportRecord1 = ",para1,para3,para4,para5"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption5, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para2 from itemparameterdetails order by para2"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 5 Then
                StrReportRecord1 = ",para1,para2,para4,para5"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption5, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para3 from itemparameterdetails order by para3"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para3").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 5 Then
                StrReportRecord1 = ",para1,para2,para3,para5"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption5, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para4 from itemparameterdetails order by para4"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para4").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop
            ElseIf udtCurConfigParaCode.SrNo = 5 Then
                StrReportRecord1 = ",para1,para2,para3,para4"

                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(udtCurConfigParaCode.ParaCaption4, 100, HorizontalAlignment.Left)

                SQLQueryParaGrp = "select distinct para5 from itemparameterdetails order by para5"
                SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)


                Do While (SQLQueryParaGrpRs.EOF = False)
                    NoOfPara1 = NoOfPara1 + 1
                    MastList.Columns.Add(udtCurConfigParaCode.ParaCaption5 & "(" & AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para5").Value) & ")", 100, HorizontalAlignment.Right)
                    SQLQueryParaGrpRs.MoveNext()
                Loop

            End If

            ' Total Qty. is the last column added here. For layouts other than 3, the row fill
            ' finds it with Columns.Count - 1.
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)

            ' Example: with SrNo 3 and five named para3 values, there are 4 + 2 + 5 + 1 = 12
            ' columns. NoOfInternalColumns becomes 15, and ReDim gives stritem the indices 0 to
            ' 15.
            NoOfInternalColumns = NoOfPara1 + 10
            ReDim stritem(NoOfInternalColumns)


            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                ' ReportFilters(6) is the start date. It is shown in the company's custom format
                ' when that is set, otherwise as dd-MM-yyyy.
                Lbl_Header2.Text = "Report Date As On : " & FormatCustomDate(ReportFilters(6))
            Else
                Lbl_Header2.Text = "Report Date As On : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            'Row 3 {Report Record Filter By Item Grp }
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            Else 'ITEM
                ' ONE, SELECTED and CATEGORY all land here and show ReportFilters(2).
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            End If

            If ReportFilters(3) = "ALL" Then
                ' Header 5 shows the machine filter, using indices 3 to 5 the same way the item
                ' header uses 0 to 2.
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
            Else 'ITEM
                Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
            End If

            If ReportFilters(3) <> "ALL" Then 'All
                StrReportRecord = ",mastercode1"
                Mastercode_Filter = " and ip.mastercode1=itemparameterdetails.mastercode1"
            Else
                StrReportRecord = ""
                Mastercode_Filter = ""
            End If

            AddDescriptionRs = New ADODB.Recordset
            GrIdParentCode = New ADODB.Recordset


            Dim MainQty As Double

            Dim RsJournalCut As ADODB.Recordset

            Dim TempRsJournalCut As ADODB.Recordset
            Dim JournalParaForLp As ADODB.Recordset

            ' The subquery picks vouchers having a Vchitemref line of vchtype 8 dated between
            ' ReportFilters(6) and (7), both inclusive. Its parenthesis is closed only at the end,
            ' so every item and machine filter appended in between applies to Vchitemref lines,
            ' not to tran1.
            SQlqueryJournalCut = "select * from tran1 where vchcode in (select distinct vchcode from Vchitemref where vchtype in (8) "
            SQlqueryJournalCut = SQlqueryJournalCut & "  and    Dated >= " & GetSQLDateStr(CDate(ReportFilters(6)), 0, False) & _
                      "  and Dated <= " & GetSQLDateStr(CDate(ReportFilters(7)), 0, False) & "  "


            If ReportFilters(0) = "ALL" Then
                SQlqueryJournalCut = SQlqueryJournalCut & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' GetPRMID's text sits directly in front of -1 inside the IN list, so it must be
                ' empty or end with a separator for the SQL to parse.
                SQlqueryJournalCut = SQlqueryJournalCut & " and  itemcode in (select code from master1 where parentgrp in (" & GetPRMID(ReportFilters(1)) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                SQlqueryJournalCut = SQlqueryJournalCut & " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), eMasterType.ItemName, 0) & ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' TempSelectedItem is inserted as is and must already be a comma-separated list of
                ' item codes.
                SQlqueryJournalCut = SQlqueryJournalCut & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' CATEGORY mode reads the category name from ReportFilters(2), the same slot the
                ' ONE mode uses for an item name.
                SQlqueryJournalCut = SQlqueryJournalCut & " and itemcode in(select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), eMasterType.ItemCate, 0) & "))"
            End If

            If ReportFilters(3) = "ALL" Then
                SQlqueryJournalCut = SQlqueryJournalCut & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ' Machine groups are limited to master1 rows of mastertype 11, and GetMcID's text
                ' follows the same trailing -1 pattern as the item group filter.
                SQlqueryJournalCut = SQlqueryJournalCut & _
                        " and Mccode in (select code from master1 where mastertype=11 " & _
                        "and parentgrp in (" & GetMcID(ReportFilters(4)) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                SQlqueryJournalCut = SQlqueryJournalCut & " and Mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), eMasterType.MachineName, 0) & ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                SQlqueryJournalCut = SQlqueryJournalCut & " and  Mccode in (" & AppGlobals.TempSelectedMC & ")"
            End If
            ' This closes the voucher subquery. Rows come back ordered by voucher number and then
            ' date, and that order becomes the list order of vouchers.
            SQlqueryJournalCut = SQlqueryJournalCut & "  ) order by vchno,dated"

            RowIndex = 0
            RsJournalCut = New ADODB.Recordset
            VchItemRefJournalCutRs = New ADODB.Recordset
            JournalMainRs1 = New ADODB.Recordset
            JournalParaForLp = New ADODB.Recordset
            JournalCutRs = New ADODB.Recordset
            TempRsJournalCut = New ADODB.Recordset

            ' The RecordCount of this recordset is the divisor for the progress bar in the loop.
            RsJournalCut = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQlqueryJournalCut, 1)
            CutCommonParaNo = -1
            ProcessParaador = 0
            ' Starting at 1 makes the last record show 100 on the progress bar.
            ind = 1

            MainQty = 0
            ContractPRQty = 0
            DataExistFlag = False
            Do While (RsJournalCut.EOF = False)
                ' DoEvents keeps the form responsive during the build, and it also lets a repeat
                ' call raise reportAbort.
                System.Windows.Forms.Application.DoEvents()

                ' reportAbort is set to True at the end of every call, so it has to be cleared
                ' before a build for this loop to process any voucher.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Example: while processing the 3rd of 12 vouchers, ind is 3, and 3 / 12 * 100
                ' gives 25.
                PrgressBar.Value = (ind / RsJournalCut.RecordCount) * 100
                ind = ind + 1

                ' The items on this voucher, ordered by name, so a voucher's rows appear
                ' alphabetically by item.
                ItemProcessCode = "select * from master1 where code in (select distinct itemcode from Vchitemref where vchcode  = " & RsJournalCut.Fields("vchcode").Value & ") order by name  "
                VchItemRefJournalCutRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(ItemProcessCode, 1)

                Do While (VchItemRefJournalCutRs.EOF = False)
                    Dim jj As Integer
                    ' Cells are blanked once per item, before its para1 rows. Rows of the same
                    ' item overwrite the cells they reuse.
                    For jj = 0 To MastList.Columns.Count
                        stritem(jj) = ""
                    Next
                    DataExistFlag = False
                    ColIndex = 0


                    ' Each distinct para1 value of this item on this voucher may become one row.
                    SQLQeryJournalLp = "select distinct para1 from Vchitemref where vchcode  = " & RsJournalCut.Fields("vchcode").Value & " and itemcode = " & VchItemRefJournalCutRs.Fields("code").Value & " "

                    JournalParaForLp = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQeryJournalLp, 1)

                    Do While (JournalParaForLp.EOF = False)
                        StichingProcess = ""
                        JobNoset = 0


                        ' This finds the cutting record. It looks for itemparameterdetails rows
                        ' whose processcode is the code of master "Cutting Process" and whose item
                        ' and para1 match. Their vchcode must belong to a voucher that shares a
                        ' refcode with this voucher's lines for the same item and para1,
                        ' restricted to method 1 lines. Quotes in para1 are doubled.
                        ItemProcessCode = "select  * from itemparameterdetails where processcode = " & AppGlobals.MasterData.MasterName2Code("Cutting Process", eMasterType.Member, 0) & " and vchcode in (select vchcode from  Vchitemref where refcode in (select refcode from Vchitemref where vchcode  = " & RsJournalCut.Fields("vchcode").Value & " and itemcode = " & VchItemRefJournalCutRs.Fields("code").Value & " and Para1 = '" & Replace(Convert.ToString(JournalParaForLp.Fields("para1").Value), "'", "''") & "') and method = 1) and itemcode = " & VchItemRefJournalCutRs.Fields("code").Value & " and Para1 = '" & Replace(Convert.ToString(JournalParaForLp.Fields("para1").Value), "'", "''") & "' "

                        GrIdParentCode = AppGlobals.QueryExecutor.RunSqlQueryReturn(ItemProcessCode, 1)

                        ' When several records match, only the first one returned is used.
                        If GrIdParentCode.RecordCount <> 0 Then
                            JobNoset = Trim(GrIdParentCode.Fields("vchcode").Value)
                            StichingProcess = GrIdParentCode.Fields("processcode").Value
                        Else
                        End If

                        ' Rows are produced only for para1 values that trace back to a cutting
                        ' record.
                        If JobNoset <> 0 Then

                            '' Filling Journal Cut Date ''
                            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                                ' Cell 0 holds the date of the journal voucher, not of the cutting
                                ' voucher.
                                stritem(ColIndex) = FormatCustomDate(RsJournalCut.Fields("dated").Value)
                            Else
                                stritem(ColIndex) = Format(RsJournalCut.Fields("dated").Value, "dd-MM-yyyy")
                            End If


                            ColIndex = ColIndex + 1
                            ''Journal Cut MFG Number ''
                            If AppGlobals.MasterData.MasterCode2Name(StichingProcess) = "Cutting Process" Then

                                ' This only checks that the cutting voucher exists. Cell 1 takes
                                ' vchno from the matched itemparameterdetails record, not from
                                ' tran1.
                                JournalMainRs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn("select * from tran1 where vchcode  = " & JobNoset & " ", 1)
                                If JournalMainRs1.RecordCount <> 0 Then
                                    stritem(ColIndex) = Trim(GrIdParentCode.Fields("vchno").Value)
                                    ColIndex = ColIndex + 1
                                Else
                                    stritem(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                '' Filling Stitching Item ''
                                stritem(ColIndex) = VchItemRefJournalCutRs.Fields("Name").Value
                                ' Cell 2 is the item name.
                                ColIndex = ColIndex + 1

                                '' Filling Process ''
                                If Len(StichingProcess) > 0 Then
                                    ' Cell 3 is the process name.
                                    stritem(ColIndex) = AppGlobals.MasterData.MasterCode2Name(StichingProcess)
                                Else
                                    stritem(ColIndex) = ""
                                End If
                                ColIndex = ColIndex + 1

                                '' Filling Barcode ''
                                stritem(ColIndex) = AppGlobals.MasterData.MasterParameterCode2Name(JournalParaForLp.Fields("para1").Value)
                                ' Cell 4 now holds the para1 name.
                                ColIndex = ColIndex + 1

                                '' Filling Design No ''
                                SQlqueryStichingWIPDesignNo = "select distinct para2 from Vchitemref where vchcode  = " & RsJournalCut.Fields("vchcode").Value & " and itemcode = " & VchItemRefJournalCutRs.Fields("code").Value & " and Para1 = '" & Replace(Convert.ToString(JournalParaForLp.Fields("para1").Value), "'", "''") & "' "
                                ' Only the first returned para2 value fills cell 5, even if these
                                ' lines carry several.
                                TempRsJournalCut = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQlqueryStichingWIPDesignNo, 1)
                                If TempRsJournalCut.RecordCount <> 0 Then
                                    stritem(ColIndex) = AppGlobals.MasterData.MasterParameterCode2Name(TempRsJournalCut.Fields("para2").Value)
                                    ColIndex = ColIndex + 1
                                Else
                                    stritem(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If

                                ' Per-row quantities start from zero.
                                ProcessParaador = 0
                                MainQty = 0
                                ContractPRQty = 0

                                ' Only layout 3 writes per-value quantity cells. The other layouts
                                ' go straight to the total cell.
                                If udtCurConfigParaCode.SrNo = 1 Then

                                ElseIf udtCurConfigParaCode.SrNo = 3 Then

                                    ' This repeats the header query so that each value lands in
                                    ' the cell under its own column.
                                    If udtCurConfigParaCode.Predefine1 = 1 Then
                                        SQLQueryParaGrp = "select name as para3 from predefineparameter where ItemGrpCode =" & ParGrpCode & " and parametersrno=3 order by alias"
                                    Else
                                        SQLQueryParaGrp = "select distinct para3 from itemparameterdetails order by para3 "
                                    End If

                                    SQLQueryParaGrpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQueryParaGrp, 1)
                                    Do While (SQLQueryParaGrpRs.EOF = False)

                                        ' Reset for each value, so a value with no matching lines
                                        ' shows 0.
                                        ProcessParaAsJWOutQty = 0

                                        ' The same empty-name test as the header loop; skipped
                                        ' values use neither a column nor a cell.
                                        If Len(AppGlobals.MasterData.MasterParameterCode2Name(SQLQueryParaGrpRs.Fields("para3").Value)) <> 0 Then


                                            ' Sums mainqty over Vchitemref lines that share a
                                            ' refcode with this voucher's lines for the item,
                                            ' para1 and para3 value. It keeps only lines of the
                                            ' same item, para3 and para1 with negative quantity.
                                            ' The para3 code is resolved for parameter 3 of
                                            ' ParGrpCode and prefixed with "@#@#@#" in both
                                            ' conditions.
                                            ParaGrpSet = "select sum(mainqty) a1 from Vchitemref where refcode in " & " (select refcode from Vchitemref where vchcode  = " & RsJournalCut.Fields("vchcode").Value & " and itemcode = " & VchItemRefJournalCutRs.Fields("code").Value & " and para3 = '" & "@#@#@#" & AppGlobals.MasterData.MasterParaName2Code(SQLQueryParaGrpRs.Fields("para3").Value, 3, 0, ParGrpCode) & "' and Para1 = '" & Replace(Convert.ToString(JournalParaForLp.Fields("para1").Value), "'", "''") & "' " & _
                                                        ") and itemcode = " & VchItemRefJournalCutRs.Fields("code").Value & " and para3 = '" & "@#@#@#" & AppGlobals.MasterData.MasterParaName2Code(SQLQueryParaGrpRs.Fields("para3").Value, 3, 0, ParGrpCode) & "' and Para1 = '" & Replace(Convert.ToString(JournalParaForLp.Fields("para1").Value), "'", "''") & "' and mainqty < 0"
                                            AddDescriptionRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(ParaGrpSet, 1)

                                            ' The sum is null when no line matches, and the
                                            ' quantity then stays 0. Otherwise the sign is
                                            ' flipped, so -12.5 becomes 12.5.
                                            If IsDBNull(AddDescriptionRs.Fields("a1").Value) = False Then
                                                ProcessParaAsJWOutQty = (AddDescriptionRs.Fields("a1").Value * -1)
                                            End If
                                            stritem(ColIndex) = ProcessParaAsJWOutQty
                                            ' A blank footer entry is set to 0 first, because
                                            ' adding a number to an empty string fails the
                                            ' implicit conversion.
                                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                                Throw_Total_Footer(ColIndex) = 0
                                            End If
                                            Throw_Total_Footer(ColIndex) = roundval(Throw_Total_Footer(ColIndex) + ProcessParaAsJWOutQty, 2)
                                            ' The row total collects every para3 quantity written
                                            ' for this row.
                                            ProcessTotal = ProcessTotal + ProcessParaAsJWOutQty
                                            ColIndex = ColIndex + 1

                                        End If


                                        ' Filling from ares of  criteria
                                        SQLQueryParaGrpRs.MoveNext()
                                    Loop

                                End If


                                ' Example: SrNo 4 with three para1 values has 4 + 3 + 3 + 1 = 11
                                ' columns, so the total is written at index 10.
                                If udtCurConfigParaCode.SrNo <> 3 Then
                                    ' The other layouts head only the design no (column 4), and
                                    ' layout 1 not even that; the total goes under "Total Qty.".
                                    stritem(4) = If(udtCurConfigParaCode.SrNo = 1, "", stritem(5))
                                    stritem(5) = ""
                                    ColIndex = MastList.Columns.Count - 1
                                End If
                                ' With layout 3, ColIndex now points just past the last quantity
                                ' cell. With five named values that is 6 + 5 = 11, the Total Qty.
                                ' column.
                                stritem(ColIndex) = ProcessTotal
                                If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                    Throw_Total_Footer(ColIndex) = 0
                                End If

                                ' The footer keeps a running column total across all rows.
                                ' ProcessTotal is then cleared so the next row starts from zero.
                                Throw_Total_Footer(ColIndex) = roundval(Throw_Total_Footer(ColIndex) + ProcessTotal, 2)
                                ProcessTotal = 0


                                ' The next row's cells start again at index 0.
                                ColIndex = 0
                                OneRecord = New System.Windows.Forms.ListViewItem(stritem)
                                ' The Tag packs vchcode, vchtype and SeriesCode, each followed by
                                ' a semicolon, so the row can be tied back to its voucher.
                                OneRecord.Tag = RsJournalCut.Fields("Vchcode").Value & ";" & RsJournalCut.Fields("vchtype").Value & ";" & RsJournalCut.Fields("SeriesCode").Value & ";"
                                MastList.Items.Add(OneRecord)
                            End If
                        End If

                        JournalParaForLp.MoveNext()
                    Loop
                    VchItemRefJournalCutRs.MoveNext()
                Loop
                RsJournalCut.MoveNext()
            Loop


        End If

        ' Both the build path and the abort path end here. Setting reportAbort stops any build
        ' loop still running, and the progress bar is hidden either way.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub
End Class
