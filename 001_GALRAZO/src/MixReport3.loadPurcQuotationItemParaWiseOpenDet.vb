' Builds a report that lists, in a ListView, the lines matching one reference number, item, party,
' MC, bin and five parameter codes, for one of two voucher kinds chosen by ReportFilters(9). A
' single UNION ALL query returns method-1 rows, which are the original lines, and method-2 rows,
' which are the adjustments against them, sorted by date. The row loop turns each result row into
' one list item and carries a running pending quantity from one adjustment row to the next. The
' column headers, the Srec cells and the Throw_Total_Footer totals all share the same column
' positions, so all three must be built in the same order. The ByRef ReportReload flag and the
' AppGlobals abort flags carry state between calls.
Partial Public Class MixReport3

    ''' <summary>
    ''' ReportFilters is read by position. 0 is the party name resolved to partycode, 1 the
    ''' reference number, 2 the item name, 3 and 4 the from and to dates, and 5 the date basis
    ''' ("Due" or anything else). 6 is the unit mode ("All", "Main", "Alternate" or "Sub") and 7 is
    ''' "Y" to show prices and amounts. 8 is the refcode, 9 is both the voucher kind (10 or 17) and
    ''' the rectype used in SQL, 10 the MC name, 11 the bin name, and 12 to 16 the five parameter
    ''' codes. Throw_Total_Footer is indexed by column position, so it must have at least as many
    ''' entries as columns.
    ''' </summary>
    Sub loadPurcQuotationItemParaWiseOpenDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcnt As Integer
        ' When the refresh box is ticked and ReportReload is already True, the call only raises
        ' both AppGlobals flags, hides the progress bar, lets pending window messages run and
        ' returns. The list, headers and footers stay untouched. The first call with the box
        ' ticked takes the Else branch and builds the report.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' ReportReload is ByRef, so this sets the caller's flag before any work starts. The
            ' next call with refresh ticked then returns early, even if this run later throws.
            ReportReload = True
        End If

        ' gvchtype is the voucher type put into every "vchtype in(...)" test, and T1 is the party
        ' code matched against partycode. Both stay 0 when ReportFilters(9) is neither 10 nor 17.
        Dim gvchtype As Long, T1 As Long
        Dim Srec() As String
        Dim SubItem As ListViewItem
        Dim i As Integer
        Dim T As Long
        Dim tmps As String
        ' a, apurcorderqty, ppurcorderqty and ppurcoderqty are only set to 0 or 1, as
        ' first-adjustment flags for the single-unit, main, alternate and sub balances. pquotat,
        ' apriorderqty, papriorderqty and paprioderqty hold those four signed running pending
        ' quantities, and the adj* variables are the intermediate sums. a3 is a method-1 line's
        ' amount and a5 a method-2 row's total original amount, both made non-negative. a1, a2, a4
        ' and a6 hold the total original quantity per unit.
        Dim a As Double, a1 As Double, a2 As Double, a3 As Double, a4 As Double, a5 As Double, a6 As Double, pquotat As Double, adjpquotat As Double
        Dim apriorderqty As Double, apurcorderqty As Double, papriorderqty As Double, ppurcorderqty As Double
        Dim adjapriorderqty As Double, adjapurcorderqty As Double, paprioderqty As Double, ppurcoderqty As Double, adjpaprioderqty As Double
        Dim mitmcode, maltitmcode As Long
        Dim qrystr As String
        ' ReportFilters(9) picks the heading, the voucher type and the master type used to resolve
        ' the party name. The same value is later put into the SQL as rectype, so in practice
        ' rectype is 10 or 17. Any other value leaves the heading as it was and both codes at 0.
        If ReportFilters(9) = 10 Then
            LableHading.Text = "Pending Indent Details"
            gvchtype = 31
            T1 = MasterData.MasterName2Code(ReportFilters(0), 11, 0)
        ElseIf ReportFilters(9) = 17 Then
            LableHading.Text = "Pending Purchase Quotation Details"
            gvchtype = 27
            T1 = MasterData.MasterName2Code(ReportFilters(0), 2, 0)
        End If
        ' Both rows and columns are removed because the column set depends on ReportFilters(6) and
        ' (7), which can change between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ClearReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The order of these Add calls fixes the index i used in the loop for Srec cells and
        ' footer totals. Indices 0 to 4 are the five identifying columns, then each unit gets a
        ' unit name, Qty, Adj. Qty and Pending Qty, plus price columns when ReportFilters(7) is
        ' "Y". In "All" mode with prices that makes 5 + 5 + 5 + 6 = 21 columns, indices 0 to 20.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        ' "All" repeats the unit block for main, alternate and sub units, and has one Amount
        ' column after the sub-unit price. Any other value of ReportFilters(6), including Main,
        ' Alternate and Sub, gets the one-unit layout in the Else branch.
        If ReportFilters(6) = "All" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        Else
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If
        ' The range shown is converted with DateToBS when the company date type is CompDateBS, and
        ' formatted dd-MM-yyyy otherwise. The SQL filter below always uses the dates themselves
        ' through DateToSql.
        If AppGlobals.Comp_CompanyDateType = CompDateBS Then
            Lbl_Header2.Text = "From : " & DateToBS(CDate(ReportFilters(3))) & " To : " & DateToBS(CDate(ReportFilters(4)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The bin name appears in the header only when bins are enabled. The SQL below filters on
        ' bincode in both cases.
        If AppConfig.EnableBin Then
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", " & "Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", " & "Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", " & "Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", " & "Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", " & "Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
        Else
            Lbl_Header3.Text = "Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", " & "Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", " & "Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", " & "Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", " & "Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & "" & ""
        End If
        Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
        ' Srec holds the cell texts of one row, in 41 slots from 0 to 40. The widest layout fills
        ' 21 of them.
        ReDim Srec(40)
        T = -1
        ' String filters are copied with each single quote doubled so they can sit inside the
        ' quoted SQL literals; for example AB'12 becomes AB''12. Non-string values are copied
        ' unchanged. Only SqlFilters values are put into the SQL text. MasterName2Code is given
        ' the original ReportFilters values.
        Dim SqlFilters As New ArrayList
        For Each FilterValue As Object In ReportFilters
            If TypeOf FilterValue Is String Then
                SqlFilters.Add(Replace(CStr(FilterValue), "'", "''"))
            Else
                SqlFilters.Add(FilterValue)
            End If
        Next
        ' qrystr is the date window for the subqueries aliased ip, inclusive at both ends. It
        ' tests duedate when ReportFilters(5) is "Due" and dated otherwise. The outer WHERE
        ' clauses below make the same choice on the unaliased columns.
        If ReportFilters(5) = "Due" Then
            qrystr = " and ip.duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
        Else
            qrystr = " and ip.dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' This is the first half of the UNION ALL, and it yields method-1 lines. UNION ALL matches
        ' columns by position, so both halves list the same columns in the same order. The order
        ' is the grouped identity columns, series, item name and party name, then per unit a
        ' quantity, a total, a per-voucher figure and a unit name, then amt and tlamt.
        tmps = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        tmps = tmps & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        ' In this half, tlmqty1 and pmqty1 and their alternate and sub counterparts are the
        ' constant 0. They are there so the column list matches the second half.
        If ReportFilters(6) = "All" Then
            ' This total is correlated on vchcode, itemsrno and srno, so every original-entry row
            ' shows the quantity of its own line.
            tmps = tmps & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' A unit name comes from the item's own master1 row (mastertype 6): v1 for main, v4
            ' for alternate and v8 for sub. That code is then looked up again in master1 for its
            ' name.
            tmps = tmps & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            tmps = tmps & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as aqty1,0 as tlaqty1,0 as paqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            tmps = tmps & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as sqty1,0 as tlsqty1,0 as psqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            tmps = tmps & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as qty1,0 as tlqty1,0 as pqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            tmps = tmps & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as qty1,0 as tlqty1,0 as pqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            tmps = tmps & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as qty1,0 as tlqty1,0 as pqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt is the amount of this method-1 line alone. It is later divided by the quantity to
        ' give the line's rate.
        tmps = tmps & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as amt,0 as tlamt"
        ' The outer rows of this half are method-1 rows of the chosen voucher type inside the date
        ' window. Grouping by every listed column gives one output row per distinct line, however
        ' many vchitemref rows share it.
        If ReportFilters(5) = "Due" Then
            tmps = tmps & "  from vchitemref where  method=1 and rectype = " & SqlFilters(9) & "  and vchtype in(" & gvchtype & ")  and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
        Else
            tmps = tmps & "  from vchitemref where  method=1 and rectype = " & SqlFilters(9) & "  and vchtype in(" & gvchtype & ")  and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' The outer rows must match the item, MC, bin, party, parameter codes, refno and refcode
        ' exactly. The subqueries repeat the MC, bin, refcode and parameter tests, and tie back to
        ' the outer row through itemcode and, where used, vchcode, itemsrno and srno.
        tmps = tmps & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        tmps = tmps & " and partycode = " & T1 & " and para1='" & SqlFilters(12) & "' and para2='" & SqlFilters(13) & "' and para3='" & SqlFilters(14) & "' and para4='" & SqlFilters(15) & "' and para5='" & SqlFilters(16) & "'"
        tmps = tmps & " and refno = '" & SqlFilters(1) & "' and refcode =" & SqlFilters(8) & "  and rectype = " & SqlFilters(9) & ""
        tmps = tmps & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5"
        ' UNION ALL keeps every row from both halves without removing duplicates, so an original
        ' and an adjustment that agree in every column both stay in the result.
        tmps = tmps & " union all "
        ' This second half yields method-2 rows. Neither these outer rows nor their own-line
        ' subqueries are limited by vchtype, so adjustments of any voucher type are included if
        ' they match the reference and the other filters.
        tmps = tmps & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        tmps = tmps & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "All" Then
            ' This is the adjustment on this voucher line only (vchcode, itemsrno, srno), and its
            ' sign is flipped in SQL. The loop flips it back before adding it to the running
            ' pending figure.
            tmps = tmps & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=2 " & qrystr & ") as mqty1,"
            ' tlmqty1 is the total main quantity over every method-1 line of the chosen voucher
            ' type that matches the item, MC, bin, refcode, parameters and date window. It is not
            ' tied to this row's voucher or line. The loop starts the running pending balance from
            ' it.
            tmps = tmps & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as tlmqty1,"
            ' pmqty1 sums every row of this voucher with any method and any vchtype. It is tied to
            ' vchcode but not to the line numbers, unlike mqty1.
            tmps = tmps & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'" & qrystr & ") as pmqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            ' These are the same three figures for the alternate quantity: the negated own-line
            ' adjustment, the total original quantity and the per-voucher sum.
            tmps = tmps & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=2 " & qrystr & ") as aqty1,"
            tmps = tmps & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as tlaqty1,"
            tmps = tmps & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'" & qrystr & ") as paqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            ' The same three figures for the sub quantity. The unit name columns between the
            ' blocks keep the order that the first half uses.
            tmps = tmps & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=2 " & qrystr & ") as sqty1,"
            tmps = tmps & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as tlsqty1,"
            tmps = tmps & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'" & qrystr & ") as psqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' In the one-unit modes the same three figures are returned for the chosen unit under
            ' the shared names qty1, tlqty1 and pqty1.
            tmps = tmps & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=2 " & qrystr & ") as qty1,"
            tmps = tmps & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as tlqty1,"
            tmps = tmps & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'" & qrystr & ") as pqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            tmps = tmps & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=2 " & qrystr & ") as qty1,"
            tmps = tmps & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as tlqty1,"
            tmps = tmps & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'" & qrystr & ") as pqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            tmps = tmps & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=2 " & qrystr & ") as qty1,"
            tmps = tmps & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as tlqty1,"
            tmps = tmps & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'" & qrystr & ") as pqty1,"
            tmps = tmps & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' For an adjustment row, amt is its own line's negated method-2 amount. tlamt is the total
        ' amount of the matching method-1 lines, which the loop divides by a total original
        ' quantity to get a rate.
        tmps = tmps & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=2 " & qrystr & ") as amt,"
        tmps = tmps & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & gvchtype & ")  and ip.rectype = " & SqlFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlFilters(8) & " and ip.para1='" & SqlFilters(12) & "' and ip.para2='" & SqlFilters(13) & "' and ip.para3='" & SqlFilters(14) & "' and ip.para4='" & SqlFilters(15) & "' and ip.para5='" & SqlFilters(16) & "'  and ip.method=1 " & qrystr & ") as tlamt"
        ' The outer WHERE of this half selects method-2 rows by date, rectype and the same
        ' exact-match filters as the first half, but without a vchtype test.
        If ReportFilters(5) = "Due" Then
            tmps = tmps & "  from vchitemref where method=2 and rectype = " & SqlFilters(9) & "  and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
        Else
            tmps = tmps & "  from vchitemref where method=2 and rectype = " & SqlFilters(9) & " and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
        End If
        tmps = tmps & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        tmps = tmps & " and partycode = " & T1 & " and para1='" & SqlFilters(12) & "' and para2='" & SqlFilters(13) & "' and para3='" & SqlFilters(14) & "' and para4='" & SqlFilters(15) & "' and para5='" & SqlFilters(16) & "'"
        tmps = tmps & " and refno = '" & SqlFilters(1) & "' and refcode =" & SqlFilters(8) & "  and rectype = " & SqlFilters(9) & ""
        ' Sorting by date, then voucher, line and refcode, interleaves originals and adjustments
        ' in time order. The running pending balance depends on this order, because each
        ' adjustment row adds to the balance left by the one before.
        tmps = tmps & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 order by dated,vchcode,itemsrno,srno,refcode"
        ' Every balance and flag starts at 0 once per run, so the pending figures run across the
        ' whole result set rather than restarting for each voucher.
        a = 0
        a1 = 0
        a2 = 0
        a3 = 0
        a4 = 0
        a5 = 0
        a6 = 0
        pquotat = 0
        adjpquotat = 0
        apriorderqty = 0
        apurcorderqty = 0
        papriorderqty = 0
        ppurcorderqty = 0
        adjapriorderqty = 0
        adjapurcorderqty = 0
        paprioderqty = 0
        ppurcoderqty = 0
        adjpaprioderqty = 0
        ' The full query text is passed to RunSqlQueryReturn with 1. The recordset it returns is
        ' closed in the Finally block.
        Dim mrsdb As New ADODB.Recordset
        mrsdb = QueryExecutor.RunSqlQueryReturn(tmps, 1)
        ' tmpcnt counts rows from 1 so that the last row drives the progress bar to 100.
        tmpcnt = 1
        Try
        Do While Not mrsdb.EOF
            ' The abort flag is tested at the start of each row. This method sets
            ' AppGlobals.reportAbort to True on both of its exits and never to False, so a run
            ' that starts with it already True adds no rows.
            If AppGlobals.reportAbort Then Exit Do
            ' For example, the 3rd of 12 rows sets the bar to CInt(3 / 12 * 100) = 25.
            PrgressBar.Value = CInt(tmpcnt / mrsdb.RecordCount * 100)
            tmpcnt = tmpcnt + 1
            ' Some cells below are set only when a total is not null (the method-2 prices and
            ' amounts). Without this reset they would keep the previous row's text.
            Srec(0) = ""
            Srec(1) = ""
            Srec(2) = ""
            Srec(3) = ""
            Srec(4) = ""
            Srec(5) = ""
            Srec(6) = ""
            Srec(7) = ""
            Srec(8) = ""
            Srec(9) = ""
            Srec(10) = ""
            Srec(11) = ""
            Srec(12) = ""
            Srec(13) = ""
            Srec(14) = ""
            Srec(15) = ""
            Srec(16) = ""
            Srec(17) = ""
            Srec(18) = ""
            Srec(19) = ""
            Srec(20) = ""
            Srec(21) = ""
            Srec(22) = ""
            Srec(23) = ""
            Srec(24) = ""
            Srec(25) = ""
            Srec(26) = ""
            Srec(27) = ""
            Srec(28) = ""
            Srec(29) = ""
            Srec(30) = ""
            Srec(31) = ""
            Srec(32) = ""
            Srec(33) = ""
            Srec(34) = ""
            Srec(35) = ""
            Srec(36) = ""
            Srec(37) = ""

            ' i is the column cursor. Every cell write is followed by i = i + 1, and footer totals
            ' are kept at the same index, so each total sits under the column it sums.
            i = 0
            ' Method-1 rows come from the first half and show their own line quantities. Every
            ' other row is handled as an adjustment from the second half.
            If mrsdb.Fields("method").Value = 1 Then
                ' a3 is the line amount without its sign, or 0 when the subquery found no rows.
                ' The price cells divide it by the line quantity; for example, an amount of -500
                ' on 20 units gives 25.00.
                If IsDBNull(mrsdb.Fields("amt").Value) Then
                    a3 = 0
                Else
                    If mrsdb.Fields("amt").Value < 0 Then
                        a3 = mrsdb.Fields("amt").Value * -1
                    Else
                        a3 = mrsdb.Fields("amt").Value
                    End If
                End If
                Srec(i) = mrsdb.Fields("refno").Value
                i = i + 1
                Srec(i) = Format(mrsdb.Fields("dated").Value, "dd-MM-yyyy")
                i = i + 1
                ' A negative vchcode shows the trimmed refno in the Vch. No. column in place of
                ' vchno.
                If mrsdb.Fields("vchcode").Value < 0 Then
                    Srec(i) = Trim(mrsdb.Fields("refno").Value)
                    i = i + 1
                Else
                    Srec(i) = Trim(mrsdb.Fields("vchno").Value)
                    i = i + 1
                End If
                Srec(i) = MasterData.Vchtype2ShortName(mrsdb.Fields("vchtype").Value)
                i = i + 1
                Srec(i) = mrsdb.Fields("pname").Value
                i = i + 1
                ' Original rows fill the Qty cells and leave Adj. Qty and Pending Qty blank. Each
                ' quantity is also added to that column's footer total.
                If ReportFilters(6) = "All" Then
                    Srec(i) = mrsdb.Fields("munit").Value
                    i = i + 1
                    Srec(i) = RoundFormat(mrsdb.Fields("mqty1").Value, 2)
                    ' Throw_Total_Footer holds formatted strings. A blank entry is set to 0 before
                    ' the CDbl addition, and the sum is stored back rounded to 2 places.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("mqty1").Value), 2)
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    If ReportFilters(7) = "Y" Then
                        ' All three price cells divide the same line amount a3 by each unit's own
                        ' quantity. One amount therefore gives a different rate per unit; for
                        ' example 600 over 20 main and 60 alternate gives 30.00 and 10.00.
                        Srec(i) = RoundFormat(a3 / mrsdb.Fields("mqty1").Value, 2)
                        i = i + 1
                    End If
                    Srec(i) = mrsdb.Fields("aunit").Value
                    i = i + 1
                    Srec(i) = RoundFormat(mrsdb.Fields("aqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("aqty1").Value), 2)
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    If ReportFilters(7) = "Y" Then
                        Srec(i) = RoundFormat(a3 / mrsdb.Fields("aqty1").Value, 2)
                        i = i + 1
                    End If
                    Srec(i) = mrsdb.Fields("sunit").Value
                    i = i + 1
                    Srec(i) = RoundFormat(mrsdb.Fields("sqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("sqty1").Value), 2)
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    If ReportFilters(7) = "Y" Then
                        Srec(i) = RoundFormat(a3 / mrsdb.Fields("sqty1").Value, 2)
                        i = i + 1
                        ' The Amount cell shows a3 itself, and its footer sums a3 across the
                        ' original rows.
                        Srec(i) = RoundFormat(a3, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + a3, 2)
                        i = i + 1
                    End If
                Else
                    ' In the one-unit layout, cells 5 to 8 are the unit name, Qty, a blank Adj.
                    ' Qty and a blank Pending Qty. Price and amount go at 9 and 10 when prices are
                    ' on.
                    Srec(i) = mrsdb.Fields("unit").Value
                    i = i + 1
                    Srec(i) = RoundFormat(mrsdb.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("qty1").Value), 2)
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    If ReportFilters(7) = "Y" Then
                        Srec(i) = RoundFormat(a3 / mrsdb.Fields("qty1").Value, 2)
                        i = i + 1
                        Srec(i) = RoundFormat(a3, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + a3, 2)
                        i = i + 1
                    End If
                End If
                ' The Tag packs vchcode, series and vchtype, each followed by a semicolon. For
                ' example, voucher 152, series 3 and vchtype 27 give "152;3;27;".
                SubItem = New ListViewItem(Srec)
                SubItem.Tag = mrsdb.Fields("vchcode").Value & ";" & mrsdb.Fields("series").Value & ";" & mrsdb.Fields("vchtype").Value & ";"
                MastList.Items.Add(SubItem)
            Else
                ' For adjustment rows, a5 is the total original amount without its sign. It is
                ' divided by a total original quantity to give the rate shown on this row.
                If IsDBNull(mrsdb.Fields("tlamt").Value) Then
                    a5 = 0
                Else
                    If mrsdb.Fields("tlamt").Value < 0 Then
                        a5 = mrsdb.Fields("tlamt").Value * -1
                    Else
                        a5 = mrsdb.Fields("tlamt").Value
                    End If
                End If
                Srec(i) = mrsdb.Fields("refno").Value
                i = i + 1
                Srec(i) = Format(mrsdb.Fields("dated").Value, "dd-MM-yyyy")
                i = i + 1
                If mrsdb.Fields("vchcode").Value < 0 Then
                    Srec(i) = Trim(mrsdb.Fields("refno").Value)
                    i = i + 1
                Else
                    Srec(i) = Trim(mrsdb.Fields("vchno").Value)
                    i = i + 1
                End If
                Srec(i) = MasterData.Vchtype2ShortName(mrsdb.Fields("vchtype").Value)
                i = i + 1
                Srec(i) = mrsdb.Fields("pname").Value
                i = i + 1
                If ReportFilters(6) = "All" Then
                    Srec(i) = mrsdb.Fields("munit").Value
                    i = i + 1
                    ' Adjustment rows leave Qty blank and show the adjustment without its sign
                    ' under Adj. Qty. The footer of that column sums these unsigned values.
                    Srec(i) = ""
                    i = i + 1
                    If mrsdb.Fields("mqty1").Value < 0 Then
                        Srec(i) = RoundFormat(mrsdb.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("mqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Srec(i) = RoundFormat(mrsdb.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("mqty1").Value), 2)
                        i = i + 1
                    End If
                    ' a2 is the total original main quantity, or 0 when no method-1 line matched.
                    If IsDBNull(mrsdb.Fields("tlmqty1").Value) Then
                        a2 = 0
                    Else
                        a2 = mrsdb.Fields("tlmqty1").Value
                    End If
                    ' The field is written back with its sign flipped, which undoes the *-1
                    ' applied in SQL, so the balance below adds the adjustment as it is stored.
                    ' The Adj. Qty cell above was read before this write.
                    mrsdb.Fields("mqty1").Value = mrsdb.Fields("mqty1").Value * -1
                    ' The first adjustment row seeds the balance from the total original quantity;
                    ' later rows only add to it. For example, a total of 100 with adjustment lines
                    ' summing -30 and then -20 in vchitemref gives SQL values 30 and 20, shown
                    ' adjustments 30 and 20, and pending 70 and then 50.
                    If apurcorderqty = 0 Then
                        apriorderqty = a2 + mrsdb.Fields("mqty1").Value
                        apurcorderqty = 1
                    Else
                        adjapriorderqty = apriorderqty + mrsdb.Fields("mqty1").Value
                        apriorderqty = adjapriorderqty
                    End If
                    ' Pending is shown without its sign, so a balance of -15 appears as 15.
                    If apriorderqty < 0 Then
                        Srec(i) = RoundFormat(apriorderqty * -1, 2)
                        i = i + 1
                    Else
                        Srec(i) = RoundFormat(apriorderqty, 2)
                        i = i + 1
                    End If
                    ' The main price is the total original amount over the total original main
                    ' quantity; for example 2500 / 100 = 25.00. When tlmqty1 is null the cell
                    ' keeps its blank reset value.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(mrsdb.Fields("tlmqty1").Value) Then Srec(i) = RoundFormat(a5 / mrsdb.Fields("tlmqty1").Value, 2)
                        i = i + 1
                    End If
                    Srec(i) = mrsdb.Fields("aunit").Value
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    If mrsdb.Fields("aqty1").Value < 0 Then
                        Srec(i) = RoundFormat(mrsdb.Fields("aqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("aqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Srec(i) = RoundFormat(mrsdb.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("aqty1").Value), 2)
                        i = i + 1
                    End If
                    ' a4 seeds the alternate balance in the same way that a2 seeds the main one,
                    ' with its own first-row flag, ppurcorderqty.
                    If IsDBNull(mrsdb.Fields("tlaqty1").Value) Then
                        a4 = 0
                    Else
                        a4 = mrsdb.Fields("tlaqty1").Value
                    End If
                    ' This is the same sign restore as for mqty1, so papriorderqty adds the
                    ' alternate adjustment as it is stored.
                    mrsdb.Fields("aqty1").Value = mrsdb.Fields("aqty1").Value * -1
                    If ppurcorderqty = 0 Then
                        papriorderqty = a4 + mrsdb.Fields("aqty1").Value
                        ppurcorderqty = 1
                    Else
                        adjapurcorderqty = papriorderqty + mrsdb.Fields("aqty1").Value
                        papriorderqty = adjapurcorderqty
                    End If
                    ' As with the main unit, only the displayed alternate figure is made positive.
                    ' The next adjustment is added to the signed value.
                    If papriorderqty < 0 Then
                        Srec(i) = RoundFormat(papriorderqty * -1, 2)
                        i = i + 1
                    Else
                        Srec(i) = RoundFormat(papriorderqty, 2)
                        i = i + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ' The alternate price shares the amount a5 but divides it by the total
                        ' original alternate quantity.
                        If Not IsDBNull(mrsdb.Fields("tlaqty1").Value) Then Srec(i) = RoundFormat(a5 / mrsdb.Fields("tlaqty1").Value, 2)
                        i = i + 1
                    End If
                    Srec(i) = mrsdb.Fields("sunit").Value
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    If mrsdb.Fields("sqty1").Value < 0 Then
                        Srec(i) = RoundFormat(mrsdb.Fields("sqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("sqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Srec(i) = RoundFormat(mrsdb.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("sqty1").Value), 2)
                        i = i + 1
                    End If
                    ' a6 seeds the sub-unit balance, paprioderqty, on the first adjustment row,
                    ' guarded by its own flag, ppurcoderqty.
                    If IsDBNull(mrsdb.Fields("tlsqty1").Value) Then
                        a6 = 0
                    Else
                        a6 = mrsdb.Fields("tlsqty1").Value
                    End If
                    ' This sign restore mirrors the main and alternate ones.
                    mrsdb.Fields("sqty1").Value = mrsdb.Fields("sqty1").Value * -1
                    If ppurcoderqty = 0 Then
                        paprioderqty = a6 + mrsdb.Fields("sqty1").Value
                        ppurcoderqty = 1
                    Else
                        adjpaprioderqty = paprioderqty + mrsdb.Fields("sqty1").Value
                        paprioderqty = adjpaprioderqty
                    End If
                    ' Only the displayed sub-unit figure is made positive. The next adjustment is
                    ' added to the signed value.
                    If paprioderqty < 0 Then
                        Srec(i) = RoundFormat(paprioderqty * -1, 2)
                        i = i + 1
                    Else
                        Srec(i) = RoundFormat(paprioderqty, 2)
                        i = i + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ' The sub price is a5 divided by the total original sub quantity. The cell
                        ' is left blank when that total is null.
                        If Not IsDBNull(mrsdb.Fields("tlsqty1").Value) Then Srec(i) = RoundFormat(a5 / mrsdb.Fields("tlsqty1").Value, 2)
                        i = i + 1
                    End If
                    ' The row amount values the main-unit pending balance at the main rate, using
                    ' the signed apriorderqty rather than the shown unsigned value. For example, a
                    ' rate of 25 and a pending 50 give 1250.00. When tlmqty1 is null the cell
                    ' stays blank and the footer keeps its value.
                    If Not IsDBNull(mrsdb.Fields("tlmqty1").Value) Then Srec(i) = RoundFormat((a5 / mrsdb.Fields("tlmqty1").Value) * apriorderqty, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    If Not IsDBNull(mrsdb.Fields("tlmqty1").Value) Then Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl((a5 / mrsdb.Fields("tlmqty1").Value) * apriorderqty), 2)
                    i = i + 1
                Else
                    ' The one-unit adjustment layout is unit name, blank Qty, unsigned adjustment,
                    ' pending, and then price and amount.
                    Srec(i) = mrsdb.Fields("unit").Value
                    i = i + 1
                    Srec(i) = ""
                    i = i + 1
                    If mrsdb.Fields("qty1").Value < 0 Then
                        Srec(i) = RoundFormat(mrsdb.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("qty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Srec(i) = RoundFormat(mrsdb.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl(mrsdb.Fields("qty1").Value), 2)
                        i = i + 1
                    End If
                    ' a1, the total original quantity of the chosen unit, seeds pquotat on the
                    ' first adjustment row, with a as its flag.
                    If IsDBNull(mrsdb.Fields("tlqty1").Value) Then
                        a1 = 0
                    Else
                        a1 = mrsdb.Fields("tlqty1").Value
                    End If
                    ' This restores the stored sign of the adjustment before it is added to
                    ' pquotat.
                    mrsdb.Fields("qty1").Value = mrsdb.Fields("qty1").Value * -1
                    If a = 0 Then
                        pquotat = a1 + mrsdb.Fields("qty1").Value
                        a = 1
                    Else
                        adjpquotat = pquotat + mrsdb.Fields("qty1").Value
                        pquotat = adjpquotat
                    End If
                    ' Only the displayed pquotat is made positive. Later rows and the amount below
                    ' use the signed value.
                    If pquotat < 0 Then
                        Srec(i) = RoundFormat(pquotat * -1, 2)
                        i = i + 1
                    Else
                        Srec(i) = RoundFormat(pquotat, 2)
                        i = i + 1
                    End If
                    ' The price is tlamt over tlqty1, and the amount is that rate times the signed
                    ' pquotat. For example, 2500 / 100 = 25 and 25 * 70 = 1750.00. When tlqty1 is
                    ' null both cells stay blank and the footer is not increased.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(mrsdb.Fields("tlqty1").Value) Then Srec(i) = RoundFormat(a5 / mrsdb.Fields("tlqty1").Value, 2)
                        i = i + 1
                        If Not IsDBNull(mrsdb.Fields("tlqty1").Value) Then Srec(i) = RoundFormat((a5 / mrsdb.Fields("tlqty1").Value) * pquotat, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        If Not IsDBNull(mrsdb.Fields("tlqty1").Value) Then Throw_Total_Footer(i) = RoundFormat(CDbl(Throw_Total_Footer(i)) + CDbl((a5 / mrsdb.Fields("tlqty1").Value) * pquotat), 2)
                        i = i + 1
                    End If
                End If
                ' Adjustment rows carry the same Tag layout as original rows.
                SubItem = New ListViewItem(Srec)
                SubItem.Tag = mrsdb.Fields("vchcode").Value & ";" & mrsdb.Fields("series").Value & ";" & mrsdb.Fields("vchtype").Value & ";"
                MastList.Items.Add(SubItem)
            End If
            ' MoveNext comes after the row is added. The next pass then reads the next row in date
            ' order, so the balances advance in the order set by the query.
            mrsdb.MoveNext()
        Loop
        Finally
            ' The recordset is closed whether the loop ends normally, stops on the abort flag or
            ' throws.
            mrsdb.Close()
        End Try
        ' Column headers are shown only in Details view. These display settings are applied after
        ' all rows have been added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The finish repeats the early-exit path: both AppGlobals flags are raised and the
        ' progress bar is hidden. DoEvents lets the form process pending messages before control
        ' returns to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
