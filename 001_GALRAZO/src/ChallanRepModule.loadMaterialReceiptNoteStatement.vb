' Builds a material receipt statement in a ListView from voucher item rows, in one of two layouts
' chosen by ReportFilters item 9: a parameter-wise layout with one extra column per configured
' item parameter, or a plain layout without them. The positional filter values in ReportFilters
' drive the SQL text, the header labels and the optional columns. Each grouped result row becomes
' an array of cell strings, and its quantity and amount cells are also summed into
' Throw_Total_Footer at the same column index. Rows of one voucher are grouped by comparing each
' vchcode with the previous row's. AppGlobals.reportAbort is polled on every row, and on exit it
' is set to True along with tmpentercnt, while the progress bar is hidden.
Partial Public Class ChallanRepModule
#Region "Material Receipt Note"
    ''' <summary>
    ''' Either rebuilds the statement, or closes down the progress state when the refresh box is
    ''' ticked and an earlier load already set ReportReload. ReportFilters is read by position: 0 is
    ''' the account scope, 1 the group name, 2 the account or category name, 3 the series name, 4
    ''' and 5 the from and to dates, 6 the master1 column used for party and item names, 7 and 8 "Y"
    ''' flags for the material centre and price columns, and 9 "Y" for the parameter-wise layout.
    ''' Every argument is ByRef, so changes to ReportReload and Throw_Total_Footer reach the caller.
    ''' </summary>
    Sub loadMaterialReceiptNoteStatement(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts the rows read so far, for the progress bar. It is set to 1 before the first row,
        ' so the first row already shows a non-zero share of the total.
        Dim tmpcntr As Long
        ' Both conditions must hold to skip the rebuild: the refresh box is ticked, and
        ' ReportReload is already True from an earlier load. In that case no query runs and
        ' MastList keeps its current items and columns. Only the shared flags and the progress bar
        ' are set, and the closing steps at the end of the method then repeat the same settings.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These are the same two shared flags the method sets on its normal exit. The row
            ' loops below read rows only while reportAbort is False.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages, so the hidden progress bar disappears from
            ' screen before control returns.
            Windows.Forms.Application.DoEvents()
        Else
            ' Set before the build starts, so that a later call with the refresh box ticked takes
            ' the short path above instead of querying again.
            ReportReload = True
            ' The heading text is the same for both layouts chosen below.
            LableHading.Text = "RGP Statement"
            ' Both items and columns are cleared, because the column set depends on this call's
            ' filters (material centre, parameter count, price). Every cell array is written by
            ' column position, so stale columns would misalign each cell.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called here, before any column exists, and again after the query text is assembled,
            ' each time with the same labels and the footer total array.
            PopulateForHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Holds the vchcode of the row processed last. Starting at -1 makes the first row
            ' always count as a new voucher, so it prints its date, voucher number and party name.
            Dim tmpctr As Long = -1
            ' Set to 12 in both branches, just before it is pasted into the tran1 matissrectype
            ' condition. Only vouchers whose tran1 row carries that value are listed.
            Dim para As Long
            ' With "Y", the parameter-wise layout runs. Its columns, subquery matching and
            ' grouping all include the item parameter values para1 to para12, so one item can give
            ' several rows, one per parameter combination.
            If ReportFilters.Item(9) = "Y" Then
                Dim tSql As String
                ' Reads the caption values p1 to p12 from the parameterconfig rows whose
                ' itemgrpcode is -1. Each value is wrapped into a column caption such as
                ' "P1(value)".
                tSql = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode=-1"
                Dim MainTableReci As ADODB.Recordset
                MainTableReci = New ADODB.Recordset
                MainTableReci = QueryExecutor.RunSqlQueryReturn(tSql, 1)
                ' The whole column setup, query and row loop run once for each row this query
                ' returns. With no matching row, no columns are added and the list stays empty. An
                ' abort inside the row loop leaves this outer loop as well.
                While MainTableReci.EOF = False
                    ' The first four columns always sit at indexes 0 to 3, and the cell code below
                    ' writes them by those positions: date, voucher number, party name and item.
                    MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Center)
                    MastList.Columns.Add("Vch No", 80, Windows.Forms.HorizontalAlignment.Center)
                    MastList.Columns.Add("Party Name", 330, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Item Details", 330, Windows.Forms.HorizontalAlignment.Left)
                    ' Adding this column shifts every later column index by one. The cell code
                    ' tests the same filter item 7 before writing the centre cell, so captions and
                    ' cells stay aligned.
                    If ReportFilters.Item(7) = "Y" Then
                        MastList.Columns.Add("Material Centre", 100, Windows.Forms.HorizontalAlignment.Left)
                    End If
                    ' The number of parameter columns comes from
                    ' CurrFyCode.udtInvParameterDet.NumberofParameter, not from the
                    ' numberofparameter field just read. A count of N adds captions P1 to PN in
                    ' order, and a count outside 1 to 12 adds none. The cell code below uses the
                    ' same ladder, so captions and cells stay in step.
                    If CurrFyCode.udtInvParameterDet.NumberofParameter = 1 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 2 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 3 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 4 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 5 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & MainTableReci.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 6 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & MainTableReci.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & MainTableReci.Fields("p6").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 7 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & MainTableReci.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & MainTableReci.Fields("p6").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & MainTableReci.Fields("p7").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 8 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & MainTableReci.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & MainTableReci.Fields("p6").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & MainTableReci.Fields("p7").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & MainTableReci.Fields("p8").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 9 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & MainTableReci.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & MainTableReci.Fields("p6").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & MainTableReci.Fields("p7").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & MainTableReci.Fields("p8").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P9(" & MainTableReci.Fields("p9").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 10 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & MainTableReci.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & MainTableReci.Fields("p6").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & MainTableReci.Fields("p7").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & MainTableReci.Fields("p8").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P9(" & MainTableReci.Fields("p9").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P10(" & MainTableReci.Fields("p10").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 11 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & MainTableReci.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & MainTableReci.Fields("p6").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & MainTableReci.Fields("p7").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & MainTableReci.Fields("p8").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P9(" & MainTableReci.Fields("p9").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P10(" & MainTableReci.Fields("p10").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P11(" & MainTableReci.Fields("p11").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 12 Then
                        MastList.Columns.Add("P1(" & MainTableReci.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & MainTableReci.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & MainTableReci.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & MainTableReci.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & MainTableReci.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & MainTableReci.Fields("p6").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & MainTableReci.Fields("p7").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & MainTableReci.Fields("p8").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P9(" & MainTableReci.Fields("p9").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P10(" & MainTableReci.Fields("p10").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P11(" & MainTableReci.Fields("p11").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                        MastList.Columns.Add("P12(" & MainTableReci.Fields("p12").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    End If
                    ' Three quantity columns follow the parameters. Quantity shows opqty, Adj.
                    ' Qty. shows qty1 and Pending Qty. shows clqty, the last two always as
                    ' positive values. Worked layout with the centre on, 3 parameters and price
                    ' on: indexes 0 to 3 are the base columns, 4 the centre, 5 to 7 the
                    ' parameters, 8 Quantity, 9 Adj., 10 Pending, 11 Unit, 12 Price and 13 Amount.
                    MastList.Columns.Add("Quantity", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty. ", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty. ", 100, Windows.Forms.HorizontalAlignment.Right)
                    ' The Unit cell is always written right after the pending quantity, in both
                    ' sign branches below, so this column must stay directly after Pending Qty.
                    MastList.Columns.Add("Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                    ' Price and Amount come last, so filter item 8 only appends columns and never
                    ' moves earlier ones.
                    If ReportFilters.Item(8) = "Y" Then
                        MastList.Columns.Add("Price", 100, Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ' Called once all captions exist and before createColomonFile, both with the
                    ' same list, so each sees the final column set.
                    Call SetReportColumn(MastList)
                    para = 12
                    ' The Details view, grid lines and full-row selection are applied after the
                    ' columns are defined and before any row is added.
                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True
                    createColomonFile("MaterialReceiptNoteStatement", MastList)
                    ' In VB, Dim ReportArray(n) creates n + 1 elements, so the array has one slot
                    ' past the last column. For example, 14 columns give indexes 0 to 14. Each row
                    ' blanks only indexes up to Columns.Count - 1.
                    Dim ReportArray(MastList.Columns.Count) As String
                    ' Suspends repainting of the list while rows are added. The EndUpdate call at
                    ' the end of the method releases it.
                    MastList.BeginUpdate()
                    ' tmpcol is the write cursor into ReportArray, and every cell write is
                    ' followed by an increment. Optional cells land under the right caption only
                    ' because the same filters that added the columns also guard their cells.
                    Dim tmpcol As Integer = 0
                    ' The inner query reads vchitemref lines and attaches lookups through
                    ' correlated subqueries: the series from tran1, the party and item names from
                    ' the master1 column named by filter item 6, the centre name from mastertype
                    ' 11, and the tran1 type fields. The outer select * wraps the grouped set and
                    ' sorts it.
                    Dim Tsql1 As String = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series" & ",(select " & ReportFilters.Item(6) & " from master1 as m where m.code=vchitemref.partycode) as pname" &
                    ",(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,(select " & ReportFilters.Item(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode" &
                    " and m.mastertype=11)as mcname,(select matissrectype from tran1 as t where t.vchcode=vchitemref.vchcode) as matisstype,(select type from tran1 as t where t.vchcode=vchitemref.vchcode) as temtype,"
                    ' opqty sums Mainqty of method 1 lines with vchtype 4 for the same item and
                    ' refcode inside the date range. All twelve parameter values must match, so
                    ' each parameter combination gets its own figure. It feeds the Quantity
                    ' column.
                    Tsql1 = Tsql1 + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in(23) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12)as opqty,"
                    ' qty1 sums Mainqty of method 2 lines for the same item, refcode and
                    ' parameters, with any non-zero vchtype. It stays null when no such line
                    ' exists. That null decides both the Adj. Qty. cell and which Tag the row gets
                    ' below.
                    Tsql1 = Tsql1 + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as qty1,"
                    ' clqty sums every rectype 23 line of the item and refcode in range, whatever
                    ' its method. It therefore nets the method 1 and method 2 quantities, plus any
                    ' other method. Example: method 1 lines totalling 10 and a method 2 line of
                    ' -4, with nothing else, give opqty 10, qty1 -4 and clqty 6. The row then
                    ' shows 10, 4 and 6.
                    Tsql1 = Tsql1 + " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(23) and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as clqty,"
                    ' The unit is the name of the master1 row whose code equals the item's v1
                    ' value.
                    Tsql1 = Tsql1 + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    Tsql1 = Tsql1 + ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(4) and ip.rectype in(23) and ip.itemcode=vchitemref.itemcode  and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as opamt "
                    Tsql1 = Tsql1 + ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in(23) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as amt "
                    ' clamt sums the amount of method 1 lines for the same item, refcode and
                    ' parameters in the date range. It fills the Amount column and is divided by
                    ' the pending quantity to give Price.
                    Tsql1 = Tsql1 + ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(23) and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as clamt  "
                    ' Outer rows are limited to rectype 23 and vchtype 4 lines. The subqueries use
                    ' the same rectype, and each date condition is built with the same DateSerial2
                    ' call, so their ranges match the outer one.
                    Tsql1 = Tsql1 + "  from vchitemref where rectype in(23) and vchtype in(4) "
                    ' DateSerial2 output is concatenated into the SQL text as is. From and to
                    ' dates are both inclusive, because the conditions use >= and <=.
                    Tsql1 = Tsql1 + "  and dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & ""
                    ' Keeps only lines whose voucher has tran1.matissrectype equal to para.
                    Tsql1 = Tsql1 + " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & para & ")  "
                    ' ALL adds no party condition. Each scope value here also has a header branch
                    ' below, and CATEGORY has a header text but adds no SQL condition here.
                    If ReportFilters.Item(0) = "ALL" Then
                        Tsql1 = Tsql1 + ""
                    ElseIf ReportFilters.Item(0) = "GROUP" Then
                        ' GROUP keeps parties (mastertype 2) whose parentgrp is among the codes
                        ' returned by getGroupCodes. The literal -1 appended after that output
                        ' closes the IN list, so an empty result gives just (-1).
                        Tsql1 = Tsql1 + " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & getGroupCodes(ReportFilters.Item(1), False) & "-1))"
                    ElseIf ReportFilters.Item(0) = "ONE" Then
                        ' ONE matches a single party by name or alias. Single quotes in the
                        ' entered name are doubled so the value stays one SQL string literal; for
                        ' example, A'B becomes 'A''B'.
                        Tsql1 = Tsql1 + " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
                    ElseIf ReportFilters.Item(0) = "SELECTED" Then
                        ' SELECTED pastes AppGlobals.TempSelectedAccount verbatim as the IN list
                        ' of party codes, so it must already hold comma-separated codes.
                        Tsql1 = Tsql1 + " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
                    End If
                    ' The text must equal "--All Series--" exactly to skip the series condition.
                    ' Any other text is turned into a series code by MasterSeriesName2Code with
                    ' 11, and only that series' vouchers are kept.
                    If ReportFilters.Item(3) = "--All Series--" Then
                        Tsql1 = Tsql1 + ""
                    Else
                        Tsql1 = Tsql1 + " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  "
                    End If
                    ' Grouping by item, reference, voucher, dates, bin, centre, party and all
                    ' twelve parameters gives one row per combination. Ordering by dated and then
                    ' vchcode keeps the lines of one voucher next to each other, which the tmpctr
                    ' grouping below relies on.
                    Tsql1 = Tsql1 + " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12) as v order by dated,vchcode,vchno,refcode"
                    ' The header labels below are written after this call, so their texts take
                    ' precedence over anything it puts in the same labels.
                    PopulateForHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                    ' Lbl_Header2 names the account scope. A scope value outside these five leaves
                    ' the label as PopulateForHeaderFooter left it.
                    If ReportFilters.Item(0) = "ONE" Then
                        Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
                    ElseIf ReportFilters.Item(0) = "ALL" Then
                        Lbl_Header2.Text = "Account Name   : All"
                    ElseIf ReportFilters.Item(0) = "GROUP" Then
                        Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
                    ElseIf ReportFilters.Item(0) = "SELECTED" Then
                        Lbl_Header2.Text = "Account Name   : Selected"
                    ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                        Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
                    End If
                    Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(3)
                    ' With the company date type equal to AltDateType, dates go through
                    ' AltDateString. Otherwise they show as two-digit day, two-digit month and
                    ' four-digit year separated by hyphens. Each row's date cell makes the same
                    ' choice.
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        Lbl_Header5.Text = "From : " & AltDateString(CDate(ReportFilters.Item(4))) & " To : " & AltDateString(CDate(ReportFilters.Item(5)))
                    Else
                        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
                    End If
                    Dim MainTablemrn As ADODB.Recordset
                    MainTablemrn = New ADODB.Recordset
                    ' The recordset returned by QueryExecutor replaces the empty one created just
                    ' before.
                    MainTablemrn = QueryExecutor.RunSqlQueryReturn(Tsql1, 1)
                    tmpcntr = 1
                    ' One pass per grouped row. reportAbort is checked first, so an abort stops
                    ' before the progress bar or the list changes again.
                    Do While MainTablemrn.EOF = False
                        If AppGlobals.reportAbort = True Then
                            ' Exit While leaves the enclosing While over the parameter caption
                            ' rows, not only this Do loop. An abort therefore ends the whole load
                            ' and falls through to EndUpdate and the closing flags.
                            Exit While
                        End If
                        ' Progress is the share of rows read so far. With 4 records, rows 1 to 4
                        ' set 25, 50, 75 and 100. The value stays within 0 to 100 only while
                        ' RecordCount is positive.
                        PrgressBar.Value = ((tmpcntr / MainTablemrn.RecordCount) * 100)
                        tmpcntr = tmpcntr + 1
                        ' Blanks every column cell first, so a cell this row skips, such as a null
                        ' qty1, does not keep the previous row's text.
                        For I As Integer = 0 To MastList.Columns.Count - 1
                            ReportArray(I) = ""
                        Next
                        ' A new voucher starts when vchcode differs from the last row's. Example:
                        ' vchcodes 501, 501, 502 give a full row, a continuation row, and another
                        ' full row.
                        If tmpctr <> MainTablemrn.Fields("vchcode").Value Then
                            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                                ReportArray(0) = AltDateString(CDate(MainTablemrn.Fields("dated").Value))
                            Else
                                ' Format is applied to the field value as it is, while the other
                                ' date branch converts it with CDate first.
                                ReportArray(0) = Format(MainTablemrn.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            ' tmpcol restarts at 1 after the date in cell 0, and each later write
                            ' moves it on by one.
                            tmpcol = 1
                            ' The voucher number, party name and item name go through CStr
                            ' directly. Each row therefore needs non-null values for these; only
                            ' the centre name is null-checked.
                            ReportArray(tmpcol) = Trim(CStr(MainTablemrn.Fields("vchno").Value))
                            tmpcol = tmpcol + 1
                            ReportArray(tmpcol) = CStr(MainTablemrn.Fields("pname").Value)
                            tmpcol = tmpcol + 1
                            ReportArray(tmpcol) = CStr(MainTablemrn.Fields("Iname").Value)
                            tmpcol = tmpcol + 1
                            ' The centre cell is written only when filter item 7 is "Y", which
                            ' matches the optional column. A null centre name gives an empty cell
                            ' but still advances tmpcol.
                            If ReportFilters.Item(7) = "Y" Then
                                If IsDBNull(MainTablemrn.Fields("mcname").Value) = True Then
                                    ReportArray(tmpcol) = ""
                                    tmpcol = tmpcol + 1
                                Else
                                    ReportArray(tmpcol) = CStr(MainTablemrn.Fields("mcname").Value)
                                    tmpcol = tmpcol + 1
                                End If
                            End If
                            ' Parameter cells are filled through MasterParameterCode2Name, which
                            ' turns each stored paraN code into display text. They follow the same
                            ' count and order as the P captions.
                            If CurrFyCode.udtInvParameterDet.NumberofParameter = 1 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 2 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 3 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 4 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 5 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 6 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 7 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 8 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 9 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para9").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 10 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para9").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para10").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 11 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para9").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para10").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para11").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 12 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para9").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para10").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para11").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para12").Value)
                                tmpcol = tmpcol + 1
                            End If
                            ' The Quantity cell shows opqty as stored, and the footer entry at the
                            ' same index keeps a running total. Example: a blank footer gets 0,
                            ' then 10 gives 10, and a later row's 5 gives 15. Each total is
                            ' formatted by CurrencyFormat with CurrFyCode.QtyDecimal.
                            ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("opqty").Value), CurrFyCode.QtyDecimal)
                            ' Footer entries are strings, so a blank entry is set to 0 before CDbl
                            ' parses it.
                            If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                Throw_Total_Footer(tmpcol) = 0
                            End If
                            Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("opqty").Value), CurrFyCode.QtyDecimal)
                            tmpcol = tmpcol + 1
                            ' A null qty1 leaves the Adj. Qty. cell blank and adds nothing to its
                            ' total. A positive value is shown as is, while zero or a negative
                            ' value is multiplied by -1. The cell and the total are therefore
                            ' never negative; for example, -4 shows as 4 and adds 4.
                            If Not IsDBNull(MainTablemrn.Fields("qty1").Value) Then
                                If MainTablemrn.Fields("qty1").Value > 0 Then
                                    ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("qty1").Value), CurrFyCode.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                        Throw_Total_Footer(tmpcol) = 0
                                    End If
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("qty1").Value), CurrFyCode.QtyDecimal)
                                    tmpcol = tmpcol + 1
                                Else
                                    ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("qty1").Value * -1), CurrFyCode.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                        Throw_Total_Footer(tmpcol) = 0
                                    End If
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("qty1").Value * -1), CurrFyCode.QtyDecimal)
                                    tmpcol = tmpcol + 1
                                End If
                            Else
                                ReportArray(tmpcol) = ""
                                tmpcol = tmpcol + 1
                            End If
                            ' Pending Qty. shows clqty as stored when it is zero or more, and
                            ' negated otherwise. The Unit cell follows in both cases.
                            If MainTablemrn.Fields("clqty").Value >= 0 Then
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clqty").Value), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                                tmpcol = tmpcol + 1
                                If ReportFilters.Item(8) = "Y" Then
                                    ' Price is clamt divided by clqty, to two places. Example:
                                    ' clamt 300 and clqty 6 give 50.
                                    ReportArray(tmpcol) = CurrencyFormat((MainTablemrn.Fields("clamt").Value / MainTablemrn.Fields("clqty").Value), 2)
                                    tmpcol = tmpcol + 1
                                End If
                            Else
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl((MainTablemrn.Fields("clqty").Value * -1)), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                                tmpcol = tmpcol + 1
                                If ReportFilters.Item(8) = "Y" Then
                                    ' Mirror of the positive case: clamt is divided by the negated
                                    ' clqty, so a clqty of -6 with clamt 300 gives 50 as well.
                                    ReportArray(tmpcol) = CurrencyFormat((MainTablemrn.Fields("clamt").Value / (MainTablemrn.Fields("clqty").Value * -1)), 2)
                                    tmpcol = tmpcol + 1
                                End If
                            End If
                            ' The Amount footer entry is seeded with 0 when blank. When clqty is
                            ' zero, the cell and its total receive 0 whatever clamt holds.
                            ' Otherwise clamt is shown with ComSettObjAcc.CurrencyDecimalPlace and
                            ' added to the total at two places.
                            If ReportFilters.Item(8) = "Y" Then
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                If IsDBNull((MainTablemrn.Fields("clqty").Value * -1)) = False Then
                                    If CDbl(MainTablemrn.Fields("clqty").Value) = 0 Then
                                        ReportArray(tmpcol) = CurrencyFormat(0, ComSettObjAcc.CurrencyDecimalPlace)
                                        Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(0), 2)
                                        tmpcol = tmpcol + 1
                                    Else
                                        ReportArray(tmpcol) = CurrencyFormat(CDbl(MainTablemrn.Fields("clamt").Value), ComSettObjAcc.CurrencyDecimalPlace)
                                        Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clamt").Value), 2)
                                        tmpcol = tmpcol + 1
                                    End If
                                Else
                                    ReportArray(tmpcol) = CurrencyFormat(CDbl(MainTablemrn.Fields("clamt").Value), ComSettObjAcc.CurrencyDecimalPlace)
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clamt").Value), 2)
                                    tmpcol = tmpcol + 1
                                End If
                            End If
                            ' Builds the list item from the whole cell array. The Tag then carries
                            ' the data needed when the row is opened.
                            Dim ListItm1 As Windows.Forms.ListViewItem
                            ListItm1 = New Windows.Forms.ListViewItem(ReportArray)
                            ' The Tag format depends on qty1. When qty1 is not null, the Tag is a
                            ' detail string; when it is null, the Tag is "vchcode;series;", for
                            ' example "501;3;". Fields are separated by semicolons and read by
                            ' position, so their order must stay as written.
                            If Not IsDBNull(MainTablemrn.Fields("qty1").Value) Then
                                If ReportFilters.Item(7) = "Y" Then
                                    ' With the centre column on, the Tag carries N and an empty
                                    ' centre field. With it off, the Tag carries Y and the centre
                                    ' name. Next come refcode, the from and to dates, the name
                                    ' column, "Main", the price flag, and para1 to para5 only.
                                    ListItm1.Tag = "MaterialReceiptNoteStatementParadet;" & MainTablemrn.Fields("pname").Value & ";" & MainTablemrn.Fields("Iname").Value & ";N;;" & MainTablemrn.Fields("refcode").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";Main;" & ReportFilters.Item(8) & ";" & MainTablemrn.Fields("para1").Value & ";" & MainTablemrn.Fields("para2").Value & ";" & MainTablemrn.Fields("para3").Value & ";" & MainTablemrn.Fields("para4").Value & ";" & MainTablemrn.Fields("para5").Value & ";"
                                Else
                                    ListItm1.Tag = "MaterialReceiptNoteStatementParadet;" & MainTablemrn.Fields("pname").Value & ";" & MainTablemrn.Fields("Iname").Value & ";Y;" & MainTablemrn.Fields("mcname").Value & ";" & MainTablemrn.Fields("refcode").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";Main;" & ReportFilters.Item(8) & ";" & MainTablemrn.Fields("para1").Value & ";" & MainTablemrn.Fields("para2").Value & ";" & MainTablemrn.Fields("para3").Value & ";" & MainTablemrn.Fields("para4").Value & ";" & MainTablemrn.Fields("para5").Value & ";"
                                End If
                            Else
                                ListItm1.Tag = MainTablemrn.Fields("Vchcode").Value & ";" & MainTablemrn.Fields("series").Value & ";"
                            End If
                            ' On a voucher's first row, the item is added straight to MastList.
                            ' The continuation path below also passes the array to
                            ' createRowinReportGrid before adding its item.
                            MastList.Items.Add(ListItm1)
                        Else
                            ' On continuation rows the date, voucher number and party are left
                            ' blank, so they show once above the voucher's lines. The item and all
                            ' later cells are filled as on the first row.
                            ReportArray(0) = ""
                            tmpcol = 1
                            ReportArray(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            ReportArray(tmpcol) = ""
                            tmpcol = tmpcol + 1
                            ' The item name is written at index 3, matching the Item Details
                            ' column, before the optional centre cell.
                            ReportArray(tmpcol) = CStr(MainTablemrn.Fields("Iname").Value)
                            tmpcol = tmpcol + 1
                            If ReportFilters.Item(7) = "Y" Then
                                If IsDBNull(MainTablemrn.Fields("mcname").Value) = True Then
                                    ReportArray(tmpcol) = ""
                                    tmpcol = tmpcol + 1
                                Else
                                    ReportArray(tmpcol) = CStr(MainTablemrn.Fields("mcname").Value)
                                    tmpcol = tmpcol + 1
                                End If
                            End If
                            ' This ladder must mirror the caption ladder above, or quantity cells
                            ' would fall under the wrong captions.
                            If CurrFyCode.udtInvParameterDet.NumberofParameter = 1 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 2 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 3 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 4 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 5 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 6 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 7 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 8 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 9 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para9").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 10 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para9").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para10").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 11 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para9").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para10").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para11").Value)
                                tmpcol = tmpcol + 1
                            ElseIf CurrFyCode.udtInvParameterDet.NumberofParameter = 12 Then
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para1").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para2").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para3").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para4").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para5").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para6").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para7").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para8").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para9").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para10").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para11").Value)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = MasterData.MasterParameterCode2Name(MainTablemrn.Fields("para12").Value)
                                tmpcol = tmpcol + 1
                            End If
                            ' The Quantity, Adj. Qty., Pending Qty., Price and Amount cells and
                            ' their footer totals follow the same rules as on a voucher's first
                            ' row. Totals therefore include every row, not only the first row of
                            ' each voucher.
                            ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("opqty").Value), CurrFyCode.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                Throw_Total_Footer(tmpcol) = 0
                            End If
                            Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("opqty").Value), CurrFyCode.QtyDecimal)
                            tmpcol = tmpcol + 1
                            If Not IsDBNull(MainTablemrn.Fields("qty1").Value) Then
                                If MainTablemrn.Fields("qty1").Value > 0 Then
                                    ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("qty1").Value), CurrFyCode.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                        Throw_Total_Footer(tmpcol) = 0
                                    End If
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("qty1").Value), CurrFyCode.QtyDecimal)
                                    tmpcol = tmpcol + 1
                                Else
                                    ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("qty1").Value * -1), CurrFyCode.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                        Throw_Total_Footer(tmpcol) = 0
                                    End If
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("qty1").Value * -1), CurrFyCode.QtyDecimal)
                                    tmpcol = tmpcol + 1
                                End If
                            Else
                                ReportArray(tmpcol) = ""
                                tmpcol = tmpcol + 1
                            End If
                            ' The same sign rule applies: a negative clqty is negated for both the
                            ' cell and its total, and the Unit cell follows.
                            If MainTablemrn.Fields("clqty").Value >= 0 Then
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clqty").Value), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                                tmpcol = tmpcol + 1
                                If ReportFilters.Item(8) = "Y" Then
                                    ReportArray(tmpcol) = CurrencyFormat((MainTablemrn.Fields("clamt").Value / MainTablemrn.Fields("clqty").Value), 2)
                                    tmpcol = tmpcol + 1
                                End If
                            Else
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                                tmpcol = tmpcol + 1
                                If ReportFilters.Item(8) = "Y" Then
                                    ReportArray(tmpcol) = CurrencyFormat((MainTablemrn.Fields("clamt").Value / (MainTablemrn.Fields("clqty").Value * -1)), 2)
                                    tmpcol = tmpcol + 1
                                End If
                            End If
                            If ReportFilters.Item(8) = "Y" Then
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                If IsDBNull((MainTablemrn.Fields("clqty").Value * -1)) = False Then
                                    If CDbl(MainTablemrn.Fields("clqty").Value) = 0 Then
                                        ReportArray(tmpcol) = CurrencyFormat(0, ComSettObjAcc.CurrencyDecimalPlace)
                                        Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(0), 2)
                                        tmpcol = tmpcol + 1
                                    Else
                                        ReportArray(tmpcol) = CurrencyFormat(CDbl(MainTablemrn.Fields("clamt").Value), ComSettObjAcc.CurrencyDecimalPlace)
                                        Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clamt").Value), 2)
                                        tmpcol = tmpcol + 1
                                    End If
                                Else
                                    ReportArray(tmpcol) = CurrencyFormat(CDbl(MainTablemrn.Fields("clamt").Value), ComSettObjAcc.CurrencyDecimalPlace)
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clamt").Value), 2)
                                    tmpcol = tmpcol + 1
                                End If
                            End If
                            ' Passes the cells and the row's vchcode to createRowinReportGrid with
                            ' the fixed arguments 1, 1, 1, 0. The same array also becomes a
                            ' ListViewItem added to MastList.
                            createRowinReportGrid(MastList, ReportArray, MainTablemrn.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim ListItm1 As Windows.Forms.ListViewItem
                            ListItm1 = New Windows.Forms.ListViewItem(ReportArray)
                            ' The Tag is chosen as on the first row: a detail string when qty1
                            ' exists, otherwise "vchcode;series;".
                            If Not IsDBNull(MainTablemrn.Fields("qty1").Value) Then
                                If ReportFilters.Item(7) = "Y" Then
                                    ListItm1.Tag = "MaterialReceiptNoteStatementParadet;" & MainTablemrn.Fields("pname").Value & ";" & MainTablemrn.Fields("Iname").Value & ";N;;" & MainTablemrn.Fields("refcode").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";Main;" & ReportFilters.Item(8) & ";" & MainTablemrn.Fields("para1").Value & ";" & MainTablemrn.Fields("para2").Value & ";" & MainTablemrn.Fields("para3").Value & ";" & MainTablemrn.Fields("para4").Value & ";" & MainTablemrn.Fields("para5").Value & ";"
                                Else
                                    ListItm1.Tag = "MaterialReceiptNoteStatementParadet;" & MainTablemrn.Fields("pname").Value & ";" & MainTablemrn.Fields("Iname").Value & ";Y;" & MainTablemrn.Fields("mcname").Value & ";" & MainTablemrn.Fields("refcode").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";Main;" & ReportFilters.Item(8) & ";" & MainTablemrn.Fields("para1").Value & ";" & MainTablemrn.Fields("para2").Value & ";" & MainTablemrn.Fields("para3").Value & ";" & MainTablemrn.Fields("para4").Value & ";" & MainTablemrn.Fields("para5").Value & ";"
                                End If
                            Else
                                ListItm1.Tag = MainTablemrn.Fields("Vchcode").Value & ";" & MainTablemrn.Fields("series").Value & ";"
                            End If
                            MastList.Items.Add(ListItm1)
                        End If
                        ' Stored after the row's cells are written, so the next row compares its
                        ' vchcode with this one.
                        tmpctr = MainTablemrn.Fields("vchcode").Value
                        ' Moves to the next grouped row; EOF ends the loop.
                        MainTablemrn.MoveNext()
                    Loop
                    ' Moves to the next parameterconfig row, which repeats the column and row
                    ' build when one exists.
                    MainTableReci.MoveNext()
                End While
            Else
                ' Plain layout: the same columns without the parameter captions. Example with the
                ' centre off and price on: indexes 0 to 3 are the base columns, 4 Quantity, 5
                ' Adj., 6 Pending, 7 Unit, 8 Price and 9 Amount.
                MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No", 80, Windows.Forms.HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 330, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Item Details", 330, Windows.Forms.HorizontalAlignment.Left)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Material Centre", 100, Windows.Forms.HorizontalAlignment.Left)
                End If
                MastList.Columns.Add("Quantity", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty. ", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty. ", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                If ReportFilters.Item(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                ' Called after the columns are defined and before createColomonFile, as in the
                ' parameter layout. This branch does not call BeginUpdate.
                Call SetReportColumn(MastList)
                para = 12
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                createColomonFile("MaterialReceiptNoteStatement", MastList)
                ' As in the parameter layout, the array holds one slot more than there are
                ' columns.
                Dim ReportArray(MastList.Columns.Count) As String
                Dim tmpcol As Integer = 0
                ' The same lookups as the parameter query, but no paraN columns are selected.
                Dim Tsql1 As String = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series" & ",(select " & ReportFilters.Item(6) & " from master1 as m where m.code=vchitemref.partycode) as pname" &
                ",(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,(select " & ReportFilters.Item(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode" &
                " and m.mastertype=11)as mcname,(select matissrectype from tran1 as t where t.vchcode=vchitemref.vchcode) as matisstype,(select type from tran1 as t where t.vchcode=vchitemref.vchcode) as temtype,"
                ' The subqueries no longer match parameters, so each quantity covers every
                ' parameter value of the item and reference within the date range.
                Tsql1 = Tsql1 + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in(23) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & ")as opqty,"
                Tsql1 = Tsql1 + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & ") as qty1,"
                ' clqty still nets all methods. Example: method 1 lines of 10 and a method 2 line
                ' of -4 give 6, now summed across all parameter values.
                Tsql1 = Tsql1 + " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(23) and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & ") as clqty,"
                Tsql1 = Tsql1 + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                Tsql1 = Tsql1 + ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(4) and ip.rectype in(23) and ip.itemcode=vchitemref.itemcode  and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & " ) as opamt "
                Tsql1 = Tsql1 + ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in(23) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & " ) as amt "
                ' clamt sums method 1 amounts for the item and reference across all parameter
                ' values, for the Price and Amount columns.
                Tsql1 = Tsql1 + ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(23) and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & ") as clamt  "
                ' Same base filter as the parameter layout: rectype 23, vchtype 4, the inclusive
                ' date range, and the para voucher condition.
                Tsql1 = Tsql1 + "  from vchitemref where rectype in(23) and vchtype in(4) "
                Tsql1 = Tsql1 + "  and dated>=" & DateSerial2(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & DateSerial2(CDate(ReportFilters.Item(5)), 0, False) & ""
                Tsql1 = Tsql1 + " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & para & ")  "
                ' These are the same account-scope and series filters as in the parameter layout.
                ' Both copies must change together to keep the two layouts filtering alike.
                If ReportFilters.Item(0) = "ALL" Then
                    Tsql1 = Tsql1 + ""
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    Tsql1 = Tsql1 + " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & getGroupCodes(ReportFilters.Item(1), False) & "-1))"
                ElseIf ReportFilters.Item(0) = "ONE" Then
                    Tsql1 = Tsql1 + " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    Tsql1 = Tsql1 + " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
                End If
                If ReportFilters.Item(3) = "--All Series--" Then
                    Tsql1 = Tsql1 + ""
                Else
                    Tsql1 = Tsql1 + " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  "
                End If
                ' Without the paraN columns in the grouping, there is one row per item, reference,
                ' voucher, date, bin, centre and party.
                Tsql1 = Tsql1 + " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,bincode,mccode,partycode) as v order by dated,vchcode,vchno,refcode"
                PopulateForHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                ' The header texts for scope, series and dates are the same as in the parameter
                ' layout.
                If ReportFilters.Item(0) = "ONE" Then
                    Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
                ElseIf ReportFilters.Item(0) = "ALL" Then
                    Lbl_Header2.Text = "Account Name   : All"
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Account Name   : Selected"
                ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
                End If
                Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(3)
                If AppGlobals.Comp_CompanyDateType = AltDateType Then
                    Lbl_Header5.Text = "From : " & AltDateString(CDate(ReportFilters.Item(4))) & " To : " & AltDateString(CDate(ReportFilters.Item(5)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
                End If
                Dim MainTablemrn As ADODB.Recordset
                MainTablemrn = New ADODB.Recordset
                MainTablemrn = QueryExecutor.RunSqlQueryReturn(Tsql1, 1)
                tmpcntr = 1
                ' Exit Do below leaves only this row loop, which is the outermost loop of this
                ' branch.
                Do While MainTablemrn.EOF = False
                    If AppGlobals.reportAbort = True Then
                        Exit Do
                    End If
                    ' The progress value is worked out as in the parameter layout, so the same
                    ' positive RecordCount is needed.
                    PrgressBar.Value = ((tmpcntr / MainTablemrn.RecordCount) * 100)
                    tmpcntr = tmpcntr + 1
                    For I As Integer = 0 To MastList.Columns.Count - 1
                        ReportArray(I) = ""
                    Next
                    ' Same voucher grouping: a changed vchcode gives a full row, and a repeated
                    ' one gives a continuation row.
                    If tmpctr <> MainTablemrn.Fields("vchcode").Value Then
                        If AppGlobals.Comp_CompanyDateType = AltDateType Then
                            ReportArray(0) = AltDateString(CDate(MainTablemrn.Fields("dated").Value))
                        Else
                            ReportArray(0) = Format(MainTablemrn.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        tmpcol = 1
                        ReportArray(tmpcol) = Trim(CStr(MainTablemrn.Fields("vchno").Value))
                        tmpcol = tmpcol + 1
                        ReportArray(tmpcol) = CStr(MainTablemrn.Fields("pname").Value)
                        tmpcol = tmpcol + 1
                        ReportArray(tmpcol) = CStr(MainTablemrn.Fields("Iname").Value)
                        tmpcol = tmpcol + 1
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(MainTablemrn.Fields("mcname").Value) = True Then
                                ReportArray(tmpcol) = ""
                                tmpcol = tmpcol + 1
                            Else
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("mcname").Value)
                                tmpcol = tmpcol + 1
                            End If
                        End If
                        ' On a first row, a null opqty gives a blank Quantity cell and leaves its
                        ' total unchanged, while tmpcol still advances to keep alignment.
                        If Not IsDBNull(MainTablemrn.Fields("opqty").Value) Then
                            ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("opqty").Value), CurrFyCode.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                Throw_Total_Footer(tmpcol) = 0
                            End If
                            Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("opqty").Value), CurrFyCode.QtyDecimal)
                            tmpcol = tmpcol + 1
                        Else
                            ReportArray(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If
                        If Not IsDBNull(MainTablemrn.Fields("qty1").Value) Then
                            If MainTablemrn.Fields("qty1").Value > 0 Then
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("qty1").Value), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("qty1").Value), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                            Else
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("qty1").Value * -1), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("qty1").Value * -1), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                            End If
                        Else
                            ReportArray(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If
                        ' For a non-null clqty, the pending and unit cells follow the sign rule.
                        ' The Price cell is then written after either sign case, dividing clamt by
                        ' clqty as stored.
                        If Not IsDBNull(MainTablemrn.Fields("clqty").Value) Then
                            If MainTablemrn.Fields("clqty").Value >= 0 Then
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clqty").Value), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                                tmpcol = tmpcol + 1
                            Else
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                                tmpcol = tmpcol + 1
                            End If
                            If ReportFilters.Item(8) = "Y" Then
                                ReportArray(tmpcol) = CurrencyFormat((MainTablemrn.Fields("clamt").Value / MainTablemrn.Fields("clqty").Value), 2)
                                tmpcol = tmpcol + 1
                            End If
                        Else
                            ' Reached when clqty is null. The pending and unit cells are each
                            ' written only when their own null checks pass.
                            If Not IsDBNull(MainTablemrn.Fields("clqty").Value * -1) Then
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                            End If
                            If Not IsDBNull(MainTablemrn.Fields("unit").Value) Then
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                                tmpcol = tmpcol + 1
                            End If
                            If ReportFilters.Item(8) = "Y" Then
                                ReportArray(tmpcol) = CurrencyFormat((MainTablemrn.Fields("clamt").Value / (MainTablemrn.Fields("clqty").Value * -1)), 2)
                                tmpcol = tmpcol + 1
                            End If
                        End If
                        ' Amount works as in the parameter layout: zero clqty gives 0, otherwise
                        ' clamt is shown with the currency decimal places and added to the total
                        ' at two places.
                        If ReportFilters.Item(8) = "Y" Then
                            If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                Throw_Total_Footer(tmpcol) = 0
                            End If
                            If IsDBNull((MainTablemrn.Fields("clqty").Value * -1)) = False Then
                                If CDbl(MainTablemrn.Fields("clqty").Value) = 0 Then
                                    ReportArray(tmpcol) = CurrencyFormat(0, ComSettObjAcc.CurrencyDecimalPlace)
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(0), 2)
                                    tmpcol = tmpcol + 1
                                Else
                                    ReportArray(tmpcol) = CurrencyFormat(CDbl(MainTablemrn.Fields("clamt").Value), ComSettObjAcc.CurrencyDecimalPlace)
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clamt").Value), 2)
                                    tmpcol = tmpcol + 1
                                End If
                            Else
                                ReportArray(tmpcol) = CurrencyFormat(CDbl(MainTablemrn.Fields("clamt").Value), ComSettObjAcc.CurrencyDecimalPlace)
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clamt").Value), 2)
                                tmpcol = tmpcol + 1
                            End If
                        End If
                        ' First rows in this layout also go through createRowinReportGrid before
                        ' the ListViewItem is added.
                        createRowinReportGrid(MastList, ReportArray, MainTablemrn.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim ListItm1 As Windows.Forms.ListViewItem
                        ListItm1 = New Windows.Forms.ListViewItem(ReportArray)
                        ' The Tag prefix here is MaterialReceiptNoteStatementdet, and there are no
                        ' parameter fields after the price flag, because this layout has none.
                        If Not IsDBNull(MainTablemrn.Fields("qty1").Value) Then
                            If ReportFilters.Item(7) = "Y" Then
                                ListItm1.Tag = "MaterialReceiptNoteStatementdet;" & MainTablemrn.Fields("pname").Value & ";" & MainTablemrn.Fields("Iname").Value & ";N;;" & MainTablemrn.Fields("refcode").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";Main;" & ReportFilters.Item(8) & ";"
                            Else
                                ListItm1.Tag = "MaterialReceiptNoteStatementdet;" & MainTablemrn.Fields("pname").Value & ";" & MainTablemrn.Fields("Iname").Value & ";Y;" & MainTablemrn.Fields("mcname").Value & ";" & MainTablemrn.Fields("refcode").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";Main;" & ReportFilters.Item(8) & ";"
                            End If
                        Else
                            ' Without qty1, the Tag is the voucher code and series code, the same
                            ' form as in the parameter layout.
                            ListItm1.Tag = MainTablemrn.Fields("Vchcode").Value & ";" & MainTablemrn.Fields("series").Value & ";"
                        End If
                        MastList.Items.Add(ListItm1)
                    Else
                        ' Continuation rows blank the date, voucher number and party, and write
                        ' the item at index 3.
                        ReportArray(0) = ""
                        tmpcol = 1
                        ReportArray(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        ReportArray(tmpcol) = ""
                        tmpcol = tmpcol + 1
                        ReportArray(tmpcol) = CStr(MainTablemrn.Fields("Iname").Value)
                        tmpcol = tmpcol + 1
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(MainTablemrn.Fields("mcname").Value) = True Then
                                ReportArray(tmpcol) = ""
                                tmpcol = tmpcol + 1
                            Else
                                ReportArray(tmpcol) = CStr(MainTablemrn.Fields("mcname").Value)
                                tmpcol = tmpcol + 1
                            End If
                        End If
                        ' Quantity on continuation rows is added to the same footer entry as on
                        ' first rows.
                        ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("opqty").Value), CurrFyCode.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                            Throw_Total_Footer(tmpcol) = 0
                        End If
                        Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("opqty").Value), CurrFyCode.QtyDecimal)
                        tmpcol = tmpcol + 1
                        If Not IsDBNull(MainTablemrn.Fields("qty1").Value) Then
                            If MainTablemrn.Fields("qty1").Value > 0 Then
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("qty1").Value), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("qty1").Value), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                            Else
                                ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("qty1").Value * -1), CurrFyCode.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                    Throw_Total_Footer(tmpcol) = 0
                                End If
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("qty1").Value * -1), CurrFyCode.QtyDecimal)
                                tmpcol = tmpcol + 1
                            End If
                        Else
                            ReportArray(tmpcol) = ""
                            tmpcol = tmpcol + 1
                        End If
                        ' The same pending-quantity sign rule applies. Price here divides by the
                        ' negated clqty when clqty is negative.
                        If MainTablemrn.Fields("clqty").Value >= 0 Then
                            ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value), CurrFyCode.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                Throw_Total_Footer(tmpcol) = 0
                            End If
                            Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clqty").Value), CurrFyCode.QtyDecimal)
                            tmpcol = tmpcol + 1
                            ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                            tmpcol = tmpcol + 1
                            If ReportFilters.Item(8) = "Y" Then
                                ReportArray(tmpcol) = CurrencyFormat((MainTablemrn.Fields("clamt").Value / MainTablemrn.Fields("clqty").Value), 2)
                                tmpcol = tmpcol + 1
                            End If
                        Else
                            ReportArray(tmpcol) = ToStringMinimal(CStr(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                Throw_Total_Footer(tmpcol) = 0
                            End If
                            Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clqty").Value * -1), CurrFyCode.QtyDecimal)
                            tmpcol = tmpcol + 1
                            ReportArray(tmpcol) = CStr(MainTablemrn.Fields("unit").Value)
                            tmpcol = tmpcol + 1
                            If ReportFilters.Item(8) = "Y" Then
                                ReportArray(tmpcol) = CurrencyFormat((MainTablemrn.Fields("clamt").Value / (MainTablemrn.Fields("clqty").Value * -1)), 2)
                                tmpcol = tmpcol + 1
                            End If
                        End If
                        ' The Amount cell and total follow the same zero-quantity rule as on first
                        ' rows.
                        If ReportFilters.Item(8) = "Y" Then
                            If Len(Trim(Throw_Total_Footer(tmpcol))) = 0 Then
                                Throw_Total_Footer(tmpcol) = 0
                            End If
                            If IsDBNull((MainTablemrn.Fields("clqty").Value * -1)) = False Then
                                If CDbl(MainTablemrn.Fields("clqty").Value) = 0 Then
                                    ReportArray(tmpcol) = CurrencyFormat(0, ComSettObjAcc.CurrencyDecimalPlace)
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(0), 2)
                                    tmpcol = tmpcol + 1
                                Else
                                    ReportArray(tmpcol) = CurrencyFormat(CDbl(MainTablemrn.Fields("clamt").Value), ComSettObjAcc.CurrencyDecimalPlace)
                                    Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clamt").Value), 2)
                                    tmpcol = tmpcol + 1
                                End If
                            Else
                                ReportArray(tmpcol) = CurrencyFormat(CDbl(MainTablemrn.Fields("clamt").Value), ComSettObjAcc.CurrencyDecimalPlace)
                                Throw_Total_Footer(tmpcol) = CurrencyFormat(CDbl(Throw_Total_Footer(tmpcol)) + CDbl(MainTablemrn.Fields("clamt").Value), 2)
                                tmpcol = tmpcol + 1
                            End If
                        End If
                        ' As on first rows, the cells go to createRowinReportGrid and also into a
                        ' ListViewItem.
                        createRowinReportGrid(MastList, ReportArray, MainTablemrn.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim ListItm1 As Windows.Forms.ListViewItem
                        ListItm1 = New Windows.Forms.ListViewItem(ReportArray)
                        If Not IsDBNull(MainTablemrn.Fields("qty1").Value) Then
                            If ReportFilters.Item(7) = "Y" Then
                                ListItm1.Tag = "MaterialReceiptNoteStatementdet;" & MainTablemrn.Fields("pname").Value & ";" & MainTablemrn.Fields("Iname").Value & ";N;;" & MainTablemrn.Fields("refcode").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";Main;" & ReportFilters.Item(8) & ";"
                            Else
                                ListItm1.Tag = "MaterialReceiptNoteStatementdet;" & MainTablemrn.Fields("pname").Value & ";" & MainTablemrn.Fields("Iname").Value & ";Y;" & MainTablemrn.Fields("mcname").Value & ";" & MainTablemrn.Fields("refcode").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";Main;" & ReportFilters.Item(8) & ";"
                            End If
                        Else
                            ListItm1.Tag = MainTablemrn.Fields("Vchcode").Value & ";" & MainTablemrn.Fields("series").Value & ";"
                        End If
                        MastList.Items.Add(ListItm1)
                    End If
                    ' Stored after the row's cells are written, so the next row's comparison sees
                    ' this voucher.
                    tmpctr = MainTablemrn.Fields("vchcode").Value
                    MainTablemrn.MoveNext()
                Loop
            End If
        End If
        ' Reached on every path, including the refresh short path. It releases the BeginUpdate
        ' made in the parameter layout.
        MastList.EndUpdate()
        ' Every path ends with tmpentercnt and reportAbort True. The row loops read rows only
        ' while reportAbort is False, and nothing in this method sets it to False.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' Hides the progress bar and lets pending messages run, so the finished list and labels
        ' repaint before control returns.
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()
    End Sub
#End Region
End Class
