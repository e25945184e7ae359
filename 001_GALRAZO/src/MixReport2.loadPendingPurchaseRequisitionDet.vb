' Builds one pending-quantity ledger in a ListView for a single reference (reference number plus
' reference code), item, MC and bin, over a date range. The method lays out the columns from the
' unit and price filters, then builds one SQL statement that unions the method-1 rows with the
' method-2 rows. It walks the recordset in date order, writing one list row per voucher.
' Per-column footer totals go into the caller's Throw_Total_Footer array, and running pending
' balances are kept in local accumulators. The refresh checkbox and ReportReload flag decide
' whether a call rebuilds the list or only closes the progress state.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 reference number, 1 item name, 2 and 3 from and to
    ''' dates, 4 "Due" to filter on due date (anything else filters on voucher date), 5 unit mode
    ''' ("ALL", "Main", "Alternate" or "Sub"), 6 "Y" to add price and amount columns, 7 reference
    ''' code, 9 MC name, 10 bin name. ReportReload is passed ByRef because the method sets it and
    ''' the caller keeps the new value for the next call.
    ''' </summary>
    Sub loadPendingPurchaseRequisitionDet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A local copy of CompanyDateTypeAD, compared with the company's date type to choose
        ' between ConvDateG2N and plain dd-MM-yyyy formatting for headers and rows.
        Const BSDate As String = CompanyDateTypeAD
        Dim abc As Integer
        Dim Throw_Fields() As String
        Dim LVitem As ListViewItem
        Dim FC As Integer
        Dim FD As Long
        Dim TSql As String
        ' These doubles hold the running pending balances and their first-row flags: SMQty/SMQty1
        ' for the main unit, LQty1/LQty for the alternate unit, AQty/AQty1 for the sub unit and
        ' SQty/SQty1 for the single-unit modes. The S-prefixed ones are scratch values for the
        ' seed and the step.
        Dim SQty, SQty1, SSQty, SSQty1, AQty, AQty1, SAQty, SAQty1 As Double
        Dim SMQty, SMQty1 As Double
        Dim LQty, LQty1, SLQty As Double
        Dim SSLQty As Double
        Dim SSQty2 As Double
        Dim SSQty3 As Double
        ' Holds the unioned query result; the loop reads it row by row and also writes the flipped
        ' quantity back into its fields.
        Dim rsMRSqty As ADODB.Recordset
        Dim RefCodeSql As String

        ' With the refresh box ticked, a call made after a load has already happened (ReportReload
        ' True) does not query again. It only raises the abort and enter flags and hides the
        ' progress bar, then falls through to the list-style settings at the end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the rebuild so the next call, if the refresh box is ticked, takes the
            ' short branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Pending Purchase Requisition Details"
            ' Items and columns are both cleared because the column set depends on filters 5 and 6
            ' and may differ from the last run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' loadheader fills the header and footer labels and receives Throw_Total_Footer, which
            ' the row loop later adds into by column index.
            loadheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Call loadheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first five columns (reference, date, voucher number, type, party) are shared by
            ' every mode. The row loop fills them at indexes 0 to 4 in this same order.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "ALL" mode each of the three units gets its own group of unit, ordered, adjusted
            ' and pending columns. Optional price and amount columns follow each group, so with
            ' filter 6 = "Y" the row has 5 + 3 × 6 = 23 columns. Without it the row has 5 + 3 × 4
            ' = 17.
            If ReportFilters.Item(5) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' The price and amount columns are inserted inside each unit group, not at the
                ' end. The row loop must advance FC past them in the same place, or later values
                ' land under the wrong header.
                If ReportFilters.Item(6) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(6) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(6) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any unit mode other than "ALL" shows a single unit group. The SQL below chooses
                ' which quantity field ("Main", "Alternate" or "Sub") feeds it through the shared
                ' aliases qty1 and unit. A mode value outside those three adds no quantity columns
                ' to the SQL, and the later qty1 reads would then find no such field.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(6) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The header shows the same range that the SQL filters on, in the company's date
            ' style; CDate throws if either filter text is not a date.
            If AppGlobals.Comp_CompanyDateType = BSDate Then
                Lbl_Header2.Text = "From : " + ConvDateG2N(CDate(ReportFilters.Item(2))) + " To : " + ConvDateG2N(CDate(ReportFilters.Item(3)))
            Else
                Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If
            ' These headers echo the bin, item and MC names from filters 10, 1 and 9. The same
            ' names are turned into codes for the SQL, so the header and the data agree.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(10)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(9)

            ' Throw_Fields gets 41 slots. The widest layout uses 23, and the loop blanks slots 0
            ' to 37 before each row, so unused trailing slots stay empty strings.
            ReDim Throw_Fields(40)
            FD = -1
            ' The reference code goes through CLng and back to text before it is spliced unquoted
            ' into the SQL. Non-numeric filter text fails here with a conversion error, not in the
            ' query.
            RefCodeSql = CStr(CLng(ReportFilters.Item(7)))

            ' First half of the union: the method-1 rows. The shared leading columns are the
            ' grouped keys plus correlated lookups for the series code from tran1, and for the
            ' item and party names from master1.
            TSql = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname," & _
                  "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' In "ALL" mode the method-1 half returns a summed quantity for each unit (mqty1,
            ' aqty1, sqty1) and literal zeros for tl* and p*. Those zeros exist only so this half
            ' has the same column count and order as the method-2 half; a UNION ALL needs both
            ' halves to match position by position.
            If ReportFilters.Item(5) = "ALL" Then
                TSql = TSql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1," & _
                                                   "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, " & _
                                                   " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1," & _
                                                   "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, " & _
                                                   " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1," & _
                                                   "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters.Item(5) = "Main" Then
                ' The single-unit modes use the aliases qty1, tlqty1, pqty1 and unit, whatever the
                ' unit, so the row loop can read the same field names for "Main", "Alternate" and
                ' "Sub".
                TSql = TSql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1," & _
                                                   "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(5) = "Alternate" Then
                TSql = TSql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1," & _
                                                   "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(5) = "Sub" Then
                TSql = TSql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1," & _
                                                   "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' The method-1 amount has no voucher filter in its subquery. Like the quantities, it
            ' sums every method-1, vchtype 32 row for the same reference code, item, MC and bin.
            ' For example, two such vouchers of amount 500 and 300 both show 800.
            TSql = TSql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as amt,0 as tlamt"

            ' Filter 4 decides which date column bounds both halves: duedate when it is "Due",
            ' otherwise dated. Both ends are inclusive. FormatDateLiteral turns the filter dates
            ' into SQL literals.
            If ReportFilters.Item(4) = "Due" Then
                TSql = TSql & "  from vchitemref where  method=1 and rectype = vchitemref.refcode " & " and vchtype in(32) "
                TSql = TSql & "  and duedate>=" & FormatDateLiteral(CDate(ReportFilters.Item(2))) & "  and duedate<=" & FormatDateLiteral(CDate(ReportFilters.Item(3))) & ""
            Else
                TSql = TSql & "  from vchitemref where  method=1 and rectype = vchitemref.refcode " & " and vchtype in(32)  "
                TSql = TSql & "  and dated>=" & FormatDateLiteral(CDate(ReportFilters.Item(2))) & "  and dated<=" & FormatDateLiteral(CDate(ReportFilters.Item(3))) & ""
            End If
            ' Item, MC and bin names are converted to codes with MasterName2Code and compared as
            ' numbers. The same three codes are repeated inside each subquery, so the totals cover
            ' the same slice as the outer rows.
            TSql = TSql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6) & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & " "
            ' The reference number is the only quoted text value. Each apostrophe in it is
            ' doubled, so a value like O'Neil becomes O''Neil inside the literal.
            TSql = TSql & " and refno = '" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' and refcode = " & RefCodeSql & "  and rectype = vchitemref.refcode"

            ' Grouping includes vchcode, so each voucher under the reference gives one row. The
            ' subqueries then fill in the summed values for that row.
            TSql = TSql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"

            ' UNION ALL keeps duplicate rows. An order row and an adjustment row with the same
            ' keys both appear, which differ anyway by the method column.
            TSql = TSql & " union all "
            ' Second half: the method-2 rows, with the same leading columns as the first half so
            ' the union lines up.
            TSql = TSql & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname," & _
                   "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(5) = "ALL" Then
                ' For each unit, the method-2 half returns three values. The first is the negated
                ' sum of method-2 quantity for this voucher only (ip.vchcode matches). The second
                ' is the method-1, vchtype 32 total for the whole reference (tl*). The third is an
                ' all-method sum for this voucher (p*). The row loop seeds and steps the running
                ' balance from the first two.
                TSql = TSql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=2) as mqty1," & _
                                                   " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlmqty1," & _
                                                   " (select sum(Mainqty) from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & ") as pmqty1," & _
                                                   "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, " & _
                                                   " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=2) as aqty1," & _
                                                   " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlaqty1," & _
                                                   " (select sum(AltQty) from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & ") as paqty1," & _
                                                   "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, " & _
                                                   " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=2) as sqty1," & _
                                                   " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlsqty1," & _
                                                   " (select sum(SubQty) from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & ") as psqty1," & _
                                                   "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters.Item(5) = "Main" Then
                ' The single-unit version of the same three values, under the aliases qty1, tlqty1
                ' and pqty1, plus the unit name from the item's v1 field for "Main".
                TSql = TSql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=2) as qty1," & _
                                                   " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlqty1," & _
                                                   " (select sum(Mainqty) from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & ") as pqty1," & _
                                                   "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(5) = "Alternate" Then
                TSql = TSql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=2) as qty1," & _
                                                   " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlqty1," & _
                                                   " (select sum(AltQty) from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & ") as pqty1," & _
                                                   "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(5) = "Sub" Then
                TSql = TSql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=2) as qty1," & _
                                                   " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlqty1," & _
                                                   " (select sum(SubQty) from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & ") as pqty1," & _
                                                   "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' The method-2 half returns amt as the negated amount of this voucher's method-2 rows,
            ' and tlamt as the method-1 amount total. The row loop divides tlamt by the tl*
            ' quantity to get the rate it prices adjustments at.
            TSql = TSql & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=2) as amt," & _
                                                   " (select sum(amount) from vchitemref as ip where ip.vchtype in(32) " & " and ip.rectype = vchitemref.refcode " & " and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & "  and ip.vchtype<>0    " & " and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlamt"
            ' The method-2 outer filter has no vchtype restriction, while the method-1 half keeps
            ' only vchtype 32. Adjustments from any voucher type that carries this reference can
            ' appear.
            If ReportFilters.Item(4) = "Due" Then
                TSql = TSql & "  from vchitemref where method=2 and rectype = vchitemref.refcode "
                TSql = TSql & "  and duedate>=" & FormatDateLiteral(CDate(ReportFilters.Item(2))) & "  and duedate<=" & FormatDateLiteral(CDate(ReportFilters.Item(3))) & ""
            Else
                TSql = TSql & "  from vchitemref where method=2 and  rectype = vchitemref.refcode  "
                TSql = TSql & "  and dated>=" & FormatDateLiteral(CDate(ReportFilters.Item(2))) & "  and dated<=" & FormatDateLiteral(CDate(ReportFilters.Item(3))) & ""
            End If
            ' Item, MC and bin codes are matched again here, because the second half has its own
            ' WHERE clause.
            TSql = TSql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6) & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(9), 11) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 130) & " "
            TSql = TSql & " and refno = '" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' and refcode = " & RefCodeSql & "  and rectype = vchitemref.refcode"

            ' The final ORDER BY sorts by date, then reference number, then method. On a shared
            ' date the method-1 row comes before the method-2 rows, and the running balance below
            ' relies on that order.
            TSql = TSql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            ' All running balances and first-row flags start at zero on each rebuild. Balances
            ' carry from row to row within one call but not between calls.
            SQty = 0
            SQty1 = 0
            SSQty = 0
            SSQty1 = 0
            SMQty = 0
            SMQty1 = 0
            SLQty = 0
            SSLQty = 0
            LQty1 = 0
            LQty = 0
            SSQty2 = 0
            SSQty3 = 0
            AQty = 0
            AQty1 = 0
            SAQty = 0
            SAQty1 = 0
            rsMRSqty = New ADODB.Recordset
            ' The query runs through QueryExecutor.RunSqlQueryReturn with mode 1, and its result
            ' replaces the empty Recordset created on the line before.
            rsMRSqty = QueryExecutor.RunSqlQueryReturn(TSql, 1)

            ' abc counts rows from 1, so the progress value reaches 100 on the last row of the
            ' recordset.
            abc = 1
            With rsMRSqty
                Do While Not .EOF
                    ' reportAbort is checked before each row, so a set flag stops the loop between
                    ' rows. Rows already added stay in the list.
                    If AppGlobals.reportAbort = True Then Exit Do

                    ' This divides by RecordCount. With, say, 40 rows, row 10 sets the bar to 25.
                    PrgressBar.Value = (abc / .RecordCount) * 100
                    abc = abc + 1
                    ' The array is reused for every row, and the cells differ by method and mode.
                    ' Clearing slots 0 to 37 stops values from an earlier row showing up in cells
                    ' that this row leaves unset.
                    Throw_Fields(0) = ""
                    Throw_Fields(1) = ""
                    Throw_Fields(2) = ""
                    Throw_Fields(3) = ""
                    Throw_Fields(4) = ""
                    Throw_Fields(5) = ""
                    Throw_Fields(6) = ""
                    Throw_Fields(7) = ""
                    Throw_Fields(8) = ""
                    Throw_Fields(9) = ""
                    Throw_Fields(10) = ""
                    Throw_Fields(11) = ""
                    Throw_Fields(12) = ""
                    Throw_Fields(13) = ""
                    Throw_Fields(14) = ""
                    Throw_Fields(15) = ""
                    Throw_Fields(16) = ""
                    Throw_Fields(17) = ""
                    Throw_Fields(18) = ""
                    Throw_Fields(19) = ""
                    Throw_Fields(20) = ""
                    Throw_Fields(21) = ""
                    Throw_Fields(22) = ""
                    Throw_Fields(23) = ""
                    Throw_Fields(24) = ""
                    Throw_Fields(25) = ""
                    Throw_Fields(26) = ""
                    Throw_Fields(27) = ""
                    Throw_Fields(28) = ""
                    Throw_Fields(29) = ""
                    Throw_Fields(30) = ""
                    Throw_Fields(31) = ""
                    Throw_Fields(32) = ""
                    Throw_Fields(33) = ""
                    Throw_Fields(34) = ""
                    Throw_Fields(35) = ""
                    Throw_Fields(36) = ""
                    Throw_Fields(37) = ""

                    ' FC is the column cursor. It must be advanced in exactly the order the
                    ' columns were added, including the optional price and amount pairs.
                    FC = 0
                    ' Method-1 rows fill the ordered column and leave the adjusted and pending
                    ' columns blank. Method-2 rows fill the adjusted and pending columns and leave
                    ' the ordered column blank.
                    If .Fields("method").Value = 1 Then

                        ' The five shared columns are written in header order: reference number,
                        ' date in the company's format, trimmed voucher number, short voucher-type
                        ' name from Vchtype2ShortName, and party name.
                        Throw_Fields(FC) = .Fields("refno").Value
                        FC = FC + 1
                        If AppGlobals.Comp_CompanyDateType = BSDate Then
                            Throw_Fields(FC) = ConvDateG2N(CDate(.Fields("dated").Value))
                        Else
                            Throw_Fields(FC) = Format(.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        FC = FC + 1
                        Throw_Fields(FC) = Trim(.Fields("vchno").Value)

                        FC = FC + 1
                        Throw_Fields(FC) = MasterData.Vchtype2ShortName(.Fields("vchtype").Value)

                        FC = FC + 1
                        Throw_Fields(FC) = .Fields("pname").Value


                        FC = FC + 1
                        ' In "ALL" mode the main, alternate and sub groups are written one after
                        ' another. Each group has unit name, ordered quantity, blank adjusted,
                        ' blank pending, and then optional price and amount.
                        If ReportFilters.Item(5) = "ALL" Then
                            Throw_Fields(FC) = .Fields("munit").Value
                            FC = FC + 1
                            ' Each ordered quantity is also added to the footer slot with the same
                            ' index, so footer slot FC totals the column it sits under.
                            Throw_Fields(FC) = FormatValue(.Fields("mqty1").Value, 2)
                            ' A footer slot that is empty or blank is set to 0 first, because CDbl
                            ' cannot convert an empty string. A slot already holding a number
                            ' keeps accumulating. For example, "150.00" plus 50 gives "200.00".
                            If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                Throw_Total_Footer(FC) = 0
                            End If
                            Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("mqty1").Value), 2)
                            FC = FC + 1

                            ' The adjusted and pending cells are left empty for method-1 rows. FC
                            ' still steps over both, so the price cell lands under the "Price"
                            ' header.
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            ' The price shown is the row amount divided by the row quantity, for
                            ' example 800 / 40 = 20.00. The amount itself is added to that group's
                            ' own amount footer.
                            If ReportFilters.Item(6) = "Y" Then
                                ' In "ALL" mode the same amt is divided by each unit's own
                                ' quantity, so one row shows a separate price per unit while each
                                ' group's amount cell repeats the same amount.
                                Throw_Fields(FC) = FormatValue(.Fields("amt").Value / .Fields("mqty1").Value, 2)
                                FC = FC + 1
                                Throw_Fields(FC) = FormatValue(.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("amt").Value), 2)
                                FC = FC + 1
                            End If
                            ' The alternate-unit group repeats the main-unit steps with aunit and
                            ' aqty1. Its footer slots follow on from wherever FC stands, which
                            ' depends on whether the price pair was added.
                            Throw_Fields(FC) = .Fields("aunit").Value
                            FC = FC + 1
                            Throw_Fields(FC) = FormatValue(.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                Throw_Total_Footer(FC) = 0
                            End If
                            Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("aqty1").Value), 2)
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            If ReportFilters.Item(6) = "Y" Then
                                Throw_Fields(FC) = FormatValue(.Fields("amt").Value / .Fields("aqty1").Value, 2)
                                FC = FC + 1
                                Throw_Fields(FC) = FormatValue(.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("amt").Value), 2)
                                FC = FC + 1
                            End If
                            ' The sub-unit group fills the last six (or four) columns of the
                            ' widest layout in the same pattern.
                            Throw_Fields(FC) = .Fields("sunit").Value
                            FC = FC + 1
                            Throw_Fields(FC) = FormatValue(.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                Throw_Total_Footer(FC) = 0
                            End If
                            Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("sqty1").Value), 2)
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            If ReportFilters.Item(6) = "Y" Then
                                Throw_Fields(FC) = FormatValue(.Fields("amt").Value / .Fields("sqty1").Value, 2)
                                FC = FC + 1
                                Throw_Fields(FC) = FormatValue(.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("amt").Value), 2)
                                FC = FC + 1
                            End If
                        Else
                            ' In single-unit modes only one group is written, using the
                            ' mode-neutral aliases unit and qty1 that the SQL set for the chosen
                            ' unit.
                            Throw_Fields(FC) = .Fields("unit").Value
                            FC = FC + 1
                            Throw_Fields(FC) = FormatValue(.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                Throw_Total_Footer(FC) = 0
                            End If
                            Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("qty1").Value), 2)
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            If ReportFilters.Item(6) = "Y" Then
                                Throw_Fields(FC) = FormatValue(.Fields("amt").Value / .Fields("qty1").Value, 2)
                                FC = FC + 1
                                Throw_Fields(FC) = FormatValue(.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("amt").Value), 2)
                                FC = FC + 1
                            End If

                        End If

                        ' The ListViewItem is created from the whole 41-slot array. Slots after
                        ' the last column hold empty strings and add no visible cells.
                        LVitem = New ListViewItem(Throw_Fields)
                        ' The tag holds the voucher code, series code and voucher type, each
                        ' followed by a semicolon, so splitting on ';' returns them in that order
                        ' with an empty final part.
                        LVitem.Tag = .Fields("vchcode").Value & ";" & .Fields("series").Value & ";" & .Fields("vchtype").Value & ";"
                        MastList.Items.Add(LVitem)
                    Else
                        ' Method-2 rows start with the same five shared columns, in the same
                        ' order, as method-1 rows.
                        Throw_Fields(FC) = .Fields("refno").Value
                        FC = FC + 1
                        If AppGlobals.Comp_CompanyDateType = BSDate Then
                            Throw_Fields(FC) = ConvDateG2N(CDate(.Fields("dated").Value))
                        Else
                            Throw_Fields(FC) = Format(.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        FC = FC + 1
                        Throw_Fields(FC) = Trim(.Fields("vchno").Value)

                        FC = FC + 1
                        Throw_Fields(FC) = MasterData.Vchtype2ShortName(.Fields("vchtype").Value)

                        FC = FC + 1
                        Throw_Fields(FC) = .Fields("pname").Value


                        FC = FC + 1
                        ' For each unit in "ALL" mode, a method-2 row writes the unit name, a
                        ' blank ordered cell, the adjusted quantity, the running pending balance,
                        ' and then optional price and amount.
                        If ReportFilters.Item(5) = "ALL" Then
                            Throw_Fields(FC) = .Fields("munit").Value
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            ' The adjusted cell and its footer always use the absolute value of
                            ' mqty1. A row of -30 and a row of 30 both show 30.00 and both add 30
                            ' to the footer.
                            If .Fields("mqty1").Value < 0 Then
                                Throw_Fields(FC) = FormatValue(.Fields("mqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("mqty1").Value * -1), 2)
                                FC = FC + 1
                            Else
                                Throw_Fields(FC) = FormatValue(.Fields("mqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("mqty1").Value), 2)
                                FC = FC + 1
                            End If

                            ' A null tlmqty1 means the reference has no method-1 rows matching the
                            ' filters, and the balance is then seeded from 0.
                            If IsDBNull(.Fields("tlmqty1").Value) Then
                                SSLQty = 0
                            Else
                                SSLQty = .Fields("tlmqty1").Value
                            End If

                            ' The flipped value is written back into the recordset field. The
                            ' later balance and amount lines read this flipped value, not the
                            ' value the query returned.
                            .Fields("mqty1").Value = .Fields("mqty1").Value * -1

                            ' The first method-2 row seeds the balance from the reference's
                            ' ordered total. Later rows only add to it. For example, with tlmqty1
                            ' 100 and mqty1 returned as 30, the flip gives -30 and the balance
                            ' becomes 70. A next row returning 20 brings it to 50.
                            If SMQty1 = 0 Then
                                SMQty = SSLQty + .Fields("mqty1").Value
                                SMQty1 = 1
                            Else
                                SLQty = SMQty + .Fields("mqty1").Value
                                SMQty = SLQty
                            End If
                            ' The pending cell shows the balance as an absolute value, so a
                            ' balance of -10 displays as 10.00. The pending column gets no footer
                            ' total.
                            If SMQty < 0 Then
                                Throw_Fields(FC) = FormatValue(SMQty * -1, 2)
                                FC = FC + 1
                            Else
                                Throw_Fields(FC) = FormatValue(SMQty, 2)
                                FC = FC + 1
                            End If


                            ' Adjustments are priced at the reference's ordered rate, tlamt /
                            ' tlmqty1, not at their own amount. When tlmqty1 is null the rate is
                            ' 0.
                            If ReportFilters.Item(6) = "Y" Then
                                Throw_Fields(FC) = FormatValue(If(IsDBNull(.Fields("tlmqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlmqty1").Value), 2)
                                FC = FC + 1

                                ' Multiplying the flipped field by -1 again restores the quantity
                                ' as returned. With a rate of 20 and mqty1 returned as 30, the
                                ' amount is 600.00, and that is added to the main-unit amount
                                ' footer.
                                Throw_Fields(FC) = FormatValue(If(IsDBNull(.Fields("tlmqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlmqty1").Value) * (.Fields("mqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(If(IsDBNull(.Fields("tlmqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlmqty1").Value) * (.Fields("mqty1").Value * -1)), 2)
                                FC = FC + 1

                            End If
                            ' The alternate-unit group repeats the main-unit method-2 steps with
                            ' aqty1, tlaqty1 and its own balance, LQty1.
                            Throw_Fields(FC) = .Fields("aunit").Value
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            If .Fields("aqty1").Value < 0 Then
                                Throw_Fields(FC) = FormatValue(.Fields("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("aqty1").Value * -1), 2)
                                FC = FC + 1
                            Else
                                Throw_Fields(FC) = FormatValue(.Fields("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("aqty1").Value), 2)
                                FC = FC + 1
                            End If

                            ' The alternate balance is seeded from tlaqty1, or from 0 when that is
                            ' null, the same way as the main unit.
                            If IsDBNull(.Fields("tlaqty1").Value) Then
                                SSQty3 = 0
                            Else
                                SSQty3 = .Fields("tlaqty1").Value
                            End If

                            ' As with the main unit, the alternate quantity is flipped in the
                            ' recordset before it is used for the balance and the amount.
                            .Fields("aqty1").Value = .Fields("aqty1").Value * -1

                            ' LQty is the first-row flag and LQty1 the running balance for the
                            ' alternate unit. The two roles are the reverse of SMQty1 and SMQty.
                            If LQty = 0 Then
                                LQty1 = SSQty3 + .Fields("aqty1").Value
                                LQty = 1
                            Else
                                SSQty2 = LQty1 + .Fields("aqty1").Value
                                LQty1 = SSQty2
                            End If
                            ' As with the main unit, the alternate balance shows as an absolute
                            ' value.
                            If LQty1 < 0 Then
                                Throw_Fields(FC) = FormatValue(LQty1 * -1, 2)
                                FC = FC + 1
                            Else
                                Throw_Fields(FC) = FormatValue(LQty1, 2)
                                FC = FC + 1
                            End If

                            ' The alternate-unit rate is tlamt / tlaqty1. The amount is that rate
                            ' times the quantity as returned, and it is added to the alternate
                            ' amount footer.
                            If ReportFilters.Item(6) = "Y" Then
                                Throw_Fields(FC) = FormatValue(If(IsDBNull(.Fields("tlaqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlaqty1").Value), 2)
                                FC = FC + 1
                                Throw_Fields(FC) = FormatValue(If(IsDBNull(.Fields("tlaqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlaqty1").Value) * (.Fields("aqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(If(IsDBNull(.Fields("tlaqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlaqty1").Value) * (.Fields("aqty1").Value * -1)), 2)
                                FC = FC + 1
                            End If

                            ' The sub-unit group repeats the pattern with sqty1, tlsqty1 and the
                            ' balance AQty.
                            Throw_Fields(FC) = .Fields("sunit").Value
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            If .Fields("sqty1").Value < 0 Then
                                Throw_Fields(FC) = FormatValue(.Fields("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("sqty1").Value * -1), 2)
                                FC = FC + 1
                            Else
                                Throw_Fields(FC) = FormatValue(.Fields("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("sqty1").Value), 2)
                                FC = FC + 1
                            End If

                            ' The sub balance is seeded from tlsqty1, or from 0 when that is null.
                            If IsDBNull(.Fields("tlsqty1").Value) Then
                                SAQty1 = 0
                            Else
                                SAQty1 = .Fields("tlsqty1").Value
                            End If

                            ' The sub quantity is flipped in the recordset, as for the other
                            ' units.
                            .Fields("sqty1").Value = .Fields("sqty1").Value * -1

                            ' AQty1 is the first-row flag and AQty the running balance for the sub
                            ' unit.
                            If AQty1 = 0 Then
                                AQty = SAQty1 + .Fields("sqty1").Value
                                AQty1 = 1
                            Else
                                SAQty = AQty + .Fields("sqty1").Value
                                AQty = SAQty
                            End If
                            If AQty < 0 Then
                                Throw_Fields(FC) = FormatValue(AQty * -1, 2)
                                FC = FC + 1
                            Else
                                Throw_Fields(FC) = FormatValue(AQty, 2)
                                FC = FC + 1
                            End If

                            ' The sub-unit rate is tlamt / tlsqty1, times the quantity as
                            ' returned, and the amount is added to the sub amount footer.
                            If ReportFilters.Item(6) = "Y" Then
                                Throw_Fields(FC) = FormatValue(If(IsDBNull(.Fields("tlsqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlsqty1").Value), 2)
                                FC = FC + 1
                                Throw_Fields(FC) = FormatValue(If(IsDBNull(.Fields("tlsqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlsqty1").Value) * (.Fields("sqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(If(IsDBNull(.Fields("tlsqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlsqty1").Value) * (.Fields("sqty1").Value * -1)), 2)
                                FC = FC + 1

                            End If

                        Else

                            ' The single-unit modes follow the same method-2 pattern on qty1,
                            ' tlqty1 and the balance SQty, whichever unit the SQL chose.
                            Throw_Fields(FC) = .Fields("unit").Value
                            FC = FC + 1
                            Throw_Fields(FC) = ""
                            FC = FC + 1
                            If .Fields("qty1").Value < 0 Then
                                Throw_Fields(FC) = FormatValue(.Fields("qty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("qty1").Value * -1), 2)
                                FC = FC + 1
                            Else
                                Throw_Fields(FC) = FormatValue(.Fields("qty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(.Fields("qty1").Value), 2)
                                FC = FC + 1
                            End If

                            ' tlqty1 seeds the single-unit balance, or 0 when it is null.
                            If IsDBNull(.Fields("tlqty1").Value) Then
                                SSQty1 = 0
                            Else
                                SSQty1 = .Fields("tlqty1").Value
                            End If

                            ' The flip in the recordset is used by the balance and the amount
                            ' below, which reverses it again.
                            .Fields("qty1").Value = .Fields("qty1").Value * -1

                            ' SQty1 is the first-row flag and SQty the balance. Both were reset to
                            ' zero before the loop, so only the first method-2 row of this run
                            ' reads tlqty1.
                            If SQty1 = 0 Then
                                SQty = SSQty1 + .Fields("qty1").Value
                                SQty1 = 1
                            Else
                                SSQty = SQty + .Fields("qty1").Value
                                SQty = SSQty
                            End If

                            ' The pending balance shows as an absolute value, with no footer
                            ' total.
                            If SQty < 0 Then
                                Throw_Fields(FC) = FormatValue(SQty * -1, 2)
                                FC = FC + 1
                            Else
                                Throw_Fields(FC) = FormatValue(SQty, 2)
                                FC = FC + 1
                            End If

                            ' The single-unit amount is the reference's ordered rate, tlamt /
                            ' tlqty1, times the adjusted quantity as returned. A null tlqty1 gives
                            ' a rate of 0.
                            If ReportFilters.Item(6) = "Y" Then

                                Throw_Fields(FC) = FormatValue(If(IsDBNull(.Fields("tlqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlqty1").Value), 2)
                                FC = FC + 1
                                Throw_Fields(FC) = FormatValue(If(IsDBNull(.Fields("tlqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlqty1").Value) * (.Fields("qty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(FC))) = 0 Then
                                    Throw_Total_Footer(FC) = 0
                                End If
                                Throw_Total_Footer(FC) = FormatValue(CDbl(Throw_Total_Footer(FC)) + CDbl(If(IsDBNull(.Fields("tlqty1").Value), 0, .Fields("tlamt").Value / .Fields("tlqty1").Value) * (.Fields("qty1").Value * -1)), 2)
                                FC = FC + 1
                            End If


                        End If

                        ' Method-2 rows get the same tag layout as method-1 rows: voucher code,
                        ' series code and voucher type, each followed by a semicolon.
                        LVitem = New ListViewItem(Throw_Fields)
                        LVitem.Tag = .Fields("vchcode").Value & ";" & .Fields("series").Value & ";" & .Fields("vchtype").Value & ";"
                        MastList.Items.Add(LVitem)


                    End If

                    ' The move to the next row is the loop's only step. An exception on any field
                    ' read above leaves the loop and skips the closing lines below.
                    .MoveNext()
                Loop
            End With
        End If
        ' The detail view, grid lines and full-row selection are set on every call, rebuild or
        ' not.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both flags are set after every call. reportAbort therefore stays True after a normal
        ' finish, and any code that starts another load must clear it, or the row loop stops
        ' before its first row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
