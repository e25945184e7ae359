' Builds a job work statement of in-house finished goods in a ListView and fills running totals
' into a shared footer array. A guard at the start uses the refresh checkbox and the ReportReload
' flag to decide whether to rebuild the report or to stop at once. With parameter mode on
' (ReportFilters(11) = "Y"), the code first reads the parameter configuration for the item
' selection. For each configuration row it adds extra P1–P5 columns and fills the matching values
' from FGParameterDetails. Otherwise it builds a shorter column set. Both paths run one
' TrackFinishGoods query whose correlated subqueries give the issued and pending quantities per
' refcode. Each path writes one ListView row per result, with a semicolon-separated Tag, and both
' share the module-level reportAbort and tmpentercnt flags.
Imports ADODB
Imports System.Globalization.Calendar
Imports GALRAZO.FinanceModule
Imports GALRAZO.GlobalModule
Imports ClsMasterCreationDB

Partial Public Class ProdRepModule

    ''' <summary>
    ''' Label, column, footer and filter arguments are all passed ByRef, and the method writes into
    ''' them directly. ReportFilters is read by position: 0–2 select the accounts, 3–5 select the
    ''' items, 6 and 7 give the date range, 8 is passed through into the Tag, 9 and 10 switch the
    ''' Unit and Tracking ID columns, and 11 switches parameter mode.
    ''' </summary>
    Public Sub LoadPending_job_charges_statement_sale(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comparing Comp_CompanyDateType with this constant picks how dates are shown: ConvDateDMY
        ' for the AD type, and a plain dd-MM-yyyy format for any other type.
        Const CalendarType_AD As String = CompanyDateTypeAD
        Dim tmpcnt As Long

        ' When refresh is ticked and a report has already loaded, the method only sets the shared
        ' flags, hides the progress bar and returns, leaving the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Setting ReportReload here means that a later call with refresh ticked takes the
            ' early-return branch above instead of rebuilding.
            ReportReload = True
        End If

        LableHading.Text = "Job Work Statement (In-house FG)"
        ' Items and columns are both cleared, because each path below adds its own column layout
        ' from scratch.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Make_Label_Visiple_Invisible(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Parameter mode adds per-item-group parameter columns. The column order added in this
        ' branch must match the order in which ReportData is filled further down, or values land
        ' under the wrong headers.
        If ReportFilters(11) = "Y" Then
            Dim MasterParameterData As MasterConfig.udtMasterItemGrp
            Dim ParamRset As Recordset
            Dim qstring As String
            ' Only the ONE and GROUP item selections load the item group record. For ONE, the
            ' item's name is resolved to a code, then to its parent group code, before the group
            ' is loaded.
            If ReportFilters(3) = "ONE" Then
                MasterParameterData = MasterParameter.LoadItemGrpMaster(MasterService.MasterCode2ParGrpCode(MasterService.MasterName2Code(ReportFilters(5), 6, 0)))
            ElseIf ReportFilters(3) = "GROUP" Then
                MasterParameterData =
                    MasterParameter.LoadItemGrpMaster(MasterService.MasterName2Code(ReportFilters(4), 5, 0))
            End If
            ' The parameterconfig query depends on the item selection. ALL and SELECTED use the
            ' rows stored under itemgrpcode -1. GROUP, ONE and CATEGORY fall back to -1 when the
            ' group's ParameterConfigType is 0. Otherwise they use the group code, the item's
            ' parent group, or the parent groups of all items in the category.
            If ReportFilters(3) = "ALL" Or ReportFilters(3) = "SELECTED" Then
                qstring = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
            ElseIf ReportFilters(3) = "GROUP" Then
                If MasterParameterData.ParameterConfigType = 0 Then
                    qstring = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    qstring =
                        "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" &
                        MasterService.MasterName2Code(ReportFilters(4), 5, 0) & ")"
                End If
            ElseIf ReportFilters(3) = "ONE" Then
                If MasterParameterData.ParameterConfigType = 0 Then
                    qstring = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    qstring =
                        "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" &
                        MasterService.MasterName2Code(ReportFilters(5), 6, 0) & ")"
                End If
            ElseIf ReportFilters(3) = "CATEGORY" Then
                If MasterParameterData.ParameterConfigType = 0 Then
                    qstring = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    qstring =
                        "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code in (select mastercode from mastercategory where catecode = " & MasterService.MasterName2Code(ReportFilters(5), 121, 0) & "))"
                End If
            End If
            ParamRset = New ADODB.Recordset
            ParamRset = QueryExecutor.RunSqlQueryReturn(qstring, 1)

            ' The whole report, columns and data rows alike, is built once for each
            ' parameterconfig row returned, and ParamRset stays on that row while the inner loop
            ' reads numberofparameter.
            Do While Not ParamRset.EOF

                MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 170, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
                ' numberofparameter chooses how many parameter columns to add, from 1 to 5. Each
                ' header shows the configured name from p1–p5, so a value of 3 adds P1(..), P2(..)
                ' and P3(..). Any other value adds none.
                If ParamRset.Fields("numberofparameter").Value = 1 Then
                    MastList.Columns.Add("P1(" & ParamRset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf ParamRset.Fields("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1(" & ParamRset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & ParamRset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf ParamRset.Fields("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1(" & ParamRset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & ParamRset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & ParamRset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf ParamRset.Fields("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1(" & ParamRset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & ParamRset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & ParamRset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & ParamRset.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf ParamRset.Fields("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1(" & ParamRset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & ParamRset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & ParamRset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & ParamRset.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & ParamRset.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                End If

                ' Unit and Tracking ID appear only when their filter flags are "Y", so the index
                ' of every later column shifts by one for each optional column shown.
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                End If
                ' These three columns hold, in order, the issued quantity, the derived cleared
                ' quantity and the pending sum from the query.
                MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty.", 150, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Tracking ID", 150, HorizontalAlignment.Left)
                End If
                ' The Days column exists only in parameter mode. It shows how many days lie
                ' between the row's date and the report's To date.
                MastList.Columns.Add("Days", 150, HorizontalAlignment.Left)

                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' Column widths and settings are loaded under this report key. The non-parameter
                ' branch uses a different key, so each layout keeps its own settings.
                LoadColumnSetting("Pending_job_charges_statement_sale", MastList)

                ' Header 2 describes the account selection. For ONE and CATEGORY it shows the same
                ' ReportFilters(2) text, with only the caption differing.
                If ReportFilters(0) = "ALL" Then Lbl_Header2.Text = "All Accounts"
                If ReportFilters(0) = "SELECTED" Then Lbl_Header2.Text = "Selected Accounts"
                If ReportFilters(0) = "GROUP" Then Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
                If ReportFilters(0) = "ONE" Then Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                If ReportFilters(0) = "CATEGORY" Then Lbl_Header2.Text = "Category Name : " & ReportFilters(2)

                ' Header 3 describes the item selection in the same way, using ReportFilters(4)
                ' for a group and ReportFilters(5) for one item or a category.
                If ReportFilters(3) = "ALL" Then Lbl_Header3.Text = "All Items"
                If ReportFilters(3) = "SELECTED" Then Lbl_Header3.Text = "Selected Items"
                If ReportFilters(3) = "GROUP" Then Lbl_Header3.Text = "Group Name : " & ReportFilters(4)
                If ReportFilters(3) = "ONE" Then Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
                If ReportFilters(3) = "CATEGORY" Then Lbl_Header3.Text = "Category Name : " & ReportFilters(5)

                ' Header 5 shows the From and To dates, formatted by company date type just as
                ' each row's date is.
                If Comp_CompanyDateType = CalendarType_AD Then
                    Lbl_Header5.Text = "From : " & ConvDateDMY(CDate(ReportFilters(6))) & " To : " & ConvDateDMY(CDate(ReportFilters(7)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), ("dd-MM-yyyy")) & " To : " & Format(CDate(ReportFilters(7)), ("dd-MM-yyyy"))
                End If

                ' The buffer holds one row of cell text. Only slots 0 to 16 are cleared for each
                ' row, and the ListViewItem receives the whole array, so only the leading entries
                ' line up with columns.
                Dim ReportData(40) As String

                Dim Query As String
                Dim tmpPartyname As String
                Dim pqty As Double
                Dim leaddays As Integer
                Dim Qsresult2 As Recordset
                Dim totallaghat As Double

                tmpPartyname = ""
                totallaghat = 0

                ' Each result row is a job work issue line from TrackFinishGoods. Correlated
                ' subqueries look up the item, party and unit names in master1 by their codes.
                Query = "  select dated,jobid,vchcode,method,vchtype,seriescode,Partycode,itemcode,trackid,srno,refcode,"
                Query = Query & " (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
                Query = Query & " (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
                Query = Query & "  (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit,"
                ' totalqty is the sum of v1 over all method 1, vchtype 4 rows that share this
                ' row's refcode. Several lines with the same refcode therefore each show the same
                ' total.
                Query = Query & " (select sum(t.v1) from TrackFinishGoods as t where  t.method=1"
                Query = Query & " and t.refcode= TrackFinishGoods.refcode and t.vchtype=4) as totalqty,"
                ' parameter1 to parameter5 are taken from the FGParameterDetails entry that
                ' matches this line's voucher, item serial number and voucher type.
                Query = Query & "   (select para1 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter1,"
                Query = Query & "  (select para2 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter2,"
                Query = Query & "  (select para3 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter3,"
                Query = Query & "  (select para4 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter4,"
                Query = Query & "   (select para5 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter5,"
                Query = Query & "  (select sum(t.v1) from TrackFinishGoods as t where t.vchtype=11 and t.method=2 and "
                Query = Query & "  t.refcode= TrackFinishGoods.refcode ) as clear_qty,"
                ' pending_qty sums v1 over both vchtype 4 and vchtype 11 rows, with method 1 or 2,
                ' for the refcode. The cleared figure shown later is derived as totalqty minus
                ' this sum.
                Query = Query & "  (select sum(t.v1) from TrackFinishGoods as t where  t.vchtype in (4,11) and t.method in (1,2) and "
                Query = Query & "  t.refcode= TrackFinishGoods.refcode ) as pending_qty"
                ' Only method 1, vchtype 4 lines form the rows of the report. The other voucher
                ' types enter only through the subquery sums.
                Query = Query & " from TrackFinishGoods where method in(1) and vchtype in(4) "

                ' The date filter is applied through tran1: a line is kept when its voucher's date
                ' in tran1 falls within ReportFilters(6) to ReportFilters(7), with both ends
                ' inclusive.
                Query = Query & "  and vchcode in  (select vchcode from tran1 where vchtype in(4)  "
                Query = Query & " and dated >= " & FormatDateTime(CDate(ReportFilters(6)), 0, False)
                Query = Query & " and dated <= " & FormatDateTime(CDate(ReportFilters(7)), 0, False) & " "
                Query = Query & "    )"

                ' The account filter narrows Partycode by group, one named account, the
                ' TempSelectedAccount list or a category. ALL adds nothing.
                If ReportFilters(0) = "ALL" Then Query = Query & ""
                If ReportFilters(0) = "GROUP" Then Query = Query & " and Partycode in (select code from master1 where mastertype=2 and parentgrp in (" & ConvertToStringRep(ReportFilters(1), False) & "-1))"
                If ReportFilters(0) = "ONE" Then Query = Query & " and Partycode = " & MasterService.MasterName2Code(ReportFilters(2), 2, 0) & ""
                If ReportFilters(0) = "SELECTED" Then Query = Query & " and Partycode in (" & TempSelectedAccount & ")"
                If ReportFilters(0) = "CATEGORY" Then Query = Query & " and Partycode in(select mastercode from mastercategory where catecode in (" & MasterService.MasterName2Code(ReportFilters(2), 101, 0) & "))"

                ' The item filter does the same for itemcode, using ReportFilters(4) or (5) and
                ' the TempSelectedItem list.
                If ReportFilters(3) = "ALL" Then Query = Query & ""
                If ReportFilters(3) = "GROUP" Then Query = Query & " and  itemcode in (select code from master1 where parentgrp in (" & ConvertToStringRep1(ReportFilters(4)) & "-1))"
                If ReportFilters(3) = "ONE" Then Query = Query & " and itemcode = " & MasterService.MasterName2Code(ReportFilters(5), 6, 0) & ""
                If ReportFilters(3) = "SELECTED" Then Query = Query & " and itemcode in ( " & TempSelectedItem & ") "
                If ReportFilters(3) = "CATEGORY" Then Query = Query & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterService.MasterName2Code(ReportFilters(5), 121, 0) & "))"

                ' Rows are sorted by date and then by job id, so a job's lines appear together
                ' within a day.
                Query = Query & "  order by dated,jobid"

                Qsresult2 = New Recordset
                Qsresult2 = QueryExecutor.RunSqlQueryReturn(Query, 1)

                tmpcnt = 1
                ' One ListView row is built for each query row.
                Do While Not Qsresult2.EOF
                    ' The loop stops as soon as reportAbort is True. This method sets that flag
                    ' True on both of its normal exit paths, so a caller must clear it before a
                    ' run that should produce rows.
                    If reportAbort = True Then Exit Sub
                    ' Progress is the current row's position as a percentage of RecordCount. For
                    ' example, the 3rd row of 12 gives 3 / 12 * 100 = 25.
                    PrgressBar.Value = (tmpcnt / Qsresult2.RecordCount) * 100
                    tmpcnt = tmpcnt + 1
                    ReportData(0) = ""
                    ReportData(1) = ""
                    ReportData(2) = ""
                    ReportData(3) = ""
                    ReportData(4) = ""
                    ReportData(5) = ""
                    ReportData(6) = ""
                    ReportData(7) = ""
                    ReportData(8) = ""
                    ReportData(9) = ""
                    ReportData(10) = ""
                    ReportData(11) = ""
                    ReportData(12) = ""
                    ReportData(13) = ""
                    ReportData(14) = ""
                    ReportData(15) = ""
                    ReportData(16) = ""

                    Dim RowCnt As Integer

                    RowCnt = 0

                    pqty = 0

                    tmpPartyname = ""

                    ' tmpPartyname is set to "" just above and to the row's jobid only after this
                    ' check. The columns below are filled whenever the jobid differs from "".
                    If tmpPartyname <> Qsresult2.Fields("jobid").Value Then
                        leaddays = 0
                        If Not IsDBNull(Qsresult2.Fields("Dated").Value) Then
                            If Comp_CompanyDateType = CalendarType_AD Then
                                ReportData(RowCnt) = ConvDateDMY(CDate(Qsresult2.Fields("Dated").Value))
                            Else
                                ReportData(RowCnt) = Format(Qsresult2.Fields("Dated").Value, ("dd-MM-yyyy"))
                            End If
                            ' leaddays counts the calendar days from the row's date to the
                            ' report's To date. A row dated five days before the To date shows 5.
                            ' It stays 0 when the date is null.
                            leaddays = DateDiff("D", CDate(Qsresult2.Fields("Dated").Value), CDate(ReportFilters(7)))
                        End If
                        RowCnt = RowCnt + 1
                        ' RowCnt moves forward after every cell, so each cell's index is its
                        ' column position. Date, job id, voucher type, party and item take slots 0
                        ' to 4.
                        ReportData(RowCnt) = Trim(Qsresult2.Fields("jobid").Value)
                        RowCnt = RowCnt + 1
                        ReportData(RowCnt) = MasterService.Vchtype2ShortName(Qsresult2.Fields("vchtype").Value)
                        RowCnt = RowCnt + 1

                        ReportData(RowCnt) = Qsresult2.Fields("Partyname").Value
                        RowCnt = RowCnt + 1

                        ReportData(RowCnt) = Qsresult2.Fields("Itemname").Value
                        RowCnt = RowCnt + 1
                        ' The branch on numberofparameter mirrors the column-creation branch, so
                        ' the number of parameter cells always equals the number of parameter
                        ' headers added.
                        If ParamRset.Fields("numberofparameter").Value = 1 Then
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter1").Value))
                            RowCnt = RowCnt + 1
                        ElseIf ParamRset.Fields("numberofparameter").Value = 2 Then
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter1").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter2").Value))
                            RowCnt = RowCnt + 1
                        ElseIf ParamRset.Fields("numberofparameter").Value = 3 Then
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter1").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter2").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter3").Value))
                            RowCnt = RowCnt + 1
                        ElseIf ParamRset.Fields("numberofparameter").Value = 4 Then
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter1").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter2").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter3").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter4").Value))
                            RowCnt = RowCnt + 1
                        ElseIf ParamRset.Fields("numberofparameter").Value = 5 Then
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter1").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter2").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter3").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter4").Value))
                            RowCnt = RowCnt + 1
                            ReportData(RowCnt) = MasterService.MasterParameterCode2Name(MasterService.MasterParameterCode2Name(Qsresult2.Fields("parameter5").Value))
                            RowCnt = RowCnt + 1
                        End If

                        ' The unit cell is written only when the Unit column was added, keeping
                        ' later cells aligned.
                        If ReportFilters(9) = "Y" Then
                            ReportData(RowCnt) = Qsresult2.Fields("mainunit").Value
                            RowCnt = RowCnt + 1
                        End If

                        ' Throw_Total_Footer is indexed by the same column position as ReportData,
                        ' so each footer entry totals its own column. A null totalqty leaves both
                        ' the cell and the footer unchanged, but the column index still moves on.
                        If Not IsDBNull(Qsresult2.Fields("totalqty").Value) Then
                            ReportData(RowCnt) = FormatDecimal(CDbl(Qsresult2.Fields("totalqty").Value), 2)

                            ' A blank footer entry is set to 0 before adding. For example, an
                            ' entry of "12.50" plus a row value of 7.25 becomes "19.75", formatted
                            ' to two decimals.
                            If Len(Trim(Throw_Total_Footer(RowCnt))) = 0 Then
                                Throw_Total_Footer(RowCnt) = 0
                            End If
                            Throw_Total_Footer(RowCnt) = FormatDecimal(CDbl(Throw_Total_Footer(RowCnt)) + CDbl(Qsresult2.Fields("totalqty").Value), 2)
                        End If
                        RowCnt = RowCnt + 1

                        ' The cleared quantity is totalqty minus pending_qty. For example, a total
                        ' of 100 with a pending sum of 70 shows 30.
                        pqty = (Qsresult2.Fields("totalqty").Value - Qsresult2.Fields("pending_qty").Value)
                        If Not IsDBNull(pqty) Then
                            ReportData(RowCnt) = FormatDecimal(pqty, 2)

                        End If
                        RowCnt = RowCnt + 1


                        ' The pending quantity is shown and added to the footer in the same way as
                        ' totalqty. The cleared column gets no footer total.
                        If Not IsDBNull(Qsresult2.Fields("pending_qty").Value) Then
                            ReportData(RowCnt) = FormatDecimal(CDbl(Qsresult2.Fields("pending_qty").Value), 2)

                            If Len(Trim(Throw_Total_Footer(RowCnt))) = 0 Then
                                Throw_Total_Footer(RowCnt) = 0
                            End If
                            Throw_Total_Footer(RowCnt) = FormatDecimal(CDbl(Throw_Total_Footer(RowCnt)) + CDbl(Qsresult2.Fields("pending_qty").Value), 2)
                        End If
                        RowCnt = RowCnt + 1

                        ' When Tracking ID is shown but the value is null, the cell stays empty
                        ' and the index still moves forward, so the Days cell stays in place.
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(Qsresult2.Fields("trackid").Value) Then
                                ReportData(RowCnt) = Qsresult2.Fields("trackid").Value
                            End If
                            RowCnt = RowCnt + 1
                        End If
                    End If

                    ' Days is written outside the jobid check and always takes the next free
                    ' index.
                    ReportData(RowCnt) = leaddays
                    RowCnt = RowCnt + 1
                    ' The jobid is stored after the row is built, ready for the comparison at the
                    ' top of the next iteration.
                    tmpPartyname = Qsresult2.Fields("jobid").Value


                    ' The ListViewItem takes its first cell as the item text and the rest as
                    ' subitems.
                    Dim MstItm As New ListViewItem(ReportData)
                    ' The Tag is a semicolon-separated record: the report key, party, item,
                    ' filters 6 to 10, the job id, filter 11, the refcode, and a trailing
                    ' semicolon. Any code that splits it depends on this field order.
                    MstItm.Tag = "Pending_job_charges_statement_sale1" _
                       & ";" & Qsresult2.Fields("Partyname").Value _
                       & ";" & Qsresult2.Fields("Itemname").Value _
                       & ";" & ReportFilters(6) _
                       & ";" & ReportFilters(7) _
                       & ";" & ReportFilters(8) _
                       & ";" & ReportFilters(9) _
                       & ";" & ReportFilters(10) _
                       & ";" & Qsresult2.Fields("jobid").Value _
                       & ";" & ReportFilters(11) _
                       & ";" & Qsresult2.Fields("refcode").Value & ";"
                    MastList.Items.Add(MstItm)
                    Qsresult2.MoveNext()
                Loop
                ' Moving to the next parameterconfig row repeats the column setup and the full
                ' data query for that row.
                ParamRset.MoveNext()
            Loop
        Else

            ' Without parameter mode the layout has no parameter columns and no Days column. With
            ' both optional flags on, it has at most ten columns.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 170, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)

            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Tracking ID", 150, HorizontalAlignment.Left)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' This layout saves and loads its column settings under a key separate from the one
            ' used in parameter mode.
            LoadColumnSetting("job_work_statementfg", MastList)

            If ReportFilters(0) = "ALL" Then Lbl_Header2.Text = "All Accounts"
            If ReportFilters(0) = "SELECTED" Then Lbl_Header2.Text = "Selected Accounts"
            If ReportFilters(0) = "GROUP" Then Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
            If ReportFilters(0) = "ONE" Then Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            If ReportFilters(0) = "CATEGORY" Then Lbl_Header2.Text = "Category Name : " & ReportFilters(2)

            If ReportFilters(3) = "ALL" Then Lbl_Header3.Text = "All Items"
            If ReportFilters(3) = "SELECTED" Then Lbl_Header3.Text = "Selected Items"
            If ReportFilters(3) = "GROUP" Then Lbl_Header3.Text = "Group Name : " & ReportFilters(4)
            If ReportFilters(3) = "ONE" Then Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
            If ReportFilters(3) = "CATEGORY" Then Lbl_Header3.Text = "Category Name : " & ReportFilters(5)

            If Comp_CompanyDateType = CalendarType_AD Then
                Lbl_Header5.Text = "From : " & ConvDateDMY(CDate(ReportFilters(6))) & " To : " & ConvDateDMY(CDate(ReportFilters(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), ("dd-MM-yyyy")) & " To : " & Format(CDate(ReportFilters(7)), ("dd-MM-yyyy"))
            End If

            ' Only slots 0 to 15 are cleared for each row, which covers the widest layout of this
            ' branch.
            Dim ReportData(100) As String

            Dim Query As String
            Dim pqty As Double
            Dim Qsresult2 As Recordset

            ' This is the same query as in parameter mode, minus the FGParameterDetails
            ' subqueries, so totalqty and pending_qty have the same meaning here.
            Query = "  select dated,jobid,vchcode,method,vchtype,seriescode,Partycode,itemcode,trackid,srno,refcode,"
            Query = Query & " (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
            Query = Query & " (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
            Query = Query & "  (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit,"
            Query = Query & " (select sum(t.v1) from TrackFinishGoods as t where  t.method=1"
            Query = Query & " and t.refcode= TrackFinishGoods.refcode and t.vchtype=4) as totalqty,"

            Query = Query & "  (select sum(t.v1) from TrackFinishGoods as t where t.vchtype=11 and t.method=2 and "
            Query = Query & "  t.refcode= TrackFinishGoods.refcode ) as clear_qty,"
            Query = Query & "  (select sum(t.v1) from TrackFinishGoods as t where  t.vchtype in (4,11) and  t.method in (1,2) and "
            Query = Query & "  t.refcode= TrackFinishGoods.refcode ) as pending_qty"
            Query = Query & " from TrackFinishGoods where method in(1) and vchtype in (4) "

            Query = Query & "  and vchcode in  (select vchcode from tran1 where vchtype in(4)  "
            Query = Query & " and dated >= " & FormatDateTime(CDate(ReportFilters(6)), 0, False)
            Query = Query & " and dated <= " & FormatDateTime(CDate(ReportFilters(7)), 0, False) & " "
            Query = Query & "    )"

            If ReportFilters(0) = "ALL" Then Query = Query & ""
            If ReportFilters(0) = "GROUP" Then Query = Query & " and Partycode in (select code from master1 where mastertype=2 and parentgrp in (" & ConvertToStringRep(ReportFilters(1), False) & "-1))"
            If ReportFilters(0) = "ONE" Then Query = Query & " and Partycode = " & MasterService.MasterName2Code(ReportFilters(2), 2, 0) & ""
            If ReportFilters(0) = "SELECTED" Then Query = Query & " and Partycode in (" & TempSelectedAccount & ")"
            If ReportFilters(0) = "CATEGORY" Then Query = Query & " and Partycode in(select mastercode from mastercategory where catecode in (" & MasterService.MasterName2Code(ReportFilters(2), 101, 0) & "))"

            If ReportFilters(3) = "ALL" Then Query = Query & ""
            If ReportFilters(3) = "GROUP" Then Query = Query & " and  itemcode in (select code from master1 where parentgrp in (" & ConvertToStringRep1(ReportFilters(4)) & "-1))"
            If ReportFilters(3) = "ONE" Then Query = Query & " and itemcode = " & MasterService.MasterName2Code(ReportFilters(5), 6, 0) & ""
            If ReportFilters(3) = "SELECTED" Then Query = Query & " and itemcode in ( " & TempSelectedItem & ") "
            If ReportFilters(3) = "CATEGORY" Then Query = Query & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterService.MasterName2Code(ReportFilters(5), 121, 0) & "))"

            Query = Query & "  order by dated,jobid"

            Qsresult2 = New Recordset
            Qsresult2 = QueryExecutor.RunSqlQueryReturn(Query, 1)

            tmpcnt = 1
            ' The row loop matches the parameter-mode loop apart from the missing parameter and
            ' Days cells. It honours reportAbort and updates the progress bar in the same way.
            Do While Not Qsresult2.EOF
                If reportAbort = True Then Exit Sub
                PrgressBar.Value = (tmpcnt / Qsresult2.RecordCount) * 100
                tmpcnt = tmpcnt + 1
                ReportData(0) = ""
                ReportData(1) = ""
                ReportData(2) = ""
                ReportData(3) = ""
                ReportData(4) = ""
                ReportData(5) = ""
                ReportData(6) = ""
                ReportData(7) = ""
                ReportData(8) = ""
                ReportData(9) = ""
                ReportData(10) = ""
                ReportData(11) = ""
                ReportData(12) = ""
                ReportData(13) = ""
                ReportData(14) = ""
                ReportData(15) = ""

                Dim RowCnt As Integer

                RowCnt = 0

                pqty = 0

                ' A null date leaves slot 0 empty. RowCnt still advances, so the job id stays in
                ' slot 1.
                If Not IsDBNull(Qsresult2.Fields("Dated").Value) Then
                    If Comp_CompanyDateType = CalendarType_AD Then
                        ReportData(RowCnt) = ConvDateDMY(CDate(Qsresult2.Fields("Dated").Value))
                    Else
                        ReportData(RowCnt) = Format(Qsresult2.Fields("Dated").Value, ("dd-MM-yyyy"))
                    End If
                End If


                RowCnt = RowCnt + 1
                ReportData(RowCnt) = Trim(Qsresult2.Fields("jobid").Value)
                RowCnt = RowCnt + 1

                ReportData(RowCnt) = MasterService.Vchtype2ShortName(Qsresult2.Fields("vchtype").Value)
                RowCnt = RowCnt + 1

                ReportData(RowCnt) = Qsresult2.Fields("Partyname").Value
                RowCnt = RowCnt + 1

                ReportData(RowCnt) = Qsresult2.Fields("Itemname").Value
                RowCnt = RowCnt + 1


                If ReportFilters(9) = "Y" Then
                    ReportData(RowCnt) = Qsresult2.Fields("mainunit").Value
                    RowCnt = RowCnt + 1
                End If


                ' Footer totals again use the column index, so showing the Unit column shifts the
                ' totals one slot to the right, together with the cells.
                If Not IsDBNull(Qsresult2.Fields("totalqty").Value) Then
                    ReportData(RowCnt) = FormatDecimal(CDbl(Qsresult2.Fields("totalqty").Value), 2)

                    If Len(Trim(Throw_Total_Footer(RowCnt))) = 0 Then
                        Throw_Total_Footer(RowCnt) = 0
                    End If
                    Throw_Total_Footer(RowCnt) = FormatDecimal(CDbl(Throw_Total_Footer(RowCnt)) + CDbl(Qsresult2.Fields("totalqty").Value), 2)
                End If
                RowCnt = RowCnt + 1

                ' The cleared quantity is derived as totalqty minus pending_qty, just as in the
                ' parameter branch.
                pqty = (Qsresult2.Fields("totalqty").Value - Qsresult2.Fields("pending_qty").Value)
                If Not IsDBNull(pqty) Then
                    ReportData(RowCnt) = FormatDecimal(pqty, 2)

                End If
                RowCnt = RowCnt + 1


                If Not IsDBNull(Qsresult2.Fields("pending_qty").Value) Then
                    ReportData(RowCnt) = FormatDecimal(CDbl(Qsresult2.Fields("pending_qty").Value), 2)

                    If Len(Trim(Throw_Total_Footer(RowCnt))) = 0 Then
                        Throw_Total_Footer(RowCnt) = 0
                    End If
                    Throw_Total_Footer(RowCnt) = FormatDecimal(CDbl(Throw_Total_Footer(RowCnt)) + CDbl(Qsresult2.Fields("pending_qty").Value), 2)
                End If
                RowCnt = RowCnt + 1

                ' The tracking cell is the last one in this layout, so nothing after it depends on
                ' the index increment.
                If ReportFilters(10) = "Y" Then
                    If Not IsDBNull(Qsresult2.Fields("trackid").Value) Then
                        ReportData(RowCnt) = Qsresult2.Fields("trackid").Value
                    End If
                    RowCnt = RowCnt + 1
                End If

                Dim MstItm As New ListViewItem(ReportData)
                ' This Tag has the same report key and layout as the parameter-mode Tag but leaves
                ' out ReportFilters(11). Everything after the job id is therefore one field
                ' earlier.
                MstItm.Tag = "Pending_job_charges_statement_sale1" _
                   & ";" & Qsresult2.Fields("Partyname").Value _
                   & ";" & Qsresult2.Fields("Itemname").Value _
                   & ";" & ReportFilters(6) _
                   & ";" & ReportFilters(7) _
                   & ";" & ReportFilters(8) _
                   & ";" & ReportFilters(9) _
                   & ";" & ReportFilters(10) _
                   & ";" & Qsresult2.Fields("jobid").Value _
                   & ";" & Qsresult2.Fields("refcode").Value & ";"
                MastList.Items.Add(MstItm)

                Qsresult2.MoveNext()
            Loop
        End If

        ' Both flags are set and the progress bar is hidden on a normal finish. DoEvents lets the
        ' form repaint before control returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
