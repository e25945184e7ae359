' Builds a pending indent-wise purchase order statement for one item, one MC and one refcode
' within a date range, and shows it in the ListView passed in. Unless a refresh is being
' cancelled, the method clears the list, sets the header labels from ReportFilters and builds a
' two-part UNION ALL query over vchitemref rows with rectype 39: first the method=1 rows, then the
' method=2 rows. It runs the query through QueryExecutor and turns each record into one
' ListViewItem. While it adds rows, it keeps running column totals as formatted strings in
' Throw_Total_Footer. AppGlobals.reportAbort is checked before each row and set True at the end,
' and ReportReload records that a load has already happened.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 is both compared with the words ALL/GROUP/ONE/CATEGORY
    ''' for the header and converted to an item code for the query, 1 is the MC name, 5 the refcode,
    ''' 6 and 7 the from/to dates, 8 the unit mode (All, Main, Alternate or Sub) and 9 the amount
    ''' flag "Y". Throw_Total_Footer is indexed by the same column position as the cell it totals.
    ''' </summary>
    Public Sub loadIndentwiseStatementReportPrdOrddet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Li As ListViewItem
        Dim rsTemp As ADODB.Recordset

        ' When the refresh box is ticked and a load has already happened, the report is not
        ' rebuilt. This branch only raises the abort flags and hides the progress bar, then falls
        ' through to the shared tail at the end.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' Setting reportAbort makes a row loop that is still running leave at its per-row
            ' check.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint the hidden progress bar before control returns.
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with refresh ticked takes the cancel
            ' branch above.
            ReportReload = True
            LableHading.Text = "Pending Indent Wise Statement(Purc. Ord.) Details"
            ' Both items and columns are dropped because the set of columns depends on the unit
            ' mode and the amount flag of this call.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Gives frmt the header and footer labels and the footer totals array before this
            ' report writes its own header texts and totals into them.
            Call frmt(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Call frmt(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Cells are filled from Tstr by position, so the order of these Columns.Add calls
            ' decides which text appears under which header.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Bin Name", 330, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Center)
            ' Mode "All" shows unit, order quantity and adjusted quantity for each of the three
            ' units (nine columns); any other mode shows one set of three. With amount on, that is
            ' 5+9+1+1 = 16 columns for All and 5+3+1+1 = 10 otherwise.
            If ReportFilters(8) = "All" Then
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If
            ' The Amount column exists only when filter 9 is "Y", and Remarks is always the last
            ' column.
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            Lbl_Header2.Text = "Unit : " & ReportFilters(8) & ""
            ' If filter 0 matches none of these four words, Lbl_Header4 keeps whatever text it had
            ' after frmt.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters(2)
            End If
            Lbl_Header3.Text = "MC Name : " & ReportFilters(1)

            ' The company's date type decides whether the range is shown through ToAltDateString
            ' or as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header5.Text = "From : " & ToAltDateString(ReportFilters(6)) & " To : " & ToAltDateString(ReportFilters(7))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If


            ' Tstr holds the cells of one row, slots 0 to 40. AMrate, SMrate and MrqDrate hold
            ' amount per unit for the main, alternate and sub quantities of the latest row where
            ' that quantity was not negative.
            Dim Tstr(40) As String
            Dim tmpValue As Long = -1
            Dim tmpValue1 As Long = -1
            Dim SMrate As Double = 0
            Dim AMrate As Double = 0
            Dim MrqDrate As Double = 0
            Dim Strsql As String
            ' The outer SELECT reads a derived table v. Each row takes the MC name (mastertype
            ' 11), bin name (mastertype 130), party name and item name from master1, and the
            ' series from tran1. The item code comes from MasterName2Code(filter 0, 6), and that
            ' code and the other filter values are written into the SQL text.
            Strsql = "select * from(select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & ")as Iname,"
            ' These quantity subqueries use their own alias ip and filter only on constants (item,
            ' rectype 39, date range, MC, refcode, vchtype<>0, method=1), not on the outer row.
            ' Every row of this half therefore carries the same totals: two method-1 rows with
            ' Mainqty 10 and -4 both show recmqty1 = 6.
            If ReportFilters(8) = "All" Then
                'main
                Strsql = Strsql & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & ""
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=1 " & _
                                 " and ip.refcode=" & Val(ReportFilters(5)) & ")as recmqty1,"
                ' Unit names come from fields v1 (main), v4 (alternate) and v8 (sub) of the item's
                ' mastertype 6 record in master1.
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as munit, "

                Strsql = Strsql & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=1 " & _
                                 " and ip.refcode=" & Val(ReportFilters(5)) & ")as recaqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as aunit, "

                Strsql = Strsql & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=1 " & _
                                 " and ip.refcode=" & Val(ReportFilters(5)) & ")as recsqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(8) = "Main" Then
                Strsql = Strsql & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=1 " & _
                                 " and ip.refcode=" & Val(ReportFilters(5)) & ")as recqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Alternate" Then
                Strsql = Strsql & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "    and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=1 " & _
                                 " and ip.refcode=" & Val(ReportFilters(5)) & ")as recqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Sub" Then
                Strsql = Strsql & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=1 " & _
                                 " and ip.refcode=" & Val(ReportFilters(5)) & ")as recqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as unit "
            End If
            ' The amount sum uses the same filters as the quantities. Its leading comma joins it
            ' to the unit alias before it, which has no trailing comma.
            Strsql = Strsql & ",(select sum(amount) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "

            Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
            Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=1 " & _
                             " and ip.refcode=" & Val(ReportFilters(5)) & ")as recamt"
            ' The outer WHERE keeps only method=1 rows for the same item, MC, refcode and dates.
            ' GROUP BY merges rows that share voucher, reference, bin, MC and party keys into one
            ' report row.
            Strsql = Strsql & "  from vchitemref where method=1 and rectype = " & 39 & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and refcode=" & Val(ReportFilters(5)) & " "
            Strsql = Strsql & "  and dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  " & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6) & ""
            Strsql = Strsql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v"
            ' The second half repeats the first with method=2. UNION ALL needs both halves to have
            ' the same column count and order, so a column added to one half has to be added to
            ' the other.
            Strsql = Strsql & " union all "
            ' Same per-row columns as the first half, in the same order.
            Strsql = Strsql & " select * from(select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & ")as Iname,"
            If ReportFilters(8) = "All" Then
                'main
                Strsql = Strsql & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=2 " & _
                                 " and ip.refcode=" & Val(ReportFilters(5)) & ")as recmqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as munit, "

                Strsql = Strsql & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=2 " & _
                " and ip.refcode=" & Val(ReportFilters(5)) & ")as recaqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as aunit, "

                Strsql = Strsql & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=2 " & _
                " and ip.refcode=" & Val(ReportFilters(5)) & ")as recsqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(8) = "Main" Then
                Strsql = Strsql & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=2 " & _
                " and ip.refcode=" & Val(ReportFilters(5)) & ")as recqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Alternate" Then
                Strsql = Strsql & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=2 " & _
                " and ip.refcode=" & Val(ReportFilters(5)) & ")as recqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Sub" Then
                Strsql = Strsql & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "
                Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
                Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=2 " & _
                " and ip.refcode=" & Val(ReportFilters(5)) & ")as recqty1,"
                Strsql = Strsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and m.mastertype=6))as unit "
            End If
            Strsql = Strsql & ",(select sum(amount) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and ip.rectype = " & 39 & " "

            Strsql = Strsql & "  and ip.dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  "
            Strsql = Strsql & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and ip.vchtype<>0   and ip.method=2 " & _
                             " and ip.refcode=" & Val(ReportFilters(5)) & ")as recamt"
            ' Unlike the first half, this WHERE clause has no trailing space after the refcode
            ' value. The next fragment starts with spaces, so the text still parses.
            Strsql = Strsql & "  from vchitemref where method=2 and rectype = " & 39 & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6) & " and mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11) & " and refcode=" & Val(ReportFilters(5)) & ""
            Strsql = Strsql & "  and dated>=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and dated<=" & DateToSqlString(CDate(ReportFilters(7)), 0, False) & "  " & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6) & ""

            ' The ORDER BY applies to the whole union, ordering rows of both methods by item name,
            ' then refcode, then date.
            Strsql = Strsql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated"

            rsTemp = New ADODB.Recordset
            ' The recordset created on the line above is replaced by the one RunSqlQueryReturn
            ' returns.
            rsTemp = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
            Dim ReportRowNo As Integer
            ReportRowNo = 1
            Dim vchseries As Long = -1
            Dim vchvtype As Long = -1

            ' The loop stops at end of data or as soon as reportAbort is set. Rows already added
            ' stay in the list.
            While rsTemp.EOF = False
                If AppGlobals.reportAbort Then Exit While
                ' Progress is the row number over RecordCount times 100, assigned to an Integer
                ' property. For example, row 3 of 8 gives 37.5, which is stored as 38.
                PrgressBar.Value = (ReportRowNo / rsTemp.RecordCount) * 100
                ReportRowNo = ReportRowNo + 1
                ' Slots 0 to 15 are reset each row so a cell left unwritten does not keep the
                ' previous row's text. They cover every index the loop writes, 0 through 13 in the
                ' widest layout.
                Tstr(0) = ""
                Tstr(1) = ""
                Tstr(2) = ""
                Tstr(3) = ""
                Tstr(4) = ""
                Tstr(5) = ""
                Tstr(6) = ""
                Tstr(7) = ""
                Tstr(8) = ""
                Tstr(9) = ""
                Tstr(10) = ""
                Tstr(11) = ""
                Tstr(12) = ""
                Tstr(13) = ""
                Tstr(14) = ""
                Tstr(15) = ""
                ' i is the running column index. Every branch below advances it once per cell,
                ' even when it writes an empty string, so cells and footer totals stay lined up
                ' with the columns.
                Dim i As Integer = 0
                If AppGlobals.Comp_CompanyDateType = AltDateType Then
                    Tstr(i) = ToAltDateString(rsTemp.Fields("dated").Value)
                Else
                    Tstr(i) = Format(rsTemp.Fields("dated").Value, "dd-MM-yyyy")
                End If
                i = i + 1
                Tstr(i) = Trim(rsTemp.Fields("vchno").Value)
                i = i + 1
                Tstr(i) = MasterData.Vchtype2ShortName(rsTemp.Fields("vchtype").Value)
                i = i + 1
                Tstr(i) = rsTemp.Fields("Iname").Value
                i = i + 1
                ' In All mode each of the three units gets a unit name and then a pair of quantity
                ' cells, taking positions 4 to 12.
                If ReportFilters(8) = "All" Then
                    Tstr(i) = rsTemp.Fields("munit").Value
                    i = i + 1
                    ' A non-negative total goes in the order quantity cell. A negative one is
                    ' shown as a positive number in the adjusted cell, and the other cell of the
                    ' pair is left blank. For example, recmqty1 = -4 gives "" then "4.00", and the
                    ' adjusted footer rises by 4.
                    If rsTemp.Fields("recmqty1").Value >= 0 Then
                        ' The rate is amount over quantity and is only taken on the non-negative
                        ' path. For example, recamt 500 and recmqty1 10 give AMrate 50.
                        AMrate = rsTemp.Fields("recamt").Value / rsTemp.Fields("recmqty1").Value
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recmqty1").Value, 2)
                        ' A blank footer slot is seeded with 0 so CDbl can parse it. The total is
                        ' stored back as a two-decimal string and parsed again on the next row.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recmqty1").Value), 2)
                        i = i + 1
                    Else
                        Tstr(i) = ""
                        i = i + 1
                    End If

                    If rsTemp.Fields("recmqty1").Value < 0 Then
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recmqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recmqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Tstr(i) = ""
                        i = i + 1
                    End If

                    ' The alternate unit repeats the main unit's layout: name, then order and
                    ' adjusted cells at positions 7 to 9.
                    Tstr(i) = rsTemp.Fields("aunit").Value
                    i = i + 1
                    If rsTemp.Fields("recaqty1").Value >= 0 Then
                        ' SMrate is kept per row like AMrate, but only AMrate is used for the
                        ' amount cell.
                        SMrate = rsTemp.Fields("recamt").Value / rsTemp.Fields("recaqty1").Value
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recaqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recaqty1").Value), 2)
                        i = i + 1
                    Else
                        Tstr(i) = ""
                        i = i + 1
                    End If
                    If rsTemp.Fields("recaqty1").Value < 0 Then
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recaqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recaqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Tstr(i) = ""
                        i = i + 1
                    End If
                    ' The sub unit takes positions 10 to 12 the same way, with its rate in
                    ' MrqDrate.
                    Tstr(i) = rsTemp.Fields("sunit").Value
                    i = i + 1
                    If rsTemp.Fields("recsqty1").Value >= 0 Then
                        MrqDrate = rsTemp.Fields("recamt").Value / rsTemp.Fields("recsqty1").Value
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recsqty1").Value), 2)
                        i = i + 1
                    Else
                        Tstr(i) = ""
                        i = i + 1
                    End If
                    If rsTemp.Fields("recsqty1").Value < 0 Then
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recsqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recsqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Tstr(i) = ""
                        i = i + 1
                    End If
                Else
                    ' In single-unit mode the unit name and one order/adjusted pair take positions
                    ' 4 to 6, all read from the recqty1 and unit aliases.
                    Tstr(i) = rsTemp.Fields("unit").Value
                    i = i + 1
                    If rsTemp.Fields("recqty1").Value >= 0 Then
                        AMrate = rsTemp.Fields("recamt").Value / rsTemp.Fields("recqty1").Value
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recqty1").Value), 2)
                        i = i + 1
                    Else
                        Tstr(i) = ""
                        i = i + 1
                    End If
                    ' The same sign split as in All mode. For example, recqty1 = 7 fills the order
                    ' cell with "7.00" and leaves the adjusted cell blank.
                    If rsTemp.Fields("recqty1").Value < 0 Then
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Tstr(i) = ""
                        i = i + 1
                    End If
                End If
                ' The amount cell is the next position after the quantities: 7 in single-unit
                ' mode, 13 in All.
                If ReportFilters(9) = "Y" Then
                    ' A negative quantity is priced at AMrate, which still holds the rate from the
                    ' latest row with a non-negative quantity, or 0 if there was none. For
                    ' example, an earlier rate of 50 and recqty1 = -3 give 150.00. Otherwise the
                    ' summed recamt is shown as it is.
                    If rsTemp.Fields("recqty1").Value < 0 Then
                        Tstr(i) = FormatDecimals(AMrate * (rsTemp.Fields("recqty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(AMrate * (rsTemp.Fields("recqty1").Value * -1)), 2)
                        i = i + 1
                    Else
                        Tstr(i) = FormatDecimals(rsTemp.Fields("recamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimals(CDbl(Throw_Total_Footer(i)) + CDbl(rsTemp.Fields("recamt").Value), 2)
                        i = i + 1
                    End If
                End If

                ' The ListViewItem takes the whole Tstr array: the first element is the item text
                ' and each later element becomes a subitem.
                Li = New ListViewItem(Tstr)
                ' The Tag holds vchcode, series and vchtype separated and ended by semicolons, so
                ' splitting it on ";" gives a trailing empty piece.
                Li.Tag = rsTemp.Fields("vchcode").Value & ";" & rsTemp.Fields("series").Value & ";" & rsTemp.Fields("vchtype").Value & ";"
                MastList.Items.Add(Li)
                ' Advances to the next record. Forgetting it would leave the loop on the same
                ' record until an abort.
                rsTemp.MoveNext()
            End While
        End If
        ' This tail runs in both branches, so the list is always left in Details view with
        ' gridlines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True after every call, including a completed load.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the UI update the final list and the hidden progress bar before returning.
        Application.DoEvents()
    End Sub
End Class
