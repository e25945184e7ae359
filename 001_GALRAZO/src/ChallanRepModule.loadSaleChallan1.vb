' Builds a sales challan statement inside a WinForms ListView. It lays out columns from the report
' flags, builds one aggregate SQL query over vchitemref records of rectype 8 with lookups into
' master1 and tran1, runs it through QueryExecutor.RunSqlQueryReturn, and turns each returned
' record into a row with challan, adjusted and pending quantities, optional price and amount, and
' optional adjustment details. A parameter-wise path does the same work with extra grouping on
' para1 to para5 and one column per configured parameter; the other path groups without them.
' Repeated date, reference, party, item and material centre text is blanked by comparing each
' record with codes kept from the previous record, and quantity and amount cells are summed into
' Throw_Total_Footer by column index. The shared gCompInfo.reportAbort flag stops the fill loop,
' and every exit passes through ReportDone, which sets both gCompInfo flags and hides the progress
' bar.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' Every parameter is ByRef, so assignments to ReportReload and to elements of
    ''' Throw_Total_Footer reach the caller. ReportFilters is read by fixed index: 0 is the account
    ''' mode (ALL, GROUP, ONE, SELECTED or CATEGORY), 1 the group name, 2 the account or category
    ''' name, 3 the series name or --All Series--, 4 and 5 the inclusive date bounds, 6 a master1
    ''' column used as the item name, and 7, 8, 9 and 10 are flags compared with "Y" for material
    ''' centre, price and amount, adjustment details and parameter-wise layout.
    ''' </summary>
    Public Sub loadSaleChallan1(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Company date type that switches how dates are shown. When gCompInfo.Comp_CompanyDateType
        ' equals it, the header range, each row date and each adjustment date go through gData2G;
        ' otherwise they are formatted as dd-MM-yyyy. The same test is repeated at every date
        ' cell, so any new date column has to repeat it to stay consistent with the others.
        Const gAltDateType As String = CompanyDateTypeAD
        ' One-based position of the record being rendered. Dividing it by RecordCount gives the
        ' progress percentage, so it is set back to 1 right before each fill loop starts.
        Dim gRowCounter As Long
        Dim StrSQL As String
        ' ParaRs holds the parameterconfig rows that supply the P1 to P5 caption text, and RecSet
        ' holds the report rows. Each is assigned whatever RunSqlQueryReturn returns, so the
        ' object made with New just before each call is replaced straight away.
        Dim ParaRs As Recordset
        Dim RecSet As Recordset
        ' PartyCode, RefCode, Colitemcode and Colmccode keep the previous record's party,
        ' reference, item and material centre codes. Comparing the current record with them
        ' decides which leading cells are printed or left blank, which gives a grouped look
        ' without grouping in SQL. They start at -1 so the first record normally counts as a
        ' change; a record whose own code were -1 would be treated as a repeat.
        Dim PartyCode As Long
        Dim RefCode As Long
        ' Write cursor into data2 and into Throw_Total_Footer at the same time. Each branch below
        ' advances it once per cell it fills, so the cell it writes sits under the header at that
        ' position and its total lands in the matching footer slot; a branch that skips an
        ' increment moves every later cell and total one column to the left.
        Dim ColCnt As Integer
        Dim Colitemcode As Long
        Dim Colmccode As Long
        Dim Litem As System.Windows.Forms.ListViewItem

        ' Row buffer reused for every record. It is sized once per layout from the column count
        ' and cleared at the top of each record before its contents are handed to a new
        ' ListViewItem.
        Dim data2() As String

        ' Stop request instead of a load. When the refresh box is checked and an earlier call has
        ' already set ReportReload, this call only raises gCompInfo.reportAbort, which the fill
        ' loop tests on each record, and hides the progress bar. Control then falls through to
        ' ReportDone, which sets the same flags again.
        If (RefreshReport.Checked And ReportReload = True) Then
            gCompInfo.tmpentercnt = True
            gCompInfo.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint the hidden bar and handle pending messages before the
            ' method returns.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks a load as started. Because ReportReload is ByRef, the caller's variable keeps
            ' this value, so a later call made while RefreshReport is checked takes the stop
            ' branch above instead of starting a second load.
            ReportReload = True

            LableHading.Text = "Sales Challan Statement"
            ' Items and columns are both cleared because the column set depends on the flags of
            ' this call; columns left from an earlier layout would change Columns.Count, from
            ' which data2 is sized, and misplace every cell.
            MastList.Items.Clear()

            MastList.Columns.Clear()
            MastList.Refresh()

            ' Label and footer setup runs before any query is built, with the footer array passed
            ' in, so whatever it does to Throw_Total_Footer happens before the fill loop starts
            ' adding to it.
            AssignValuesToLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' RefCode is set once here for both paths; PartyCode, Colitemcode and Colmccode are
            ' reset separately inside each path before its own fill loop.
            RefCode = -1

            ' Parameter-wise layout. It adds one column per configured parameter and groups query
            ' rows by para1 to para5 as well, so one item on one reference can yield several rows,
            ' one per parameter combination. The Else branch builds the same report without those
            ' columns or that grouping.
            If ReportFilters(10) = "Y" Then 'ParaWise

                ' Reads the caption texts p1 to p5 for itemgrpcode -1 from parameterconfig; they
                ' only label the parameter column headers and are not used to filter the report
                ' query.
                StrSQL = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
                ParaRs = New Recordset
                ParaRs = QueryExecutor.RunSqlQueryReturn(StrSQL, 1)

                ' Each parameterconfig row drives a complete pass: add columns, build and run the
                ' report query, and fill rows. The P1 to P5 captions for a pass come from that
                ' row's p1 to p5 fields.
                Do While (Not ParaRs.EOF)
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                    MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)

                    ' Optional column. When present it sits right after Item Details and moves
                    ' every later column, and every later footer index, one place to the right;
                    ' the row code keeps in step by writing a centre cell only under the same
                    ' flag.
                    If ReportFilters(7) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                    ' The number of parameter columns comes from
                    ' InventorySettings.udtInvParameterDet.NumberofParameter, not from the
                    ' numberofparameter field of ParaRs. Values 1 to 5 add that many columns whose
                    ' header wraps the stored caption, so a p2 value of X gives the header P2(X);
                    ' any other value adds none. The row code tests the same setting, so header
                    ' count and cell count agree.
                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                        MastList.Columns.Add("P1(" & ParaRs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                        MastList.Columns.Add("P1(" & ParaRs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & ParaRs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                        MastList.Columns.Add("P1(" & ParaRs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & ParaRs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & ParaRs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                        MastList.Columns.Add("P1(" & ParaRs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & ParaRs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & ParaRs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & ParaRs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                        MastList.Columns.Add("P1(" & ParaRs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & ParaRs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & ParaRs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & ParaRs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & ParaRs.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    End If
                    ' Quantity block present in every layout. Per record it is filled from opqty
                    ' for Challan Qty., qty1 for Adj. Qty., clqty for Pending Qty. and the unit
                    ' name, in that order.
                    MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)


                    ' Price is clamt divided by opqty and Amount is that price times the pending
                    ' quantity; both cells, and the Adj. Amt. column further on, exist only when
                    ' flag 8 is Y.
                    If ReportFilters(8) = "Y" Then
                        MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If

                    ' Adjustment detail columns come last and are filled only for records whose
                    ' qty1 is not NULL, starting at whatever position the quantity and price cells
                    ' left the cursor.
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
                    End If
                    ' Details view is what makes the columns and subitems appear; grid lines and
                    ' full-row selection only change appearance and how clicks select.
                    MastList.View = System.Windows.Forms.View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True
                    ' VB array sizes are upper indexes, so New String(n) has n + 1 slots. Example:
                    ' with flags 7, 8 and 9 all Y and two parameters there are 4 + 1 + 2 + 4 + 2 +
                    ' 4 = 17 columns, and data2 holds indexes 0 to 17.
                    data2 = New String(CInt(MastList.Columns.Count)) {}

                    ' Per-pass reset of the previous-record keys, so the first record of every
                    ' pass prints its full details.
                    ColCnt = 0
                    PartyCode = -1
                    Colitemcode = -1
                    Colmccode = -1

                    ' With adjustment printing on, the query also returns adjdate, adjvchno,
                    ' adjvchcode, adjseries and adjvchtype, which the adjustment cells and the
                    ' Challanvchopn tag read. The Else query omits them, so those fields may only
                    ' be read when flag 9 is Y.
                    If ReportFilters(9) = "Y" Then 'Print Adj.
                        ' The inner select lists rectype-8 vchitemref records and adds correlated
                        ' lookups: series from tran1 by vchcode, party name, GstNo and MobileNo
                        ' from master1 mastertype 2, the item name through the column named in
                        ' ReportFilters(6) for mastertype 6, and the material centre name for
                        ' mastertype 11. ReportFilters(6) is placed into the SQL text as a column
                        ' expression rather than as a quoted value, so it has to name a master1
                        ' column.
                        StrSQL = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                        ' opqty, shown as Challan Qty., sums Mainqty of vchtype-11, method-1
                        ' records that share this record's item, reference and all five parameter
                        ' values and fall inside the date range. It is also the divisor of every
                        ' price and amount computed in the row code.
                        StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as opqty,"
                        ' qty1, shown as Adj. Qty., sums Mainqty of method-2 records with the same
                        ' item, reference and parameters in the date range. When no such record
                        ' exists the sum is NULL, and the row code uses that to leave the adjusted
                        ' cell empty, skip the adjustment columns and choose the plain voucher
                        ' tag.
                        StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as qty1,"
                        ' clqty, shown as Pending Qty., sums Mainqty of every rectype-8 record for
                        ' the item, reference and parameters in the range, with no method or
                        ' vchtype condition, so it is the signed total of challan and adjustment
                        ' rows; if those rows hold 40 and -15, clqty is 25.
                        StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as clqty,"
                        ' Each adjustment detail field picks one method-2 record for the same item
                        ' and reference with top 1. Unlike qty1 these subqueries carry no
                        ' date-range or parameter condition and no ordering, and each one is
                        ' evaluated separately.
                        StrSQL = StrSQL & " (select top 1 dated from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjdate,"
                        StrSQL = StrSQL & " (select top 1 vchno from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchno,"
                        StrSQL = StrSQL & " (select top 1 vchcode from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchcode,"
                        ' The adjusting voucher's series is looked up in tran1 through the voucher
                        ' codes of the same set of method-2 records.
                        StrSQL = StrSQL & " (select top 1 seriescode from tran1 as t where t.vchcode in(select vchcode from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=2)) as adjseries,"
                        StrSQL = StrSQL & " (select top 1 vchtype from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchtype,"

                        ' Unit name is the name of the master1 row whose code equals the item's v1
                        ' field.
                        StrSQL = StrSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        ' The amount sums follow the same keys as the quantity sums. clamt, the
                        ' method-1 amount for the item, reference and parameters in range, is the
                        ' numerator of the per-unit price computed in the row code.
                        StrSQL = StrSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0  and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as opamt "
                        StrSQL = StrSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as amt "
                        StrSQL = StrSQL & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as clamt  "
                        ' Only method-1 records inside the date range become report rows. The
                        ' party and series conditions appended below extend this WHERE clause, so
                        ' they must be appended before the group by text that closes the inner
                        ' select.
                        StrSQL = StrSQL & "  from vchitemref where rectype in(" & 8 & ") and method=1 "
                        StrSQL = StrSQL & "  and dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ""
                    Else
                        ' Same query without the adjustment detail subqueries; the quantity, unit
                        ' and amount columns are the same as in the branch above.
                        StrSQL = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                        StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as opqty,"
                        StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as qty1,"
                        StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as clqty,"
                        StrSQL = StrSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        StrSQL = StrSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0  and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode   and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as opamt "
                        StrSQL = StrSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as amt "
                        StrSQL = StrSQL & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ") as clamt  "
                        StrSQL = StrSQL & "  from vchitemref where rectype in(" & 8 & ")  and method=1 "
                        StrSQL = StrSQL & "  and dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ""

                    End If
                    ' Account filter chosen by ReportFilters(0): ALL adds nothing, GROUP restricts
                    ' to parties under the group tree, ONE to the party matched by name or alias,
                    ' and SELECTED to a preset code list. CATEGORY appends no SQL condition and
                    ' only changes the header text below.
                    If ReportFilters(0) = "ALL" Then
                        StrSQL = StrSQL & ""
                    ElseIf ReportFilters(0) = "GROUP" Then
                        ' The literal -1 is concatenated straight after whatever GetGrpAndSubgrp
                        ' returns for the group named in ReportFilters(1), closing the IN list; an
                        ' empty return therefore becomes parentgrp in (-1).
                        StrSQL = StrSQL & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & GetGrpAndSubgrp(ReportFilters(1), False) & "-1))"
                    ElseIf ReportFilters(0) = "ONE" Then
                        ' Single quotes in the account text are doubled so the text stays inside
                        ' the SQL string literal, for instance A'B becomes A''B; the same text is
                        ' compared with both name and alias of mastertype-2 records.
                        StrSQL = StrSQL & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        ' gCompInfo.TempSelectedAccount is pasted into the IN list as it is, so it
                        ' has to be a comma-separated list of party codes already.
                        StrSQL = StrSQL & " and partycode in (" & gCompInfo.TempSelectedAccount & ")"
                    End If

                    ' --All Series-- is the text that means no series filter; any other text is
                    ' converted to a series code and matched through tran1 voucher codes.
                    If ReportFilters(3) = "--All Series--" Then
                        StrSQL = StrSQL & ""
                    Else
                        StrSQL = StrSQL & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & gMasters.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                    End If

                    ' Closes the inner select. Grouping on all listed fields collapses duplicate
                    ' record lines, and the parameter fields are part of the key, so each
                    ' parameter combination yields its own row. Sorting by date, voucher code,
                    ' type, number and reference keeps the records of one challan next to each
                    ' other, which the previous-record comparisons need to blank repeated text.
                    StrSQL = StrSQL & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5) as v order by dated,vchcode,vchtype,vchno,refcode"

                    ' Label setup runs again inside the pass, right before the header texts below
                    ' overwrite Lbl_Header2, Lbl_Header4 and Lbl_Header5.
                    AssignValuesToLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

                    ' Header text follows the same account modes as the SQL filter; CATEGORY
                    ' reuses ReportFilters(2) as the category name.
                    If ReportFilters(0) = "ONE" Then
                        Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                    ElseIf ReportFilters(0) = "ALL" Then
                        Lbl_Header2.Text = "Account Name   : All"
                    ElseIf ReportFilters(0) = "GROUP" Then
                        Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        Lbl_Header2.Text = "Account Name   : Selected"
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
                    End If


                    ' The series header shows the raw filter text, so the no-filter case reads
                    ' --All Series--.
                    Lbl_Header4.Text = "Series Name : " & ReportFilters(3)

                    ' The range header uses the same date switch as the row cells;
                    ' ReportFilters(4) and (5) must parse with CDate here just as they must for
                    ' the SQL bounds.
                    If gCompInfo.Comp_CompanyDateType = gAltDateType Then
                        Lbl_Header5.Text = "From : " & gData2G(CDate(ReportFilters(4))) & " To : " & gData2G(CDate(ReportFilters(5)))
                    Else
                        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")

                    End If

                    RecSet = New ADODB.Recordset
                    ' RecordCount of the returned set is the divisor of the progress percentage in
                    ' the loop below.
                    RecSet = QueryExecutor.RunSqlQueryReturn(StrSQL, 1)
                    gRowCounter = 1
                    Do While (RecSet.EOF = False)
                        ' Checked once per record. When set, GoTo leaves both loops at once,
                        ' skipping ParaRs.MoveNext, and jumps to ReportDone. Because ReportDone
                        ' itself leaves reportAbort True, a load only fills rows if the flag is
                        ' False by the time this loop starts.
                        If gCompInfo.reportAbort = True Then GoTo ReportDone
                        ' Percentage from the one-based counter: with 4 records the bar shows 25,
                        ' 50, 75 and 100, and it reaches 100 on the last record, before that
                        ' record is rendered.
                        PrgressBar.Value = (gRowCounter / RecSet.RecordCount) * 100
                        gRowCounter = gRowCounter + 1
                        ' Blanks every column slot so cells that no branch writes for this record,
                        ' such as empty adjustment columns, cannot show the previous record's
                        ' text.
                        For ColCnt = 0 To MastList.Columns.Count - 1
                            data2(ColCnt) = ""
                        Next ColCnt

                        ' New party: date, reference and party name are printed whatever the
                        ' reference comparison says. Field values are Object, and comparisons like
                        ' this one and the arithmetic below compile because Option Strict is Off,
                        ' with conversions done at run time.
                        If PartyCode <> RecSet.Fields("partycode").Value Then

                            If gCompInfo.Comp_CompanyDateType = gAltDateType Then
                                data2(0) = gData2G(CDate(RecSet.Fields("dated").Value))
                            Else
                                data2(0) = Format(RecSet.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            ' Trim removes surrounding spaces from the stored reference number
                            ' before display.
                            data2(1) = Trim(RecSet.Fields("refno").Value)
                            ' The cursor is set to 2 explicitly, so the position the previous
                            ' record left it at has no effect.
                            ColCnt = 2
                            data2(ColCnt) = RecSet.Fields("pname").Value
                            ColCnt = ColCnt + 1

                            ' Item details are printed when either the item or the reference
                            ' changed; otherwise the record repeats the previous item on the same
                            ' reference and only blanks fill its item and quantity cells.
                            If Colitemcode <> RecSet.Fields("itemcode").Value Or RefCode <> RecSet.Fields("refcode").Value Then

                                data2(ColCnt) = RecSet.Fields("Iname").Value
                                ColCnt = ColCnt + 1

                                ' With the material centre column on, three cases follow: a NULL
                                ' centre name gives an empty centre cell, a changed centre code
                                ' prints the name, and an unchanged code leaves the cell blank.
                                ' All three still fill the parameter, quantity and price cells.
                                If ReportFilters(7) = "Y" Then
                                    If IsDBNull(RecSet.Fields("mcname").Value) Then
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                        ' Parameter cells mirror the header count:
                                        ' NumberofParameter N fills para1 to paraN through
                                        ' MasterParameterCode2Name, each step advancing the cursor
                                        ' so the quantity block lands under Challan Qty.
                                        If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                            ColCnt = ColCnt + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                            ColCnt = ColCnt + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                            ColCnt = ColCnt + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para5").Value)
                                            ColCnt = ColCnt + 1
                                        End If

                                        ' Challan quantity, formatted with
                                        ' InventorySettings.QtyDecimal, plus its running total in
                                        ' the footer slot of the same column index.
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                        ' An empty footer slot is seeded with 0 so CDbl can read
                                        ' it, and totals are stored back as strings after gRound
                                        ' with 2. Example: opqty 10, 20.5 and 4.25 on three rows
                                        ' move the slot from empty to 10, 30.5 and 34.75.
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                        ColCnt = ColCnt + 1

                                        ' An adjustment exists only when qty1 is not NULL; both
                                        ' the displayed value and its footer total use the size of
                                        ' the sum, not its sign.
                                        If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                            If RecSet.Fields("qty1").Value > 0 Then
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                ' Zero and negative sums are negated for display, so
                                                ' -15 shows as 15 and adds 15 to the footer, while 0
                                                ' stays 0 and adds nothing.
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            ' No adjustment: the cell stays empty and the footer
                                            ' is not touched, but the cursor still moves so the
                                            ' pending quantity lines up under its header.
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If

                                        ' Pending quantity is also shown as a size: 25 and -25
                                        ' both display as 25 and add 25 to the footer. The branch
                                        ' only decides the sign flip; the unit and price cells
                                        ' that follow are written the same way in both.
                                        If RecSet.Fields("clqty").Value >= 0 Then
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                            ' Unit name follows the pending quantity in every
                                            ' branch, before any price cell.
                                            data2(ColCnt) = RecSet.Fields("unit").Value
                                            ColCnt = ColCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                ' Per-unit price is clamt divided by opqty and
                                                ' rounded: clamt 1200 with opqty 48 gives 25. Price
                                                ' has no footer total.
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            ' Negative pending sum: -8 shows as 8 and the footer
                                            ' adds 8, so the column total is a sum of sizes.
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = RecSet.Fields("unit").Value
                                            ColCnt = ColCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        End If

                                        ' Amount is the unrounded price times the pending size,
                                        ' rounded only at the end: clamt 100, opqty 3 and clqty 2
                                        ' give 66.67, although the price cell shows 33.33 and
                                        ' 33.33 × 2 would be 66.66.
                                        If ReportFilters(8) = "Y" Then
                                            If RecSet.Fields("clqty").Value >= 0 Then
                                                ' Worked case: clamt 1200, opqty 48, clqty 30 gives
                                                ' 25 × 30 = 750, and the footer adds the unrounded
                                                ' product before gRound rounds the new total.
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                ' With clqty -30 the product uses 30, so the amount
                                                ' is 750 as well and the footer grows by the same
                                                ' positive value.
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        End If
                                    Else
                                        ' Material centre changed since the previous record: its
                                        ' name is printed, followed by the same parameter,
                                        ' quantity and price cells as in the NULL-name case.
                                        If Colmccode <> RecSet.Fields("mccode").Value Then
                                            data2(ColCnt) = RecSet.Fields("mcname").Value
                                            ColCnt = ColCnt + 1

                                            ' Parameter cells again follow the configured count;
                                            ' here they come right after the centre name, one
                                            ' column later than they would without the centre
                                            ' column.
                                            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para5").Value)
                                                ColCnt = ColCnt + 1
                                            End If

                                            ' Example: a challan quantity of 12 on this row raises
                                            ' a footer slot holding 34.75 to 46.75.
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                            ColCnt = ColCnt + 1

                                            ' Same NULL test as elsewhere: without a method-2 sum
                                            ' the adjusted cell stays empty and only the cursor
                                            ' moves.
                                            If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                                If RecSet.Fields("qty1").Value > 0 Then
                                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                Else
                                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            Else
                                                data2(ColCnt) = ""
                                                ColCnt = ColCnt + 1
                                            End If

                                            ' A pending sum of exactly 0 takes the first branch
                                            ' and shows 0; only sums below 0 are negated.
                                            If RecSet.Fields("clqty").Value >= 0 Then
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = RecSet.Fields("unit").Value
                                                ColCnt = ColCnt + 1
                                                If ReportFilters(8) = "Y" Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            Else
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = RecSet.Fields("unit").Value
                                                ColCnt = ColCnt + 1
                                                If ReportFilters(8) = "Y" Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            End If

                                            ' Example for this case: clamt 500, opqty 20 and clqty
                                            ' 8 give a price of 25 and an amount of 200, both
                                            ' computed per record.
                                            If ReportFilters(8) = "Y" Then
                                                If RecSet.Fields("clqty").Value >= 0 Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                Else
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            End If

                                        Else
                                            ' Same material centre as the previous record: the
                                            ' centre cell is left empty, but the parameter and
                                            ' quantity cells are still written because the item or
                                            ' reference changed.
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1

                                            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para5").Value)
                                                ColCnt = ColCnt + 1
                                            End If

                                            ' Challan quantity and footer update as in the other
                                            ' centre cases, so every record that prints item
                                            ' details adds to the totals whatever its centre cell
                                            ' shows.
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                            ColCnt = ColCnt + 1

                                            ' A positive adjusted sum such as 7 is shown and
                                            ' totalled unchanged.
                                            If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                                If RecSet.Fields("qty1").Value > 0 Then
                                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                Else
                                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            Else
                                                data2(ColCnt) = ""
                                                ColCnt = ColCnt + 1
                                            End If

                                            ' Example: clqty -4 shows 4 and adds 4 to the pending
                                            ' footer, and the unit name follows in the next cell.
                                            If RecSet.Fields("clqty").Value >= 0 Then
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = RecSet.Fields("unit").Value
                                                ColCnt = ColCnt + 1
                                                If ReportFilters(8) = "Y" Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            Else
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = RecSet.Fields("unit").Value
                                                ColCnt = ColCnt + 1
                                                If ReportFilters(8) = "Y" Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            End If

                                            ' Example: clamt 90, opqty 9, clqty -4 give a price of
                                            ' 10 and an amount of 40.
                                            If ReportFilters(8) = "Y" Then
                                                If RecSet.Fields("clqty").Value >= 0 Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                Else
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Without the material centre column the parameter cells
                                    ' follow the item name directly, so NumberofParameter alone
                                    ' decides where Challan Qty. is written.
                                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                        ColCnt = ColCnt + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                        ColCnt = ColCnt + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                        ColCnt = ColCnt + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para5").Value)
                                        ColCnt = ColCnt + 1
                                    End If

                                    ' Example: in an empty footer slot a challan quantity of 6
                                    ' gives "0", then 6.
                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                    ColCnt = ColCnt + 1

                                    If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                        If RecSet.Fields("qty1").Value > 0 Then
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    Else
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If

                                    ' Pending quantity, unit and optional price in the same order
                                    ' as the header, one column earlier than in the centre-column
                                    ' layouts.
                                    If RecSet.Fields("clqty").Value >= 0 Then
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = RecSet.Fields("unit").Value
                                        ColCnt = ColCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    Else
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = RecSet.Fields("unit").Value
                                        ColCnt = ColCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If

                                    ' Example: clamt 75, opqty 6 and clqty 6 give a price of 12.5
                                    ' and an amount of 75.
                                    If ReportFilters(8) = "Y" Then
                                        If RecSet.Fields("clqty").Value >= 0 Then
                                            data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                End If
                            Else
                                ' Repeat of the previous item and reference: the item cell, the
                                ' optional centre cell, the four quantity and unit cells and the
                                ' optional price and amount cells get blanks, with one cursor step
                                ' per blank written and no change to any footer total.
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1

                                If ReportFilters(7) = "Y" Then
                                    data2(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If

                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                If ReportFilters(8) = "Y" Then
                                    data2(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    data2(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If
                            End If

                        Else

                            ' Same party as the previous record: date, reference and party are
                            ' printed only when the reference code changed, so the further item
                            ' lines of one challan start with three empty cells.
                            If RefCode <> RecSet.Fields("refcode").Value Then

                                If gCompInfo.Comp_CompanyDateType = gAltDateType Then
                                    data2(0) = gData2G(CDate(RecSet.Fields("dated").Value))
                                Else
                                    data2(0) = Format(RecSet.Fields("dated").Value, "dd-MM-yyyy")
                                End If

                                data2(1) = Trim(RecSet.Fields("refno").Value)
                                ColCnt = 2
                                data2(ColCnt) = RecSet.Fields("pname").Value
                                ColCnt = ColCnt + 1
                            Else

                                ' Continuation line: the first three cells are empty and the
                                ' cursor is placed at the item column.
                                data2(0) = ""
                                data2(1) = ""
                                ColCnt = 2
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1

                            End If

                            ' From here the same-party path repeats the new-party logic: item
                            ' details for a changed item or reference, blanks otherwise.
                            If Colitemcode <> RecSet.Fields("itemcode").Value Or RefCode <> RecSet.Fields("refcode").Value Then

                                data2(ColCnt) = RecSet.Fields("Iname").Value
                                ColCnt = ColCnt + 1

                                If ReportFilters(7) = "Y" Then
                                    ' The same three material centre cases as in the new-party
                                    ' path: NULL name, changed code, unchanged code.
                                    If IsDBNull(RecSet.Fields("mcname").Value) Then
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1

                                        ' Parameter names are looked up through
                                        ' MasterParameterCode2Name for each record, including
                                        ' repeated ones on the same challan.
                                        If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                            ColCnt = ColCnt + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                            ColCnt = ColCnt + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                            ColCnt = ColCnt + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para5").Value)
                                            ColCnt = ColCnt + 1
                                        End If

                                        ' Example: a footer slot at 34.75 plus a challan quantity
                                        ' of 5 becomes 39.75.
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                        ColCnt = ColCnt + 1

                                        ' Adjusted quantity for a same-party record: NULL leaves
                                        ' the cell empty, any other sum is shown and totalled as a
                                        ' size.
                                        If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                            If RecSet.Fields("qty1").Value > 0 Then
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If

                                        ' Example: a pending sum of 3.5 is shown through
                                        ' ConvQty2String with QtyDecimal and added as 3.5 to the
                                        ' footer.
                                        If RecSet.Fields("clqty").Value >= 0 Then
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = RecSet.Fields("unit").Value
                                            ColCnt = ColCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = RecSet.Fields("unit").Value
                                            ColCnt = ColCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        End If

                                        ' Example: clamt 250, opqty 10, clqty -2 give a price of
                                        ' 25 and an amount of 50.
                                        If ReportFilters(8) = "Y" Then
                                            If RecSet.Fields("clqty").Value >= 0 Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        End If

                                    Else
                                        ' A changed centre code on a same-party record prints the
                                        ' centre name before the parameter cells.
                                        If Colmccode <> RecSet.Fields("mccode").Value Then
                                            data2(ColCnt) = RecSet.Fields("mcname").Value
                                            ColCnt = ColCnt + 1

                                            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para5").Value)
                                                ColCnt = ColCnt + 1
                                            End If

                                            ' Challan quantity for this case; the total goes into
                                            ' the footer slot of the Challan Qty. column, which
                                            ' sits after the centre and parameter columns.
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                            ColCnt = ColCnt + 1

                                            If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                                If RecSet.Fields("qty1").Value > 0 Then
                                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                Else
                                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            Else
                                                data2(ColCnt) = ""
                                                ColCnt = ColCnt + 1
                                            End If

                                            ' Pending quantity, unit and optional price for a
                                            ' changed centre, written exactly as in the new-party
                                            ' path so both paths fill the same columns.
                                            If RecSet.Fields("clqty").Value >= 0 Then
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = RecSet.Fields("unit").Value
                                                ColCnt = ColCnt + 1
                                                If ReportFilters(8) = "Y" Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            Else
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = RecSet.Fields("unit").Value
                                                ColCnt = ColCnt + 1
                                                If ReportFilters(8) = "Y" Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            End If

                                            ' Amount for a changed centre: the price from clamt
                                            ' and opqty times the size of clqty, added to the
                                            ' Amount footer slot.
                                            If ReportFilters(8) = "Y" Then
                                                If RecSet.Fields("clqty").Value >= 0 Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                Else
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            End If

                                        Else
                                            ' Unchanged centre on a same-party record: empty
                                            ' centre cell, but the parameter and quantity cells
                                            ' are still written.
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1

                                            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                                ColCnt = ColCnt + 1
                                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para5").Value)
                                                ColCnt = ColCnt + 1
                                            End If

                                            ' Challan quantity is still totalled here, so the
                                            ' footer counts every record that prints item details
                                            ' even when its centre cell is blank.
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                            ColCnt = ColCnt + 1

                                            If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                                If RecSet.Fields("qty1").Value > 0 Then
                                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                Else
                                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            Else
                                                data2(ColCnt) = ""
                                                ColCnt = ColCnt + 1
                                            End If

                                            ' Pending quantity and unit for this case; the unit
                                            ' name is read from the unit field of the current
                                            ' record.
                                            If RecSet.Fields("clqty").Value >= 0 Then
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = RecSet.Fields("unit").Value
                                                ColCnt = ColCnt + 1
                                                If ReportFilters(8) = "Y" Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            Else
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                                data2(ColCnt) = RecSet.Fields("unit").Value
                                                ColCnt = ColCnt + 1
                                                If ReportFilters(8) = "Y" Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            End If

                                            ' Amount for an unchanged centre, computed the same
                                            ' way as for the other centre cases.
                                            If ReportFilters(8) = "Y" Then
                                                If RecSet.Fields("clqty").Value >= 0 Then
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                    ColCnt = ColCnt + 1
                                                Else
                                                    data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                    ColCnt = ColCnt + 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Layout without the centre column on a same-party record:
                                    ' parameter cells follow the item name.
                                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                        ColCnt = ColCnt + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                        ColCnt = ColCnt + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                        ColCnt = ColCnt + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para1").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para2").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para3").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para4").Value)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = gMasters.MasterParameterCode2Name(RecSet.Fields("para5").Value)
                                        ColCnt = ColCnt + 1
                                    End If

                                    ' Challan quantity for a same-party record without the centre
                                    ' column.
                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                    ColCnt = ColCnt + 1

                                    If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                        If RecSet.Fields("qty1").Value > 0 Then
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    Else
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If

                                    ' Pending quantity, unit and optional price, one column
                                    ' earlier than in the centre-column layout.
                                    If RecSet.Fields("clqty").Value >= 0 Then
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = RecSet.Fields("unit").Value
                                        ColCnt = ColCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    Else
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = RecSet.Fields("unit").Value
                                        ColCnt = ColCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If

                                    ' Amount without the centre column, added to the footer slot
                                    ' right after Price.
                                    If ReportFilters(8) = "Y" Then
                                        If RecSet.Fields("clqty").Value >= 0 Then
                                            data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                End If
                            Else
                                ' Repeat of the previous item and reference within the same party:
                                ' blank item, optional centre, quantity, unit, price and amount
                                ' cells, with no footer change.
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1

                                If ReportFilters(7) = "Y" Then
                                    data2(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If

                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                If ReportFilters(8) = "Y" Then
                                    data2(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    data2(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If

                            End If
                        End If

                        ' Keys are stored only after all cells are written, so the comparisons
                        ' above see the previous record; setting them any earlier would make every
                        ' record look like a repeat of itself.
                        PartyCode = RecSet.Fields("partycode").Value
                        Colitemcode = RecSet.Fields("itemcode").Value
                        Colmccode = RecSet.Fields("mccode").Value
                        RefCode = RecSet.Fields("refcode").Value

                        ' Adjustment cells are written at the cursor left by the branch above,
                        ' that is after Unit, or after Amount when flag 8 is Y.
                        If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                            If ReportFilters(9) = "Y" Then 'print adjustment
                                If gCompInfo.Comp_CompanyDateType = gAltDateType Then
                                    ' Adjustment date uses the same date switch as the row date;
                                    ' it comes from the adjdate subquery, which only the flag-9
                                    ' query returns.
                                    data2(ColCnt) = gData2G(CDate(RecSet.Fields("adjdate").Value))
                                Else
                                    data2(ColCnt) = Format(RecSet.Fields("adjdate").Value, "dd-MM-yyyy")
                                End If

                                ColCnt = ColCnt + 1
                                ' Adj. By joins the adjusting voucher number and the short name of
                                ' its voucher type with a slash.
                                data2(ColCnt) = Trim(RecSet.Fields("adjvchno").Value) & "/" & gMasters.Vchtype2ShortName(RecSet.Fields("adjvchtype").Value)
                                ColCnt = ColCnt + 1

                                ' Adjusted quantity again as a size, totalled in its own footer
                                ' slot, separate from the Adj. Qty. total of the quantity block.
                                If RecSet.Fields("qty1").Value > 0 Then
                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                    ColCnt = ColCnt + 1
                                Else
                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                    ColCnt = ColCnt + 1
                                End If
                                If ReportFilters(8) = "Y" Then
                                    ' Adjustment amount is the negated price times the signed
                                    ' qty1: a price of 25 with qty1 -18 gives 450, while qty1 18
                                    ' gives -450. Unlike the quantity cells, the sign is kept.
                                    data2(ColCnt) = gRound(CDbl((RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("qty1").Value) * -1), 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl((RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("qty1").Value) * -1), 2)
                                    ColCnt = ColCnt + 1
                                End If
                            End If
                        End If
                        ' The buffer becomes a row: its first string is the item text and the rest
                        ' become subitems.
                        Litem = New System.Windows.Forms.ListViewItem(data2)
                        ' The Tag is a semicolon-separated drill-down key whose first field gives
                        ' its kind. Records with no adjustment store voucher code, series code and
                        ' voucher type.
                        If IsDBNull(RecSet.Fields("qty1").Value) Then
                            Litem.Tag = RecSet.Fields("Vchcode").Value & ";" & RecSet.Fields("series").Value & ";" & RecSet.Fields("vchtype").Value & ";"
                        Else

                            If ReportFilters(9) = "Y" Then
                                ' With adjustment details, Challanvchopn is followed by the
                                ' challan voucher code, series and type, then by the adjusting
                                ' voucher's code, series and type.
                                Litem.Tag = "Challanvchopn" & ";" & RecSet.Fields("vchcode").Value & ";" & RecSet.Fields("series").Value & ";" & RecSet.Fields("vchtype").Value & ";" & RecSet.Fields("adjvchcode").Value & ";" & RecSet.Fields("adjseries").Value & ";" & RecSet.Fields("adjvchtype").Value & ";"
                            Else

                                If ReportFilters(7) = "Y" Then
                                    ' Otherwise SaleChallanParadet carries the party name, Y or N
                                    ' for the centre flag, the centre name or empty, the series
                                    ' filter, both date bounds, the item-name column, the item
                                    ' name, the price flag and para1 to para5, each followed by a
                                    ' semicolon, so a reader splitting on ';' finds each field at
                                    ' a fixed position.
                                    Litem.Tag = "SaleChallanParadet" & ";" & RecSet.Fields("pname").Value & ";" & "Y" & ";" & RecSet.Fields("mcname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & RecSet.Fields("iname").Value & ";" & ReportFilters(8) & ";" & RecSet.Fields("para1").Value & ";" & RecSet.Fields("para2").Value & ";" & RecSet.Fields("para3").Value & ";" & RecSet.Fields("para4").Value & ";" & RecSet.Fields("para5").Value & ";"
                                Else
                                    Litem.Tag = "SaleChallanParadet" & ";" & RecSet.Fields("pname").Value & ";" & "N" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & RecSet.Fields("iname").Value & ";" & ReportFilters(8) & ";" & RecSet.Fields("para1").Value & ";" & RecSet.Fields("para2").Value & ";" & RecSet.Fields("para3").Value & ";" & RecSet.Fields("para4").Value & ";" & RecSet.Fields("para5").Value & ";"
                                End If
                            End If
                        End If
                        ' Rows are appended in query order, one per grouped record; MoveNext then
                        ' moves to the next grouped record.
                        MastList.Items.Add(Litem)
                        RecSet.MoveNext()
                    Loop

                    ' Next parameterconfig row; reached only when the fill loop ended at EOF, not
                    ' after an abort.
                    ParaRs.MoveNext()
                Loop
            Else

                ' Plain layout: the same column order without parameter columns, so the quantity
                ' block starts at index 4, or 5 with the centre column.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)

                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(8) = "Y" Then MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
                End If
                MastList.View = System.Windows.Forms.View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' Example: flag 7 Y, flag 8 N and flag 9 Y give 4 + 1 + 4 + 3 = 12 columns and a
                ' buffer with indexes 0 to 12.
                data2 = New String(CInt(MastList.Columns.Count)) {}

                ' Keys reset for the single pass of this layout; RefCode was already set to -1
                ' before the branch.
                ColCnt = 0
                PartyCode = -1
                Colitemcode = -1
                Colmccode = -1

                ' Plain query with adjustment details. Its quantity and amount subqueries match
                ' item and reference only, with no parameter conditions, so all parameter variants
                ' of an item on one reference are summed together.
                If ReportFilters(9) = "Y" Then 'Print Adj.
                    StrSQL = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                    StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as opqty,"
                    StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as qty1,"
                    StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as clqty,"
                    StrSQL = StrSQL & " (select top 1 dated from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjdate,"
                    StrSQL = StrSQL & " (select top 1 vchno from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchno,"
                    StrSQL = StrSQL & " (select top 1 vchcode from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchcode,"
                    StrSQL = StrSQL & " (select top 1 seriescode from tran1 as t where t.vchcode in(select vchcode from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=2)) as adjseries,"
                    StrSQL = StrSQL & " (select top 1 vchtype from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchtype,"

                    StrSQL = StrSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ' opamt here is keyed by item, vchtype 0 and the date range only, with no
                    ' reference condition.
                    StrSQL = StrSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0  and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode    "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as opamt "
                    StrSQL = StrSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode  "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as amt "
                    StrSQL = StrSQL & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as clamt  "
                    ' Same outer condition as the parameter-wise query: only method-1 challan
                    ' records in range produce rows, and the filters below extend this WHERE
                    ' clause.
                    StrSQL = StrSQL & "  from vchitemref where rectype in(" & 8 & ") and method=1 "
                    StrSQL = StrSQL & " and dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ""
                Else
                    ' Plain query without adjustment details; it returns no adj fields, so nothing
                    ' below may read them unless flag 9 is Y.
                    StrSQL = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                    StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as opqty,"
                    StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as qty1,"
                    StrSQL = StrSQL & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as clqty,"
                    StrSQL = StrSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    StrSQL = StrSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0  and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode   "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as opamt "
                    StrSQL = StrSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode  "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as amt "
                    StrSQL = StrSQL & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode "
                    StrSQL = StrSQL & " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & " ) as clamt  "
                    StrSQL = StrSQL & "  from vchitemref where rectype in(" & 8 & ") and method=1 "
                    StrSQL = StrSQL & " and dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & ""
                End If

                ' Same account filters as in the parameter-wise path, written out again here, so a
                ' change to one copy has to be made to the other too.
                If ReportFilters(0) = "ALL" Then
                    StrSQL = StrSQL & ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    StrSQL = StrSQL & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & GetGrpAndSubgrp(ReportFilters(1), False) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    StrSQL = StrSQL & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    StrSQL = StrSQL & " and partycode in (" & gCompInfo.TempSelectedAccount & ")"
                End If

                If ReportFilters(3) = "--All Series--" Then
                    StrSQL = StrSQL & ""
                Else
                    ' Series filter as in the other path: the name is converted to a code and
                    ' matched through tran1 voucher codes.
                    StrSQL = StrSQL & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & gMasters.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If

                ' The group key leaves out the parameters, so quantities of every parameter
                ' variant collapse into one row per item and reference. Rows are sorted by date
                ' then voucher number, and the blanking of repeated party and reference text
                ' depends on records of one reference arriving next to each other.
                StrSQL = StrSQL & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode) as v order by dated,vchno"

                ' Label setup again before this layout's header texts are set.
                AssignValuesToLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "Account Name   : All"
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Account Name   : Selected"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
                End If


                Lbl_Header4.Text = "Series Name : " & ReportFilters(3)

                ' Range header with the same date switch as the parameter-wise path.
                If gCompInfo.Comp_CompanyDateType = gAltDateType Then
                    Lbl_Header5.Text = "From : " & gData2G(CDate(ReportFilters(4))) & " To : " & gData2G(CDate(ReportFilters(5)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
                End If

                RecSet = New ADODB.Recordset
                ' The returned record set replaces the one made with New; its RecordCount drives
                ' the progress bar.
                RecSet = QueryExecutor.RunSqlQueryReturn(StrSQL, 1)
                gRowCounter = 1
                Do While (RecSet.EOF = False)
                    ' Exit Do leaves the loop and execution continues at ReportDone, the same end
                    ' point the parameter-wise path reaches with GoTo.
                    If gCompInfo.reportAbort = True Then Exit Do
                    ' Example: 5 records move the bar through 20, 40, 60, 80 and 100.
                    PrgressBar.Value = (gRowCounter / RecSet.RecordCount) * 100
                    gRowCounter = gRowCounter + 1
                    For ColCnt = 0 To MastList.Columns.Count - 1
                        data2(ColCnt) = ""
                    Next ColCnt

                    ' New party in the plain layout: date, reference and party name are always
                    ' printed.
                    If PartyCode <> RecSet.Fields("partycode").Value Then

                        If gCompInfo.Comp_CompanyDateType = gAltDateType Then
                            data2(0) = gData2G(CDate(RecSet.Fields("dated").Value))
                        Else
                            data2(0) = Format(RecSet.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        data2(1) = Trim(RecSet.Fields("refno").Value)
                        ColCnt = 2
                        data2(ColCnt) = RecSet.Fields("pname").Value
                        ColCnt = ColCnt + 1

                        ' Item details appear when the item or reference changed; otherwise the
                        ' record gets the blank continuation cells further on.
                        If Colitemcode <> RecSet.Fields("itemcode").Value Or RefCode <> RecSet.Fields("refcode").Value Then

                            data2(ColCnt) = RecSet.Fields("Iname").Value
                            ColCnt = ColCnt + 1

                            If ReportFilters(7) = "Y" Then
                                    ' OrElse and Or share one precedence level and are evaluated
                                    ' left to right, so a NULL centre name skips only the
                                    ' centre-code comparison, while the item and reference
                                    ' comparisons after the Or operators are still evaluated.
                                    If IsDBNull(RecSet.Fields("mcname").Value) OrElse Colmccode <> RecSet.Fields("mccode").Value Or Colitemcode <> RecSet.Fields("itemcode").Value Or RefCode <> RecSet.Fields("refcode").Value Then
                                        ' Concatenating with an empty string turns a NULL centre
                                        ' name into an empty cell instead of DBNull, which the
                                        ' parameter-wise path handles with a separate IsDBNull
                                        ' branch.
                                        data2(ColCnt) = "" & RecSet.Fields("mcname").Value
                                        ColCnt = ColCnt + 1

                                        ' Challan quantity for the plain layout, directly after
                                        ' the centre cell, with its footer total in the same
                                        ' column index.
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                        ColCnt = ColCnt + 1

                                        ' Adjusted quantity: NULL gives an empty cell, any other
                                        ' sum is shown and totalled as a size.
                                        If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                            If RecSet.Fields("qty1").Value > 0 Then
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If

                                        ' Pending quantity, unit and optional price, in header
                                        ' order.
                                        If RecSet.Fields("clqty").Value >= 0 Then
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = RecSet.Fields("unit").Value
                                            ColCnt = ColCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = RecSet.Fields("unit").Value
                                            ColCnt = ColCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        End If

                                        ' Amount from clamt, opqty and the size of clqty, as in
                                        ' the parameter-wise layout.
                                        If ReportFilters(8) = "Y" Then
                                            If RecSet.Fields("clqty").Value >= 0 Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        End If
                                    Else
                                        ' Blank centre, quantity and unit cells and the optional
                                        ' price and amount cells, with no footer change.
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                            Else
                                ' Without the centre column the challan quantity sits directly
                                ' after Item Details, at index 4.
                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                ColCnt = ColCnt + 1

                                ' Adjusted quantity in the layout without a centre column.
                                If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                    If RecSet.Fields("qty1").Value > 0 Then
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                Else
                                    data2(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If

                                ' Pending quantity and unit; the price cell follows only when flag
                                ' 8 is Y.
                                If RecSet.Fields("clqty").Value >= 0 Then
                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                    ColCnt = ColCnt + 1
                                    data2(ColCnt) = RecSet.Fields("unit").Value
                                    ColCnt = ColCnt + 1
                                    If ReportFilters(8) = "Y" Then
                                        data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                Else
                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                    ColCnt = ColCnt + 1
                                    data2(ColCnt) = RecSet.Fields("unit").Value
                                    ColCnt = ColCnt + 1
                                    If ReportFilters(8) = "Y" Then
                                        data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If

                                ' Amount in the layout without a centre column, totalled in the
                                ' slot after Price.
                                If ReportFilters(8) = "Y" Then
                                    If RecSet.Fields("clqty").Value >= 0 Then
                                        data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If
                            End If
                        Else
                            ' Repeated item and reference in the plain layout: blanks for item,
                            ' optional centre, the four quantity and unit cells and optional price
                            ' and amount.
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            If ReportFilters(7) = "Y" Then
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If

                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters(8) = "Y" Then
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        End If
                    Else
                        ' Same party: the leading three cells are printed only when the reference
                        ' changed, otherwise the line starts with three empty cells.
                        If RefCode <> RecSet.Fields("refcode").Value Then

                            If gCompInfo.Comp_CompanyDateType = gAltDateType Then
                                data2(0) = gData2G(CDate(RecSet.Fields("dated").Value))
                            Else
                                data2(0) = Format(RecSet.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            data2(1) = Trim(RecSet.Fields("refno").Value)
                            ColCnt = 2
                            data2(ColCnt) = RecSet.Fields("pname").Value
                            ColCnt = ColCnt + 1
                        Else
                            data2(0) = ""
                            data2(1) = ""
                            ColCnt = 2
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                        ' Same item and reference test as for a new party, deciding between
                        ' details and blanks.
                        If Colitemcode <> RecSet.Fields("itemcode").Value Or RefCode <> RecSet.Fields("refcode").Value Then

                            data2(ColCnt) = RecSet.Fields("Iname").Value
                            ColCnt = ColCnt + 1

                            If ReportFilters(7) = "Y" Then
                                    ' Centre test for same-party records, with the same mix of
                                    ' OrElse and Or as for new parties.
                                    If IsDBNull(RecSet.Fields("mcname").Value) OrElse Colmccode <> RecSet.Fields("mccode").Value Or Colitemcode <> RecSet.Fields("itemcode").Value Or RefCode <> RecSet.Fields("refcode").Value Then
                                        data2(ColCnt) = "" & RecSet.Fields("mcname").Value
                                        ColCnt = ColCnt + 1

                                        ' Challan quantity for a same-party record, totalled under
                                        ' Challan Qty.
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                        ColCnt = ColCnt + 1

                                        If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                            If RecSet.Fields("qty1").Value > 0 Then
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If

                                        ' Pending quantity shown as a size: 0 stays 0 and -6 shows
                                        ' as 6.
                                        If RecSet.Fields("clqty").Value >= 0 Then
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = RecSet.Fields("unit").Value
                                            ColCnt = ColCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                            Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = RecSet.Fields("unit").Value
                                            ColCnt = ColCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        End If

                                        ' Amount for a same-party record with the centre column;
                                        ' example clamt 60, opqty 4 and clqty 3 give 45.
                                        If ReportFilters(8) = "Y" Then
                                            If RecSet.Fields("clqty").Value >= 0 Then
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        End If
                                    Else
                                        ' Blank centre, quantity and unit cells, plus price and
                                        ' amount blanks when flag 8 is Y.
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        data2(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                            data2(ColCnt) = ""
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                            Else
                                ' Same-party record without the centre column: challan quantity at
                                ' index 4.
                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("opqty").Value), 2)
                                ColCnt = ColCnt + 1

                                If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                                    If RecSet.Fields("qty1").Value > 0 Then
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                Else
                                    data2(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If

                                ' Pending quantity and unit for this case, with the optional price
                                ' after them.
                                If RecSet.Fields("clqty").Value >= 0 Then
                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value), 2)
                                    ColCnt = ColCnt + 1
                                    data2(ColCnt) = RecSet.Fields("unit").Value
                                    ColCnt = ColCnt + 1
                                    If ReportFilters(8) = "Y" Then
                                        data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                Else
                                    data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("clqty").Value * -1, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                    Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clqty").Value * -1), 2)
                                    ColCnt = ColCnt + 1
                                    data2(ColCnt) = RecSet.Fields("unit").Value
                                    ColCnt = ColCnt + 1
                                    If ReportFilters(8) = "Y" Then
                                        data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If

                                ' Amount for this case, totalled in the column after Price.
                                If ReportFilters(8) = "Y" Then
                                    If RecSet.Fields("clqty").Value >= 0 Then
                                        data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("clqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        data2(ColCnt) = gRound(CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                        Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * (RecSet.Fields("clqty").Value * -1)), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If
                            End If
                        Else
                            ' Repeat of the previous item and reference in the plain same-party
                            ' path: blank cells only, no totals.
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1

                            If ReportFilters(7) = "Y" Then
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If

                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            data2(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If ReportFilters(8) = "Y" Then
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                data2(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        End If
                    End If

                    ' Keys saved after the cells are built, so the next record is compared with
                    ' this one.
                    PartyCode = RecSet.Fields("partycode").Value
                    Colitemcode = RecSet.Fields("itemcode").Value
                    Colmccode = RecSet.Fields("mccode").Value
                    RefCode = RecSet.Fields("refcode").Value

                    ' Adjustment columns are written only when flag 9 is Y and qty1 is not NULL;
                    ' otherwise they stay at the blanks set at the top of the record.
                    If IsDBNull(RecSet.Fields("qty1").Value) = False Then
                        If ReportFilters(9) = "Y" Then 'print adjustment
                            If gCompInfo.Comp_CompanyDateType = gAltDateType Then
                                data2(ColCnt) = gData2G(CDate(RecSet.Fields("adjdate").Value))
                            Else
                                data2(ColCnt) = Format(RecSet.Fields("adjdate").Value, "dd-MM-yyyy")
                            End If

                            ColCnt = ColCnt + 1
                            ' Adj. By shows the adjusting voucher number, a slash and the short
                            ' voucher type name from Vchtype2ShortName.
                            data2(ColCnt) = Trim(RecSet.Fields("adjvchno").Value) & "/" & gMasters.Vchtype2ShortName(RecSet.Fields("adjvchtype").Value)
                            ColCnt = ColCnt + 1

                            ' Adjusted quantity as a size, with its own footer slot in the
                            ' adjustment block.
                            If RecSet.Fields("qty1").Value > 0 Then
                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value), 2)
                                ColCnt = ColCnt + 1
                            Else
                                data2(ColCnt) = MainUnit.ConvQty2String(RecSet.Fields("qty1").Value * -1, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RecSet.Fields("qty1").Value * -1), 2)
                                ColCnt = ColCnt + 1
                            End If


                            If ReportFilters(8) = "Y" Then
                                ' Negated price times signed qty1, as in the parameter-wise path:
                                ' a price of 12.5 with qty1 -4 gives 50.
                                data2(ColCnt) = gRound(CDbl((RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("qty1").Value) * -1), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = CStr(0)
                                Throw_Total_Footer(ColCnt) = gRound(CDbl(Throw_Total_Footer(ColCnt)) + CDbl((RecSet.Fields("clamt").Value / RecSet.Fields("opqty").Value * RecSet.Fields("qty1").Value) * -1), 2)
                                ColCnt = ColCnt + 1
                            End If


                        End If
                    End If
                    ' The finished buffer becomes the row; the tag chosen below follows the same
                    ' rules as in the parameter-wise path.
                    Litem = New System.Windows.Forms.ListViewItem(data2)
                    ' No adjustment: the tag holds the challan's voucher code, series and voucher
                    ' type only.
                    If IsDBNull(RecSet.Fields("qty1").Value) Then
                        Litem.Tag = RecSet.Fields("Vchcode").Value & ";" & RecSet.Fields("series").Value & ";" & RecSet.Fields("vchtype").Value & ";"
                    Else

                        If ReportFilters(9) = "Y" Then
                            Litem.Tag = "Challanvchopn" & ";" & RecSet.Fields("vchcode").Value & ";" & RecSet.Fields("series").Value & ";" & RecSet.Fields("vchtype").Value & ";" & RecSet.Fields("adjvchcode").Value & ";" & RecSet.Fields("adjseries").Value & ";" & RecSet.Fields("adjvchtype").Value & ";"
                        Else

                            If ReportFilters(7) = "Y" Then
                                ' SaleChallandet carries the same fields as SaleChallanParadet and
                                ' ends after the price flag, with no parameter values.
                                Litem.Tag = "SaleChallandet" & ";" & RecSet.Fields("pname").Value & ";" & "Y" & ";" & RecSet.Fields("mcname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & RecSet.Fields("iname").Value & ";" & ReportFilters(8) & ";"
                            Else
                                Litem.Tag = "SaleChallandet" & ";" & RecSet.Fields("pname").Value & ";" & "N" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & RecSet.Fields("iname").Value & ";" & ReportFilters(8) & ";"
                            End If
                        End If
                    End If

                    ' Append the row and move to the next grouped record.
                    MastList.Items.Add(Litem)
                    RecSet.MoveNext()

                Loop

            End If 'If ReportFilters(10) = "Y" Then
        End If

' Common exit for normal completion, abort and the stop request: both flags end True and the bar
' is hidden. tmpentercnt and reportAbort live in the shared gCompInfo, so other code sees these
' values after the method returns.
ReportDone:
        gCompInfo.tmpentercnt = True
        gCompInfo.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
