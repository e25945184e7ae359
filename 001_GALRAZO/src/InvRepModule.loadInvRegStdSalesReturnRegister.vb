' Fills a ListView with a register titled "Sales Return Register", with one row per item line of
' the tran2 rows that match the filters and fall within a date range. Filter values arrive by
' position in ReportFilters. They narrow the query by item, item group, selected items, category,
' sales type and voucher series, and they also decide which optional columns and which detail
' sections appear. Under each main row the method can add detail rows for serial numbers, batches,
' parameters and MRP. Quantity, price and amount totals build up in Throw_Total_Footer by column
' index and go to LoadTotalInListView at the end. Every exit runs the ReportEnd steps, which set
' the shared flags reportAbort and tmpentercnt.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports ADODB

Partial Public Class InvRepModule
    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the rebuilt columns and rows, the header label
    ''' texts, ReportReload set to True, and the Throw_Total_Footer array that LoadTotalInListView
    ''' returns. ReportFilters is read by fixed index: 0 is the item scope keyword, 1 a group name,
    ''' 2 an item or category name, 3 and 4 the sales type scope and name, 5 the series name, 6 and
    ''' 7 the date range, and 8 a master1 column name. Entries 9 to 16 are "Y" switches for optional
    ''' columns, detail sections and approval colouring.
    ''' </summary>
    Sub loadInvRegStdSalesReturnRegister(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' One-based counter of main rows read so far, used only to drive the progress bar
        ' percentage.
        Dim recCnt As Long
        ' Holds the optional-field configuration of one voucher series. It is filled only when
        ' ReportFilters(5) names a specific series and optional fields are switched on, and it is
        ' read only in that same branch.
        Dim udtOptional As ConfigurationInfo.udtVoucherSeriesConfig
        ' Both conditions must hold for the cancel path. After any completed or started rebuild,
        ' ReportReload is already True, so a later call with the refresh box ticked stops instead
        ' of rebuilding. The cancel path sets the same flags as ReportEnd and then falls through
        ' to it.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before any work, so a second call made while this build is still in progress
            ' (RefreshReport ticked) takes the cancel path above.
            ReportReload = True
            ' OptionAsN says whether optional field N+1 gets a column and a subquery. Each stays
            ' False unless a branch below sets it. Index N always pairs with OptionHeadN, the
            ' vchotherinfo column op(N+1) and the alias opf(N+1), so the column order and the
            ' value order agree.
            Dim OptionAs0 As Boolean, OptionAs1 As Boolean, OptionAs2 As Boolean, OptionAs3 As Boolean, OptionAs4 As Boolean, OptionAs5 As Boolean, OptionAs6 As Boolean, OptionAs7 As Boolean, OptionAs8 As Boolean, OptionAs9 As Boolean, OptionAs10 As Boolean, OptionAs11 As Boolean, OptionAs12 As Boolean, OptionAs13 As Boolean, OptionAs14 As Boolean, OptionAs15 As Boolean, OptionAs16 As Boolean, OptionAs17 As Boolean, OptionAs18 As Boolean, OptionAs19 As Boolean
            ' Captions for the optional columns. They are only assigned when the matching
            ' OptionAsN flag is True, so unused entries stay Nothing and are never added as
            ' columns.
            Dim OptionHead0 As String, OptionHead1 As String, OptionHead2 As String, OptionHead3 As String, OptionHead4 As String, OptionHead5 As String, OptionHead6 As String, OptionHead7 As String, OptionHead8 As String, OptionHead9 As String, OptionHead10 As String, OptionHead11 As String, OptionHead12 As String, OptionHead13 As String, OptionHead14 As String, OptionHead15 As String, OptionHead16 As String, OptionHead17 As String, OptionHead18 As String, OptionHead19 As String

            LableHading.Text = "Sales Return Register"
            ' Items and columns are cleared before any new column is added, because the row arrays
            ' built later are indexed by column position from zero.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before the queries, with the header and footer labels plus the footer totals
            ' array. It runs again before the labels are written, so this call only prepares the
            ' state used while the columns are set up.
            ResetReportConfig(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim rsReport As ADODB.Recordset, SQLQuery As String

            Dim SelectedMasterArr As String()
            Dim ncnt As Integer

            ' First query: a derived table of distinct mastercode1 and srno pairs from the
            ' matching tran2 rows, each with the item's master1 name as pname. The outer select
            ' orders the result by srno and then pname.
            SQLQuery = "select * from (select mastercode1,srno,(select name from master1 where code=tran2.mastercode1) as pname"
            SQLQuery = SQLQuery & " from tran2 where trantype in (1,1001)  and vchtype=3  "
            ' The item scope keyword picks one restriction. ONE matches the codes of the named
            ' item, GROUP matches items whose parentgrp is in the named group, SELECTED splices
            ' the TempSelectedItem code list, CATEGORY goes through mastercategory, and ALL adds
            ' nothing. Any other keyword adds no item filter. In every branch, ReportFilters(3) =
            ' "ONE" further limits vouchers to those whose tran1 v3 is in the named sales type's
            ' codes.
            If ReportFilters(0) = "ONE" Then
                SQLQuery = SQLQuery & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            ElseIf ReportFilters(0) = "ALL" Then
                SQLQuery = SQLQuery & " "
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            ElseIf ReportFilters(0) = "GROUP" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") and m.mastertype=6)"
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' TempSelectedItem is spliced in verbatim inside "in ( )". It must already be a
                ' comma-separated code list, and an empty value would give "in ()".
                SQLQuery = SQLQuery & " and mastercode1 in (" & TempSelectedItem & ")"
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            End If

            ' The literal "--All Series--" means no series filter. Any other text is turned into a
            ' single series code and compared with seriescode.
            If ReportFilters(5) = "--All Series--" Then
                SQLQuery = SQLQuery & ""
            Else
                SQLQuery = SQLQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 3) & "  "
            End If
            ' Both ends of the range are inclusive. The date literal format is whatever
            ' SqlFormatter.FormatDate produces.
            SQLQuery = SQLQuery & " and dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(7)), 0, False) & "  "

            ' Grouping on mastercode1 and srno collapses repeated rows for the same item line
            ' number into one before the outer ordering by srno and pname.
            SQLQuery = SQLQuery & " group by mastercode1,srno ) as v order by srno,pname"


            rsReport = New ADODB.Recordset
            ' The recordset must report a real RecordCount, because both the array size below and
            ' the loop bound depend on it.
            rsReport = AppGlobals.RunSqlQueryReturn(SQLQuery, 1)

            ' ReDim with RecordCount gives RecordCount + 1 slots, indexes 0 to RecordCount. The
            ' loop fills pname into indexes 0 to RecordCount - 1, for example slots 0 to 2 for
            ' three rows, and leaves the last slot empty.
            ReDim SelectedMasterArr(rsReport.RecordCount)
            ncnt = 0
            If rsReport.RecordCount > 0 Then
                For ncnt = 0 To rsReport.RecordCount - 1
                    SelectedMasterArr(ncnt) = rsReport.Fields("pname").Value
                    rsReport.MoveNext()
                Next
            End If


            ' The fixed columns always occupy positions 0 to 3: Date, Vch No, Party Name and Item
            ' Name. Every row array written later puts those values at the same indexes.
            MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' Location, when on, takes position 4 and pushes every later column right by one. That
            ' is why the row code tracks the running index sno instead of using fixed positions.
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
            ' Sales Type, Quantity and Unit always follow, at positions 4 to 6 without Location or
            ' 5 to 7 with it. Quantity is the first column whose total is collected in
            ' Throw_Total_Footer.
            MastList.Columns.Add("Sales Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            ' Price and Amount come as a pair right after Unit, so with both Location and prices
            ' on, Price is column 8 and Amount column 9.
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            ' Optional voucher-info columns are added only when ReportFilters(15) is "Y". They
            ' come after all other columns, so their positions start at whatever sno reaches after
            ' Amount or Unit.
            If ReportFilters(15) = "Y" Then
                If ReportFilters(5) = "--All Series--" Then
                    ' With no particular series chosen there is no single configuration to read,
                    ' so all twenty optional fields are switched on.
                    OptionAs0 = True
                    OptionAs1 = True
                    OptionAs2 = True
                    OptionAs3 = True
                    OptionAs4 = True
                    OptionAs5 = True
                    OptionAs6 = True
                    OptionAs7 = True
                    OptionAs8 = True
                    OptionAs9 = True
                    OptionAs10 = True
                    OptionAs11 = True
                    OptionAs12 = True
                    OptionAs13 = True
                    OptionAs14 = True
                    OptionAs15 = True
                    OptionAs16 = True
                    OptionAs17 = True
                    OptionAs18 = True
                    OptionAs19 = True
                    ' Generic captions stand in for real labels in the all-series case, because
                    ' captions only exist per series configuration.
                    OptionHead0 = "Op1"
                    OptionHead1 = "Op2"
                    OptionHead2 = "Op3"
                    OptionHead3 = "Op4"
                    OptionHead4 = "Op5"
                    OptionHead5 = "Op6"
                    OptionHead6 = "Op7"
                    OptionHead7 = "Op8"
                    OptionHead8 = "Op9"
                    OptionHead9 = "Op10"
                    OptionHead10 = "Op11"
                    OptionHead11 = "Op12"
                    OptionHead12 = "Op13"
                    OptionHead13 = "Op14"
                    OptionHead14 = "Op15"
                    OptionHead15 = "Op16"
                    OptionHead16 = "Op17"
                    OptionHead17 = "Op18"
                    OptionHead18 = "Op19"
                    OptionHead19 = "Op20"

                Else

                    ' Reads the OptionalWindow configuration of the chosen series. The series name
                    ' is converted with a different second argument than in the SQL filter above.
                    udtOptional = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(5), 9), "OptionalWindow", 0)

                    ' OptFld = k switches on the first k flags. For example, OptFld = 3 sets
                    ' OptionAs0 to OptionAs2, which gives three columns and selects op1 to op3 as
                    ' opf1 to opf3. A value outside 1 to 20, including 0, matches no branch and
                    ' switches on no optional field.
                    If udtOptional.OptFld = 1 Then
                        OptionAs0 = True
                    ElseIf udtOptional.OptFld = 2 Then
                        OptionAs0 = True
                        OptionAs1 = True
                    ElseIf udtOptional.OptFld = 3 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                    ElseIf udtOptional.OptFld = 4 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                    ElseIf udtOptional.OptFld = 5 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                    ElseIf udtOptional.OptFld = 6 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                    ElseIf udtOptional.OptFld = 7 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                    ElseIf udtOptional.OptFld = 8 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                    ElseIf udtOptional.OptFld = 9 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                    ElseIf udtOptional.OptFld = 10 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                    ElseIf udtOptional.OptFld = 11 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                    ElseIf udtOptional.OptFld = 12 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                    ElseIf udtOptional.OptFld = 13 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                        OptionAs12 = True
                    ElseIf udtOptional.OptFld = 14 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                        OptionAs12 = True
                        OptionAs13 = True
                    ElseIf udtOptional.OptFld = 15 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                        OptionAs12 = True
                        OptionAs13 = True
                        OptionAs14 = True
                    ElseIf udtOptional.OptFld = 16 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                        OptionAs12 = True
                        OptionAs13 = True
                        OptionAs14 = True
                        OptionAs15 = True
                    ElseIf udtOptional.OptFld = 17 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                        OptionAs12 = True
                        OptionAs13 = True
                        OptionAs14 = True
                        OptionAs15 = True
                        OptionAs16 = True
                    ElseIf udtOptional.OptFld = 18 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                        OptionAs12 = True
                        OptionAs13 = True
                        OptionAs14 = True
                        OptionAs15 = True
                        OptionAs16 = True
                        OptionAs17 = True
                    ElseIf udtOptional.OptFld = 19 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                        OptionAs12 = True
                        OptionAs13 = True
                        OptionAs14 = True
                        OptionAs15 = True
                        OptionAs16 = True
                        OptionAs17 = True
                        OptionAs18 = True
                    ElseIf udtOptional.OptFld = 20 Then
                        OptionAs0 = True
                        OptionAs1 = True
                        OptionAs2 = True
                        OptionAs3 = True
                        OptionAs4 = True
                        OptionAs5 = True
                        OptionAs6 = True
                        OptionAs7 = True
                        OptionAs8 = True
                        OptionAs9 = True
                        OptionAs10 = True
                        OptionAs11 = True
                        OptionAs12 = True
                        OptionAs13 = True
                        OptionAs14 = True
                        OptionAs15 = True
                        OptionAs16 = True
                        OptionAs17 = True
                        OptionAs18 = True
                        OptionAs19 = True
                    End If

                    ' Captions come from udtMasterOptionalFld at the same index as the flag. Only
                    ' switched-on entries are read, so with OptFld = 3 only entries 0 to 2 of that
                    ' array are touched.
                    If OptionAs0 = True Then OptionHead0 = udtOptional.udtMasterOptionalFld(0).Caption
                    If OptionAs1 = True Then OptionHead1 = udtOptional.udtMasterOptionalFld(1).Caption
                    If OptionAs2 = True Then OptionHead2 = udtOptional.udtMasterOptionalFld(2).Caption
                    If OptionAs3 = True Then OptionHead3 = udtOptional.udtMasterOptionalFld(3).Caption
                    If OptionAs4 = True Then OptionHead4 = udtOptional.udtMasterOptionalFld(4).Caption
                    If OptionAs5 = True Then OptionHead5 = udtOptional.udtMasterOptionalFld(5).Caption
                    If OptionAs6 = True Then OptionHead6 = udtOptional.udtMasterOptionalFld(6).Caption
                    If OptionAs7 = True Then OptionHead7 = udtOptional.udtMasterOptionalFld(7).Caption
                    If OptionAs8 = True Then OptionHead8 = udtOptional.udtMasterOptionalFld(8).Caption
                    If OptionAs9 = True Then OptionHead9 = udtOptional.udtMasterOptionalFld(9).Caption
                    If OptionAs10 = True Then OptionHead10 = udtOptional.udtMasterOptionalFld(10).Caption
                    If OptionAs11 = True Then OptionHead11 = udtOptional.udtMasterOptionalFld(11).Caption
                    If OptionAs12 = True Then OptionHead12 = udtOptional.udtMasterOptionalFld(12).Caption
                    If OptionAs13 = True Then OptionHead13 = udtOptional.udtMasterOptionalFld(13).Caption
                    If OptionAs14 = True Then OptionHead14 = udtOptional.udtMasterOptionalFld(14).Caption
                    If OptionAs15 = True Then OptionHead15 = udtOptional.udtMasterOptionalFld(15).Caption
                    If OptionAs16 = True Then OptionHead16 = udtOptional.udtMasterOptionalFld(16).Caption
                    If OptionAs17 = True Then OptionHead17 = udtOptional.udtMasterOptionalFld(17).Caption
                    If OptionAs18 = True Then OptionHead18 = udtOptional.udtMasterOptionalFld(18).Caption
                    If OptionAs19 = True Then OptionHead19 = udtOptional.udtMasterOptionalFld(19).Caption

                End If

                ' Columns are added in flag order 0 to 19, each 100 pixels wide. The value loop
                ' further down walks the flags in the same order, so each opf value lands under
                ' its caption.
                If OptionAs0 = True Then MastList.Columns.Add(OptionHead0, 100, HorizontalAlignment.Left)
                If OptionAs1 = True Then MastList.Columns.Add(OptionHead1, 100, HorizontalAlignment.Left)
                If OptionAs2 = True Then MastList.Columns.Add(OptionHead2, 100, HorizontalAlignment.Left)
                If OptionAs3 = True Then MastList.Columns.Add(OptionHead3, 100, HorizontalAlignment.Left)
                If OptionAs4 = True Then MastList.Columns.Add(OptionHead4, 100, HorizontalAlignment.Left)
                If OptionAs5 = True Then MastList.Columns.Add(OptionHead5, 100, HorizontalAlignment.Left)
                If OptionAs6 = True Then MastList.Columns.Add(OptionHead6, 100, HorizontalAlignment.Left)
                If OptionAs7 = True Then MastList.Columns.Add(OptionHead7, 100, HorizontalAlignment.Left)
                If OptionAs8 = True Then MastList.Columns.Add(OptionHead8, 100, HorizontalAlignment.Left)
                If OptionAs9 = True Then MastList.Columns.Add(OptionHead9, 100, HorizontalAlignment.Left)
                If OptionAs10 = True Then MastList.Columns.Add(OptionHead10, 100, HorizontalAlignment.Left)
                If OptionAs11 = True Then MastList.Columns.Add(OptionHead11, 100, HorizontalAlignment.Left)
                If OptionAs12 = True Then MastList.Columns.Add(OptionHead12, 100, HorizontalAlignment.Left)
                If OptionAs13 = True Then MastList.Columns.Add(OptionHead13, 100, HorizontalAlignment.Left)
                If OptionAs14 = True Then MastList.Columns.Add(OptionHead14, 100, HorizontalAlignment.Left)
                If OptionAs15 = True Then MastList.Columns.Add(OptionHead15, 100, HorizontalAlignment.Left)
                If OptionAs16 = True Then MastList.Columns.Add(OptionHead16, 100, HorizontalAlignment.Left)
                If OptionAs17 = True Then MastList.Columns.Add(OptionHead17, 100, HorizontalAlignment.Left)
                If OptionAs18 = True Then MastList.Columns.Add(OptionHead18, 100, HorizontalAlignment.Left)
                If OptionAs19 = True Then MastList.Columns.Add(OptionHead19, 100, HorizontalAlignment.Left)

            End If

            ' Appearance is set after all columns exist. Details view is what makes the columns
            ' and headers visible at all.
            SetListViewColor(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Registers the finished column set under the report key
            ' "InvRegStdSalesReturnRegister". This happens before any rows are added.
            setMasterListCollection("InvRegStdSalesReturnRegister", MastList)

            ' ArrAllFields has 41 slots, indexes 0 to 40. The widest layout is 4 fixed + Location
            ' + 3 + 2 price columns + 20 options = 30 columns, so every index written stays in
            ' range. The same array is reused for every row.
            Dim mListItem As System.Windows.Forms.ListViewItem, ArrAllFields(40) As String, sno As Integer

            sno = 0

            ' Main query. One row per voucher item line, with v145 summed as qty and v151 as amt.
            ' AccountName is the master1 name of the voucher's tran1 v1.
            SQLQuery = "select dated,vchcode,vchno,mastercode1,sum(v145) as qty,sum(v151) as amt,seriescode,srno,(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName"
            ' The item name column is chosen by ReportFilters(8) and wrapped in square brackets.
            ' Any "]" in it is doubled so the name stays inside one bracketed identifier. mcname
            ' reads the name of mastercode2, and unit reads only masters with mastertype 8.
            SQLQuery = SQLQuery & ",(select [" & Replace(CStr(ReportFilters(8)), "]", "]]") & "] from master1 where code=tran2.mastercode1) as IName,(select name from master1 where code=tran2.mastercode2) as mcname,(select name from master1 as m where m.code=tran2.v4 and m.mastertype=8) as unit "
            ' SalePurType is the tran1 v3 code of the voucher. It becomes the Sales Type cell, or
            ' "___" when the database value is null.
            SQLQuery = SQLQuery & ",(select t.v3 from tran1 as t where t.vchcode=tran2.vchcode) as SalePurType"
            ' vchaproval is the tran1 v40 of the same voucher and series. A value of 0 changes the
            ' row colour when ReportFilters(16) is "Y".
            SQLQuery = SQLQuery & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"
            ' One scalar subquery per switched-on flag. The aliases opf1 to opf20 are read back by
            ' name in the row loop, so a flag switched on here must also be switched on there,
            ' which holds because both read the same variables.
            If OptionAs0 = True Then SQLQuery = SQLQuery & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
            If OptionAs1 = True Then SQLQuery = SQLQuery & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
            If OptionAs2 = True Then SQLQuery = SQLQuery & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
            If OptionAs3 = True Then SQLQuery = SQLQuery & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
            If OptionAs4 = True Then SQLQuery = SQLQuery & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
            If OptionAs5 = True Then SQLQuery = SQLQuery & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
            If OptionAs6 = True Then SQLQuery = SQLQuery & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
            If OptionAs7 = True Then SQLQuery = SQLQuery & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
            If OptionAs8 = True Then SQLQuery = SQLQuery & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
            If OptionAs9 = True Then SQLQuery = SQLQuery & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
            If OptionAs10 = True Then SQLQuery = SQLQuery & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
            If OptionAs11 = True Then SQLQuery = SQLQuery & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
            If OptionAs12 = True Then SQLQuery = SQLQuery & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
            If OptionAs13 = True Then SQLQuery = SQLQuery & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
            If OptionAs14 = True Then SQLQuery = SQLQuery & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
            If OptionAs15 = True Then SQLQuery = SQLQuery & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
            If OptionAs16 = True Then SQLQuery = SQLQuery & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
            If OptionAs17 = True Then SQLQuery = SQLQuery & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
            If OptionAs18 = True Then SQLQuery = SQLQuery & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
            If OptionAs19 = True Then SQLQuery = SQLQuery & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"

            ' Same tran2 base conditions as the first query.
            SQLQuery = SQLQuery & " from tran2 where trantype in (1,1001)   and vchtype=3  "
            ' This filter chain repeats the one above clause for clause. Keep the two in step, or
            ' the two queries will select different rows.
            If ReportFilters(0) = "ONE" Then
                SQLQuery = SQLQuery & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            ElseIf ReportFilters(0) = "ALL" Then
                SQLQuery = SQLQuery & " "
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            ElseIf ReportFilters(0) = "GROUP" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") and m.mastertype=6)"
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            ElseIf ReportFilters(0) = "SELECTED" Then
                SQLQuery = SQLQuery & " and mastercode1 in (" & TempSelectedItem & ")"
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                If ReportFilters(3) = "ONE" Then SQLQuery = SQLQuery & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & "))"
            End If

            If ReportFilters(5) = "--All Series--" Then
                SQLQuery = SQLQuery & ""
            Else
                SQLQuery = SQLQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 3) & "  "
            End If
            ' Same inclusive date range as the first query, built from ReportFilters(6) and (7).
            SQLQuery = SQLQuery & "  and dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(7)), 0, False) & "  "

            ' Grouping also includes mastercode2 and v4, so the same item line splits into
            ' separate rows when location or unit differ. Rows come out by date, then voucher
            ' number, then voucher code.
            SQLQuery = SQLQuery & "    group by dated,vchcode,vchno,mastercode1,seriescode ,mastercode2,v4,srno  order by dated,vchno,vchcode"

            ' Runs the reset a second time, right before the header labels are written, so the
            ' label text set below is applied after it.
            ResetReportConfig(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Header 2 echoes the item scope in words. An unknown keyword leaves the label as the
            ' reset left it.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Item Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Item Category  : " & ReportFilters(2)
            End If
            ' Any value other than "ONE" is shown as All, matching the query, which only filters
            ' by sales type for "ONE".
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Sales Type : " & ReportFilters(4)
            Else
                Lbl_Header3.Text = "Sales Type : All"
            End If

            ' The series text is shown exactly as chosen, including the literal "--All Series--".
            Lbl_Header4.Text = "Series Name : " & ReportFilters(5)
            ' When the company date type is CompanyDateTypeAD, ADDate formats both ends. Otherwise
            ' they show as dd-MM-yyyy, with day and month padded to two digits and a four-digit
            ' year.
            If Comp_CompanyDateType = CompanyDateTypeAD Then
                Lbl_Header5.Text = "From : " & ADDate(CDate(ReportFilters(6))) & " To : " & ADDate(CDate(ReportFilters(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            rsReport = New ADODB.Recordset
            ' The first recordset reference is replaced here. From now on rsReport walks the main
            ' rows.
            rsReport = AppGlobals.RunSqlQueryReturn(SQLQuery, 1)

            ' Starts at 1 so that the first row already shows progress. With 4 rows the bar reads
            ' 25, 50, 75 and 100.
            recCnt = 1
            ' BeginUpdate holds repaints during the bulk add. The matching EndUpdate is under
            ' ReportEnd, so it also runs when the loop is left early.
            MastList.BeginUpdate()
            Do While rsReport.EOF = False
                ' Checked once at the start of each main row. When reportAbort is True the jump
                ' skips the remaining rows and the totals step and goes straight to the ReportEnd
                ' steps.
                If reportAbort = True Then GoTo ReportEnd
                ' Percentage of main rows reached. Detail rows do not advance the bar.
                PrgressBar.Value = (recCnt / rsReport.RecordCount) * 100
                recCnt = recCnt + 1

                ' Only the current column count is cleared. Cells past the last column keep older
                ' values, but ListViewItem only shows as many subitems as there are columns.
                For ctr As Integer = 0 To MastList.Columns.Count - 1
                    ArrAllFields(ctr) = ""
                Next

                ' Row dates use the same date type switch as Header 5.
                If Comp_CompanyDateType = CompanyDateTypeAD Then
                    ArrAllFields(0) = ADDate(rsReport.Fields("dated").Value)
                Else
                    ArrAllFields(0) = Format(rsReport.Fields("dated").Value, "dd-MM-yyyy")
                End If

                ' The voucher number is trimmed of padding.
                ArrAllFields(1) = Trim(rsReport.Fields("vchno").Value)
                ArrAllFields(2) = rsReport.Fields("AccountName").Value

                ArrAllFields(3) = rsReport.Fields("Iname").Value

                ' sno now points at the first column whose position depends on the switches. Each
                ' write below bumps it, so it always equals the index of the next column.
                sno = 4

                If ReportFilters(9) = "Y" Then
                    ArrAllFields(sno) = rsReport.Fields("mcname").Value
                    sno = sno + 1
                End If


                ' A null sales type shows "___" instead of going to MasterCode2Name. Both branches
                ' advance sno, so the Quantity column stays in place.
                If IsDBNull(rsReport.Fields("SalePurType").Value) Then
                    ArrAllFields(sno) = "___"
                    sno = sno + 1
                Else
                    ArrAllFields(sno) = MasterData.MasterCode2Name(rsReport.Fields("SalePurType").Value)
                    sno = sno + 1
                End If

                ' The quantity total lives at the same index as the Quantity column. A blank
                ' footer slot is seeded with 0 before the first addition. Each step re-rounds to
                ' QtyDecimal, so with 2 decimals, qty 1.5 then 2.25 give "1.5" and then 3.75.
                ArrAllFields(sno) = Format_Quantity_Decimal(rsReport.Fields("qty").Value, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                Throw_Total_Footer(sno) = NumberRoundStr(CDbl(Throw_Total_Footer(sno)) + CDbl(rsReport.Fields("qty").Value), InventorySettings.QtyDecimal)
                sno = sno + 1

                ' The unit name is written with no null check, unlike the sales type.
                ArrAllFields(sno) = rsReport.Fields("unit").Value
                sno = sno + 1

                ' Price is derived per row as amt / qty. For example, amt 250 and qty 10 give 25
                ' at the currency decimal places. The Price footer adds these per-row prices, so
                ' rows priced 25 and 30 total 55.
                If ReportFilters(10) = "Y" Then
                    ArrAllFields(sno) = NumberRoundStr(rsReport.Fields("amt").Value / rsReport.Fields("qty").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                    Throw_Total_Footer(sno) = NumberRoundStr(CDbl(Throw_Total_Footer(sno)) + CDbl(rsReport.Fields("amt").Value / rsReport.Fields("qty").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    sno = sno + 1

                    ' The Amount footer adds the summed v151 values, rounded to the currency
                    ' decimal places after each addition.
                    ArrAllFields(sno) = NumberRoundStr(rsReport.Fields("amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                    Throw_Total_Footer(sno) = NumberRoundStr(CDbl(Throw_Total_Footer(sno)) + CDbl(rsReport.Fields("amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    sno = sno + 1

                End If

                ' Each switched-on optional value is turned into a name with
                ' MasterOptFldCode2Name. A null value leaves the cell blank from the clearing
                ' loop, but sno still advances, so later option columns keep their positions.
                If OptionAs0 = True Then
                    If IsDBNull(rsReport.Fields("opf1").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf1").Value)
                    sno = sno + 1
                End If

                If OptionAs1 = True Then
                    If IsDBNull(rsReport.Fields("opf2").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf2").Value)
                    sno = sno + 1
                End If

                If OptionAs2 = True Then
                    If IsDBNull(rsReport.Fields("opf3").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf3").Value)
                    sno = sno + 1
                End If

                If OptionAs3 = True Then
                    If IsDBNull(rsReport.Fields("opf4").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf4").Value)
                    sno = sno + 1
                End If

                If OptionAs4 = True Then
                    If IsDBNull(rsReport.Fields("opf5").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf5").Value)
                    sno = sno + 1
                End If

                If OptionAs5 = True Then
                    If IsDBNull(rsReport.Fields("opf6").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf6").Value)
                    sno = sno + 1
                End If

                If OptionAs6 = True Then
                    If IsDBNull(rsReport.Fields("opf7").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf7").Value)
                    sno = sno + 1
                End If

                If OptionAs7 = True Then
                    If IsDBNull(rsReport.Fields("opf8").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf8").Value)
                    sno = sno + 1
                End If

                If OptionAs8 = True Then
                    If IsDBNull(rsReport.Fields("opf9").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf9").Value)
                    sno = sno + 1
                End If

                If OptionAs9 = True Then
                    If IsDBNull(rsReport.Fields("opf10").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf10").Value)
                    sno = sno + 1
                End If

                If OptionAs10 = True Then
                    If IsDBNull(rsReport.Fields("opf11").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf11").Value)
                    sno = sno + 1
                End If

                If OptionAs11 = True Then
                    If IsDBNull(rsReport.Fields("opf12").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf12").Value)
                    sno = sno + 1
                End If

                If OptionAs12 = True Then
                    If IsDBNull(rsReport.Fields("opf13").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf13").Value)
                    sno = sno + 1
                End If

                If OptionAs13 = True Then
                    If IsDBNull(rsReport.Fields("opf14").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf14").Value)
                    sno = sno + 1
                End If

                If OptionAs14 = True Then
                    If IsDBNull(rsReport.Fields("opf15").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf15").Value)
                    sno = sno + 1
                End If

                If OptionAs15 = True Then
                    If IsDBNull(rsReport.Fields("opf16").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf16").Value)
                    sno = sno + 1
                End If

                If OptionAs16 = True Then
                    If IsDBNull(rsReport.Fields("opf17").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf17").Value)
                    sno = sno + 1
                End If

                If OptionAs17 = True Then
                    If IsDBNull(rsReport.Fields("opf18").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf18").Value)
                    sno = sno + 1
                End If

                If OptionAs18 = True Then
                    If IsDBNull(rsReport.Fields("opf19").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf19").Value)
                    sno = sno + 1
                End If

                If OptionAs19 = True Then
                    If IsDBNull(rsReport.Fields("opf20").Value) = False Then ArrAllFields(sno) = MasterData.MasterOptFldCode2Name(rsReport.Fields("opf20").Value)
                    sno = sno + 1
                End If

                ' With ReportFilters(16) = "Y", rows whose vchaproval is 0 are drawn in maroon.
                ' All three branches otherwise do the same steps in the same order.
                If ReportFilters(16) = "Y" Then
                    If rsReport.Fields("vchaproval").Value = 0 Then
                        ' cleanChildItemstoMaster is called with the list, the row array and the
                        ' voucher code just before each row object is built from ArrAllFields. The
                        ' same call precedes every detail row below.
                        cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                        mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                        ' Only main rows get a Tag, in the form "vchcode;seriescode;". For
                        ' example, voucher 1502 in series 3 gives "1502;3;". Detail rows have no
                        ' Tag.
                        mListItem.Tag = rsReport.Fields("Vchcode").Value & ";" & rsReport.Fields("seriescode").Value & ";"
                        mListItem.ForeColor = System.Drawing.Color.Maroon
                        MastList.Items.Add(mListItem)
                    Else
                        cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                        mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                        mListItem.Tag = rsReport.Fields("Vchcode").Value & ";" & rsReport.Fields("seriescode").Value & ";"
                        MastList.Items.Add(mListItem)
                    End If
                Else
                    cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                    mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                    mListItem.Tag = rsReport.Fields("Vchcode").Value & ";" & rsReport.Fields("seriescode").Value & ";"
                    MastList.Items.Add(mListItem)
                End If

                ' Serial numbers are looked up per item and voucher. This query does not narrow by
                ' srno or date, so every serial row of that item in the voucher appears under each
                ' of its lines.
                If ReportFilters(11) = "Y" Then
                    'SERIAL NO. WISE DETAILS

                    Dim rsChild As ADODB.Recordset, strSQLQuery As String

                    ' The item code and voucher code come from the current main row and are
                    ' spliced straight into the SQL. vchtype is fixed at 3, the same as the main
                    ' query.
                    strSQLQuery = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsReport.Fields("mastercode1").Value & " and vchtype=" & 3 & " and vchcode=" & rsReport.Fields("vchcode").Value & " "
                    rsChild = New ADODB.Recordset
                    rsChild = AppGlobals.RunSqlQueryReturn(strSQLQuery, 1)

                    ' A green heading row goes into the Item Name column whenever the query
                    ' returned anything, even if every returned row is later skipped for vchtype
                    ' 0.
                    If rsChild.RecordCount > 0 Then
                        ArrAllFields(0) = ""
                        ArrAllFields(1) = ""
                        ArrAllFields(2) = ""
                        ArrAllFields(3) = "***** serial no. wise details *****"
                        ' The heading row blanks Location, Sales Type, Quantity, Unit, and Price
                        ' and Amount when present. Sales Type gets a single space rather than an
                        ' empty string.
                        sno = 4
                        If ReportFilters(9) = "Y" Then
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                        End If
                        ArrAllFields(sno) = " "
                        sno = sno + 1
                        ArrAllFields(sno) = ""
                        sno = sno + 1
                        ArrAllFields(sno) = ""
                        sno = sno + 1
                        If ReportFilters(10) = "Y" Then
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                        End If
                        cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                        mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                        mListItem.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(mListItem)
                    End If

                    ' Child rows whose vchtype is 0 are skipped, and the cursor still advances at
                    ' the bottom of the loop.
                    Do While rsChild.EOF = False
                        If rsChild.Fields("vchtype").Value <> 0 Then

                            ArrAllFields(0) = ""
                            ArrAllFields(1) = ""
                            ArrAllFields(2) = ""
                            ' Both sides of the sign test build the same text: serial number,
                            ' seven spaces, the quantity at QtyDecimal, and, when prices are on,
                            ' seven more spaces and v3 rounded to 2 places. Negative quantities
                            ' look the same as positive ones apart from their sign.
                            If rsChild.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(10) = "Y" Then
                                    ArrAllFields(3) = rsChild.Fields("serialno").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & NumberRoundStr(rsChild.Fields("v3").Value, 2)
                                Else
                                    ArrAllFields(3) = rsChild.Fields("serialno").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(10) = "Y" Then
                                    ArrAllFields(3) = rsChild.Fields("serialno").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & NumberRoundStr(rsChild.Fields("v3").Value, 2)
                                Else
                                    ArrAllFields(3) = rsChild.Fields("serialno").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            End If
                            ' The columns after Item Name are blanked the same way as in the
                            ' heading row, so the detail text appears only under Item Name.
                            sno = 4
                            If ReportFilters(9) = "Y" Then
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                            End If
                            ArrAllFields(sno) = " "
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            If ReportFilters(10) = "Y" Then
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                            End If
                            cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                            mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                            ' Detail rows are drawn in chocolate, set apart from the green heading
                            ' and from the main rows.
                            mListItem.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(mListItem)
                        End If
                        rsChild.MoveNext()
                    Loop
                End If

                ' Batch details go through the same heading-then-rows pattern as the serial block.
                ' This query also matches on itemsrno = srno and the report date range, so each
                ' batch row belongs to one item line.
                If ReportFilters(12) = "Y" Then
                    'BATCH WISE DETAILS

                    Dim rsChild As ADODB.Recordset, strSQLQuery As String

                    ' mastercode2 in batchdetails is compared with the main row's item code,
                    ' mastercode1.
                    strSQLQuery = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsReport.Fields("mastercode1").Value & " and vchtype=" & 3 & " and vchcode=" & rsReport.Fields("vchcode").Value & " and itemsrno =  " & rsReport.Fields("srno").Value & "  and dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(7)), 0, False) & "  "
                    rsChild = New ADODB.Recordset
                    rsChild = AppGlobals.RunSqlQueryReturn(strSQLQuery, 1)

                    If rsChild.RecordCount > 0 Then
                        ArrAllFields(0) = ""
                        ArrAllFields(1) = ""
                        ArrAllFields(2) = ""
                        ArrAllFields(3) = "***** Batch wise details *****"
                        sno = 4
                        If ReportFilters(9) = "Y" Then
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                        End If
                        ArrAllFields(sno) = " "
                        sno = sno + 1
                        ArrAllFields(sno) = ""
                        sno = sno + 1
                        ArrAllFields(sno) = ""
                        sno = sno + 1
                        If ReportFilters(10) = "Y" Then
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                        End If
                        cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                        mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                        mListItem.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(mListItem)
                    End If

                    ' Batch rows use batchno in place of the serial number. Otherwise the text
                    ' format, the vchtype 0 skip and the blanking are the same as in the serial
                    ' block.
                    Do While rsChild.EOF = False
                        If rsChild.Fields("vchtype").Value <> 0 Then

                            ArrAllFields(0) = ""
                            ArrAllFields(1) = ""
                            ArrAllFields(2) = ""
                            If rsChild.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(10) = "Y" Then
                                    ArrAllFields(3) = rsChild.Fields("batchno").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & NumberRoundStr(rsChild.Fields("v3").Value, 2)
                                Else
                                    ArrAllFields(3) = rsChild.Fields("batchno").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(10) = "Y" Then
                                    ArrAllFields(3) = rsChild.Fields("batchno").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & NumberRoundStr(rsChild.Fields("v3").Value, 2)
                                Else
                                    ArrAllFields(3) = rsChild.Fields("batchno").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            End If
                            sno = 4
                            If ReportFilters(9) = "Y" Then
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                            End If
                            ArrAllFields(sno) = " "
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            If ReportFilters(10) = "Y" Then
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                            End If
                            cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                            mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                            mListItem.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(mListItem)
                        End If
                        rsChild.MoveNext()
                    Loop
                End If

                ' Parameter details depend on the item's group. The group's ParameterConfigType
                ' picks which parameterconfig rows give the parameter count and labels.
                If ReportFilters(13) = "Y" Then
                    'PARAMETERS WISE STOCK DETAILS
                    Dim strSQLQuery As String, rsChild As ADODB.Recordset

                    ' A ParameterConfigType of 0 asks for itemgrpcode -1. Any other value asks for
                    ' the configuration of the item's own parent group.
                    strSQLQuery = If(MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsReport.Fields("mastercode1").Value)).ParameterConfigType = 0, "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)", "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsReport.Fields("mastercode1").Value & ")")
                    Dim rstmp As ADODB.Recordset, n As Object

                    rstmp = New ADODB.Recordset
                    rstmp = AppGlobals.RunSqlQueryReturn(strSQLQuery, 1)

                    ' Each configuration row yields its own green heading and its own set of
                    ' detail rows. So two matching configuration rows would list the item's
                    ' parameter details twice.
                    Do While rstmp.EOF = False

                        ' Columns 0 to 7 are cleared before each configuration row is handled.
                        ArrAllFields(0) = ""
                        ArrAllFields(1) = ""
                        ArrAllFields(2) = ""
                        ArrAllFields(3) = ""
                        ArrAllFields(4) = ""
                        ArrAllFields(5) = ""
                        ArrAllFields(6) = ""
                        ArrAllFields(7) = ""

                        ' n is the number of parameters to show, from 1 to 12. It decides how many
                        ' P labels each detail line carries.
                        n = rstmp.Fields("numberofparameter").Value

                        ' munit is the master1 name whose code is the item's own v1. It is shown
                        ' in brackets after the quantity. Matching is by item, voucher, vchtype 3
                        ' and the report date range.
                        strSQLQuery = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsReport.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsReport.Fields("mastercode1").Value & ""

                        strSQLQuery = strSQLQuery & " and vchcode=" & rsReport.Fields("Vchcode").Value & " and vchtype=" & 3 & " "
                        strSQLQuery = strSQLQuery & "   and dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(7)), 0, False) & "  "
                        Dim rstmp2 As ADODB.Recordset


                        rstmp2 = New ADODB.Recordset
                        rstmp2 = AppGlobals.RunSqlQueryReturn(strSQLQuery, 1)

                        ' The heading row is added only when detail rows exist, and the detail
                        ' loop runs inside the same check.
                        If rstmp2.RecordCount > 0 Then
                            ArrAllFields(0) = ""
                            ArrAllFields(1) = ""
                            ArrAllFields(2) = ""
                            ArrAllFields(3) = "***** Parameter wise details *****"
                            sno = 4
                            If ReportFilters(9) = "Y" Then
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                            End If
                            ArrAllFields(sno) = " "
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            If ReportFilters(10) = "Y" Then
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                            End If
                            cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                            mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                            mListItem.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(mListItem)
                            Do While rstmp2.EOF = False


                                ArrAllFields(0) = ""
                                ArrAllFields(1) = ""
                                ArrAllFields(2) = ""

                                ' For n = 2, each line reads P1(label) : value , P2(label) : value
                                ' , Qty : quantity(unit). Labels come from the configuration's p
                                ' columns and values from MasterParameterCode2Name on para1 to
                                ' para2. The sign test chooses between identical strings.
                                If rstmp2.Fields("mainqty").Value >= 0 Then
                                    If n = 1 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 2 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 3 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 4 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 5 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 6 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 7 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 8 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 9 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , P9(" & rstmp.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para9").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 10 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , P9(" & rstmp.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para9").Value) & " , P10(" & rstmp.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para10").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 11 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , P9(" & rstmp.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para9").Value) & " , P10(" & rstmp.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para10").Value) & " , P11(" & rstmp.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para11").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 12 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , P9(" & rstmp.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para9").Value) & " , P10(" & rstmp.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para10").Value) & " , P11(" & rstmp.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para11").Value) & " , P12(" & rstmp.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para12").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    End If
                                Else
                                    If n = 1 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 2 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 3 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 4 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 5 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 6 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 7 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 8 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 9 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , P9(" & rstmp.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para9").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 10 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , P9(" & rstmp.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para9").Value) & " , P10(" & rstmp.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para10").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 11 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , P9(" & rstmp.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para9").Value) & " , P10(" & rstmp.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para10").Value) & " , P11(" & rstmp.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para11").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    ElseIf n = 12 Then
                                        ArrAllFields(3) = "P1(" & rstmp.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para1").Value) & " , P2(" & rstmp.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para2").Value) & " , P3(" & rstmp.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para3").Value) & " , P4(" & rstmp.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para4").Value) & " , P5(" & rstmp.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para5").Value) & " , P6(" & rstmp.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para6").Value) & " , P7(" & rstmp.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para7").Value) & " , P8(" & rstmp.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para8").Value) & " , P9(" & rstmp.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para9").Value) & " , P10(" & rstmp.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para10").Value) & " , P11(" & rstmp.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para11").Value) & " , P12(" & rstmp.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rstmp2.Fields("para12").Value) & " , Qty : " & Format_Quantity_Decimal(rstmp2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rstmp2.Fields("munit").Value & ")"
                                    End If


                                End If
                                ' As in the other sections, the columns after Item Name are
                                ' blanked so the parameter text sits alone under Item Name.
                                sno = 4
                                If ReportFilters(9) = "Y" Then
                                    ArrAllFields(sno) = ""
                                    sno = sno + 1
                                End If
                                ArrAllFields(sno) = " "
                                sno = sno + 1
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                                If ReportFilters(10) = "Y" Then
                                    ArrAllFields(sno) = ""
                                    sno = sno + 1
                                    ArrAllFields(sno) = ""
                                    sno = sno + 1
                                End If
                                cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                                mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                                mListItem.ForeColor = System.Drawing.Color.Chocolate
                                MastList.Items.Add(mListItem)

                                rstmp2.MoveNext()
                            Loop
                        End If

                        ' Moves to the next configuration row after all of its detail rows.
                        rstmp.MoveNext()
                    Loop
                End If

                ' MRP details match on item, voucher, vchtype 3 and the report date range. They
                ' follow the same heading, skip and blanking pattern as the serial and batch
                ' blocks.
                If ReportFilters(14) = "Y" Then
                    'MRP WISE DETAILS
                    Dim strSQLQuery As String, rsChild As ADODB.Recordset

                    strSQLQuery = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsReport.Fields("mastercode1").Value & " and vchtype=" & 3 & " and vchcode=" & rsReport.Fields("vchcode").Value & " "
                    strSQLQuery = strSQLQuery & "   and dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(7)), 0, False) & "  "

                    rsChild = New ADODB.Recordset
                    rsChild = AppGlobals.RunSqlQueryReturn(strSQLQuery, 1)

                    If rsChild.RecordCount > 0 Then
                        ArrAllFields(0) = ""
                        ArrAllFields(1) = ""
                        ArrAllFields(2) = ""
                        ArrAllFields(3) = "***** MRP wise details *****"
                        sno = 4
                        If ReportFilters(9) = "Y" Then
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                        End If
                        ArrAllFields(sno) = " "
                        sno = sno + 1
                        ArrAllFields(sno) = ""
                        sno = sno + 1
                        ArrAllFields(sno) = ""
                        sno = sno + 1
                        If ReportFilters(10) = "Y" Then
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                        End If
                        cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                        mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                        mListItem.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(mListItem)
                    End If

                    Do While rsChild.EOF = False
                        If rsChild.Fields("vchtype").Value <> 0 Then

                            ArrAllFields(0) = ""
                            ArrAllFields(1) = ""
                            ArrAllFields(2) = ""
                            ' Lines read "MRP:" and the mrp value, then seven spaces and the
                            ' quantity, plus v3 rounded to 2 places when prices are on. The sign
                            ' test again picks identical text.
                            If rsChild.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(10) = "Y" Then
                                    ArrAllFields(3) = "MRP:" & rsChild.Fields("mrp").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & NumberRoundStr(rsChild.Fields("v3").Value, 2)
                                Else
                                    ArrAllFields(3) = "MRP:" & rsChild.Fields("mrp").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(10) = "Y" Then
                                    ArrAllFields(3) = "MRP:" & rsChild.Fields("mrp").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & NumberRoundStr(rsChild.Fields("v3").Value, 2)
                                Else
                                    ArrAllFields(3) = "MRP:" & rsChild.Fields("mrp").Value & " " & Space(5) & " " & Format_Quantity_Decimal(rsChild.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            End If
                            sno = 4
                            If ReportFilters(9) = "Y" Then
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                            End If
                            ArrAllFields(sno) = " "
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            ArrAllFields(sno) = ""
                            sno = sno + 1
                            If ReportFilters(10) = "Y" Then
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                                ArrAllFields(sno) = ""
                                sno = sno + 1
                            End If
                            cleanChildItemstoMaster(MastList, ArrAllFields, rsReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                            mListItem = New System.Windows.Forms.ListViewItem(ArrAllFields)
                            mListItem.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(mListItem)
                        End If
                        rsChild.MoveNext()
                    Loop
                End If

                ' Advances the main recordset only after every detail section for this row has
                ' been added, so detail rows always sit directly under their main row.
                rsReport.MoveNext()
            Loop

            ' Reached only when every main row was processed without an abort. The footer array
            ' that LoadTotalInListView returns replaces the caller's array through the ByRef
            ' parameter.
            Throw_Total_Footer = LoadTotalInListView(MastList, Throw_Total_Footer)
        End If
' Shared exit for the cancel path, the abort jump and normal completion. List updating resumes and
' the progress bar is hidden in every case.
ReportEnd:
        MastList.EndUpdate()
        tmpentercnt = True
        ' reportAbort is left True on every exit.
        reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form repaint the list and the hidden progress bar before control returns to the
        ' caller.
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
