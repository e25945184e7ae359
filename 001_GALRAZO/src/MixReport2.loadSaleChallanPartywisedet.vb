' Builds the pending sales-challan detail report for one party, reference number and item into a
' ListView. The columns and the SQL both depend on the unit mode and the price option in
' ReportFilters. One SQL statement unions method-1 rows, which fill the ordered-quantity columns,
' with method-2 rows, whose adjusted quantities are applied to a running pending balance. That
' balance is seeded from the item's total method-1 quantity. Each row is built in a reused string
' array whose positions follow the column order set up first, and quantity and amount cells are
' also summed per column into the caller's Throw_Total_Footer array.
Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the from and to dates, 5 the date basis, 6 the unit mode, 7 the price flag, 8 refcode, 9
    ''' rectype, 10 MC name and 11 bin name. Throw_Total_Footer is the caller's per-column totals
    ''' array and is added to in place. ReportReload is set to True whenever the report is rebuilt.
    ''' </summary>
    Public Sub loadSaleChallanPartywisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim cnt As Integer
        ' Holds one row's cell text by column index. Its 41 slots cover the widest layout of 24
        ' columns (ALL units with prices); slots past the last column have no column and are not
        ' shown.
        Dim Total_Footer(40) As String
        Dim rsreport As ADODB.Recordset
        Dim Curr_Item As ListViewItem
        Dim Fld_Cnt As Integer
        Dim Col_Cnt As Long
        Dim SSQL As String
        ' totqty2, closbalqty2 and paltotqty2 drive the single-unit pending balance. The m-, a-
        ' and s-prefixed groups below do the same for main, alternate and sub quantities in ALL
        ' mode. Each closbal variable is a 0/1 flag that marks its balance as already seeded.
        Dim totqty2, closbalqty2, mqty2, paltotqty2 As Double
        Dim mmqty1, mtotqty1, mclosbalqty1 As Double
        Dim maqty1, atotqty1, aclosbalqty1 As Double
        Dim msqty1, stotqty1, sclosbalqty1 As Double
        Dim pmtotqty1, paltotqty1, pstotqty1 As Double

        ' When the refresh box is ticked and a report has already been loaded, nothing is queried
        ' or rebuilt: the list keeps its rows and only the finishing steps here and at the end of
        ' the method run.
        If (RefreshReport.Checked And ReportReload) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so a later call with RefreshReport ticked takes the
            ' short branch above instead of querying again.
            ReportReload = True

            LableHading.Text = "Pending Sales Challan (Party Wise)- Details"
            ' Both items and columns are cleared because the column set changes with the unit mode
            ' and price flag, and every row below is written by position against that set.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Called with the header and footer labels and the caller's totals array before the
            ' columns are rebuilt. The row loop later adds into whatever values that array then
            ' holds, treating blank entries as zero.
            Call Throw_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call Throw_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The first six columns are common to every layout and match the six cells each row
            ' writes first: reference, date, due date, voucher number, short voucher type and item
            ' name.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' ALL mode repeats a four-column block (unit, ordered, adjusted, pending) for main,
            ' alternate and sub units, each followed by Price and Amount when ReportFilters(7) is
            ' Y. With prices this gives 6 + 3 x 6 = 24 columns; without them it gives 18. The row
            ' code must add cells in exactly this order, since ListView subitems are matched to
            ' columns by position.
            If (ReportFilters(6) = "ALL") Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If (ReportFilters(7) = "Y") Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If (ReportFilters(7) = "Y") Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If (ReportFilters(7) = "Y") Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any other unit mode uses a single block, giving 10 columns, or 12 with prices.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If (ReportFilters(7) = "Y") Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Header dates use GetAdDate when the company's date type is AdDateType and a
            ' dd-MM-yyyy format otherwise. Row dates in the loop follow the same rule.
            If (AppGlobals.Comp_CompanyDateType = AdDateType) Then
                Lbl_Header2.Text = "From : " + GetAdDate(CDate(ReportFilters(3))) + " To : " + GetAdDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

            Col_Cnt = -1

            ' Passing the filters through CLng and back to text means only an integer value is
            ' spliced into the SQL. A non-numeric refcode or rectype filter raises a conversion
            ' error here, before any query runs.
            Dim RefCodeSql As String = CStr(CLng(ReportFilters(8)))
            Dim RecTypeSql As String = CStr(CLng(ReportFilters(9)))

            ' The statement has two halves joined by UNION ALL, each returning the same column
            ' names in the same order. Each half returns one row per group key, and series, item
            ' name and party name are looked up by correlated subqueries on the outer vchitemref
            ' row.
            SSQL = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SSQL = SSQL + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' For method-1 rows the quantity is the sum over every method-1 line of the same
            ' voucher, item, MC, bin, refcode and rectype with vchtype not 0. Lines of one voucher
            ' that group separately therefore each show that voucher-wide sum. The tl and p
            ' columns are fixed at 0 in this half, so they exist only to match the second half's
            ' column list.
            If (UCase(ReportFilters(6)) = "ALL") Then
                ' This Main Qty
                SSQL = SSQL + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is resolved in two steps: the item's master1 row (mastertype 6)
                ' supplies a code in its v1 column, and the master1 name for that code is
                ' returned. aunit and sunit below do the same through v4 and v8.
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' This Alt Qty
                SSQL = SSQL + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as aqty1,0 as tlaqty1,0 as paqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                ' This Sub Qty
                SSQL = SSQL + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as sqty1,0 as tlsqty1,0 as psqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf (ReportFilters(6) = "Main") Then
                ' This Main Qty
                SSQL = SSQL + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as qty1,0 as tlqty1,0 as pqty1,"
                ' In single-unit modes the quantity and unit share the generic aliases qty1 and
                ' unit whatever unit is chosen, so the row code reads the same fields for Main,
                ' Alternate and Sub.
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf (ReportFilters(6) = "Alternate") Then
                ' This Alt Qty
                SSQL = SSQL + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as qty1,0 as tlqty1,0 as pqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf (ReportFilters(6) = "Sub") Then
                ' This Sub Qty
                SSQL = SSQL + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as qty1,0 as tlqty1,0 as pqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums amount over the same voucher-level filter as the quantity, and tlamt is 0
            ' in this half. The row code divides amt by the quantity to get the price shown on
            ' method-1 rows.
            SSQL = SSQL + " (select sum(amount) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as amt,0 as tlamt"



            ' ReportFilters(5) = Due switches the date range to the due date; any other value
            ' filters on the voucher date. This half keeps only method-1 rows of vchtype 11.
            If (ReportFilters(5) = "Due") Then
                SSQL = SSQL + "  from vchitemref where  method=1 and rectype = " & RecTypeSql & "  and vchtype in(11)  " + " and duedate>=" & GetSqlDate(CDate(ReportFilters(3))) + "  and duedate<=" & GetSqlDate(CDate(ReportFilters(4))) + ""
            Else
                SSQL = SSQL + "  from vchitemref where  method=1 and rectype = " & RecTypeSql & "  and vchtype in(11)  " + " and dated>=" & GetSqlDate(CDate(ReportFilters(3))) + "  and dated<=" & GetSqlDate(CDate(ReportFilters(4))) + ""
            End If
            ' Item, MC, bin and party names are turned into codes by MasterData.MasterName2Code,
            ' with the type argument shown for each. The codes are spliced into the SQL as bare
            ' values.
            SSQL = SSQL + " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " "
            SSQL = SSQL + " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
            ' Single quotes in the reference number are doubled, the standard SQL way to keep a
            ' quote inside a string literal. Appending an empty string first turns a Nothing
            ' filter into an empty string.
            SSQL = SSQL + " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode =" & RefCodeSql & "  and rectype = " & RecTypeSql & ""
            ' Grouping by every listed key, including itemsrno and srno, keeps one output row per
            ' line of each voucher rather than one per voucher.
            SSQL = SSQL + " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype "
            SSQL = SSQL + " union all "
            SSQL = SSQL + " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SSQL = SSQL + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' In the method-2 half the voucher's quantity sums are negated: stored -30 arrives as
            ' 30, and stored 30 arrives as -30. The tl totals are method-1 sums for the item, MC,
            ' bin and refcode across every voucher, with no date, party or refno limit. The p
            ' totals sum both methods within the voucher.
            If (UCase(ReportFilters(6)) = "ALL") Then
                ' This Main Qty
                SSQL = SSQL + " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as mqty1,"
                ' This method-1 total is the opening figure for the pending balance: the loop
                ' seeds the running main balance from it on the first method-2 row it meets.
                SSQL = SSQL + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlmqty1,"
                SSQL = SSQL + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.vchcode=vchitemref.vchcode) as pmqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' This Alt Qty
                SSQL = SSQL + " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as aqty1,"
                ' Alternate-unit opening total, used the same way for the alternate balance and as
                ' the divisor for the alternate rate.
                SSQL = SSQL + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlaqty1,"
                SSQL = SSQL + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.vchcode=vchitemref.vchcode) as paqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                ' This Sub Qty
                SSQL = SSQL + " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as sqty1,"
                ' Sub-unit opening total, used the same way for the sub balance and as the divisor
                ' for the sub rate.
                SSQL = SSQL + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlsqty1,"
                SSQL = SSQL + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.vchcode=vchitemref.vchcode) as psqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf (ReportFilters(6) = "Main") Then
                ' This Main Qty
                SSQL = SSQL + " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                ' Single-unit opening total, read as tlqty1 to seed totqty2 and to work out the
                ' rate.
                SSQL = SSQL + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlqty1,"
                SSQL = SSQL + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf (ReportFilters(6) = "Alternate") Then
                ' This Alt Qty
                SSQL = SSQL + " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                SSQL = SSQL + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlqty1,"
                SSQL = SSQL + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf (ReportFilters(6) = "Sub") Then
                ' This Sub Qty
                SSQL = SSQL + " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                SSQL = SSQL + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlqty1,"
                SSQL = SSQL + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SSQL = SSQL + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated method-2 amount within the voucher, and tlamt is the method-1
            ' amount across all vouchers. The loop uses tlamt divided by the tl quantity as the
            ' rate for adjusted quantities; for example, 5000 over 100 gives a rate of 50.
            SSQL = SSQL + " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as amt,"
            SSQL = SSQL + " (select sum(amount) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1) as tlamt"


            ' Unlike the first half, no vchtype restriction is applied, so method-2 rows of any
            ' vchtype in the date range are included, still limited to the same item, MC, bin,
            ' party, refno, refcode and rectype.
            If (ReportFilters(5) = "Due") Then
                SSQL = SSQL + "  from vchitemref where method=2 and rectype = " & RecTypeSql & "  " + " and duedate>=" & GetSqlDate(CDate(ReportFilters(3))) + "  and duedate<=" & GetSqlDate(CDate(ReportFilters(4))) + ""
            Else
                SSQL = SSQL + "  from vchitemref where method=2 and rectype = " & RecTypeSql & " " + " and dated>=" & GetSqlDate(CDate(ReportFilters(3))) + "  and dated<=" & GetSqlDate(CDate(ReportFilters(4))) + ""
            End If
            SSQL = SSQL + " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " "
            SSQL = SSQL + " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
            SSQL = SSQL + " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode =" & RefCodeSql & "  and rectype = " & RecTypeSql & ""
            SSQL = SSQL + " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
            ' ORDER BY applies to the whole UNION ALL result, so method-1 and method-2 rows are
            ' interleaved by date and voucher, and the running balances below advance in that
            ' order.
            SSQL = SSQL + " order by dated,vchcode,itemsrno,srno,refcode"


            ' All balances and seeding flags start at zero on each rebuild. None is reset inside
            ' the loop, so each pending balance carries across every method-2 row of the result,
            ' whatever voucher it belongs to.
            totqty2 = 0
            closbalqty2 = 0
            mqty2 = 0
            paltotqty2 = 0

            mmqty1 = 0
            mtotqty1 = 0
            mclosbalqty1 = 0

            maqty1 = 0
            atotqty1 = 0
            aclosbalqty1 = 0

            msqty1 = 0
            stotqty1 = 0
            sclosbalqty1 = 0

            pmtotqty1 = 0
            paltotqty1 = 0
            pstotqty1 = 0

            rsreport = New ADODB.Recordset
            ' The Recordset from RunSqlQueryReturn replaces the one created on the line before.
            ' The loop then walks it forward with MoveNext until EOF.
            rsreport = QueryExecutor.RunSqlQueryReturn(SSQL, 1)
            cnt = 1
            Do While (rsreport.EOF = False)

                ' reportAbort is checked before each row, so the caller must clear it before this
                ' call. It is left True on every exit below, and a True value here ends the loop
                ' before any row is added.
                If AppGlobals.reportAbort Then Exit Do

                ' Progress is cnt as a share of RecordCount; for example, 4 rows give 25, 50, 75
                ' and 100. Because cnt starts at 1, the first row already moves the bar.
                PrgressBar.Value = (cnt / rsreport.RecordCount) * 100
                cnt = cnt + 1
                ' Clearing slots 0 to 37 on each row means cells that this row does not write,
                ' such as Adj. Qty on method-1 rows, cannot show the previous row's text.
                Total_Footer(0) = ""
                Total_Footer(1) = ""
                Total_Footer(2) = ""
                Total_Footer(3) = ""
                Total_Footer(4) = ""
                Total_Footer(5) = ""
                Total_Footer(6) = ""
                Total_Footer(7) = ""
                Total_Footer(8) = ""
                Total_Footer(9) = ""
                Total_Footer(10) = ""
                Total_Footer(11) = ""
                Total_Footer(12) = ""
                Total_Footer(13) = ""
                Total_Footer(14) = ""
                Total_Footer(15) = ""
                Total_Footer(16) = ""
                Total_Footer(17) = ""
                Total_Footer(18) = ""
                Total_Footer(19) = ""
                Total_Footer(20) = ""
                Total_Footer(21) = ""
                Total_Footer(22) = ""
                Total_Footer(23) = ""
                Total_Footer(24) = ""
                Total_Footer(25) = ""
                Total_Footer(26) = ""
                Total_Footer(27) = ""
                Total_Footer(28) = ""
                Total_Footer(29) = ""
                Total_Footer(30) = ""
                Total_Footer(31) = ""
                Total_Footer(32) = ""
                Total_Footer(33) = ""
                Total_Footer(34) = ""
                Total_Footer(35) = ""
                Total_Footer(36) = ""
                Total_Footer(37) = ""
                ' Fld_Cnt is the column cursor. Every branch below must advance it exactly once
                ' for each column added in the header, including the blank ones, or later cells
                ' shift into the wrong column.
                Fld_Cnt = 0
                ' Method-1 rows fill the ordered-quantity column and leave adjusted and pending
                ' blank. Method-2 rows take the Else branch and fill adjusted and pending instead.
                If (rsreport.Fields("method").Value = 1) Then

                    Total_Footer(Fld_Cnt) = rsreport.Fields("refno").Value
                    Fld_Cnt += 1
                    If (AppGlobals.Comp_CompanyDateType = AdDateType) Then
                        Total_Footer(Fld_Cnt) = GetAdDate(rsreport.Fields("dated").Value)
                    Else
                        Total_Footer(Fld_Cnt) = Format(rsreport.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Fld_Cnt += 1
                    If (AppGlobals.Comp_CompanyDateType = AdDateType) Then
                        Total_Footer(Fld_Cnt) = GetAdDate(rsreport.Fields("duedate").Value)
                    Else
                        Total_Footer(Fld_Cnt) = Format(rsreport.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    Fld_Cnt += 1
                    ' A negative vchcode shows the trimmed reference number in the Vch. No. column
                    ' instead of the voucher number.
                    If (rsreport.Fields("vchcode").Value < 0) Then
                        Total_Footer(Fld_Cnt) = Trim(rsreport.Fields("refno").Value)
                        Fld_Cnt += 1
                    Else
                        Total_Footer(Fld_Cnt) = Trim(rsreport.Fields("vchno").Value)
                        Fld_Cnt += 1
                    End If
                    ' The voucher type code is shown through MasterData.Vchtype2ShortName rather
                    ' than as the raw number.
                    Total_Footer(Fld_Cnt) = MasterData.Vchtype2ShortName(rsreport.Fields("vchtype").Value)
                    Fld_Cnt += 1
                    Total_Footer(Fld_Cnt) = rsreport.Fields("Iname").Value
                    Fld_Cnt += 1

                    If (ReportFilters(6) = "ALL") Then
                        Total_Footer(Fld_Cnt) = rsreport.Fields("munit").Value
                        Fld_Cnt += 1
                        ' The cell shows the row's quantity, while Throw_Total_Footer at the same
                        ' index accumulates it. A blank total is first set to 0 so CDbl can parse
                        ' it, and each step is rounded to 2 decimals by FormatDecimal before the
                        ' next row adds to it.
                        Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("mqty1").Value), 2)
                        If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                        Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("mqty1").Value), 2)
                        Fld_Cnt += 1
                        ' Adj. Qty and Pending Qty stay blank on method-1 rows; only the cursor
                        ' moves.
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1

                        If (ReportFilters(7) = "Y") Then
                            ' Price is amt divided by the quantity; for example, amount 1500 over
                            ' quantity 30 gives 50.00. The Amount cell is added into the column
                            ' totals just like the quantity.
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("amt").Value / rsreport.Fields("mqty1").Value), 2)
                            Fld_Cnt += 1
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("amt").Value), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("amt").Value), 2)
                            Fld_Cnt += 1
                        End If

                        ' The alternate block repeats the main one using aqty1 and aunit. It
                        ' reuses the same amt field, so with prices on, each unit block's Amount
                        ' column totals the same voucher amounts.
                        Total_Footer(Fld_Cnt) = rsreport.Fields("aunit").Value
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("aqty1").Value), 2)
                        If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                        Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("aqty1").Value), 2)
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1


                        If (ReportFilters(7) = "Y") Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("amt").Value / rsreport.Fields("aqty1").Value), 2)
                            Fld_Cnt += 1
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("amt").Value), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("amt").Value), 2)
                            Fld_Cnt += 1
                        End If

                        ' The sub block repeats the pattern with sqty1 and sunit, ending the 24-
                        ' or 18-cell ALL layout.
                        Total_Footer(Fld_Cnt) = rsreport.Fields("sunit").Value
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("sqty1").Value), 2)
                        If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                        Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("sqty1").Value), 2)
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1

                        If (ReportFilters(7) = "Y") Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("amt").Value / rsreport.Fields("sqty1").Value), 2)
                            Fld_Cnt += 1
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("amt").Value), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("amt").Value), 2)
                            Fld_Cnt += 1
                        End If

                    Else
                        ' Single-unit mode reads the generic unit and qty1 aliases and fills one
                        ' four-cell block, plus price and amount when requested.
                        Total_Footer(Fld_Cnt) = rsreport.Fields("unit").Value
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("qty1").Value), 2)
                        If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                        Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("qty1").Value), 2)
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1

                        If (ReportFilters(7) = "Y") Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("amt").Value / rsreport.Fields("qty1").Value), 2)
                            Fld_Cnt += 1
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("amt").Value), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("amt").Value), 2)
                            Fld_Cnt += 1
                        End If
                    End If
                    ' The row is built from the whole array, so its subitems line up with the
                    ' columns by index. Tag records vchcode, series and vchtype as
                    ' semicolon-separated text ending with a semicolon.
                    Curr_Item = New ListViewItem(Total_Footer)
                    Curr_Item.Tag = rsreport.Fields("vchcode").Value & ";" & rsreport.Fields("series").Value & ";" & rsreport.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Curr_Item)
                Else

                    ' For method-2 rows the first six cells are written exactly as in the method-1
                    ' branch. The ordered column is then left blank, and the adjusted and pending
                    ' columns are filled.
                    Total_Footer(Fld_Cnt) = rsreport.Fields("refno").Value
                    Fld_Cnt += 1
                    If (AppGlobals.Comp_CompanyDateType = AdDateType) Then
                        Total_Footer(Fld_Cnt) = GetAdDate(rsreport.Fields("dated").Value)
                    Else
                        Total_Footer(Fld_Cnt) = Format(rsreport.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Fld_Cnt += 1
                    If (AppGlobals.Comp_CompanyDateType = AdDateType) Then
                        Total_Footer(Fld_Cnt) = GetAdDate(rsreport.Fields("duedate").Value)
                    Else
                        Total_Footer(Fld_Cnt) = Format(rsreport.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    Fld_Cnt += 1
                    If (rsreport.Fields("vchcode").Value < 0) Then
                        Total_Footer(Fld_Cnt) = Trim(rsreport.Fields("refno").Value)
                        Fld_Cnt += 1
                    Else
                        Total_Footer(Fld_Cnt) = Trim(rsreport.Fields("vchno").Value)
                        Fld_Cnt += 1
                    End If
                    Total_Footer(Fld_Cnt) = MasterData.Vchtype2ShortName(rsreport.Fields("vchtype").Value)
                    Fld_Cnt += 1
                    Total_Footer(Fld_Cnt) = rsreport.Fields("Iname").Value
                    Fld_Cnt += 1

                    ' ALL mode handles main, alternate and sub in turn, each with its own opening
                    ' total, flag and running balance.
                    If (ReportFilters(6) = "ALL") Then
                        Total_Footer(Fld_Cnt) = rsreport.Fields("munit").Value
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1

                        ' The adjusted cell and its total show the magnitude: a negative mqty1 is
                        ' flipped, so query values of -30 and 30 both display and total as 30.
                        If (rsreport.Fields("mqty1").Value < 0) Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("mqty1").Value * -1), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("mqty1").Value * -1), 2)
                            Fld_Cnt += 1
                        Else
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("mqty1").Value), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("mqty1").Value), 2)
                            Fld_Cnt += 1
                        End If
                        ' A null method-1 total, meaning the item has no method-1 lines under
                        ' these filters, seeds the balance from 0.
                        If (IsDBNull(rsreport.Fields("tlmqty1").Value)) Then
                            pmtotqty1 = 0
                        Else
                            pmtotqty1 = rsreport.Fields("tlmqty1").Value
                        End If
                        ' The sign-flipped value is written back into the recordset field, so
                        ' every later read of mqty1 on this row, in the balance and amount lines,
                        ' sees it flipped; for example, query value 30 becomes -30.
                        rsreport.Fields("mqty1").Value = rsreport.Fields("mqty1").Value * -1

                        ' The first method-2 row seeds the balance from the method-1 total, and
                        ' later rows add to the carried balance. Trace: with tlmqty1 100, a first
                        ' row with query value 30 is flipped to -30, giving a balance of 70. A
                        ' next row with query value 20 then gives 50.
                        If (mclosbalqty1 = 0) Then
                            mtotqty1 = pmtotqty1 + rsreport.Fields("mqty1").Value
                            mclosbalqty1 = 1
                        Else
                            mmqty1 = mtotqty1 + rsreport.Fields("mqty1").Value
                            mtotqty1 = mmqty1
                        End If

                        ' Pending is shown as a magnitude, so a balance of -15 displays as 15,
                        ' while the signed value carries on to the next row.
                        If (mtotqty1 < 0) Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(mtotqty1 * -1, 2)
                            Fld_Cnt += 1
                        Else
                            Total_Footer(Fld_Cnt) = FormatDecimal(mtotqty1, 2)
                            Fld_Cnt += 1
                        End If

                        If (ReportFilters(7) = "Y") Then
                            ' The rate is tlamt over tlmqty1. The amount multiplies it by mqty1
                            ' times -1, which undoes the write-back flip and uses the query value:
                            ' rate 50 and query value 30 give 1500, which is also added to the
                            ' Amount total.
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("tlamt").Value / rsreport.Fields("tlmqty1").Value), 2)
                            Fld_Cnt += 1
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl((rsreport.Fields("tlamt").Value / rsreport.Fields("tlmqty1").Value) * (rsreport.Fields("mqty1").Value * -1)), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl((rsreport.Fields("tlamt").Value / rsreport.Fields("tlmqty1").Value) * (rsreport.Fields("mqty1").Value * -1)), 2)
                            Fld_Cnt += 1
                        End If

                        Total_Footer(Fld_Cnt) = rsreport.Fields("aunit").Value
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1

                        ' Same magnitude rule as the main block, applied to the alternate adjusted
                        ' quantity and its column total.
                        If (rsreport.Fields("aqty1").Value < 0) Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("aqty1").Value * -1), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("aqty1").Value * -1), 2)
                            Fld_Cnt += 1
                        Else
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("aqty1").Value), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("aqty1").Value), 2)
                            Fld_Cnt += 1
                        End If

                        If (IsDBNull(rsreport.Fields("tlaqty1").Value)) Then
                            paltotqty1 = 0
                        Else
                            paltotqty1 = rsreport.Fields("tlaqty1").Value
                        End If
                        ' Same write-back flip as for mqty1, so the alternate balance and amount
                        ' below read the flipped aqty1.
                        rsreport.Fields("aqty1").Value = rsreport.Fields("aqty1").Value * -1

                        ' Alternate seeding mirrors the main one, with its own flag so the
                        ' alternate balance is seeded exactly once per rebuild.
                        If (aclosbalqty1 = 0) Then
                            atotqty1 = paltotqty1 + rsreport.Fields("aqty1").Value
                            aclosbalqty1 = 1
                        Else
                            maqty1 = atotqty1 + rsreport.Fields("aqty1").Value
                            atotqty1 = maqty1
                        End If

                        If (atotqty1 < 0) Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(atotqty1 * -1, 2)
                            Fld_Cnt += 1
                        Else
                            Total_Footer(Fld_Cnt) = FormatDecimal(atotqty1, 2)
                            Fld_Cnt += 1
                        End If

                        If (ReportFilters(7) = "Y") Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("tlamt").Value / rsreport.Fields("tlaqty1").Value), 2)
                            Fld_Cnt += 1
                            ' When the alternate opening total is zero or null, the Amount cell
                            ' stays blank and nothing is added to its total. Fld_Cnt still
                            ' advances, so the sub columns keep their place.
                            If (paltotqty1 <> 0) Then
                                Total_Footer(Fld_Cnt) = FormatDecimal(CDbl((rsreport.Fields("tlamt").Value / rsreport.Fields("tlaqty1").Value) * (rsreport.Fields("aqty1").Value * -1)), 2)
                                If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                                Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl((rsreport.Fields("tlamt").Value / rsreport.Fields("tlaqty1").Value) * (rsreport.Fields("aqty1").Value * -1)), 2)
                            End If
                            Fld_Cnt += 1
                        End If

                        Total_Footer(Fld_Cnt) = rsreport.Fields("sunit").Value
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1

                        ' Sub adjusted quantity follows the same magnitude rule and adds into its
                        ' own column total.
                        If (rsreport.Fields("sqty1").Value < 0) Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("sqty1").Value * -1), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("sqty1").Value * -1), 2)
                            Fld_Cnt += 1
                        Else
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("sqty1").Value), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("sqty1").Value), 2)
                            Fld_Cnt += 1
                        End If

                        If (IsDBNull(rsreport.Fields("tlsqty1").Value)) Then
                            pstotqty1 = 0
                        Else
                            pstotqty1 = rsreport.Fields("tlsqty1").Value
                        End If
                        ' Write-back flip for sqty1, read by the sub balance and amount lines that
                        ' follow.
                        rsreport.Fields("sqty1").Value = rsreport.Fields("sqty1").Value * -1

                        ' Sub balance seeding uses its own flag and starts from the sub opening
                        ' total.
                        If (sclosbalqty1 = 0) Then
                            stotqty1 = pstotqty1 + rsreport.Fields("sqty1").Value
                            sclosbalqty1 = 1
                        Else
                            msqty1 = stotqty1 + rsreport.Fields("sqty1").Value
                            stotqty1 = msqty1
                        End If

                        If (stotqty1 < 0) Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(stotqty1 * -1, 2)
                            Fld_Cnt += 1
                        Else
                            Total_Footer(Fld_Cnt) = FormatDecimal(stotqty1, 2)
                            Fld_Cnt += 1
                        End If

                        If (ReportFilters(7) = "Y") Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("tlamt").Value / rsreport.Fields("tlsqty1").Value), 2)
                            Fld_Cnt += 1
                            ' As for alternate units, a zero or null sub opening total leaves the
                            ' Amount cell blank and untotaled while the cursor still moves on.
                            If (pstotqty1 <> 0) Then
                                Total_Footer(Fld_Cnt) = FormatDecimal(CDbl((rsreport.Fields("tlamt").Value / rsreport.Fields("tlsqty1").Value) * (rsreport.Fields("sqty1").Value * -1)), 2)
                                If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                                Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl((rsreport.Fields("tlamt").Value / rsreport.Fields("tlsqty1").Value) * (rsreport.Fields("sqty1").Value * -1)), 2)
                            End If
                            Fld_Cnt += 1
                        End If

                    Else
                        ' A single-unit method-2 row uses the same layout as the ALL blocks: blank
                        ' ordered cell, magnitude adjusted cell, running pending balance, then
                        ' rate and amount.
                        Total_Footer(Fld_Cnt) = rsreport.Fields("unit").Value
                        Fld_Cnt += 1
                        Total_Footer(Fld_Cnt) = ""
                        Fld_Cnt += 1

                        If (rsreport.Fields("qty1").Value < 0) Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("qty1").Value * -1), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("qty1").Value * -1), 2)
                            Fld_Cnt += 1
                        Else
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("qty1").Value), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl(rsreport.Fields("qty1").Value), 2)
                            Fld_Cnt += 1
                        End If
                        ' A null tlqty1 seeds the single-unit balance from 0, as in the ALL
                        ' branch.
                        If (IsDBNull(rsreport.Fields("tlqty1").Value)) Then
                            paltotqty2 = 0
                        Else
                            paltotqty2 = rsreport.Fields("tlqty1").Value
                        End If
                        ' Write-back flip of qty1, so totqty2 and the amount line below use the
                        ' negated query value.
                        rsreport.Fields("qty1").Value = rsreport.Fields("qty1").Value * -1

                        ' Trace: with tlqty1 80, a first row with query value 10 gives a totqty2
                        ' of 70, and a following row with query value 25 gives 45, shown in
                        ' Pending Qty as 45.
                        If (closbalqty2 = 0) Then
                            totqty2 = paltotqty2 + rsreport.Fields("qty1").Value
                            closbalqty2 = 1
                        Else
                            mqty2 = totqty2 + rsreport.Fields("qty1").Value
                            totqty2 = mqty2
                        End If

                        If (totqty2 < 0) Then
                            Total_Footer(Fld_Cnt) = FormatDecimal(totqty2 * -1, 2)
                            Fld_Cnt += 1
                        Else
                            Total_Footer(Fld_Cnt) = FormatDecimal(totqty2, 2)
                            Fld_Cnt += 1
                        End If

                        If (ReportFilters(7) = "Y") Then
                            ' The rate is tlamt over tlqty1, and the amount is that rate times the
                            ' original query value, restored by multiplying the flipped field by
                            ' -1.
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(rsreport.Fields("tlamt").Value / rsreport.Fields("tlqty1").Value), 2)
                            Fld_Cnt += 1
                            Total_Footer(Fld_Cnt) = FormatDecimal(CDbl((rsreport.Fields("tlamt").Value / rsreport.Fields("tlqty1").Value) * (rsreport.Fields("qty1").Value * -1)), 2)
                            If (Len(Trim(Throw_Total_Footer(Fld_Cnt))) = 0) Then Throw_Total_Footer(Fld_Cnt) = 0
                            Throw_Total_Footer(Fld_Cnt) = FormatDecimal(CDbl(Throw_Total_Footer(Fld_Cnt)) + CDbl((rsreport.Fields("tlamt").Value / rsreport.Fields("tlqty1").Value) * (rsreport.Fields("qty1").Value * -1)), 2)
                            Fld_Cnt += 1
                        End If

                    End If

                    Curr_Item = New ListViewItem(Total_Footer)
                    Curr_Item.Tag = rsreport.Fields("vchcode").Value & ";" & rsreport.Fields("series").Value & ";" & rsreport.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Curr_Item)
                End If
                ' MoveNext sits outside the method branches, so every row advances the cursor
                ' whichever branch it takes.
                rsreport.MoveNext()
            Loop
        End If
        ' These view settings and the flag resets below run on both the rebuild path and the
        ' refresh path.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' reportAbort is left True on every exit, which is why the caller has to clear it before
        ' the next rebuild; tmpentercnt is also set True here.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        ' DoEvents processes pending window messages so the hidden progress bar and the filled
        ' list are repainted before control returns.
        Application.DoEvents()
    End Sub

End Class
