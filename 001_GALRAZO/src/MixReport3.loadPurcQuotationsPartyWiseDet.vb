' Builds a detail report for one quotation reference into a ListView. It checks the refresh flag,
' lays out columns by unit mode and price option, and runs a single SQL union built from the
' filter list. It then walks the result, adding one row per record and summing the totals into
' Throw_Total_Footer. ReportFilters is read by fixed index: 0 party, 1 reference text, 2 item, 3
' and 4 the date range, 5 the date field choice, 6 the unit mode, 7 the price option, 8 reference
' code, 9 record type, 10 and 11 MC and bin names. The column layout, the SQL column list and the
' row-filling code follow the same branches, so each cell and its footer slot land under the
' matching header. Method-1 rows show quoted quantities, and method-2 rows show adjusted
' quantities with a running pending balance; progress and abort state pass through the progress
' bar and the CompanyInfo flags.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System

Partial Public Class MixReport3

    ''' <summary>
    ''' Everything runs in one pass on the UI thread. ReportReload and the Throw_Total_Footer
    ''' elements are written back to the caller. ReportFilters must hold at least twelve entries,
    ''' since indexes 0 to 11 are read. Throw_Total_Footer must reach every column index the chosen
    ''' layout uses, up to index 22 when ALL mode shows all three unit blocks with prices.
    ''' </summary>
    Public Sub loadPurcQuotationsPartyWiseDet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RecTmp As ADODB.Recordset
        Dim mq As String
        Dim OpeningVchCode As Long
        Dim MchVchCode As Long
        Dim strsql1 As String
        Dim strsql2 As String
        Dim RefCodeValue As Long
        Dim RecTypeValue As Long
        ' ReportReload is set True below on every full run. So once a report has been built and
        ' the refresh box stays ticked, later calls only raise the done and abort flags, hide the
        ' progress bar and return. The caller must set ReportReload back to False to force a
        ' rebuild.
        If RefreshReport.Checked And ReportReload Then
            CompanyInfo.tmpentercnt = True : CompanyInfo.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents() : Exit Sub
        End If
        ' This is set before any other work, so the next call with the refresh box ticked takes
        ' the early exit above, even if this run later throws.
        ReportReload = True
        LableHading.Text = "Pending Purchase Quotation Details"

        ' Both items and columns are cleared because the column set depends on the filters and can
        ' differ from the previous run.
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

        ' Both calls pass the same labels and footer array. Header labels 2 to 5 are overwritten
        ' further down, and the footer array is the one the row loop accumulates into.
        setHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        setHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' These five columns are common to every layout and match the five cells each row writes
        ' first, at indexes 0 to 4.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

        ' In ALL mode each shown unit gets a block of unit, quantity, adjusted and pending
        ' columns, plus Price and Amount when filter 7 is Y. The alternate and sub blocks appear
        ' only when their InventorySettings decimal value is -1. With all three blocks and prices
        ' the list has 5 + 3 × 6 = 23 columns.
        If ReportFilters(6) = "ALL" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If


            If InventorySettings.AltQtyDecimal = -1 Then
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            If InventorySettings.SubUnitDecimal = -1 Then
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
        Else
            ' Any other unit mode shows one block. The SQL fills it from Mainqty, AltQty or SubQty
            ' under the generic names unit and qty1.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If


        ' The date range uses the company's alternate date form when that date type is set, and
        ' the dd-MM-yyyy pattern otherwise.
        If CompanyInfo.Comp_CompanyDateType = AltDateType Then
            Lbl_Header2.Text = "From : " & ToAltDate(CDate(ReportFilters(3))) & " To : " & ToAltDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' These headers show the bin, party and MC names exactly as given in the filters, not the
        ' codes the SQL uses.
        Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
        Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)


        ' Both values are parsed with the invariant culture and integer style, so text such as
        ' 12.5 or an empty entry raises ArgumentException before any SQL runs, while " -7 "
        ' passes. The SQL below concatenates the original filter text for indexes 8 and 9, not
        ' RefCodeValue or RecTypeValue.
        If Not Long.TryParse(Convert.ToString(ReportFilters(8)), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, RefCodeValue) OrElse Not Long.TryParse(Convert.ToString(ReportFilters(9)), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, RecTypeValue) Then
            Throw New ArgumentException("Reference code and record type must be whole numbers.")
        End If

        RecTmp = New ADODB.Recordset
        ' OpeningVchCode starts at 9. It becomes 0 when any method-1 row for this reference code
        ' exists, because the query returns only rows whose Openvch is 0. After this block it is
        ' therefore 0 or 9, and the two SQL branches below cover both values.
        OpeningVchCode = 9
        mq = "select *  from vchitemref where   refcode =" & ReportFilters(8) & " and Openvch =0 and Method =1 "
        RecTmp = QueryExecutor.RunSqlQueryReturn(mq, 1)
        If RecTmp.RecordCount > 0 Then
            OpeningVchCode = RecTmp.Fields("Openvch").Value
        End If
        RecTmp.Close()

        ' DispLInel holds one row's cells in 41 slots, 0 to 40. The loop blanks slots 0 to 37 for
        ' each row, which covers the 23 columns of the widest layout.
        Dim DispLInel(40) As String
        MchVchCode = -1

        ' strsql2 is the date condition appended inside the correlated subqueries on alias ip. It
        ' tests duedate when filter 5 is Due and the voucher date otherwise, with both bounds
        ' inclusive. The outer where clauses repeat the same choice on the unaliased table.
        If ReportFilters(5) = "Due" Then
            strsql2 = " and ip.duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False)
        Else
            strsql2 = " and ip.dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False)
        End If


        ' The report is one statement: an outer select over a derived table that unions method-1
        ' rows with method-2 rows. Each row gets its voucher series from tran1, and its item and
        ' party names from master1, through scalar subqueries keyed on the row's own codes.
        strsql1 = "select * from ( select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        strsql1 = strsql1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        ' When OpeningVchCode is nonzero, both halves are limited to the item, MC, bin and party
        ' named in the filters. MasterData.MasterName2Code turns those names into codes. The zero
        ' branch further down drops most of these limits.
        If OpeningVchCode <> 0 Then
            If ReportFilters(6) = "ALL" Then
                ' Quoted main quantity: the sum over method-1, vchtype 27 rows with the same item
                ' and reference as the outer row, limited to the date range and to the codes
                ' MasterData.MasterName2Code returns for ReportFilters(10) and (11). Here tlmqty1
                ' and pmqty1 are 0 only to keep the union's columns aligned.
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name takes two lookups. The item's master1 row with mastertype 6 holds
                ' a code in v1 for main, v4 for alternate or v8 for sub, and that code is looked
                ' up again in master1 for its name.
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                strsql1 = strsql1 & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes produce the same qty1, tlqty1, pqty1 and unit columns
                ' whatever the unit. The row code reads one set of names; only the summed column
                ' and the v1, v4 or v8 lookup change between Main, Alternate and Sub.
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as qty1,0 as tlqty1,0 as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as qty1,0 as tlqty1,0 as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as qty1,0 as tlqty1,0 as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the total method-1 amount for the item and reference, and tlamt is 0 in this
            ' half. In the loop, a method-1 row's price is this amount divided by its quoted
            ' quantity.
            strsql1 = strsql1 & " (select sum(amount) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as amt,0 as tlamt"
            If ReportFilters(5) = "Due" Then
                ' The first half lists only method-1 rows of voucher type 27 with the chosen
                ' record type, whose voucher or due date falls in the range.
                strsql1 = strsql1 & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(27)  and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                strsql1 = strsql1 & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(27)  and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            strsql1 = strsql1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            strsql1 = strsql1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' Each apostrophe in the reference text is doubled so the text stays inside its SQL
            ' literal; for example, AB'12 becomes 'AB''12'. Reference code and record type go in
            ' as raw text, checked only by the whole-number test above.
            strsql1 = strsql1 & " and refno = '" & Replace(Convert.ToString(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Grouping by every plain column merges rows that agree on all of them into one output
            ' row, and the scalar subqueries are evaluated for each resulting row.
            strsql1 = strsql1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype "
            ' UNION ALL keeps the rows of both halves, duplicates included, and pairs columns by
            ' position. Each unit-mode branch of the second half must therefore emit its columns
            ' in exactly the order of the first half's matching branch.
            strsql1 = strsql1 & " union all "
            strsql1 = strsql1 & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            strsql1 = strsql1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                ' For each method-2 row: mqty1 sums method-2 quantity within the same voucher, and
                ' tlmqty1 sums all method-1 quantity for the item and reference across vouchers.
                ' pmqty1 is the negated sum of every row of that voucher, whatever the method.
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as mqty1,"
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlmqty1,"
                strsql1 = strsql1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode" & strsql2 & ") as pmqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as aqty1,"
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlaqty1,"
                strsql1 = strsql1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode" & strsql2 & ") as paqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as sqty1,"
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlsqty1,"
                strsql1 = strsql1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode" & strsql2 & ") as psqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlqty1,"
                ' pqty1 in the single-unit branches carries no strsql2 condition, so it sums the
                ' voucher's rows over all dates.
                strsql1 = strsql1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlqty1,"
                strsql1 = strsql1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlqty1,"
                strsql1 = strsql1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt here is the negated method-2 amount of the same voucher. tlamt is the total
            ' method-1 amount for the item and reference, which the loop divides by the method-1
            ' quantity to get a rate.
            strsql1 = strsql1 & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as amt,"
            strsql1 = strsql1 & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlamt"
            If ReportFilters(5) = "Due" Then
                ' Unlike the first half, this where clause sets no voucher type, so method-2 rows
                ' of any type with the chosen record type qualify.
                strsql1 = strsql1 & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "  and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                strsql1 = strsql1 & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            strsql1 = strsql1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            strsql1 = strsql1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            strsql1 = strsql1 & " and refno = '" & Replace(Convert.ToString(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' This closes the derived table. No ORDER BY is given, so rows arrive in the
            ' database's order, and the running pending balance in the loop follows that order.
            strsql1 = strsql1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype ) As Vasi "

        ElseIf OpeningVchCode = 0 Then
            ' This branch runs only when OpeningVchCode is 0. Here both halves' where clauses
            ' match on reference number, reference code and the date range only, with no item, MC,
            ' bin or party condition.
            If UCase(ReportFilters(6)) = "ALL" Then
                ' With OpeningVchCode 0, these ALL-mode subqueries match only on item, reference
                ' code, method and date; they set no MC, bin or record type condition.
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where  ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                strsql1 = strsql1 & " (select sum(AltQty)from vchitemref as ip where  ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where  ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The Main and Alternate subqueries in this branch keep the voucher type 27 and
                ' record type conditions. Unlike the nonzero branch, they set no MC or bin
                ' condition.
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as qty1,0 as tlqty1,0 as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as qty1,0 as tlqty1,0 as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as qty1,0 as tlqty1,0 as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt in this branch still requires voucher type 27 and the record type, but not MC or
            ' bin.
            strsql1 = strsql1 & " (select sum(amount) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as amt,0 as tlamt"
            If ReportFilters(5) = "Due" Then
                ' This where clause keeps method 1, the record type and voucher type 27. Rows for
                ' every item quoted under the reference are therefore listed, not just the
                ' filtered item.
                strsql1 = strsql1 & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(27)  and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                strsql1 = strsql1 & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(27)  and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            strsql1 = strsql1 & " and refno = '" & Replace(Convert.ToString(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            strsql1 = strsql1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype "
            strsql1 = strsql1 & " union all "
            strsql1 = strsql1 & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            strsql1 = strsql1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' As in the nonzero branch, the three quantities are the per-voucher method-2 sum, the
            ' reference-wide method-1 sum and the negated per-voucher sum. In ALL mode they match
            ' on item and reference code only.
            If UCase(ReportFilters(6)) = "ALL" Then
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as mqty1,"
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlmqty1,"
                strsql1 = strsql1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode" & strsql2 & ") as pmqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as aqty1,"
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlaqty1,"
                strsql1 = strsql1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode" & strsql2 & ") as paqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as sqty1,"
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlsqty1,"
                strsql1 = strsql1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode" & strsql2 & ") as psqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype = " & ReportFilters(9) & "   and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                strsql1 = strsql1 & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype = " & ReportFilters(9) & "   and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlqty1,"
                strsql1 = strsql1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype = " & ReportFilters(9) & " and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype = " & ReportFilters(9) & "   and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                strsql1 = strsql1 & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype = " & ReportFilters(9) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlqty1,"
                strsql1 = strsql1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype = " & ReportFilters(9) & " and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                ' In this branch the Sub quantities do filter on the MC and bin codes, unlike Main
                ' and Alternate.
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                strsql1 = strsql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlqty1,"
                strsql1 = strsql1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                strsql1 = strsql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' Both amounts in this branch match on item, reference code, method and date only, so
            ' amounts under every record type, MC and bin are included.
            strsql1 = strsql1 & " (select sum(amount)*-1  from vchitemref as ip where ip.itemcode=vchitemref.itemcode and  ip.refcode=vchitemref.refcode  and ip.method=2 " & strsql2 & "  and ip.vchcode=vchitemref.vchcode) as amt,"
            strsql1 = strsql1 & " (select sum(amount) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and   ip.refcode=vchitemref.refcode  and ip.method=1 " & strsql2 & ") as tlamt"
            If ReportFilters(5) = "Due" Then
                ' This where clause has no record type or voucher type condition. Method-2 rows
                ' are kept by method, date range, reference number and reference code alone.
                strsql1 = strsql1 & "  from vchitemref where method=2 and  duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                strsql1 = strsql1 & "  from vchitemref where method=2  and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            strsql1 = strsql1 & " and refno = '" & Replace(Convert.ToString(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  "
            strsql1 = strsql1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype ) As Vasi "
        End If
        ' Total is a first-row flag for the single-unit running balance: it stays 0 until the
        ' first method-2 row sets it to 1.
        Dim Total As Double
        Total = 0

        ' TotalQty, ItemQty, ItemAQty and ItemSQty hold the running pending balances, and the
        ' TL...Qty values hold each row's method-1 total. TLTotalQty, TLTotalAQty and TLTotalSQty
        ' act as first-row flags like Total, and the P... values hold the intermediate sum. None
        ' is reset inside the loop, so each balance runs across every method-2 row of the result.
        Dim TotalQty, PTotalQty, TLQty As Double
        Dim ItemQty, TLItemQty, TLTotalQty, PItemQty As Double
        Dim ItemAQty, TLItemAQty, TLTotalAQty, PItemAQty As Double
        Dim ItemSQty, TLItemSQty, TLTotalSQty, PItemSQty As Double
        Dim CNCNT As Integer
        TotalQty = 0 : PTotalQty = 0 : TLQty = 0
        ItemQty = 0 : TLItemQty = 0 : TLTotalQty = 0 : PItemQty = 0
        ItemAQty = 0 : TLItemAQty = 0 : TLTotalAQty = 0 : PItemAQty = 0
        ItemSQty = 0 : TLItemSQty = 0 : TLTotalSQty = 0 : PItemSQty = 0
        Dim RecItemMove As New ADODB.Recordset
        Dim ds As ListViewItem
        ' reccnt is the 1-based position used for the progress bar. It is incremented right after
        ' the bar is updated.
        RecItemMove = QueryExecutor.RunSqlQueryReturn(strsql1, 1)
        reccnt = 1
        Do While RecItemMove.EOF = False
            ' reportAbort is tested before each row and is never set to False in this method. It
            ' must be False on entry for any row to be listed, and an abort keeps only the rows
            ' already added.
            If CompanyInfo.reportAbort = True Then Exit Sub
            ' The bar shows the share of rows reached. On row 3 of 12 it gets 3 / 12 × 100 = 25,
            ' and the last row gives 100.
            PrgressBar.Value = (reccnt / RecItemMove.RecordCount) * 100
            reccnt = reccnt + 1
            ' Each row starts from blank cells. Columns a branch skips by advancing CNCNT then
            ' show empty text rather than the previous row's value.
            DispLInel(0) = ""
            DispLInel(1) = ""
            DispLInel(2) = ""
            DispLInel(3) = ""
            DispLInel(4) = ""
            DispLInel(5) = ""
            DispLInel(6) = ""
            DispLInel(7) = ""
            DispLInel(8) = ""
            DispLInel(9) = ""
            DispLInel(10) = ""
            DispLInel(11) = ""
            DispLInel(12) = ""
            DispLInel(13) = ""
            DispLInel(14) = ""
            DispLInel(15) = ""
            DispLInel(16) = ""
            DispLInel(17) = ""
            DispLInel(18) = ""
            DispLInel(19) = ""
            DispLInel(20) = ""
            DispLInel(21) = ""
            DispLInel(22) = ""
            DispLInel(23) = ""
            DispLInel(24) = ""
            DispLInel(25) = ""
            DispLInel(26) = ""
            DispLInel(27) = ""
            DispLInel(28) = ""
            DispLInel(29) = ""
            DispLInel(30) = ""
            DispLInel(31) = ""
            DispLInel(32) = ""
            DispLInel(33) = ""
            DispLInel(34) = ""
            DispLInel(35) = ""
            DispLInel(36) = ""
            DispLInel(37) = ""

            ' CNCNT is the column cursor: each cell is written at CNCNT, then CNCNT advances. The
            ' matching Throw_Total_Footer slot uses the same index, which keeps header, cell and
            ' footer total aligned.
            CNCNT = 0

            ' Method-1 rows put the quoted quantity in the Qty column and leave Adj. and Pending
            ' blank. Method-2 rows leave Qty blank and fill Adj. and the running Pending balance.
            If RecItemMove.Fields("method").Value = 1 Then
                ' The amount is written back into the recordset field as its absolute value, so
                ' the price and amount below come out positive; for example, -500 becomes 500.
                If RecItemMove.Fields("amt").Value < 0 Then
                    RecItemMove.Fields("amt").Value = RecItemMove.Fields("amt").Value * -1
                End If

                DispLInel(CNCNT) = RecItemMove.Fields("refno").Value : CNCNT = CNCNT + 1

                If CompanyInfo.Comp_CompanyDateType = AltDateType Then
                    DispLInel(CNCNT) = ToAltDate(CDate(RecItemMove.Fields("dated").Value))
                Else
                    DispLInel(CNCNT) = Format(RecItemMove.Fields("dated").Value, "dd-MM-yyyy")
                End If
                CNCNT = CNCNT + 1
                ' A row with a negative voucher code shows its reference number as the voucher
                ' number; any other row shows vchno.
                If RecItemMove.Fields("vchcode").Value < 0 Then
                    DispLInel(CNCNT) = Trim(RecItemMove.Fields("refno").Value) : CNCNT = CNCNT + 1
                Else
                    DispLInel(CNCNT) = Trim(RecItemMove.Fields("vchno").Value) : CNCNT = CNCNT + 1
                End If
                DispLInel(CNCNT) = MasterData.Vchtype2ShortName(RecItemMove.Fields("vchtype").Value) : CNCNT = CNCNT + 1
                DispLInel(CNCNT) = RecItemMove.Fields("Iname").Value : CNCNT = CNCNT + 1

                If ReportFilters(6) = "ALL" Then
                    DispLInel(CNCNT) = RecItemMove.Fields("munit").Value : CNCNT = CNCNT + 1
                    ' Each footer slot follows one pattern. A blank slot is first set to 0, then
                    ' the row's value is added and the sum is stored as text with two decimals;
                    ' for example, 12.50 plus 7.25 becomes 19.75.
                    DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("mqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                    Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("mqty1").Value), 2)
                    CNCNT = CNCNT + 1
                    ' Adj. Qty and Pending Qty stay blank for a quoted row.
                    DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1
                    DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1

                    If ReportFilters(7) = "Y" Then
                        ' Price is the amount over the quoted quantity; for example, 500 / 20
                        ' gives 25.00. Only the Amount cell adds to a footer total, not the Price
                        ' cell.
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("amt").Value / RecItemMove.Fields("mqty1").Value, 2)
                        CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                        Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("amt").Value), 2)
                        CNCNT = CNCNT + 1
                    End If


                    If InventorySettings.AltQtyDecimal = -1 Then
                        DispLInel(CNCNT) = RecItemMove.Fields("aunit").Value : CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                        Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("aqty1").Value), 2)
                        CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1

                        If ReportFilters(7) = "Y" Then
                            ' The alternate and sub prices divide the same amt by that unit's
                            ' quantity. The same amount is therefore added once per shown unit
                            ' block, each time to that block's own Amount column.
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("amt").Value / RecItemMove.Fields("aqty1").Value, 2)
                            CNCNT = CNCNT + 1
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("amt").Value), 2)
                            CNCNT = CNCNT + 1
                        End If

                    End If
                    If InventorySettings.SubUnitDecimal = -1 Then
                        DispLInel(CNCNT) = RecItemMove.Fields("sunit").Value : CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                        Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("sqty1").Value), 2)
                        CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1

                        If ReportFilters(7) = "Y" Then
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("amt").Value / RecItemMove.Fields("sqty1").Value, 2)
                            CNCNT = CNCNT + 1
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("amt").Value), 2)
                            CNCNT = CNCNT + 1
                        End If

                    End If
                Else
                    ' The single-unit layout writes the same cell order as one ALL block: unit,
                    ' Qty, two blanks, then the optional price and amount.
                    DispLInel(CNCNT) = RecItemMove.Fields("unit").Value : CNCNT = CNCNT + 1
                    DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                    Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("qty1").Value), 2)
                    CNCNT = CNCNT + 1
                    DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1
                    DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1

                    If ReportFilters(7) = "Y" Then
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("amt").Value / RecItemMove.Fields("qty1").Value, 2)
                        CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                        Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("amt").Value), 2)
                        CNCNT = CNCNT + 1
                    End If
                End If

                ' The Tag packs vchcode, series and vchtype separated by semicolons, with a
                ' trailing semicolon. For example, voucher code 150, series 3 and type 27 give
                ' 150;3;27;.
                ds = New ListViewItem(DispLInel)
                ds.Tag = RecItemMove.Fields("vchcode").Value & ";" & RecItemMove.Fields("series").Value & ";" & RecItemMove.Fields("vchtype").Value & ";"
                MastList.Items.Add(ds)
            Else
                ' A present tlamt is turned positive in the recordset field, so the rates computed
                ' from it are positive. A null tlamt is left as it is.
                If IsDBNull(RecItemMove.Fields("tlamt").Value) = False Then
                    If (RecItemMove.Fields("tlamt").Value) < 0 Then RecItemMove.Fields("tlamt").Value = (RecItemMove.Fields("tlamt").Value) * -1
                End If

                DispLInel(CNCNT) = RecItemMove.Fields("refno").Value : CNCNT = CNCNT + 1
                ' Method-2 rows always format the date as dd-MM-yyyy, without the alternate date
                ' check used for method-1 rows.
                DispLInel(CNCNT) = Format(RecItemMove.Fields("dated").Value, "dd-MM-yyyy") : CNCNT = CNCNT + 1
                If RecItemMove.Fields("vchcode").Value < 0 Then
                    DispLInel(CNCNT) = Trim(RecItemMove.Fields("refno").Value) : CNCNT = CNCNT + 1
                Else
                    DispLInel(CNCNT) = Trim(RecItemMove.Fields("vchno").Value) : CNCNT = CNCNT + 1
                End If

                DispLInel(CNCNT) = MasterData.Vchtype2ShortName(RecItemMove.Fields("vchtype").Value) : CNCNT = CNCNT + 1
                DispLInel(CNCNT) = RecItemMove.Fields("Iname").Value : CNCNT = CNCNT + 1

                If ReportFilters(6) = "ALL" Then
                    DispLInel(CNCNT) = RecItemMove.Fields("munit").Value : CNCNT = CNCNT + 1
                    ' The Qty cell stays blank for an adjustment row. The adjusted quantity goes
                    ' to Adj. Qty as an absolute value, and that absolute value is what the footer
                    ' sums.
                    DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1
                    If RecItemMove.Fields("mqty1").Value < 0 Then
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                        Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("mqty1").Value * -1), 2)
                        CNCNT = CNCNT + 1
                    Else
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                        Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("mqty1").Value), 2)
                        CNCNT = CNCNT + 1
                    End If

                    ' A null method-1 total counts as 0 for the balance.
                    If IsDBNull(RecItemMove.Fields("tlmqty1").Value) Then
                        TLItemQty = 0
                    Else
                        TLItemQty = CDbl(RecItemMove.Fields("tlmqty1").Value)
                    End If
                    ' On the first method-2 row the balance starts at the method-1 total plus this
                    ' row's signed adjusted quantity. Later rows only add their adjusted quantity,
                    ' and their own tlmqty1 is ignored. For example, tlmqty1 100 and mqty1 -30
                    ' give 70, and a next row with mqty1 -20 gives 50.
                    If TLTotalQty = 0 Then
                        ItemQty = TLItemQty + RecItemMove.Fields("mqty1").Value
                        TLTotalQty = 1
                    Else
                        PItemQty = ItemQty + RecItemMove.Fields("mqty1").Value
                        ItemQty = PItemQty
                    End If
                    ' The pending cell shows the balance's absolute value. The signed value stays
                    ' in ItemQty for the next row and for the amount below.
                    If ItemQty < 0 Then
                        DispLInel(CNCNT) = FormatNum(ItemQty * -1, 2) : CNCNT = CNCNT + 1
                    Else
                        DispLInel(CNCNT) = FormatNum(ItemQty, 2) : CNCNT = CNCNT + 1
                    End If

                    ' Without a method-1 total no rate can be computed. Price and Amount are
                    ' skipped by moving the cursor two columns, which leaves them blank and keeps
                    ' later blocks aligned.
                    If ReportFilters(7) = "Y" AndAlso IsDBNull(RecItemMove.Fields("tlmqty1").Value) Then
                        CNCNT = CNCNT + 2
                    ElseIf ReportFilters(7) = "Y" Then
                        ' The rate is the method-1 amount over the method-1 quantity; for example,
                        ' 5000 / 100 gives 50.00.
                        DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlmqty1").Value, 2)
                        CNCNT = CNCNT + 1
                        ' The amount is that rate times the signed running balance; for example,
                        ' 50 × 70 = 3500.00, which is added to the Amount footer. A negative
                        ' balance gives a negative amount.
                        DispLInel(CNCNT) = FormatNum((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlmqty1").Value) * ItemQty, 2)
                        If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                        Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlmqty1").Value) * ItemQty), 2)
                        CNCNT = CNCNT + 1
                    End If


                    ' The alternate block repeats the main one with aqty1, tlaqty1, its own
                    ' balance ItemAQty and its own flag TLTotalAQty. Main, alternate and sub
                    ' balances therefore advance independently.
                    If InventorySettings.AltQtyDecimal = -1 Then
                        DispLInel(CNCNT) = RecItemMove.Fields("aunit").Value : CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1
                        If RecItemMove.Fields("aqty1").Value < 0 Then
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("aqty1").Value * -1), 2)
                            CNCNT = CNCNT + 1
                        Else
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("aqty1").Value), 2)
                            CNCNT = CNCNT + 1
                        End If

                        If IsDBNull(RecItemMove.Fields("tlaqty1").Value) Then
                            TLItemAQty = 0
                        Else
                            TLItemAQty = CDbl(RecItemMove.Fields("tlaqty1").Value)
                        End If
                        If TLTotalAQty = 0 Then
                            ItemAQty = TLItemAQty + RecItemMove.Fields("aqty1").Value
                            TLTotalAQty = 1
                        Else
                            PItemAQty = ItemAQty + RecItemMove.Fields("aqty1").Value
                            ItemAQty = PItemAQty
                        End If
                        If ItemAQty < 0 Then
                            DispLInel(CNCNT) = FormatNum(ItemAQty * -1, 2) : CNCNT = CNCNT + 1
                        Else
                            DispLInel(CNCNT) = FormatNum(ItemAQty, 2) : CNCNT = CNCNT + 1
                        End If

                        If ReportFilters(7) = "Y" AndAlso IsDBNull(RecItemMove.Fields("tlaqty1").Value) Then
                            CNCNT = CNCNT + 2
                        ElseIf ReportFilters(7) = "Y" Then
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlaqty1").Value, 2)
                            CNCNT = CNCNT + 1
                            DispLInel(CNCNT) = FormatNum((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlaqty1").Value) * ItemAQty, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlaqty1").Value) * ItemAQty), 2)
                            CNCNT = CNCNT + 1
                        End If

                    End If

                    ' The sub block mirrors the alternate one, using sqty1, tlsqty1, ItemSQty and
                    ' TLTotalSQty.
                    If InventorySettings.SubUnitDecimal = -1 Then
                        DispLInel(CNCNT) = RecItemMove.Fields("sunit").Value : CNCNT = CNCNT + 1
                        DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1
                        If RecItemMove.Fields("sqty1").Value < 0 Then
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("sqty1").Value * -1), 2)
                            CNCNT = CNCNT + 1
                        Else
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("sqty1").Value), 2)
                            CNCNT = CNCNT + 1
                        End If

                        If IsDBNull(RecItemMove.Fields("tlsqty1").Value) Then
                            TLItemSQty = 0
                        Else
                            TLItemSQty = CDbl(RecItemMove.Fields("tlsqty1").Value)
                        End If
                        If TLTotalSQty = 0 Then
                            ItemSQty = TLItemSQty + RecItemMove.Fields("sqty1").Value
                            TLTotalSQty = 1
                        Else
                            PItemSQty = ItemSQty + RecItemMove.Fields("sqty1").Value
                            ItemSQty = PItemSQty
                        End If
                        If ItemSQty < 0 Then
                            DispLInel(CNCNT) = FormatNum(ItemSQty * -1, 2) : CNCNT = CNCNT + 1
                        Else
                            DispLInel(CNCNT) = FormatNum(ItemSQty, 2) : CNCNT = CNCNT + 1
                        End If

                        If ReportFilters(7) = "Y" AndAlso IsDBNull(RecItemMove.Fields("tlsqty1").Value) Then
                            CNCNT = CNCNT + 2
                        ElseIf ReportFilters(7) = "Y" Then
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlsqty1").Value, 2)
                            CNCNT = CNCNT + 1
                            DispLInel(CNCNT) = FormatNum((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlsqty1").Value) * ItemSQty, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlsqty1").Value) * ItemSQty), 2)
                            CNCNT = CNCNT + 1
                        End If

                    End If
                Else
                    ' In single-unit mode a null unit or qty1 leaves the cell blank but still
                    ' advances the cursor, so later cells keep their columns. A null qty1 also
                    ' adds nothing to the footer or to the balance.
                    If Not IsDBNull(RecItemMove.Fields("unit").Value) Then
                        DispLInel(CNCNT) = RecItemMove.Fields("unit").Value
                    End If
                    CNCNT = CNCNT + 1
                    DispLInel(CNCNT) = "" : CNCNT = CNCNT + 1
                    If Not IsDBNull(RecItemMove.Fields("qty1").Value) Then
                        If RecItemMove.Fields("qty1").Value < 0 Then
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("qty1").Value * -1), 2)
                            CNCNT = CNCNT + 1
                        Else
                            DispLInel(CNCNT) = FormatNum(RecItemMove.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                            Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl(RecItemMove.Fields("qty1").Value), 2)
                            CNCNT = CNCNT + 1
                        End If
                    Else
                        CNCNT = CNCNT + 1
                    End If

                    If IsDBNull(RecItemMove.Fields("tlqty1").Value) Then
                        TLQty = 0
                    Else
                        TLQty = CDbl(RecItemMove.Fields("tlqty1").Value)
                    End If
                    ' The first method-2 row seeds TotalQty with tlqty1 plus qty1, and later rows
                    ' add qty1 through PTotalQty. For example, tlqty1 40 and qty1 -15 give 25, and
                    ' a next qty1 of -5 gives 20.
                    If Total = 0 Then
                        If Not IsDBNull(RecItemMove.Fields("qty1").Value) Then
                            TotalQty = TLQty + RecItemMove.Fields("qty1").Value
                        End If
                        Total = 1
                    Else
                        If Not IsDBNull(RecItemMove.Fields("qty1").Value) Then
                            PTotalQty = TotalQty + RecItemMove.Fields("qty1").Value
                        End If
                        TotalQty = PTotalQty
                    End If
                    ' The pending cell shows TotalQty's absolute value, while TotalQty keeps its
                    ' sign for the next row and for the amount.
                    If TotalQty < 0 Then
                        DispLInel(CNCNT) = FormatNum(TotalQty * -1, 2) : CNCNT = CNCNT + 1
                    Else
                        DispLInel(CNCNT) = FormatNum(TotalQty, 2) : CNCNT = CNCNT + 1
                    End If

                    If ReportFilters(7) = "Y" AndAlso IsDBNull(RecItemMove.Fields("tlqty1").Value) Then
                        CNCNT = CNCNT + 2
                    ElseIf ReportFilters(7) = "Y" Then
                        DispLInel(CNCNT) = FormatNum((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlqty1").Value), 2)
                        CNCNT = CNCNT + 1

                        ' The amount is the method-1 rate times the signed TotalQty; for example,
                        ' a rate of 12 with a balance of 20 gives 240.00, added to the Amount
                        ' footer.
                        DispLInel(CNCNT) = FormatNum((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlqty1").Value) * TotalQty, 2)
                        If Len(Trim(Throw_Total_Footer(CNCNT))) = 0 Then Throw_Total_Footer(CNCNT) = 0
                        Throw_Total_Footer(CNCNT) = FormatNum(CDbl(Throw_Total_Footer(CNCNT)) + CDbl((RecItemMove.Fields("tlamt").Value / RecItemMove.Fields("tlqty1").Value) * TotalQty), 2)
                        CNCNT = CNCNT + 1
                    End If
                End If
                ' Adjustment rows carry the same vchcode;series;vchtype; tag format as quoted
                ' rows.
                ds = New ListViewItem(DispLInel)
                ds.Tag = RecItemMove.Fields("vchcode").Value & ";" & RecItemMove.Fields("series").Value & ";" & RecItemMove.Fields("vchtype").Value & ";"
                MastList.Items.Add(ds)
            End If
            RecItemMove.MoveNext()
        Loop
        RecItemMove.Close()
        ' The view, grid lines and full-row selection are set only after every row has been added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Normal completion raises the same flags as the early exit, so reportAbort ends True and
        ' must be cleared before the next run can list rows.
        CompanyInfo.tmpentercnt = True : CompanyInfo.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
