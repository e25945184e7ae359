' Builds a pending purchase quotation report in a ListView for one party, item, reference number,
' machine, bin and set of five parameter values, all taken from fixed slots of ReportFilters. It
' first lays out the columns and header labels, then assembles one UNION ALL query. That query
' returns quoted lines (method 1) and adjustment lines (method 2), and each adjustment line also
' carries the quoted totals. A single pass over the date-ordered rows writes each line into the
' list and carries a running pending balance for each unit across the adjustment rows. The same
' pass adds column totals into Throw_Total_Footer by column index. AppGlobals.reportAbort is
' checked on every row to cut the pass short, and it and AppGlobals.tmpentercnt are set to True at
' both exits.
Partial Public Class MixReport3
    ''' <summary>
    ''' ReportFilters slots as the code uses them: 0 party name, 1 reference number, 2 item name, 3
    ''' and 4 the from and to dates, 5 "Due" to filter on due date instead of voucher date, 6 the
    ''' unit layout ("ALL", "Main", "Alternate" or "Sub"), 7 "Y" to add Price and Amount columns, 8
    ''' refcode, 9 rectype, 10 MC name, 11 bin name, and 12 to 16 Para1 to Para5. Name slots are
    ''' turned into codes with AppGlobals.MasterName2Code before they are compared in SQL.
    ''' </summary>
    Sub loadPurcQuotationPartyParaWiseOpenDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of rows read so far, used only to drive the progress bar.
        Dim rsrncnt As Integer
        ' Holds the cell texts of one list row. It is reused for every row and handed whole to a
        ' new ListViewItem, so cells left over from the previous row must be blanked first.
        Dim DispString() As String
        Dim DispListItem As ListViewItem
        ' Index of the next cell to fill. Every write is followed by an increment, so the cell
        ' order must match the column order added above exactly.
        Dim DispCol As Integer
        Dim lastpurccode As Long
        ' Date-range clause on the alias ip, appended to every quantity and amount subquery so
        ' they count only rows inside the report period.
        Dim whereshtcode As String
        Dim sp As String
        ' Running-balance state. In the ALL layout, runtot4, Pt1 and Qt1 are 0-until-seeded flags
        ' and runtot3, Pp1 and Qt3 hold the main, alternate and sub pending balances. In a
        ' single-unit layout, runtot1 is the flag and runtot2 the balance; the other variables
        ' only hold values in passing.
        Dim runtot As Double
        Dim runtot1 As Double
        Dim runtot2 As Double
        Dim runtot3 As Double
        Dim Qt1 As Double
        Dim Pt1 As Double
        Dim Qt2 As Double
        Dim Qt3 As Double
        Dim Qt4 As Double
        Dim Pp2 As Double
        Dim Pp1 As Double
        Dim Pp3 As Double
        Dim runtot4 As Double
        Dim dbrnew As ADODB.Recordset
        ' With the refresh box ticked and a load already done (ReportReload True from an earlier
        ' call), the method only resets the shared flags and the progress bar and returns, leaving
        ' the list as it stands.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the load as done, so a later call with RefreshReport ticked takes the early return
        ' above.
        ReportReload = True
        LableHading.Text = "Pending Purchase Quotation Details"
        ' Columns are cleared as well as items because the column count depends on the unit layout
        ' and price filters of this run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The footer totals array is passed in with the labels. The loop adds to whatever text
        ' each footer cell holds and treats a blank cell as zero.
        ClearHeaderLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ClearHeaderLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The first five columns are fixed and are filled as cells 0 to 4 on every row, whatever
        ' the layout.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        ' ALL gives three unit groups of Unit, Qty, Adj. Qty and Pending Qty, each followed by
        ' Price and Amount when slot 7 is "Y". For example, ALL with price gives 5 + 3 x 6 = 23
        ' columns, ALL without gives 17, a single unit with price gives 11, and without price
        ' gives 9.
        If ReportFilters(6) = "ALL" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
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

            ' Any value of slot 6 other than "ALL" takes this single-group layout. The query and
            ' the loop, however, pick their columns by the same slot.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

        End If
        ' The company's date type decides the header format: ConvertDate for DateTypeDBS,
        ' otherwise a plain dd-MM-yyyy rendering of the two filter dates.
        If AppGlobals.Comp_CompanyDateType = DateTypeDBS Then
            Lbl_Header2.Text = "From : " & ConvertDate(ReportFilters(3)) & " To : " & ConvertDate(ReportFilters(4))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The bin name appears in the header only when BOM.EnableBin is set. The parameter codes
        ' are shown through AppGlobals.MasterParameterCode2Name.
        If BOM.EnableBin = True Then
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & AppGlobals.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & AppGlobals.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & AppGlobals.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & AppGlobals.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & AppGlobals.MasterParameterCode2Name(ReportFilters(16)) & ""
        Else
            Lbl_Header3.Text = "Para1:" & AppGlobals.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & AppGlobals.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & AppGlobals.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & AppGlobals.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & AppGlobals.MasterParameterCode2Name(ReportFilters(16)) & ""
        End If
        ' Party and MC names are shown as typed in the filters; only the SQL below converts them
        ' to codes.
        Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)


        ' Gives 41 cells (0 to 40), more than the 23 the widest layout uses. Cells past the last
        ' column still go into the ListViewItem but have no column to show in.
        ReDim DispString(40)
        lastpurccode = -1
        ' Appending "" turns an unset slot into an empty string before Replace. Doubling each
        ' single quote lets the value sit inside a quoted SQL literal, so ab'c becomes ab''c.
        Dim Para1Sql As String = Replace(ReportFilters(12) & "", "'", "''")
        Dim Para2Sql As String = Replace(ReportFilters(13) & "", "'", "''")
        Dim Para3Sql As String = Replace(ReportFilters(14) & "", "'", "''")
        Dim Para4Sql As String = Replace(ReportFilters(15) & "", "'", "''")
        Dim Para5Sql As String = Replace(ReportFilters(16) & "", "'", "''")
        Dim RefNoSql As String = Replace(ReportFilters(1) & "", "'", "''")
        ' Slot 5 picks the date column for the subquery filter. The outer WHERE clauses below make
        ' the same choice again on the unaliased table.
        If ReportFilters(5) = "Due" Then
            whereshtcode = " and ip.duedate>=" & Chk_Date(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & Chk_Date(CDate(ReportFilters(4)), 0, False) & ""
        Else
            whereshtcode = " and ip.dated>=" & Chk_Date(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & Chk_Date(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' First half of the UNION ALL: quotation lines (method 1, vchtype 27). Their quantity and
        ' amount subqueries are correlated on vchcode, itemsrno and srno, so every such row
        ' carries the quantity and amount of its own line. The tl and p columns are fixed at 0
        ' here only so both halves have the same column list in the same positions.
        sp = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        sp = sp & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        ' The quantity columns are named mqty1, aqty1 and sqty1 for ALL, or a single qty1 for the
        ' other layouts. The loop reads them by these names under the same test of slot 6, so the
        ' two branch sets must stay in step.
        If ReportFilters(6) = "ALL" Then
            sp = sp & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as mqty1,"
            sp = sp & "0 as tlmqty1,0 as pmqty1,"
            ' The unit name comes from the item's master1 row (mastertype 6): its v1 column gives
            ' the code of the unit row whose name is returned. The alternate and sub units below
            ' read v4 and v8 the same way.
            sp = sp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            sp = sp & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as aqty1,"
            sp = sp & "0 as tlaqty1,0 as paqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            sp = sp & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as sqty1,"
            sp = sp & "0 as tlsqty1,0 as psqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            sp = sp & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as qty1,"
            sp = sp & "0 as tlqty1,0 as pqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            sp = sp & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as qty1,"
            sp = sp & "0 as tlqty1,0 as pqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            sp = sp & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as qty1,"
            sp = sp & "0 as tlqty1,0 as pqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If

        ' amt sums the amount of the same voucher line as the quantity columns. tlamt is fixed at
        ' 0 because only adjustment rows use an average price.
        sp = sp & " (select sum(amount) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as amt,0 as tlamt"
        ' The outer WHERE keeps only method 1 rows of voucher type 27 within the dates, so each
        ' quoted line appears once per distinct grouped key.
        If ReportFilters(5) = "Due" Then
            sp = sp & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(27)  and duedate>=" & Chk_Date(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & Chk_Date(CDate(ReportFilters(4)), 0, False) & ""
        Else
            sp = sp & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(27)  and dated>=" & Chk_Date(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & Chk_Date(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' Restricts both halves to a single item, MC, bin, party, reference number, refcode and
        ' rectype, plus the five parameter values. The list therefore shows the history of one
        ' quotation reference only.
        sp = sp & " and itemcode = " & AppGlobals.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & " "
        sp = sp & " and partycode = " & AppGlobals.MasterName2Code(ReportFilters(0), 2) & " and para1='" & Para1Sql & "' and para2='" & Para2Sql & "' and para3='" & Para3Sql & "' and para4='" & Para4Sql & "' and para5='" & Para5Sql & "'"
        sp = sp & " and refno = '" & RefNoSql & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
        ' Grouping collapses rows that share all these keys into one output row. The correlated
        ' subqueries then give that row the summed values of its line.
        sp = sp & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype"
        ' Second half: adjustment rows (method 2) of any voucher type. qty1 and amt are the method
        ' 2 sums for this voucher line alone, correlated on vchcode, itemsrno and srno, with amt
        ' negated. tlqty1 and tlamt repeat the method 1 totals, so any adjustment row can seed the
        ' running balance and the
        ' average price. The loop adds qty1 to the quoted total, so a reduction has to arrive as a
        ' negative value.
        sp = sp & " union all "
        ' The second half repeats the same leading columns in the same order, because UNION ALL
        ' pairs columns by position, not by name.
        sp = sp & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        sp = sp & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

        If ReportFilters(6) = "ALL" Then
            ' Adjustment quantity for this voucher line only: the method 2 sum correlated on
            ' vchcode, itemsrno and srno.
            sp = sp & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=2 " & whereshtcode & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as mqty1,"
            ' The quoted total is correlated only on itemcode, and the outer WHERE fixes that to
            ' one item, so every adjustment row carries the same value. Unlike the first half,
            ' there is no vchtype 27 test here, so method 1 rows of any nonzero voucher type count
            ' toward it.
            sp = sp & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & ") as tlmqty1,"
            sp = sp & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.vchcode=vchitemref.vchcode" & whereshtcode & ") as pmqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            sp = sp & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=2 " & whereshtcode & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as aqty1,"
            sp = sp & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=1 " & whereshtcode & ") as tlaqty1,"
            sp = sp & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.vchcode=vchitemref.vchcode" & whereshtcode & ") as paqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            sp = sp & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=2 " & whereshtcode & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as sqty1,"
            sp = sp & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.method=1 " & whereshtcode & ") as tlsqty1,"
            sp = sp & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.vchcode=vchitemref.vchcode" & whereshtcode & ") as psqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' Same three-column pattern as the ALL branch, but for the one chosen unit: the line's
            ' own adjustment, the quoted total, and a negated sum.
            sp = sp & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=2 " & whereshtcode & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as qty1,"
            sp = sp & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=1 " & whereshtcode & ") as tlqty1,"
            sp = sp & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.vchcode=vchitemref.vchcode" & whereshtcode & ") as pqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            sp = sp & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=2 " & whereshtcode & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as qty1,"
            sp = sp & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=1 " & whereshtcode & ") as tlqty1,"
            sp = sp & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "'  and ip.vchcode=vchitemref.vchcode" & whereshtcode & ") as pqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            sp = sp & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=2 " & whereshtcode & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as qty1,"
            sp = sp & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=1 " & whereshtcode & ") as tlqty1,"
            sp = sp & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.vchcode=vchitemref.vchcode" & whereshtcode & ") as pqty1,"
            sp = sp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' The adjustment amount is negated here, while the loop below shows amounts from tlamt
        ' rather than from this column.
        sp = sp & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=2 " & whereshtcode & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as amt,"
        ' Total quoted amount over the same filters. The loop divides it by the matching quoted
        ' quantity total to get an average price.
        sp = sp & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & Para1Sql & "' and ip.para2='" & Para2Sql & "' and ip.para3='" & Para3Sql & "' and ip.para4='" & Para4Sql & "' and ip.para5='" & Para5Sql & "' and ip.method=1 " & whereshtcode & ") as tlamt"
        If ReportFilters(5) = "Due" Then
            ' The adjustment half has no voucher-type test in its outer WHERE, so method 2 rows of
            ' any type under this reference are listed.
            sp = sp & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and duedate>=" & Chk_Date(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & Chk_Date(CDate(ReportFilters(4)), 0, False) & ""
        Else
            sp = sp & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & Chk_Date(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & Chk_Date(CDate(ReportFilters(4)), 0, False) & ""
        End If

        sp = sp & " and itemcode = " & AppGlobals.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & " "
        sp = sp & " and partycode = " & AppGlobals.MasterName2Code(ReportFilters(0), 2) & " and para1='" & Para1Sql & "' and para2='" & Para2Sql & "' and para3='" & Para3Sql & "' and para4='" & Para4Sql & "' and para5='" & Para5Sql & "'"
        sp = sp & " and refno = '" & RefNoSql & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
        ' The ORDER BY applies to the whole union, so quotes and adjustments arrive interleaved by
        ' date, then voucher, then line. The pending balance shown on each adjustment row depends
        ' on this order; the last balance does not.
        sp = sp & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype order by dated,vchcode,itemsrno,srno,refcode"
        ' Balances and seed flags start at zero for each run. A zero flag makes the first
        ' adjustment row of its unit seed the balance from the quoted total.
        runtot = 0
        runtot2 = 0
        runtot4 = 0
        runtot1 = 0
        runtot3 = 0
        Qt1 = 0
        Pt1 = 0
        Qt2 = 0
        Qt3 = 0
        Pp2 = 0
        Pp1 = 0
        Pp3 = 0

        dbrnew = New ADODB.Recordset
        ' The returned recordset replaces the one just created.
        dbrnew = AppGlobals.RunSqlQueryReturn(sp, 1)
        rsrncnt = 1
        Do While dbrnew.EOF = False
            ' reportAbort is not cleared at entry, and this method sets it to True at both exits,
            ' so it must be False on entry for any row to be listed. Rows already added stay in
            ' the list when the loop stops early.
            If AppGlobals.reportAbort = True Then Exit Do
            ' Percentage of rows read: with 4 rows, the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = ((rsrncnt / dbrnew.RecordCount) * 100)
            rsrncnt = rsrncnt + 1
            ' These indices cover every cell the widest layout fills (0 to 22), so no value from
            ' the previous row is carried over.
            DispString(0) = ""
            DispString(1) = ""
            DispString(2) = ""
            DispString(3) = ""
            DispString(4) = ""
            DispString(5) = ""
            DispString(6) = ""
            DispString(7) = ""
            DispString(8) = ""
            DispString(9) = ""
            DispString(10) = ""
            DispString(11) = ""
            DispString(12) = ""
            DispString(13) = ""
            DispString(14) = ""
            DispString(15) = ""
            DispString(16) = ""
            DispString(17) = ""
            DispString(18) = ""
            DispString(19) = ""
            DispString(20) = ""
            DispString(21) = ""
            DispString(22) = ""
            DispString(23) = ""
            DispString(24) = ""
            DispString(25) = ""
            DispString(27) = ""
            DispString(27) = ""
            DispString(28) = ""
            DispString(29) = ""
            DispString(30) = ""
            DispString(31) = ""
            DispString(32) = ""
            DispString(33) = ""
            DispString(34) = ""
            DispString(35) = ""
            DispString(36) = ""
            DispString(37) = ""
            DispCol = 0

            ' Method 1 rows are quoted lines. The else branch handles everything else, which this
            ' query limits to method 2 adjustment rows.
            If dbrnew.Fields("method").Value = 1 Then

                ' The absolute amount is written back into the field, so every later read of amt
                ' on this row sees the positive value.
                If dbrnew.Fields("amt").Value < 0 Then dbrnew.Fields("amt").Value = dbrnew.Fields("amt").Value * (-1)

                DispString(DispCol) = dbrnew.Fields("refno").Value
                DispCol = DispCol + 1
                ' Dates are shown as dd-MM-yyyy here regardless of the company date type used in
                ' the header.
                DispString(DispCol) = Format(dbrnew.Fields("dated").Value, "dd-MM-yyyy")
                DispCol = DispCol + 1
                DispString(DispCol) = Trim(dbrnew.Fields("vchno").Value)
                DispCol = DispCol + 1
                ' The voucher type code is shown through its short name.
                DispString(DispCol) = AppGlobals.Vchtype2ShortName(dbrnew.Fields("vchtype").Value)
                DispCol = DispCol + 1
                DispString(DispCol) = dbrnew.Fields("Iname").Value
                DispCol = DispCol + 1
                If ReportFilters(6) = "ALL" Then
                    DispString(DispCol) = dbrnew.Fields("munit").Value
                    DispCol = DispCol + 1
                    ' Pattern used for every totalled column: a blank footer cell starts at 0,
                    ' then the row value is added and the sum is reformatted. A footer holding 150
                    ' gains a row of 25 and then holds 175.
                    DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("mqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                        Throw_Total_Footer(DispCol) = 0
                    End If
                    Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("mqty1").Value), 2)
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1

                    If ReportFilters(7) = "Y" Then
                        ' Price on a method 1 row is the line's quoted amount divided by its
                        ' quoted quantity in this unit, e.g. 5000 / 100 = 50.00. Adj. Qty and
                        ' Pending Qty stay blank on these rows.
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("amt").Value / dbrnew.Fields("mqty1").Value, 2)
                        DispCol = DispCol + 1
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("amt").Value), 2)
                        DispCol = DispCol + 1
                    End If
                    ' The alternate group reuses the same line amount. Its price divides by the
                    ' alternate quantity, so 5000 over 20 gives 250.00.
                    DispString(DispCol) = dbrnew.Fields("aunit").Value
                    DispCol = DispCol + 1
                    DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("aqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                        Throw_Total_Footer(DispCol) = 0
                    End If
                    Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("aqty1").Value), 2)
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1

                    If ReportFilters(7) = "Y" Then
                        ' Same amount divided by this group's quantity, so the three unit groups
                        ' can show different prices for one line.
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("amt").Value / dbrnew.Fields("aqty1").Value, 2)
                        DispCol = DispCol + 1
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("amt").Value), 2)
                        DispCol = DispCol + 1
                    End If
                    ' The sub group repeats the main pattern on sqty1, and its Amount total again
                    ' adds the same line amount.
                    DispString(DispCol) = dbrnew.Fields("sunit").Value
                    DispCol = DispCol + 1
                    DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("sqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                        Throw_Total_Footer(DispCol) = 0
                    End If
                    Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("sqty1").Value), 2)
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1

                    If ReportFilters(7) = "Y" Then
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("amt").Value / dbrnew.Fields("sqty1").Value, 2)
                        DispCol = DispCol + 1
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("amt").Value), 2)
                        DispCol = DispCol + 1
                    End If
                Else

                    ' A single-unit layout reads the generic unit and qty1 columns and fills four
                    ' or six cells after the leading five.
                    DispString(DispCol) = dbrnew.Fields("unit").Value
                    DispCol = DispCol + 1
                    DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                        Throw_Total_Footer(DispCol) = 0
                    End If
                    Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("qty1").Value), 2)
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1


                    If ReportFilters(7) = "Y" Then
                        ' For example, 5000 quoted for 100 units shows a price of 50.00 and an
                        ' amount of 5000.00.
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("amt").Value / dbrnew.Fields("qty1").Value, 2)
                        DispCol = DispCol + 1
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("amt").Value), 2)
                        DispCol = DispCol + 1
                    End If
                End If
                ' The whole 41-cell array becomes the item and its subitems; the list shows only
                ' as many as there are columns.
                DispListItem = New ListViewItem(DispString)
                ' The tag holds voucher code, series code and voucher type, each followed by a
                ' semicolon, for example "1205;3;27;".
                DispListItem.Tag = dbrnew.Fields("vchcode").Value & ";" & dbrnew.Fields("series").Value & ";" & dbrnew.Fields("vchtype").Value & ";"
                MastList.Items.Add(DispListItem)

            Else
                ' The null check comes first because AndAlso skips the comparison when no quoted
                ' amount exists. The absolute value is stored back for the price and amount reads
                ' below.
                If Not IsDBNull(dbrnew.Fields("tlamt").Value) AndAlso dbrnew.Fields("tlamt").Value < 0 Then dbrnew.Fields("tlamt").Value = dbrnew.Fields("tlamt").Value * (-1)
                DispString(DispCol) = dbrnew.Fields("refno").Value
                DispCol = DispCol + 1
                DispString(DispCol) = Format(dbrnew.Fields("dated").Value, "dd-MM-yyyy")
                DispCol = DispCol + 1
                DispString(DispCol) = Trim(dbrnew.Fields("vchno").Value)
                DispCol = DispCol + 1
                DispString(DispCol) = AppGlobals.Vchtype2ShortName(dbrnew.Fields("vchtype").Value)
                DispCol = DispCol + 1
                DispString(DispCol) = dbrnew.Fields("Iname").Value
                DispCol = DispCol + 1
                ' Adjustment rows leave the quoted-quantity cell blank and fill Adj. Qty, Pending
                ' Qty and, when asked, Price and Amount for each unit group.
                If ReportFilters(6) = "ALL" Then
                    DispString(DispCol) = dbrnew.Fields("munit").Value
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1

                    ' The adjustment is shown and totalled as a magnitude, so both -30 and 30
                    ' display and add as 30.
                    If dbrnew.Fields("mqty1").Value < 0 Then
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("mqty1").Value * (-1), 2)

                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("mqty1").Value * (-1)), 2)
                        DispCol = DispCol + 1
                    Else
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("mqty1").Value), 2)
                        DispCol = DispCol + 1
                    End If
                    ' A null quoted total means no method 1 row matched, and the seed then starts
                    ' from 0.
                    If IsDBNull(dbrnew.Fields("tlmqty1").Value) Then
                        runtot2 = 0
                    Else
                        runtot2 = dbrnew.Fields("tlmqty1").Value
                    End If
                    ' The first adjustment row seeds the balance as quoted total plus its own
                    ' signed adjustment, and later rows add theirs. With a total of 100,
                    ' adjustments of -30 then -20 give pending values of 70 and then 50.
                    If runtot4 = 0 Then
                        runtot3 = runtot2 + dbrnew.Fields("mqty1").Value
                        runtot4 = 1
                    Else
                        runtot1 = runtot3 + dbrnew.Fields("mqty1").Value
                        runtot3 = runtot1
                    End If

                    ' The pending balance is shown as a magnitude, so an over-adjusted balance of
                    ' -10 displays as 10.
                    If runtot3 < 0 Then
                        DispString(DispCol) = NumberToWords.FormatNumeric(runtot3 * (-1), 2)
                        DispCol = DispCol + 1
                    Else
                        DispString(DispCol) = NumberToWords.FormatNumeric(runtot3, 2)
                        DispCol = DispCol + 1
                    End If


                    ' Price is the average quoted price and Amount is that price times the current
                    ' balance: 5000 / 100 = 50.00, and 50 x 70 = 3500.00. With a null quoted total
                    ' both cells stay blank, but the footer cell is still set to 0.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(dbrnew.Fields("tlmqty1").Value) Then DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlmqty1").Value, 2)
                        DispCol = DispCol + 1
                        If Not IsDBNull(dbrnew.Fields("tlmqty1").Value) Then DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlmqty1").Value * runtot3, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        If Not IsDBNull(dbrnew.Fields("tlmqty1").Value) Then Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlmqty1").Value * runtot3), 2)
                        DispCol = DispCol + 1
                    End If
                    ' The alternate group repeats the main adjustment pattern on aqty1, tlaqty1
                    ' and its own balance Pp1.
                    DispString(DispCol) = dbrnew.Fields("aunit").Value
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1

                    If dbrnew.Fields("aqty1").Value < 0 Then
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("aqty1").Value * (-1), 2)

                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("aqty1").Value * (-1)), 2)
                        DispCol = DispCol + 1
                    Else
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("aqty1").Value), 2)
                        DispCol = DispCol + 1
                    End If
                    If IsDBNull(dbrnew.Fields("tlaqty1").Value) Then
                        Pp2 = 0
                    Else
                        Pp2 = dbrnew.Fields("tlaqty1").Value
                    End If
                    ' Pt1 marks whether the alternate balance has been seeded. It is separate from
                    ' the main flag, so each unit keeps its own running figure.
                    If Pt1 = 0 Then
                        Pp1 = Pp2 + dbrnew.Fields("aqty1").Value
                        Pt1 = 1
                    Else
                        Pp3 = Pp1 + dbrnew.Fields("aqty1").Value
                        Pp1 = Pp3
                    End If

                    If Pp1 < 0 Then
                        DispString(DispCol) = NumberToWords.FormatNumeric(Pp1 * (-1), 2)
                        DispCol = DispCol + 1
                    Else
                        DispString(DispCol) = NumberToWords.FormatNumeric(Pp1, 2)
                        DispCol = DispCol + 1
                    End If

                    ' Alternate average price is tlamt over tlaqty1, and its pending amount is
                    ' that price times Pp1.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(dbrnew.Fields("tlaqty1").Value) Then DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlaqty1").Value, 2)
                        DispCol = DispCol + 1
                        If Not IsDBNull(dbrnew.Fields("tlaqty1").Value) Then DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlaqty1").Value * Pp1, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        If Not IsDBNull(dbrnew.Fields("tlaqty1").Value) Then Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlaqty1").Value * Pp1), 2)
                        DispCol = DispCol + 1
                    End If
                    ' The sub group repeats the pattern on sqty1, tlsqty1 and its own balance Qt3.
                    DispString(DispCol) = dbrnew.Fields("sunit").Value
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1

                    If dbrnew.Fields("sqty1").Value < 0 Then
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("sqty1").Value * (-1), 2)

                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("sqty1").Value * (-1)), 2)
                        DispCol = DispCol + 1
                    Else
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("sqty1").Value), 2)
                        DispCol = DispCol + 1
                    End If

                    If IsDBNull(dbrnew.Fields("tlsqty1").Value) Then
                        Qt2 = 0
                    Else
                        Qt2 = dbrnew.Fields("tlsqty1").Value
                    End If
                    ' Qt1 marks whether the sub balance has been seeded, independent of the main
                    ' and alternate flags.
                    If Qt1 = 0 Then
                        Qt3 = Qt2 + dbrnew.Fields("sqty1").Value
                        Qt1 = 1
                    Else
                        Qt4 = Qt3 + dbrnew.Fields("sqty1").Value
                        Qt3 = Qt4
                    End If

                    If Qt3 < 0 Then
                        DispString(DispCol) = NumberToWords.FormatNumeric(Qt3 * (-1), 2)
                        DispCol = DispCol + 1
                    Else
                        DispString(DispCol) = NumberToWords.FormatNumeric(Qt3, 2)
                        DispCol = DispCol + 1
                    End If

                    ' Sub average price is tlamt over tlsqty1, and its pending amount is that
                    ' price times Qt3.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(dbrnew.Fields("tlsqty1").Value) Then DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlsqty1").Value, 2)
                        DispCol = DispCol + 1
                        If Not IsDBNull(dbrnew.Fields("tlsqty1").Value) Then DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlsqty1").Value * Qt3, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        If Not IsDBNull(dbrnew.Fields("tlsqty1").Value) Then Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlsqty1").Value * Qt3), 2)
                        DispCol = DispCol + 1
                    End If
                Else
                    ' A single-unit adjustment row: unit, blank quoted quantity, adjustment
                    ' magnitude, pending balance, then price and amount when asked.
                    DispString(DispCol) = dbrnew.Fields("unit").Value
                    DispCol = DispCol + 1
                    DispString(DispCol) = ""
                    DispCol = DispCol + 1

                    If dbrnew.Fields("qty1").Value < 0 Then

                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("qty1").Value * (-1), 2)

                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If

                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("qty1").Value * (-1)), 2)
                        DispCol = DispCol + 1
                    Else
                        DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("qty1").Value), 2)
                        DispCol = DispCol + 1
                    End If

                    ' In this layout runtot holds the quoted total, runtot1 is the seed flag and
                    ' runtot2 carries the balance.
                    If IsDBNull(dbrnew.Fields("tlqty1").Value) Then
                        runtot = 0
                    Else
                        runtot = dbrnew.Fields("tlqty1").Value
                    End If
                    ' Same seeding as the ALL layout: quoted total plus this row's adjustment on
                    ' the first row, then add each later adjustment.
                    If runtot1 = 0 Then
                        runtot2 = runtot + dbrnew.Fields("qty1").Value
                        runtot1 = 1
                    Else
                        runtot3 = runtot2 + dbrnew.Fields("qty1").Value
                        runtot2 = runtot3
                    End If

                    ' Shown as a magnitude, as in the ALL layout.
                    If runtot2 < 0 Then
                        DispString(DispCol) = NumberToWords.FormatNumeric(runtot2 * (-1), 2)
                        DispCol = DispCol + 1
                    Else
                        DispString(DispCol) = NumberToWords.FormatNumeric(runtot2, 2)
                        DispCol = DispCol + 1
                    End If

                    ' Pending amount is the average quoted price times the current balance. Each
                    ' adjustment row adds its own pending amount to the footer total.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(dbrnew.Fields("tlqty1").Value) Then DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlqty1").Value, 2)
                        DispCol = DispCol + 1
                        If Not IsDBNull(dbrnew.Fields("tlqty1").Value) Then DispString(DispCol) = NumberToWords.FormatNumeric(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlqty1").Value * runtot2, 2)
                        If Len(Trim(Throw_Total_Footer(DispCol))) = 0 Then
                            Throw_Total_Footer(DispCol) = 0
                        End If
                        If Not IsDBNull(dbrnew.Fields("tlqty1").Value) Then Throw_Total_Footer(DispCol) = NumberToWords.FormatNumeric(Throw_Total_Footer(DispCol) + CDbl(dbrnew.Fields("tlamt").Value / dbrnew.Fields("tlqty1").Value * runtot2), 2)
                        DispCol = DispCol + 1
                    End If
                End If
                DispListItem = New ListViewItem(DispString)
                ' Adjustment rows carry the same semicolon-separated tag form as quoted rows.
                DispListItem.Tag = dbrnew.Fields("vchcode").Value & ";" & dbrnew.Fields("series").Value & ";" & dbrnew.Fields("vchtype").Value & ";"
                MastList.Items.Add(DispListItem)
            End If
            dbrnew.MoveNext()
        Loop
        ' The recordset is closed only after the loop, including when reportAbort ended it early.
        dbrnew.Close()
        ' Details view with gridlines and full-row selection is set after filling, whether or not
        ' any row was added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The same flag values and progress-bar state are left behind as on the early return at
        ' the top of the method.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
