' Builds the adjustment-details statement for one reference of one item and party by filling a
' ListView, its header labels and a running footer-totals array. The method reads its filters from
' positional slots of ReportFilters and turns them into one SQL query over vchitemref, run through
' QueryExecutor as an ADODB recordset. Each result row becomes one list row whose cells are
' written left to right through the cursor vslno, and each numeric cell is added to the
' Throw_Total_Footer entry with the same index. The caller's ReportReload flag, the RefreshReport
' check box and the shared AppGlobals.reportAbort flag decide whether a rebuild happens and how
' long the loop runs.
Imports ADODB
Imports ZendeTor
Imports System.Runtime.InteropServices.Marshal
Partial Public Class MixReport2
    ''' <summary>
    ''' Fills MastList with one row per adjustment voucher for the party, item and reference chosen
    ''' in ReportFilters, and keeps running column totals in Throw_Total_Footer. Filter slots used:
    ''' 0 party, 1 item, 2 "Y" for the MC named in 3, 4 ref code, 5 and 6 date range, 7 name
    ''' column, 8 unit, 9 amount switch.
    ''' </summary>
    Sub loadMaterialReceiptNoteStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with Comp_CompanyDateType to choose between regional date conversion and a
        ' fixed dd-MM-yyyy format, both for the header range and for every row date.
        Const AD As String = CompanyDateTypeAD
        Dim i As Integer
        ' When refresh is ticked and a load has already happened, the list is left as it is and
        ' only the end-of-report flags and progress bar are reset. Otherwise the report is rebuilt
        ' and ReportReload is set so the next refreshed call takes this short path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpEntercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' iAmt carries the adjustment amount worked out for the current row and is overwritten
            ' on every pass of the loop.
            ReportReload = True
            Dim iAmt As Double = 0
            Dim xamt As Double = 0
            LableHading.Text = "RGP Statement - Adjustment Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clearFields(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clearFields(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column order fixes the cell indices used below: 0 date, 1 party, 2 voucher, 3 qty, 4
            ' amount, then the adjustment quantity columns, an optional adjustment amount column,
            ' and remarks last. Throw_Total_Footer is indexed the same way.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            ' With unit "All" there are three adjustment quantity columns (main, alternate, sub)
            ' at indices 5 to 7. Any other unit gives a single column at index 5, which moves the
            ' later columns one place left.
            If ReportFilters.Item(8) = "All" Then
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If
            ' Slot 9 equal to "Y" adds the computed adjustment amount column. Without it the loop
            ' writes no cell for it, so Remarks moves up one index.
            If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            ' The header labels show the raw filter text: the unit, the item name, the date range,
            ' and the MC name or "All MCs".
            Lbl_Header2.Text = "Unit : " & ReportFilters(8)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            If Comp_CompanyDateType = AD Then
                Lbl_Header5.Text = "From : " + (as_ConvertToRegionalDate(CDate(ReportFilters(5)))) + " To : " + (as_ConvertToRegionalDate(CDate(ReportFilters(6))))
            Else
                Lbl_Header5.Text = "From : " + Format(CDate(ReportFilters(5)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If
            If ReportFilters.Item(2) = "Y" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(3)
            Else
                Lbl_Header3.Text = "All MCs"
            End If
            ' One reusable buffer of cell texts for the current row. The loop blanks indices 0 to
            ' 15 before filling it each time.
            Dim item(40) As String
            Dim vitem As ListViewItem
            Dim vslno As Integer
            Dim vchcode, tmCode, prvCode As Long
            vchcode = -1
            tmCode = -1
            prvCode = -1
            ' Common select list: the party name comes from whichever master1 column is named in
            ' slot 7, and the voucher series comes from tran1. The quantity and amount subqueries
            ' added next finish the list.
            Dim sSql As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,mccode,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            Dim objRs As ADODB.Recordset
            ' With a specific MC, every subquery and the outer filter use that MC's code. In the
            ' other branch the subqueries match ip.mccode to the outer row's mccode, so each row's
            ' totals are taken per the row's own MC.
            If ReportFilters.Item(2) = "Y" Then
                If ReportFilters.Item(8) = "All" Then
                    ' The *qty1 subqueries sum method-2 quantities of rectype 23 for the same
                    ' voucher (vchcode), excluding vchtype 4. A voucher with no such lines yields
                    ' NULL, which the loop uses to tell the two kinds of row apart.
                    sSql &= " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as mqty1,"
                    sSql &= " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as aqty1,"
                    sSql &= " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as sqty1,"

                    ' The t*qty1 subqueries are not tied to the row's voucher: they sum method-1,
                    ' vchtype-4 quantities over the whole reference, item, party and MC, so every
                    ' row gets the same reference totals.
                    sSql &= " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tmqty1,"
                    sSql &= " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as taqty1,"
                    sSql &= " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tsqty1"


                ElseIf ReportFilters.Item(8) = "Main" Then
                    ' For a single unit only that unit's column is summed, under the shared
                    ' aliases qty1 and tqty1, so the loop can read them without knowing which unit
                    ' was picked.
                    sSql &= " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as qty1,"
                    sSql &= " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tqty1"

                ElseIf ReportFilters.Item(8) = "Alternate" Then
                    sSql &= " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as qty1,"
                    sSql &= " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tqty1"

                ElseIf ReportFilters.Item(8) = "Sub" Then
                    sSql &= " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as qty1,"
                    sSql &= " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tqty1"
                End If
                ' amt is the reference-level total of method-1, vchtype-4 amounts, shared by all
                ' rows. It is later split across adjustment rows in proportion to quantity.
                sSql &= ",(select sum(amount) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & " and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as amt"
                ' The outer rows are restricted to the reference code in slot 4 (read through Val,
                ' so non-numeric text becomes 0), rectype 23, the inclusive date range in slots 5
                ' and 6, and the chosen item and party.
                sSql &= "  from vchitemref where refcode=" & Val(ReportFilters.Item(4)) & " and rectype in(23) and  dated>=" & SqlDateValue(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & SqlDateValue(CDate(ReportFilters.Item(6)), 0, False) & " and itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & ""
                sSql &= " and mccode=" & AppGlobals.MasterName2Code(ReportFilters.Item(3), eMasterType.MC) & ""


            Else
                ' No MC filter: the same subqueries as above, but correlated on the outer row's
                ' mccode instead of a fixed MC code.
                If ReportFilters.Item(8) = "All" Then
                    sSql &= " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as mqty1,"
                    sSql &= " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as aqty1,"
                    sSql &= " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as sqty1,"
                    sSql &= " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tmqty1,"
                    sSql &= " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as taqty1,"
                    sSql &= " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tsqty1"

                ElseIf ReportFilters.Item(8) = "Main" Then
                    sSql &= " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as qty1,"
                    sSql &= " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tqty1"

                ElseIf ReportFilters.Item(8) = "Alternate" Then
                    sSql &= " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as qty1,"
                    sSql &= " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tqty1"

                ElseIf ReportFilters.Item(8) = "Sub" Then
                    sSql &= " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=2) as qty1,"
                    sSql &= " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as tqty1"
                End If
                ' The amount total is also correlated on the outer row's MC, so rows of different
                ' MCs can carry different amt values.
                sSql &= ",(select sum(amount) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & Val(ReportFilters.Item(4)) & " and ip.itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and ip.partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & " and ip.method=1) as amt"
                ' Unlike the MC branch, no mccode condition is added here, so rows of all MCs are
                ' returned.
                sSql &= "  from vchitemref where refcode=" & Val(ReportFilters.Item(4)) & " and rectype in(23) and  dated>=" & SqlDateValue(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & SqlDateValue(CDate(ReportFilters.Item(6)), 0, False) & " and itemcode=" & AppGlobals.MasterName2Code(ReportFilters.Item(1), eMasterType.Item) & " and partycode=" & AppGlobals.MasterName2Code(ReportFilters.Item(0), eMasterType.PARTY) & ""

            End If
            ' Grouping on every non-aggregate column collapses repeated vchitemref lines of the
            ' same voucher, reference and MC into one row. The order puts rows in date order and
            ' then voucher order.
            sSql &= " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,mccode,partycode order by dated,vchcode,vchno,refcode"
            objRs = New ADODB.Recordset
            ' The Recordset created on the previous line is replaced by the one returned here.
            objRs = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            ' sQtyFld and sTotFld name the voucher-level and reference-level quantity columns for
            ' the chosen unit. With "All" the main-unit columns stand in for both.
            Dim sQtyFld As String = "qty1"
            Dim sTotFld As String = "tqty1"
            If ReportFilters.Item(8) = "All" Then
                sQtyFld = "mqty1"
                sTotFld = "tmqty1"
            End If

            i = 1
            ' The loop stops early when AppGlobals.reportAbort is True. Because this method itself
            ' sets the flag to True on exit, a new load only lists rows if the flag has been reset
            ' to False before the call.
            While objRs.EOF = False
                If AppGlobals.reportAbort Then Exit While
                ' Progress is the share of rows reached so far. For example, the 3rd of 8 rows
                ' gives 3/8*100 = 37.5, stored as an Integer, and the last row gives 100.
                PrgressBar.Value = (i / objRs.RecordCount) * 100
                i = i + 1
                item(0) = ""
                item(1) = ""
                item(2) = ""
                item(3) = ""
                item(4) = ""
                item(5) = ""
                item(6) = ""
                item(7) = ""
                item(8) = ""
                item(9) = ""
                item(10) = ""
                item(11) = ""
                item(12) = ""
                item(13) = ""
                item(14) = ""
                item(15) = ""
                ' vslno is the column cursor: each branch below must advance it by exactly the
                ' number of cells it owns, so that cell and footer indices stay aligned with the
                ' columns.
                vslno = 0
                If Comp_CompanyDateType = AD Then
                    item(vslno) = as_ConvertToRegionalDate(CDate(objRs.Fields("dated").Value))
                Else
                    item(vslno) = Format(objRs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                vslno = vslno + 1
                item(vslno) = CStr(objRs.Fields("pname").Value)
                vslno = vslno + 1
                ' The voucher cell joins the trimmed voucher number with the short name of its
                ' voucher type, separated by "/".
                item(vslno) = Trim(objRs.Fields("vchno").Value) + "/" + AppGlobals.Vchtype2ShortName(objRs.Fields("vchtype").Value)
                vslno = vslno + 1
                ' Rows with a voucher-level quantity leave Qty. and Amount (indices 3 and 4)
                ' blank. Both branches skip those two cells, and the negative case blanks them
                ' explicitly.
                If Not IsDBNull(objRs.Fields(sQtyFld).Value) Then
                    If CDbl(objRs.Fields(sQtyFld).Value) < 0 Then
                        item(vslno) = ""
                        vslno = vslno + 1
                        item(vslno) = ""
                        vslno = vslno + 1
                    Else
                        vslno = vslno + 2
                    End If
                Else
                    ' Rows whose voucher has no method-2 quantity show the reference total
                    ' quantity and amount in Qty. and Amount, and these values are added to the
                    ' footer.
                    item(vslno) = format_qty(objRs.Fields(sTotFld).Value, 2)
                    ' A footer cell that is empty or blank starts at 0. Every sum is stored back
                    ' as a text formatted to 2 decimals and converted again on the next addition.
                    If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                    Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + CDbl(objRs.Fields(sTotFld).Value), 2)
                    vslno = vslno + 1
                    item(vslno) = format_qty(objRs.Fields("Amt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                    Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + CDbl(objRs.Fields("Amt").Value), 2)
                    vslno = vslno + 1
                End If
                ' Adjustment quantities are shown with their sign reversed, so a stored -10
                ' appears as 10, and the reversed value is also what goes into the footer.
                If ReportFilters.Item(8) = "All" Then
                    If Not IsDBNull(objRs.Fields("mqty1").Value) Then
                        item(vslno) = format_qty(objRs.Fields("mqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                        Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + CDbl(objRs.Fields("mqty1").Value * (-1)), 2)
                        vslno = vslno + 1
                        item(vslno) = format_qty(objRs.Fields("aqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                        Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + CDbl(objRs.Fields("aqty1").Value * (-1)), 2)
                        vslno = vslno + 1
                        item(vslno) = format_qty(objRs.Fields("sqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                        Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + CDbl(objRs.Fields("sqty1").Value * (-1)), 2)
                        vslno = vslno + 1
                        ' The row's share of the reference amount is amt times the adjustment
                        ' quantity divided by the reference total quantity. For example, amt 1000,
                        ' tmqty1 50 and mqty1 -10 give iAmt = -200.
                        iAmt = objRs.Fields("amt").Value / objRs.Fields("tmqty1").Value * objRs.Fields("mqty1").Value
                    Else
                        ' Without an adjustment quantity, the three unit cells are left blank and
                        ' their footer entries are only initialised to 0 if empty, so the cursor
                        ' still moves past all three columns.
                        For k As Integer = 1 To 3
                            item(vslno) = ""
                            If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                            vslno = vslno + 1
                        Next
                        iAmt = 0
                    End If
                Else
                    If Not IsDBNull(objRs.Fields("qty1").Value) Then
                        item(vslno) = format_qty(objRs.Fields("qty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                        Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + CDbl(objRs.Fields("qty1").Value * (-1)), 2)
                        vslno = vslno + 1
                        ' Same proportional split as the All case, using the single unit's qty1
                        ' and tqty1.
                        iAmt = objRs.Fields("amt").Value / objRs.Fields("tqty1").Value * objRs.Fields("qty1").Value
                    Else
                        item(vslno) = ""
                        If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                        Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + 0, 2)
                        vslno = vslno + 1
                        iAmt = 0
                    End If
                End If
                ' This block writes a cell only when the Adj. Amt. column was added, which keeps
                ' the cursor in step with the columns.
                If ReportFilters.Item(9) = "Y" Then
                    ' A negative share is shown and totalled with its sign reversed, so -200
                    ' appears as 200. In the other branch the cell stays blank and iAmt is added
                    ' to the footer as it is.
                    If iAmt < 0 Then
                        item(vslno) = format_qty(iAmt * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                        Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + CDbl(iAmt * (-1)), 2)
                        vslno = vslno + 1
                    Else
                        item(vslno) = ""
                        If Len(Trim(Throw_Total_Footer(vslno))) = 0 Then Throw_Total_Footer(vslno) = 0
                        Throw_Total_Footer(vslno) = format_qty(Throw_Total_Footer(vslno) + iAmt, 2)
                        vslno = vslno + 1
                    End If
                End If
                ' The Remarks cell is always left empty.
                item(vslno) = ""
                vslno = vslno + 1
                ' The ListViewItem takes the whole buffer: cell 0 becomes the item text and the
                ' following cells its subitems, in column order.
                vitem = New ListViewItem(item)
                ' The tag stores vchcode, series and vchtype separated by semicolons, with a
                ' trailing semicolon.
                vitem.Tag = objRs.Fields("vchcode").Value & ";" & objRs.Fields("series").Value & ";" & objRs.Fields("vchtype").Value & ";"
                MastList.Items.Add(vitem)
                objRs.MoveNext()
            End While
            objRs.Close()
        End If

        ' Runs on both paths, so the list is set to detail view with grid lines and full-row
        ' selection even when the reload is skipped.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Column widths are applied under the key "MaterialReceiptNoteStatementdet" after the
        ' columns have been created.
        setLVWidth("MaterialReceiptNoteStatementdet", MastList)
        ' Both flags are left True on every exit. This is the state the refresh path also sets,
        ' and the row loop treats a True reportAbort as a request to stop.
        AppGlobals.tmpEntercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
