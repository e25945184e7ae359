' Builds a rent-out statement in a ListView. One SQL query against vchitemref, with correlated
' subqueries, returns each item line of the matching vouchers with its ordered, adjusted and
' pending quantities and amount; each result row becomes a string array appended to the list.
' Filters arrive as positional ArrayList entries, are spliced into the SQL text and also fill the
' header labels. A flag chooses between two layouts that follow the same flow: one adds a column
' per inventory parameter and matches the subqueries on all twelve para fields, the other has no
' parameters. Column totals build up in the caller's footer array, indexed by the same position
' used to fill each cell, and go to the list-total helper at the end.
Imports ADODB
Partial Public Class ChallanRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the party scope (ALL, GROUP, ONE, SELECTED or
    ''' CATEGORY), 1 the group names, 2 the account or category name, 3 a series name or --All
    ''' Series--, 4 and 5 the from and to dates, 6 a master1 column spliced in as the name to show,
    ''' 7 Y for a Material Centre column, 8 Y for Price and Amount, 9 Y for the parameter layout.
    ''' Throw_Total_Footer needs a slot for every column index, because totals are written by
    ''' position. ReportReload keeps its state between calls.
    ''' </summary>
    Public Sub Old_loadDeliveryRentOut(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Every call builds fresh helper objects, so the row counter bki starts over each time;
        ' bkj and the settings fields are read from AppGlobals as each helper is constructed.
        Dim g As New ReportServices, h As New FigureFormat, i As New ReportSteps, f As New SqlDates
        ' Re-entry guard: when the refresh box is ticked and ReportReload already marks a load,
        ' this call starts no new load. It raises reportAbort, the flag the row loops test before
        ' each row, hides the bar and jumps to the shared exit. Otherwise ReportReload is set, so
        ' a later call in the same state takes this branch.
        If RefreshReport.Checked = True And ReportReload = True Then
            i.bkj.tmpentercnt = True
            i.bkj.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages so the hidden bar repaints before the jump.
            Application.DoEvents()
            GoTo EXIT_PROC1
        Else
            ' Marks that a load is under way; the guard above tests this on the next call.
            ReportReload = True
        End If
        ' ColIdx is declared as Object, so the loops that clear the row arrays count with a
        ' late-bound variable.
        Dim ColIdx As Object
        Dim j As Integer
        ' Set to 23 in both layouts and spliced in as the tran1.matissrectype value every selected
        ' voucher must carry.
        Dim SerialNo As Long
        ' Holds one row of cell text by column index in the parameter layout; it is sized once the
        ' columns exist and is refilled for each row.
        Dim TempStr() As String
        Dim TmpItem As ListViewItem
        Dim TmpRecordset As ADODB.Recordset
        ' The title is set before any column or query work, so it shows even when the load is
        ' aborted.
        LableHading.Text = "Rent Out Statement"
        ' Clears both items and columns so a rerun starts from an empty grid; each layout below
        ' rebuilds the columns from the filters.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Passes the header and footer labels and the totals array to ClearReportLabels before any
        ' row is counted; the plain layout repeats this call after building its query.
        i.ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim tmpMinCode As Long
        Dim rsItem As ADODB.Recordset
        Dim SqlQuery As String
        ' Holds the vchcode of the previous row. Starting at -1 makes the first row print its
        ' voucher header cells, provided no vchcode equals -1.
        tmpMinCode = -1
        ' Filter 9 picks the layout: Y adds parameter columns and matches all twelve para fields
        ' in each subquery; any other value takes the plain layout in the Else branch.
        If ReportFilters(9) = "Y" Then

            ' Reads the parameter captions from the parameterconfig row with itemgrpcode -1. Each
            ' returned row runs the full column build and load below once. With no row the list
            ' gets no columns and no data, and control goes straight to the totals call.
            SqlQuery = "select numberofparameter,p1,p2,p3,p4,p5,P6,P7,P8,P9,P10,P11,P12 from parameterconfig where itemgrpcode=-1"
            rsItem = New Recordset
            rsItem = g.bq.RunSqlQueryReturn(SqlQuery, 1)
            Do While rsItem.EOF = False
                ' Fixed leading columns: date, voucher number, party and item take indices 0 to 3.
                ' The row fill mirrors them by setting index 0 and then j from 1.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
                ' The optional Material Centre column moves every later index up by one; the row
                ' fill advances j only under the same flag, which keeps cells under their headers.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                End If
                ' The number of parameter columns comes from the inventory settings, not from the
                ' numberofparameter field of the config row; the captions come from fields p1 to
                ' p12. A count outside 1 to 12 adds no parameter column, and the row fill skips
                ' parameters in the same case.
                If g.bc.udtInvParameterDet.NumberofParameter = 1 Then
                    ' Caption example: when p1 holds Size, the header reads P1(Size).
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 2 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 3 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 4 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 5 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsItem.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 6 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsItem.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsItem.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 7 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsItem.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsItem.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsItem.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 8 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsItem.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsItem.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsItem.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsItem.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 9 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsItem.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsItem.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsItem.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsItem.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & rsItem.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 10 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsItem.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsItem.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsItem.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsItem.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & rsItem.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & rsItem.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 11 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsItem.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsItem.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsItem.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsItem.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & rsItem.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & rsItem.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P11(" & rsItem.Fields("p11").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf g.bc.udtInvParameterDet.NumberofParameter = 12 Then
                    MastList.Columns.Add("P1(" & rsItem.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsItem.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsItem.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsItem.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsItem.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsItem.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsItem.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsItem.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & rsItem.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & rsItem.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P11(" & rsItem.Fields("p11").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P12(" & rsItem.Fields("p12").Value & ")", 100, HorizontalAlignment.Left)
                End If
                ' The quantity columns show, in order, opqty as Ordered, qty1 as Adj. and clqty as
                ' Pending, right aligned, followed by Unit.
                MastList.Columns.Add("Ordered Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

                ' Price and Amount come last and only with filter 8 set to Y, matching the last
                ' cells written for each row.
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                SerialNo = 23
                ' Styling, details view, grid lines and full-row selection are applied only after
                ' every column exists.
                i.d(MastList)
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' Passes the report key Delivery_Rent_Out and the list to LoadColumnWidths once
                ' all columns are added.
                i.ai("Delivery_Rent_Out", MastList)
                ' Sized from 0 to the column count, so it has one slot more than there are
                ' columns. Example: 14 columns give indices 0 to 14, and the fill writes 0 to 13.
                ReDim TempStr(0 To (MastList.Columns.Count))
                ' Holds list repainting while rows are added; the shared exit calls EndUpdate.
                MastList.BeginUpdate()
                j = 0
                Dim Qry1 As String
                ' Inner query: one row per vchitemref line, plus lookups for series, the party
                ' name, the t10 and t18 fields of the party, the item name, the material centre
                ' name and two tran1 fields. Filter 6 is inserted unquoted as the name column, so
                ' it must be an existing master1 column.
                Qry1 = "select * from(select dated,refcode,refno,duedate,vchtype,itemcode,bincode,mccode,partycode,vchno,vchcode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12"
                Qry1 = Qry1 & ",(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series"
                Qry1 = Qry1 & ",(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.partycode) as pname"
                Qry1 = Qry1 & ",(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo"
                Qry1 = Qry1 & ",(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo"
                Qry1 = Qry1 & ",(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname"
                Qry1 = Qry1 & ",(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname"
                Qry1 = Qry1 & ",(select matissrectype from tran1 as t where t.vchcode=vchitemref.vchcode) as matisstype"
                Qry1 = Qry1 & ",(select type from tran1 as t where t.vchcode=vchitemref.vchcode) as temtype,"
                ' opqty sums Mainqty over lines of the same item and refcode with method 1,
                ' vchtype 11 and rectype 64 in the date range, with all twelve para values equal
                ' to those of the outer line.
                Qry1 = Qry1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(64)"
                Qry1 = Qry1 & " and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   "
                ' Each date goes through FormatDateLiteral with style 0 and no time part and is
                ' concatenated as it comes back, so that text must already be a literal the
                ' database accepts. The same pair of dates bounds every subquery and the outer
                ' query.
                Qry1 = Qry1 & " and ip.refcode=vchitemref.refcode and ip.method=1 and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
                Qry1 = Qry1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
                Qry1 = Qry1 & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12)as opqty,"
                ' qty1 is the same sum for method 2. It has no vchtype 11 condition and only
                ' requires vchtype other than 0.
                Qry1 = Qry1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(64)"
                Qry1 = Qry1 & " and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   "
                Qry1 = Qry1 & " and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
                Qry1 = Qry1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
                Qry1 = Qry1 & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as qty1,"
                ' clqty sums Mainqty over every method for the same item, refcode and parameters
                ' in the range, with no vchtype condition.
                Qry1 = Qry1 & " (select sum(Mainqty) from vchitemref as ip where "
                Qry1 = Qry1 & " ip.rectype in(64)"
                Qry1 = Qry1 & " and ip.itemcode=vchitemref.itemcode "
                Qry1 = Qry1 & " and ip.refcode=vchitemref.refcode and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
                Qry1 = Qry1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
                Qry1 = Qry1 & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as clqty,"
                ' unit is the name of the master whose code is stored in the item's v1 field.
                Qry1 = Qry1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' opamt sums amount by item and parameters within the range, with no refcode
                ' match.
                Qry1 = Qry1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(11) and ip.rectype in(64)"
                Qry1 = Qry1 & " and ip.itemcode=vchitemref.itemcode  and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
                Qry1 = Qry1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
                Qry1 = Qry1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as opamt "
                ' amt sums amount for vchtype 11 lines of the same item, refcode and parameters.
                Qry1 = Qry1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(64)"
                Qry1 = Qry1 & " and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  "
                Qry1 = Qry1 & " and ip.refcode=vchitemref.refcode and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
                Qry1 = Qry1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
                Qry1 = Qry1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as amt "
                ' clamt sums amount for method 1 over the same item, refcode and parameters; it
                ' feeds both the Price and the Amount cells.
                Qry1 = Qry1 & ",(select sum(amount) "
                Qry1 = Qry1 & " from vchitemref as ip where "
                Qry1 = Qry1 & " ip.rectype in(64)"
                Qry1 = Qry1 & " and ip.itemcode=vchitemref.itemcode and ip.method=1 "
                Qry1 = Qry1 & " and ip.refcode=vchitemref.refcode and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
                Qry1 = Qry1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
                Qry1 = Qry1 & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as clamt  "
                ' Outer filter: only vchitemref lines of rectype 64 and vchtype 11 dated inside
                ' the range whose voucher has matissrectype equal to SerialNo in tran1.
                Qry1 = Qry1 & "  from vchitemref where rectype in(64) and vchtype in(11) "
                Qry1 = Qry1 & "  and dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
                Qry1 = Qry1 & " and dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
                Qry1 = Qry1 & ""
                Qry1 = Qry1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & SerialNo & ")  "
                ' Party scope: ALL adds nothing; GROUP keeps accounts of mastertype 2 whose
                ' parentgrp is in the list from co; ONE matches name or alias; SELECTED inserts
                ' TempSelectedAccount as an IN list. Any other value, CATEGORY included, adds no
                ' party condition.
                If ReportFilters(0) = "ALL" Then
                    Qry1 = Qry1 & ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' co's text is followed directly by -1, which closes the list. If co returned
                    ' 5,7, the clause reads parentgrp in (5,7,-1); an empty result leaves only -1
                    ' in the list.
                    Qry1 = Qry1 & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & i.co(ReportFilters(1), False)
                    Qry1 = Qry1 & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    Qry1 = Qry1 & " and partycode in (select code from master1 where  mastertype=2 "
                    ' Single quotes in the account name are doubled, so A'B is sent as A''B inside
                    ' the literal. The same text is compared with both name and alias.
                    Qry1 = Qry1 & " and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' TempSelectedAccount is inserted without quoting, so it must already be a
                    ' comma-separated list of party codes.
                    Qry1 = Qry1 & " and partycode in (" & i.bkj.TempSelectedAccount & ")"
                End If
                ' A named series is turned into its code by MasterSeriesName2Code with 11 as the
                ' second argument, and the voucher must belong to that series in tran1.
                If ReportFilters(3) = "--All Series--" Then
                    Qry1 = Qry1 & ""
                Else
                    Qry1 = Qry1 & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & g.[as].MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                ' Grouping on all plain columns merges duplicate lines that share voucher, item,
                ' ref, location and parameter set into one report row. The outer sort by date and
                ' then vchcode keeps the lines of a voucher next to each other when they share a
                ' date, and the header blanking below depends on that.
                Qry1 = Qry1 & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12) as v order by dated,vchcode,vchno,refcode"

                ' Header 2 repeats the party scope: filter 2 for ONE and CATEGORY, filter 1 for
                ' GROUP, fixed words for ALL and SELECTED.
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
                ' Header 4 shows the series text as given, including --All Series--.
                Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
                ' The company date setting decides the format: when Comp_CompanyDateType equals
                ' bkx, FormatCompanyDate is used; otherwise a dash-separated two-digit day,
                ' two-digit month and four-digit year.
                If i.bkj.Comp_CompanyDateType = i.bkx Then
                    Lbl_Header5.Text = "From : " & i.[as](CDate(ReportFilters(4))) & " To : " & i.[as](CDate(ReportFilters(5)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
                End If

                TmpRecordset = New Recordset
                ' The query text and the argument 1 go to RunSqlQueryReturn; this recordset's
                ' RecordCount drives the progress bar.
                TmpRecordset = g.bq.RunSqlQueryReturn(Qry1, 1)
                ' Counting starts at 1, so the first row already reports one share of the bar.
                i.bki = 1

                Do While TmpRecordset.EOF = False
                    ' Tested before each row. When set, control jumps to the shared exit and skips
                    ' the totals call, and the rows added so far stay in the list. The exit always
                    ' sets this flag to True, so a later call meets it still set on its first row
                    ' unless it is reset to False in between.
                    If i.bkj.reportAbort = True Then
                        GoTo EXIT_PROC1
                    End If
                    ' Percent example: with 4 rows, bki runs from 1 to 4 and the bar shows 25, 50,
                    ' 75 and 100. The Double result is converted to the integer Value when
                    ' assigned.
                    PrgressBar.Value = i.bki / TmpRecordset.RecordCount * 100
                    i.bki = i.bki + 1
                    ' Blanks the first Count slots so no text from the previous row survives in a
                    ' cell this row leaves empty.
                    For ColIdx = 0 To MastList.Columns.Count - 1
                        TempStr(ColIdx) = ""
                    Next ColIdx
                    ' A change of vchcode marks the first line of a voucher. That row shows date,
                    ' voucher number and party, and later lines of the same voucher leave those
                    ' three cells blank. Example: vchcodes 501, 501, 502 give a full row, a row
                    ' with item data only, then a full row.
                    If tmpMinCode <> TmpRecordset.Fields("vchcode").Value Then
                        If i.bkj.Comp_CompanyDateType = i.bkx Then
                            TempStr(0) = i.[as](CDate(TmpRecordset.Fields("dated").Value))
                        Else
                            ' Example: the fixed format gives a day of 5 in month 3 as 05-03
                            ' followed by the four-digit year.
                            TempStr(0) = Format(TmpRecordset.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        ' j walks the columns in the order they were added: 1 voucher number, 2
                        ' party, 3 item, then the optional centre, the parameters, the three
                        ' quantities, unit, and the optional price and amount.
                        j = 1
                        ' Trim removes padding from the voucher number; the party and item names
                        ' are assigned without trimming.
                        TempStr(j) = Trim(TmpRecordset.Fields("vchno").Value)
                        j = j + 1
                        TempStr(j) = TmpRecordset.Fields("pname").Value
                        j = j + 1
                        TempStr(j) = TmpRecordset.Fields("Iname").Value
                        j = j + 1
                        If ReportFilters(7) = "Y" Then
                            ' When no mastertype 11 record matches the line's mccode, the lookup
                            ' returns null; the cell shows blank and still takes its column.
                            If IsDBNull(TmpRecordset.Fields("mcname").Value) = True Then
                                TempStr(j) = ""
                                j = j + 1
                            Else
                                TempStr(j) = TmpRecordset.Fields("mcname").Value
                                j = j + 1
                            End If
                        End If
                        ' Each parameter code is turned into its display name by
                        ' MasterParameterCode2Name, one call per configured parameter, in the same
                        ' 1 to 12 order as the captions.
                        If g.bc.udtInvParameterDet.NumberofParameter = 1 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 2 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 3 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 4 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 5 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 6 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 7 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 8 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 9 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para9").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 10 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para9").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para10").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 11 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para9").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para10").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para11").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 12 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para9").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para10").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para11").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para12").Value)
                            j = j + 1
                        End If

                        ' On a voucher's first line, both the cell and the running total of the
                        ' ordered quantity go through h.g with two places. A blank footer slot is
                        ' seeded with 0, then summed and stored back as text. Example: a slot
                        ' holding 10 plus an opqty of 2.5 stores FormatAmount's text for 12.5.
                        TempStr(j) = h.g(TmpRecordset.Fields("opqty").Value, 2)
                        ' Each total is kept as text and read back with CDbl on the next row, so
                        ' FormatAmount's output must stay readable by CDbl.
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("opqty").Value), 2)
                        j = j + 1

                        ' The adjusted quantity is shown and totalled as a magnitude: a negative
                        ' qty1 is multiplied by -1, so -3 shows 3 and adds 3. A null qty1 leaves
                        ' the cell blank and adds nothing, yet still advances j to keep alignment.
                        If IsDBNull(TmpRecordset.Fields("qty1").Value) = False Then
                            If TmpRecordset.Fields("qty1").Value > 0 Then
                                ' QtyDecimal sets the decimal places for quantity cells; the
                                ' totals still round to two places.
                                TempStr(j) = i.ar(TmpRecordset.Fields("qty1").Value, g.bc.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("qty1").Value), 2)
                                j = j + 1
                            Else
                                ' Zero also lands here; 0 times -1 stays 0, so it shows and adds
                                ' as zero.
                                TempStr(j) = i.ar(TmpRecordset.Fields("qty1").Value * -1, g.bc.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("qty1").Value * -1), 2)
                                j = j + 1
                            End If
                        Else
                            TempStr(j) = ""
                            j = j + 1
                        End If


                        ' The pending quantity likewise shows and totals the magnitude of clqty,
                        ' followed by the unit name. Price divides clamt by that magnitude.
                        ' Example: clamt 500 with clqty -4 shows 4 pending and a price of 125.
                        If TmpRecordset.Fields("clqty").Value >= 0 Then
                            TempStr(j) = i.ar(TmpRecordset.Fields("clqty").Value, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("clqty").Value), 2)
                            j = j + 1
                            ' The unit cell always follows the pending quantity, whatever the
                            ' sign.
                            TempStr(j) = TmpRecordset.Fields("unit").Value
                            j = j + 1
                            If ReportFilters(8) = "Y" Then
                                ' Price is rounded to two places through h.g, independent of the
                                ' currency setting used for Amount.
                                TempStr(j) = h.g((TmpRecordset.Fields("clamt").Value / TmpRecordset.Fields("clqty").Value), 2)
                                j = j + 1
                            End If
                        Else
                            TempStr(j) = i.ar(TmpRecordset.Fields("clqty").Value * -1, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("clqty").Value * -1), 2)
                            j = j + 1
                            TempStr(j) = TmpRecordset.Fields("unit").Value
                            j = j + 1
                            If ReportFilters(8) = "Y" Then
                                TempStr(j) = h.g((TmpRecordset.Fields("clamt").Value / (TmpRecordset.Fields("clqty").Value * -1)), 2)
                                j = j + 1
                            End If
                        End If


                        ' Amount shows clamt at the currency decimal places, while its running
                        ' total rounds to two places.
                        If ReportFilters(8) = "Y" Then
                            TempStr(j) = h.g(TmpRecordset.Fields("clamt").Value, g.ay.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("clamt").Value), 2)
                            j = j + 1
                        End If

                        ' FillListValues receives the list and the filled row before the row is
                        ' added as an item.
                        i.av(MastList, TempStr, CLng(TmpRecordset.Fields("vchcode").Value), 1, 1, 1, 0)
                        ' The item is built from every slot of the array, including the one beyond
                        ' the last column.
                        TmpItem = New ListViewItem(TempStr)
                        ' Tag packs vchcode, series code and vchtype as text separated by
                        ' semicolons with one at the end. Example: 501;3;11; splits on the
                        ' semicolon into the three values and an empty last piece.
                        TmpItem.Tag = TmpRecordset.Fields("Vchcode").Value & ";" & TmpRecordset.Fields("series").Value & ";" & TmpRecordset.Fields("vchtype").Value & ";"
                        MastList.Items.Add(TmpItem)


                    Else
                        ' Later line of the same voucher: date, voucher number and party stay
                        ' blank so the voucher reads as one block; the item and every later cell
                        ' are filled as on the first line.
                        TempStr(0) = ""
                        j = 1
                        TempStr(j) = ""
                        j = j + 1
                        TempStr(j) = ""
                        j = j + 1
                        ' The item name is still written on every line, since each line can carry
                        ' a different item.
                        TempStr(j) = TmpRecordset.Fields("Iname").Value
                        j = j + 1
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(TmpRecordset.Fields("mcname").Value) = True Then
                                TempStr(j) = ""
                                j = j + 1
                            Else
                                TempStr(j) = TmpRecordset.Fields("mcname").Value
                                j = j + 1
                            End If
                        End If


                        ' The parameter names follow the same count and order as on the first
                        ' line, keeping the quantity cells at the same indices.
                        If g.bc.udtInvParameterDet.NumberofParameter = 1 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 2 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 3 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 4 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 5 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 6 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 7 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 8 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 9 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para9").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 10 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para9").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para10").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 11 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para9").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para10").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para11").Value)
                            j = j + 1
                        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 12 Then
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para1").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para2").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para3").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para4").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para5").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para6").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para7").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para8").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para9").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para10").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para11").Value)
                            j = j + 1
                            TempStr(j) = g.[as].MasterParameterCode2Name(TmpRecordset.Fields("para12").Value)
                            j = j + 1
                        End If
                        ' Here opqty goes through i.ar with QtyDecimal, while the first line of a
                        ' voucher formats it with h.g at two places; the totals round to two
                        ' places in both cases.
                        TempStr(j) = i.ar(TmpRecordset.Fields("opqty").Value, g.bc.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("opqty").Value), 2)
                        j = j + 1
                        If IsDBNull(TmpRecordset.Fields("qty1").Value) = False Then
                            If TmpRecordset.Fields("qty1").Value > 0 Then
                                TempStr(j) = i.ar(TmpRecordset.Fields("qty1").Value, g.bc.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("qty1").Value), 2)
                                j = j + 1
                            Else
                                TempStr(j) = i.ar(TmpRecordset.Fields("qty1").Value * -1, g.bc.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("qty1").Value * -1), 2)
                                j = j + 1
                            End If
                        Else
                            TempStr(j) = ""
                            j = j + 1
                        End If
                        ' Same sign handling as on the first line: the magnitude is shown and
                        ' totalled, and the unit follows.
                        If TmpRecordset.Fields("clqty").Value >= 0 Then
                            TempStr(j) = i.ar(TmpRecordset.Fields("clqty").Value, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("clqty").Value), 2)
                            j = j + 1
                            TempStr(j) = TmpRecordset.Fields("unit").Value
                            j = j + 1
                            If ReportFilters(8) = "Y" Then
                                TempStr(j) = h.g((TmpRecordset.Fields("clamt").Value / TmpRecordset.Fields("clqty").Value), 2)
                                j = j + 1
                            End If
                        Else
                            TempStr(j) = i.ar(TmpRecordset.Fields("clqty").Value * -1, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("clqty").Value * -1), 2)
                            j = j + 1
                            TempStr(j) = TmpRecordset.Fields("unit").Value
                            j = j + 1
                            If ReportFilters(8) = "Y" Then
                                TempStr(j) = h.g((TmpRecordset.Fields("clamt").Value / (TmpRecordset.Fields("clqty").Value * -1)), 2)
                                j = j + 1
                            End If
                        End If

                        If ReportFilters(8) = "Y" Then
                            ' The amount total collects clamt from every line, first or later, in
                            ' the same footer slot.
                            TempStr(j) = h.g(TmpRecordset.Fields("clamt").Value, g.ay.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = h.g(CDbl(Throw_Total_Footer(j)) + CDbl(TmpRecordset.Fields("clamt").Value), 2)
                            j = j + 1
                        End If

                        ' Continuation rows are passed to FillListValues and tagged in the same
                        ' way as first lines, so every row carries its voucher's tag.
                        i.av(MastList, TempStr, CLng(TmpRecordset.Fields("vchcode").Value), 1, 1, 1, 0)
                        TmpItem = New ListViewItem(TempStr)
                        TmpItem.Tag = TmpRecordset.Fields("Vchcode").Value & ";" & TmpRecordset.Fields("series").Value & ";" & TmpRecordset.Fields("vchtype").Value & ";"
                        MastList.Items.Add(TmpItem)

                    End If
                    ' Recorded after both branches so the next row is compared against this
                    ' voucher. It is never reset, so the last vchcode carries into any further
                    ' pass of the outer config loop.
                    tmpMinCode = TmpRecordset.Fields("vchcode").Value
                    TmpRecordset.MoveNext()
                Loop

                ' Moves to the next config row; a further row appends its column set after the
                ' existing columns and runs the load again.
                rsItem.MoveNext()
            Loop
        Else

            ' Plain layout: the same fixed, quantity, unit and optional price columns, with no
            ' parameter captions.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Ordered Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Set to the same fixed voucher class value as in the parameter layout.
            SerialNo = 23
            i.d(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Uses the same width key as the parameter layout, so both layouts pass the same name
            ' to LoadColumnWidths.
            i.ai("Delivery_Rent_Out", MastList)
            Dim tempstring() As String
            ' Plays the part of TempStr in this layout and is sized the same way, one slot past
            ' the last column.
            ReDim tempstring(0 To (MastList.Columns.Count))
            Dim i1 As Integer = 0
            Dim str1 As String
            ' Same query shape as the parameter layout but with no para columns or para matching.
            ' The quantity and amount subqueries match only item, refcode, method and date range,
            ' so lines that differ only in parameters are summed together.
            str1 = "select * from(select dated,refcode,refno,duedate,itemcode,vchtype,bincode,mccode,partycode,vchno,vchcode,"
            str1 = str1 & " (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            str1 = str1 & "   (select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.partycode) as pname,"
            str1 = str1 & "   (select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,"
            str1 = str1 & "   (select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,"
            str1 = str1 & "   (select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
            str1 = str1 & "   (select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
            str1 = str1 & "   (select matissrectype from tran1 as t where t.vchcode=vchitemref.vchcode) as matisstype,"
            str1 = str1 & "   (select type from tran1 as t where t.vchcode=vchitemref.vchcode) as temtype,"
            ' opqty here: method 1 Mainqty for vchtype 11 and rectype 64, same item and refcode,
            ' inside the range.
            str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(64)"
            str1 = str1 & " and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   "
            str1 = str1 & " and ip.refcode=vchitemref.refcode and ip.method=1 and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
            str1 = str1 & ")as opqty,"

            ' qty1 here: method 2 Mainqty for the same item and refcode, with any vchtype other
            ' than 0.
            str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(64)"
            str1 = str1 & " and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   "
            str1 = str1 & " and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
            str1 = str1 & ") as qty1,"
            ' clqty here: Mainqty over all methods for the same item and refcode in the range.
            str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where "
            str1 = str1 & " ip.rectype in(64)"
            str1 = str1 & " and ip.itemcode=vchitemref.itemcode "
            str1 = str1 & " and ip.refcode=vchitemref.refcode and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
            str1 = str1 & ") as clqty,"
            str1 = str1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

            ' opamt here sums amount by item in the range, with no refcode or parameter match.
            str1 = str1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(11) and ip.rectype in(64)"
            str1 = str1 & " and ip.itemcode=vchitemref.itemcode  and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
            str1 = str1 & " ) as opamt "
            str1 = str1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(64)"
            str1 = str1 & " and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  "
            str1 = str1 & " and ip.refcode=vchitemref.refcode and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
            str1 = str1 & " ) as amt "
            ' clamt here is the method 1 amount for the same item and refcode; the rows show it as
            ' Amount and use it for Price.
            str1 = str1 & ",(select sum(amount) "
            str1 = str1 & " from vchitemref as ip where "
            str1 = str1 & " ip.rectype in(64)"
            str1 = str1 & " and ip.itemcode=vchitemref.itemcode and ip.method=1 "
            str1 = str1 & " and ip.refcode=vchitemref.refcode and ip.dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " and ip.dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
            str1 = str1 & ") as clamt  "

            ' The outer filter is the same as in the parameter layout: rectype 64, vchtype 11, the
            ' date range and the matissrectype match.
            str1 = str1 & "  from vchitemref where rectype in(64) and vchtype in(11) "
            str1 = str1 & "  and dated>=" & f.b(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " and dated<=" & f.b(CDate(ReportFilters(5)), 0, False)
            str1 = str1 & ""
            str1 = str1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & SerialNo & ")  "
            ' The party scope and series filters are built the same way as in the parameter layout
            ' and take the same filter entries.
            If ReportFilters(0) = "ALL" Then
                str1 = str1 & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                str1 = str1 & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & i.co(ReportFilters(1), False)
                str1 = str1 & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                str1 = str1 & " and partycode in (select code from master1 where  mastertype=2 "
                str1 = str1 & " and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
            ElseIf ReportFilters(0) = "SELECTED" Then
                str1 = str1 & " and partycode in (" & i.bkj.TempSelectedAccount & ")"
            End If
            If ReportFilters(3) = "--All Series--" Then
                str1 = str1 & ""
            Else
                str1 = str1 & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & g.[as].MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
            End If
            ' Without the para fields in the grouping, lines of one voucher, item and ref that
            ' differ only in parameters become a single row.
            str1 = str1 & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode) as v order by dated,vchcode,vchno,refcode"

            ' The labels and totals array go to ClearReportLabels a second time, after the query
            ' text is built and before the headers are set.
            i.ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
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
            ' Header dates follow the same company date rule as the row dates.
            If i.bkj.Comp_CompanyDateType = i.bkx Then
                Lbl_Header5.Text = "From : " & i.[as](CDate(ReportFilters(4))) & " To : " & i.[as](CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            Dim rsTemp As New ADODB.Recordset
            rsTemp = g.bq.RunSqlQueryReturn(str1, 1)
            ' Starts the row counter for the progress bar at 1, as in the other layout.
            i.bki = 1

            Do While rsTemp.EOF = False
                ' The same abort test as in the parameter layout, checked before each row.
                If i.bkj.reportAbort = True Then
                    GoTo EXIT_PROC1
                End If
                ' Same percentage rule: the row counter divided by this recordset's RecordCount,
                ' times 100.
                PrgressBar.Value = i.bki / rsTemp.RecordCount * 100
                i.bki = i.bki + 1
                For ColIdx = 0 To MastList.Columns.Count - 1
                    tempstring(ColIdx) = ""
                Next ColIdx

                ' The same first-line test on vchcode as in the parameter layout.
                If tmpMinCode <> rsTemp.Fields("vchcode").Value Then
                    If i.bkj.Comp_CompanyDateType = i.bkx Then
                        tempstring(0) = i.[as](CDate(rsTemp.Fields("dated").Value))
                    Else
                        tempstring(0) = Format(rsTemp.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    ' i1 walks the columns here: 1 voucher number, 2 party, 3 item, then the
                    ' optional centre and the quantity, unit and price cells.
                    i1 = 1
                    tempstring(i1) = Trim(rsTemp.Fields("vchno").Value)
                    i1 = i1 + 1
                    tempstring(i1) = rsTemp.Fields("pname").Value
                    i1 = i1 + 1
                    tempstring(i1) = rsTemp.Fields("Iname").Value
                    i1 = i1 + 1
                    ' The Material Centre cell is written and i1 advanced only under filter 7,
                    ' matching the optional column.
                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(rsTemp.Fields("mcname").Value) = True Then
                            tempstring(i1) = ""
                            i1 = i1 + 1
                        Else
                            tempstring(i1) = rsTemp.Fields("mcname").Value
                            i1 = i1 + 1
                        End If
                    End If

                    ' On a voucher's first line, opqty is written and totalled only when not null;
                    ' when it is null, i1 does not move, so the next value written lands in this
                    ' column.
                    If IsDBNull(rsTemp.Fields("opqty").Value) = False Then
                        tempstring(i1) = i.ar(rsTemp.Fields("opqty").Value, g.bc.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("opqty").Value), 2)
                        i1 = i1 + 1
                    End If
                    ' Same magnitude rule for qty1 as in the parameter layout; a null value leaves
                    ' the cell blank and still advances i1.
                    If IsDBNull(rsTemp.Fields("qty1").Value) = False Then
                        If rsTemp.Fields("qty1").Value > 0 Then
                            tempstring(i1) = i.ar(rsTemp.Fields("qty1").Value, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("qty1").Value), 2)
                            i1 = i1 + 1
                        Else
                            tempstring(i1) = i.ar(rsTemp.Fields("qty1").Value * -1, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("qty1").Value * -1), 2)
                            i1 = i1 + 1
                        End If
                    Else
                        tempstring(i1) = ""
                        i1 = i1 + 1
                    End If

                    ' A non-null clqty of zero or more fills the pending quantity and unit; a
                    ' negative non-null clqty fills neither. With filter 8, Price here divides
                    ' clamt by opqty.
                    If IsDBNull(rsTemp.Fields("clqty").Value) = False Then
                        If rsTemp.Fields("clqty").Value >= 0 Then
                            tempstring(i1) = i.ar(rsTemp.Fields("clqty").Value, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("clqty").Value), 2)
                            i1 = i1 + 1
                            tempstring(i1) = rsTemp.Fields("unit").Value
                            i1 = i1 + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            tempstring(i1) = h.g((rsTemp.Fields("clamt").Value / rsTemp.Fields("opqty").Value), 2)
                            i1 = i1 + 1
                        End If
                    Else
                        ' Reached when clqty is null. The unit is written only when it is not
                        ' null, and Price divides clamt by the negated opqty.
                        If IsDBNull(rsTemp.Fields("clqty").Value * -1) = False Then
                            tempstring(i1) = i.ar(rsTemp.Fields("clqty").Value * -1, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("clqty").Value * -1), 2)
                            i1 = i1 + 1
                        End If
                        If IsDBNull(rsTemp.Fields("unit").Value) = False Then
                            tempstring(i1) = rsTemp.Fields("unit").Value
                            i1 = i1 + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            tempstring(i1) = h.g((rsTemp.Fields("clamt").Value / (rsTemp.Fields("opqty").Value * -1)), 2)
                            i1 = i1 + 1
                        End If
                    End If
                    ' Amount uses the currency decimal places and its total rounds to two places,
                    ' as in the other layout.
                    If ReportFilters(8) = "Y" Then
                        tempstring(i1) = h.g(rsTemp.Fields("clamt").Value, g.ay.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("clamt").Value), 2)
                        i1 = i1 + 1
                    End If

                    i.av(MastList, tempstring, CLng(rsTemp.Fields("vchcode").Value), 1, 1, 1, 0)
                    ' Each branch declares its own ListViewItem; the Dim is scoped to that block.
                    Dim newlistview As New ListViewItem(tempstring)
                    ' Tag has the same vchcode;series;vchtype; form as in the parameter layout.
                    newlistview.Tag = rsTemp.Fields("Vchcode").Value & ";" & rsTemp.Fields("series").Value & ";" & rsTemp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(newlistview)
                Else
                    ' Later line of a voucher in the plain layout: the first three cells are blank
                    ' and the item name is written.
                    tempstring(0) = ""
                    i1 = 1
                    tempstring(i1) = ""
                    i1 = i1 + 1
                    tempstring(i1) = ""
                    i1 = i1 + 1
                    tempstring(i1) = rsTemp.Fields("Iname").Value
                    i1 = i1 + 1
                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(rsTemp.Fields("mcname").Value) = True Then
                            tempstring(i1) = ""
                            i1 = i1 + 1
                        Else
                            tempstring(i1) = rsTemp.Fields("mcname").Value
                            i1 = i1 + 1
                        End If
                    End If
                    ' Later lines write and total opqty without a null test, unlike the first line
                    ' of a voucher.
                    tempstring(i1) = i.ar(rsTemp.Fields("opqty").Value, g.bc.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                    Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("opqty").Value), 2)
                    i1 = i1 + 1

                    ' The qty1 handling matches the first line: magnitude shown and totalled, with
                    ' a blank cell for null.
                    If IsDBNull(rsTemp.Fields("qty1").Value) = False Then
                        If rsTemp.Fields("qty1").Value > 0 Then
                            tempstring(i1) = i.ar(rsTemp.Fields("qty1").Value, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("qty1").Value), 2)
                            i1 = i1 + 1
                        Else
                            tempstring(i1) = i.ar(rsTemp.Fields("qty1").Value * -1, g.bc.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("qty1").Value * -1), 2)
                            i1 = i1 + 1
                        End If
                    Else
                        tempstring(i1) = ""
                        i1 = i1 + 1
                    End If

                    ' Pending quantity is shown as a magnitude with its unit. Price divides clamt
                    ' by opqty when clqty is zero or more, and by the negated opqty when it is
                    ' negative.
                    If rsTemp.Fields("clqty").Value >= 0 Then
                        tempstring(i1) = i.ar(rsTemp.Fields("clqty").Value, g.bc.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("clqty").Value), 2)
                        i1 = i1 + 1
                        tempstring(i1) = rsTemp.Fields("unit").Value
                        i1 = i1 + 1
                        If ReportFilters(8) = "Y" Then
                            tempstring(i1) = h.g((rsTemp.Fields("clamt").Value / rsTemp.Fields("opqty").Value), 2)
                            i1 = i1 + 1
                        End If
                    Else
                        tempstring(i1) = i.ar(rsTemp.Fields("clqty").Value * -1, g.bc.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("clqty").Value * -1), 2)
                        i1 = i1 + 1
                        tempstring(i1) = rsTemp.Fields("unit").Value
                        i1 = i1 + 1
                        If ReportFilters(8) = "Y" Then
                            tempstring(i1) = h.g((rsTemp.Fields("clamt").Value / (rsTemp.Fields("opqty").Value * -1)), 2)
                            i1 = i1 + 1
                        End If
                    End If

                    ' The amount cell and its total follow the same rule as on the first line.
                    If ReportFilters(8) = "Y" Then
                        tempstring(i1) = h.g(rsTemp.Fields("clamt").Value, g.ay.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = h.g(CDbl(Throw_Total_Footer(i1)) + CDbl(rsTemp.Fields("clamt").Value), 2)
                        i1 = i1 + 1
                    End If

                    ' Continuation rows go through FillListValues and are added with the voucher
                    ' tag, as first lines are.
                    i.av(MastList, tempstring, CLng(rsTemp.Fields("vchcode").Value), 1, 1, 1, 0)
                    Dim newlistview As New ListViewItem(tempstring)
                    newlistview.Tag = rsTemp.Fields("Vchcode").Value & ";" & rsTemp.Fields("series").Value & ";" & rsTemp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(newlistview)
                End If

                ' Remembered for the next row's first-line test, in the same way as in the
                ' parameter layout.
                tmpMinCode = rsTemp.Fields("vchcode").Value
                rsTemp.MoveNext()
            Loop
        End If
        ' Hands the list and the collected column totals to ShowListTotal and keeps the array it
        ' returns in the caller's footer array. An abort jump skips this, because the exit label
        ' comes after it.
        Throw_Total_Footer = i.ax(MastList, Throw_Total_Footer)
' Shared exit for normal completion, the re-entry guard and row-loop aborts. It ends the list
' update, sets tmpentercnt and reportAbort, hides the progress bar and lets the form repaint.
EXIT_PROC1:
        ' Runs on every path that reaches the label, including the guard's early jump.
        MastList.EndUpdate()
        i.bkj.tmpentercnt = True
        ' Left True after every run, whether the load finished or was aborted.
        i.bkj.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
#Region "The one-letter names Old_loadDeliveryRentOut reaches its helpers by"
    ' g the settings and the query runner, h the figure format, f the SQL date, i the report
    ' steps and the report's own row counter.
    Private NotInheritable Class ReportServices
        ''' <summary>
        ''' Offers the lookups this report uses: series name to code and parameter code to display
        ''' name. The four fields are read from AppGlobals when a ReportServices is constructed.
        ''' </summary>
        Public ReadOnly [as] As MasterService = AppGlobals.MasterData
        ''' <summary>
        ''' Supplies CurrencyDecimalPlace for the Amount cell.
        ''' </summary>
        Public ReadOnly ay As ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ''' <summary>
        ''' Supplies QtyDecimal for quantity cells and the configured parameter count in
        ''' udtInvParameterDet.NumberofParameter, which both the column build and the row fill read.
        ''' </summary>
        Public ReadOnly bc As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ''' <summary>
        ''' Runs the SQL text through RunSqlQueryReturn and gives back the ADODB recordset the loops
        ''' read.
        ''' </summary>
        Public ReadOnly bq As ExecuteQuery = AppGlobals.QueryExecutor
    End Class
    Private NotInheritable Class FigureFormat
        ''' <summary>
        ''' Forwards both arguments to FormatAmount; decimals is a Double here and is passed on
        ''' unchanged.
        ''' </summary>
        Public Function g(ByVal amount As Double, ByVal decimals As Double) As String
            Return FormatAmount(amount, decimals)
        End Function
    End Class
    Private NotInheritable Class SqlDates
        ''' <summary>
        ''' Forwards to FormatDateLiteral. The load calls it with style 0 and no time part for every
        ''' date bound in both queries.
        ''' </summary>
        Public Function b(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
            Return FormatDateLiteral(value, style, includeTime)
        End Function
    End Class
    Private NotInheritable Class ReportSteps
        ''' <summary>
        ''' Gives the load tmpentercnt, reportAbort, TempSelectedAccount and Comp_CompanyDateType,
        ''' which it reads and sets.
        ''' </summary>
        Public ReadOnly bkj As StockValuationReport.ReportOptions = AppGlobals.Session
        ''' <summary>
        ''' Compared with bkj.Comp_CompanyDateType to choose FormatCompanyDate over the fixed
        ''' day-month-year format.
        ''' </summary>
        Public Const bkx As String = CompanyDateTypeAD
        ''' <summary>The row counter the progress bar is stepped by.</summary>
        Public bki As Long
        ''' <summary>
        ''' Collects the labels and the totals array as one ParamArray and hands them to
        ''' ClearReportLabels.
        ''' </summary>
        Public Sub ad(ByVal ParamArray Args() As Object)
            ClearReportLabels(Args)
        End Sub
        ''' <summary>
        ''' Passes the report key and the list to LoadColumnWidths.
        ''' </summary>
        Public Sub ai(ByVal ReportName As String, ByVal MastList As ListView)
            LoadColumnWidths(ReportName, MastList)
        End Sub
        ''' <summary>
        ''' Passes the list to ApplyListViewStyle.
        ''' </summary>
        Public Sub d(ByVal MastList As ListView)
            ApplyListViewStyle(MastList)
        End Sub
        ''' <summary>
        ''' Hands the list and the row array to FillListValues.
        ''' </summary>
        Public Sub av(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
            FillListValues(MastList, Cells)
        End Sub
        ''' <summary>
        ''' Returns the array ShowListTotal produces, and the load stores it back into the caller's
        ''' footer array.
        ''' </summary>
        Public Function ax(ByVal MastList As ListView, ByVal Totals() As String) As String()
            Return ShowListTotal(MastList, Totals)
        End Function
        ''' <summary>
        ''' Forwards to the same FormatAmount as FigureFormat.g, so both give the same text for the
        ''' same arguments.
        ''' </summary>
        Public Function ar(ByVal amount As Double, ByVal decimals As Double) As String
            Return FormatAmount(amount, decimals)
        End Function
        ''' <summary>
        ''' Forwards to FormatCompanyDate; the load calls it for both header dates and each voucher
        ''' date when the company date type matches bkx.
        ''' </summary>
        Public Function [as](ByVal value As Date) As String
            Return FormatCompanyDate(value)
        End Function
        ''' <summary>
        ''' Passes GroupNames to GroupCodeWithUnderGroup; its text is placed in front of -1 inside
        ''' the parentgrp IN list.
        ''' </summary>
        Public Function co(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
            Return GroupCodeWithUnderGroup(GroupNames)
        End Function
    End Class
#End Region
End Class
